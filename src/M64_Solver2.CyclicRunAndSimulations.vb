' Evaluates temperature differences for entries of BDT.Exch, runs a loaded task interval by
' interval over a date range, and runs scenario simulations whose results go to Excel. The
' temperature functions read BDT.Exch and share GetLMTD and GetEps, which scales the log-mean
' value. CyclicRun and TaskSimulations both change shared state: they clone BDT before working,
' restore it after each step or scenario, and keep G_NoSaving True while they run. CyclicRun
' passes each step's Status to ResWarnings, which writes a warning file. ResWarnings swaps BDT for
' BDT_Anal during its analysis and then puts BDT back.
Imports System.Runtime.InteropServices

Namespace Torlafen.Net
Partial Module M64_Solver2

    '------------------------------------------------------------------------
    Public Function InValTD(ExchPos As Integer, ByRef LMTD As Double, ByRef MinTD As Double) As Boolean
        '------------------------------------------------------------------------
        LMTD = 0
        ' Both outputs are zeroed first, so every early exit below returns False with LMTD and
        ' MinTD at zero.
        MinTD = 0
        With BDT.Exch
            Dim pos As Integer = ExchPos
            ' A zero in column 1 of HI, CO, HO or CI ends the function with the default False
            ' before any conversion through BDT.T.InV.
            If .HI(pos, 1) = 0 Then Exit Function
            If .CO(pos, 1) = 0 Then Exit Function
            Dim d1 As Double = BDT.T.InV(.HI(pos, 1))
            Dim d2 As Double = BDT.T.InV(.CO(pos, 1))
            Dim dT1 As Double = d1 - d2
            Dim d3 As Double
            Dim d4 As Double
            If .HO(pos, 1) = 0 Then Exit Function
            If .CI(pos, 1) = 0 Then Exit Function
            d3 = BDT.T.InV(.HO(pos, 1))
            d4 = BDT.T.InV(.CI(pos, 1))
            Dim dT2 As Double = d3 - d4
            ' The log-mean value is computed from the uncorrected end differences and then
            ' multiplied by Eps. MinTD stays uncorrected.
            LMTD = GetLMTD(dT1, dT2) 'pro korekci Eps neni treba menit usek dT
            MinTD = GetMinDbl(dT1, dT2)
            ' GetEps takes the converted HI, HO, CI and CO values in that order, together with the
            ' entry's Pass value.
            Dim Eps As Double = GetEps(d1, d3, d4, d2, .Pass(pos))
            LMTD = LMTD * Eps
            '
            InValTD = True
        End With
    End Function

    '------------------------------------------------------------------------
    Public Function OutValTD(ExchPos As Integer, ByRef LMTD As Double, ByRef MinTD As Double, Optional ToBasicSI As Boolean = False) As Boolean
        '------------------------------------------------------------------------
        Dim d1 As Double
        Dim d2 As Double
        Dim d3 As Double
        Dim d4 As Double
        '
        LMTD = 0
        MinTD = 0
        With BDT.Exch
            Dim i As Integer = ExchPos
            ' Each of the four temperatures must pass IsExchTemp, which can also convert to basic
            ' SI units. Unlike InValTD, the result here is True only when IsNonZero accepts the
            ' corrected LMTD.
            If Not IsExchTemp(i, .HI, d1, ToBasicSI) Then Exit Function
            If Not IsExchTemp(i, .CO, d2, ToBasicSI) Then Exit Function
            Dim dT1 As Double = d1 - d2
            If Not IsExchTemp(i, .HO, d3, ToBasicSI) Then Exit Function
            If Not IsExchTemp(i, .CI, d4, ToBasicSI) Then Exit Function
            Dim dT2 As Double = d3 - d4
            LMTD = GetLMTD(dT1, dT2) 'pro korekci Eps neni treba menit usek dT
            MinTD = GetMinDbl(dT1, dT2)
            Dim Eps As Double = GetEps(d1, d3, d4, d2, .Pass(i))
            LMTD = LMTD * Eps
            OutValTD = IsNonZero(LMTD)
        End With
    End Function

    '----------------------------------------------------------------------------
    Public Function GetAMTD(dT1 As Double, dT2 As Double) As Double
        '----------------------------------------------------------------------------
        GetAMTD = (dT1 + dT2) / 2
    End Function

    '----------------------------------------------------------------------------
    Public Function GetLMTD(dT1 As Double, dT2 As Double) As Double
        '----------------------------------------------------------------------------
        Dim LMTD As Double
        ' Falls back to the arithmetic mean when the ends differ by less than 1 or either is below
        ' 0.1, which keeps Log away from a zero or negative ratio and from 0/0. For example,
        ' dT1=20 and dT2=10 give 10/ln 2 ≈ 14.43, while dT1=10.5 and dT2=10 give 10.25.
        If Math.Abs(dT1 - dT2) < 1 Or dT1 < 0.1 Or dT2 < 0.1 Then
            LMTD = (dT1 + dT2) / 2
        Else
            LMTD = (dT1 - dT2) / Math.Log(dT1 / dT2)
        End If
        GetLMTD = LMTD
    End Function

    '----------------------------------------------------------------------------
    Public Function GetHyPerturb(dblVal As Double) As Double
        '----------------------------------------------------------------------------
        Dim result As Double
        ' The step is 10% of the value and keeps its sign, so 50 gives 5 and -2 gives -0.2. A zero
        ' value gets 0.001, so the step is never zero.
        result = dblVal * 0.1
        If result = 0 Then result = 0.001
        GetHyPerturb = result
    End Function

    '------------------------------------------------------------------------
    Public Sub CyclicRun(VID As Integer, TaskFullName As String, BegDate As String, EndDate As String, StepMinutes As Integer, ByRef ErrNum As Integer, ByRef Solved As Boolean, ByRef Status As Double)
        '------------------------------------------------------------------------
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim BegDtm As DateTime
        Dim EndDtm As DateTime
        Dim DateMC As DateTime
        Dim EndDate2 As DateTime
        Dim TimeBeg As String
        Dim TaskName As String
        Dim DateOK As Boolean
        Dim BI As Boolean
        Dim LNB As Integer
        Dim W As TypeBDT
        Dim N As TypeBDT
        Dim L As TypeSLV
        Dim Err2D(,) As String = New String(-1, -1) {}
        On Error GoTo EH
        ' Inputs are normalised first. Dates are compared in upper case, and a negative step is
        ' made positive.
        TaskFullName = Trim(TaskFullName)
        BegDate = UCase(Trim(BegDate))
        EndDate = UCase(Trim(EndDate))
        StepMinutes = Math.Abs(StepMinutes)
        '
        ErrNum = 1
        Solved = False
        Status = -1
        If FilePresent(TaskFullName) = False Then Exit Sub
        '
        ErrNum = 2
        ' InStr is 1-based. A result below 4 means "TASK" and then "USER" are either absent (0) or
        ' start within the first three characters, and both cases exit with ErrNum 2.
        i = InStr(UCase(TaskFullName), "TASK")
        If i < 4 Then i = InStr(UCase(TaskFullName), "USER")
        If i < 4 Then Exit Sub
        '
        ErrNum = 4
        BegDtm = GetWinDateTime(BegDate, DateOK)
        ' Exits with ErrNum 4 when a non-empty date comes back with DateOK False; an empty date is
        ' allowed.
        If DateOK = False And BegDate <> "" Then Exit Sub
        EndDtm = GetWinDateTime(EndDate, DateOK)
        If DateOK = False And EndDate <> "" Then Exit Sub
        ' When both dates are given they are put in order. When only one is given, the range
        ' collapses to that single moment. When neither is given, BegDtm takes EndDtm's value.
        If BegDate <> "" And EndDate <> "" Then
            If BegDtm > EndDtm Then Swap(BegDtm, EndDtm)
        Else
            If BegDate <> "" Then
                EndDtm = BegDtm
            Else
                BegDtm = EndDtm
            End If
        End If
        ' A start later than now exits with ErrNum still 4.
        If BegDtm > Now Then Exit Sub
        '
        App_Start(TaskFullName)
        CreateGER(RF_Auto.GER)
        ErrNum = TSK.ErrNumber
        If ErrNum <> 0 Then Exit Sub
        ErrNum = TSK.ErrNumber
        If ErrNum <> 0 Then Exit Sub
        ErrNum = 3
        ' On a failed load, the ErrNum 3 description and message 1367 go to the log and warning
        ' files. SLV is cloned around App_Stop so its values survive the shutdown.
        If Not Task_Load() Then
            CreateLOG(Today, "")
            AppendToFile(RF.LOG, ErrDescDLL(ErrNum))
            AppendToFile(RF.LOG, Msg(1367, -1))
            AppendToFile(RF_Auto.Wrn, ErrDescDLL(ErrNum))
            AppendToFile(RF_Auto.Wrn, Msg(1367, -1))
            AppendToFile(RF_Auto.GER, Msg(1367, -1))
            TSK.TaskChanged = False
            L = CType(CloneObj(SLV), TypeSLV)
            App_Stop()
            SLV = CType(CloneObj(L), TypeSLV)
            Exit Sub
        End If
        ErrNum = 0
        If G_ExportPref <> "" Then
            CFG.EPrefix = G_ExportPref
            SQL.EPrefix = G_ExportPref
        End If
        If G_StatusMax > 0 Then SLV.StatusMax = G_StatusMax
        ReadSources("", "")
        '
        W = CType(CloneObj(BDT), TypeBDT)
        BDT_Prev = CType(CloneObj(BDT), TypeBDT)
        GUI_Prev = CType(CloneObj(GUI_Init), TypeGUI)
        '
        If StepMinutes = 0 Then StepMinutes = BDT.BalStep
        PrepareDates(StepMinutes, BegDtm, EndDtm, BI)
        LNB = 0
        ' LNB becomes 1 only when BDT.C.n exceeds 1.
        If BDT.C.n > 1 Then LNB = 1
        i = 1
        k = 1
        G_NoSaving = True
        DateMC = BegDtm
        Do
            ' The loop stops only once DateMC is past EndDtm by at least one second, so equal
            ' start and end dates still run exactly one step.
            If DateDiff("s", EndDtm, DateMC) > 0 Then Exit Do
            '
            EndDate2 = GetEndDtm(DateMC)
            If BI Then
                EndDate2 = DateAdd("d", 1, DateMC)
            End If
            TSK.AutoTime2 = GetAppDateTimeShort(EndDate2, True)
            BDT.BalTime2 = TSK.AutoTime2
            CreateGER(RF_Auto.GER)
            Dim nGER, nWRN As Long
            nGER = FileLen(RF_Auto.GER)
            nWRN = FileLen(RF_Auto.Wrn)
            TimeBeg = "Balance"
            ' Library mode writes fixed English text. Otherwise the text comes from the message
            ' table.
            If Not TSK.DLLMode Then TimeBeg = Msg(482, -1)
            AppendToFile(RF.LOG, "", TimeBeg & ": " & GetBalInterval2(TSK.AutoTime2))
            AppendToFile(RF_Auto.Wrn, TimeBeg & ": " & GetBalInterval2(TSK.AutoTime2), "")
            '
            If IsAutoRunOK(VID, Nothing, 0, 0, k, LNB, i, False, "") Then
                ' Solved and Status change only when the run succeeds; otherwise they keep the
                ' previous step's values, or False and -1 on the first step, and ResWarnings still
                ' receives that Status.
                ' The solved task: a library run (DLLMode) leaves BDT at its inputs.
                Solved = BDT_Hist.Solved
                Status = GetMinQ()
                TimeBeg = "Calculations completed"
                If Not TSK.DLLMode Then TimeBeg = Msg(1508, -1)
                AppendToFile(RF.LOG, " ")
            End If
            If BI Then
                DateMC = DateAdd("d", 1, DateMC)
            Else
                DateMC = GetEndDtm(DateMC)
            End If
            ' Values and guesses are restored after every step whether or not the run succeeded.
            ' G_PrevGuess2D is then reset to a 1x1 array.
            RestoreValues(W, False)
            RestoreGuesses(G_PrevGuess2D)
            G_PrevGuess2D = New String(0, 0) {}
            ' A Status above 1 triggers gross-error analysis on a copy of BDT_Anal with SLV.SRatio
            ' at 0.1. BDT and SLV are then cloned back, and Err2D keeps the findings for the GEE
            ' branch.
            If Status > 1 Then
                '
                N = CType(CloneObj(BDT), TypeBDT)
                BDT = CType(CloneObj(BDT_Anal), TypeBDT)
                L = CType(CloneObj(SLV), TypeSLV)
                SLV.SRatio = Val("0.1")
                AnalGErr(RF_Auto.GER, Err2D)
                BDT = CType(CloneObj(N), TypeBDT)
                SLV = CType(CloneObj(L), TypeSLV)
            Else
                If Solved Then AppendToFile(RF_Auto.GER, "    " & PutSpaces(Msg(1037, -1)) & " ", "")
            End If
            ResWarnings(RF_Auto.Wrn, Status)
            '
            If ParAC.Ac = "GEE" Then
                Cekacka(1000)
                ParAC.RunF.Hide()
                ParAC.RunF.DialogResult = DialogResult.Cancel
                ParAC.RunF = Nothing
                ParAC.StatusGEE = Status
                If Status <= 1 Then
                    TimeBeg = Msg(1037, -1) & ": "
                    ParAC.MessGEE = TimeBeg & vbNewLine & "Status = " & Round4(Status)
                Else
                    CopyMatr(Err2D, Grid2D)
                    WRK.JustName = BaseName(RF_Auto.GER)
                    Application.DoEvents()
                    TimeBeg = UCase(Msg(543, -1)) & " !"
                    TimeBeg = TimeBeg & vbNewLine & Msg(555, -1) & " = " & Round4(Status)
                    ParAC.MessGEE = TimeBeg
                    MsgBox(TimeBeg, MsgBoxStyle.Exclamation, GetTaskCapt(False, True))
                    '
                    Dim fElim As New frmElim
                    Dim rslt As DialogResult = fElim.ShowDialog()
                End If
            End If
            '
            BDT.Vari.ID = 0
            BDT.Vari.Desc = ""
            BDT.Vari.Param = 0
        Loop
        G_NoSaving = False
        TimeBeg = "End"
        If Not TSK.DLLMode Then TimeBeg = Msg(512, -1)
        AppendToFile(RF.LOG, GetAppDateTime(Now, True) & ": " & WRK.JustName & " - " & TimeBeg, "")
        '
        W = CType(CloneObj(BDT_Init), TypeBDT)
        TSK.TaskChanged = False
        ' The same close sequence runs in the error handler below. This path also writes the "End"
        ' log line and clears TaskChanged.
        CloseStraps()
        CloseSources()
        CloseTargets()
        CloseHistory(True)
        CloseVariants()
        CloseFCH()
        QuitExcel()
        Exit Sub

EH:
        ' The runtime error number is stored negated, so any error caught here gives ErrNum a sign
        ' opposite to the runtime error number.
        ErrNum = -Err.Number
        G_NoSaving = False
        CloseStraps()
        CloseSources()
        CloseTargets()
        CloseHistory(True)
        CloseVariants()
        CloseFCH()
        QuitExcel()
    End Sub

    '------------------------------------------------------------------------
    Public Sub ResWarnings(WrnFile As String, Status As Double)
        '------------------------------------------------------------------------
        Dim i As Integer
        Dim FNum As Integer
        Dim ErrNum As Integer
        Dim NoC As Integer
        Dim NoNN As Integer
        Dim NoF As Integer
        Dim W As TypeBDT
        Dim strNote(,) As String = New String(-1, -1) {}
        '
        If Status > 1 Then
            AppendToFile(RF_Auto.Wrn, UCase(Msg(543, -1)))
            AppendToFile(RF_Auto.Wrn, "   " & Msg(555, -1) & " = " & Round4(Status), "")
        End If
        ' The redundancy analysis works on BDT_Anal. BDT is held in W, and Resume Next lets
        ' execution reach the restore line even if writing fails.
        W = CType(CloneObj(BDT), TypeBDT)
        BDT = CType(CloneObj(BDT_Anal), TypeBDT)
        '
        '---- REDUNDANCES
        On Error Resume Next
        ' Redundancies are listed only when SLV.nSP is below SLV.NY. Message 2074 is appended when
        ' AnalClasNN reports none.
        If SLV.nSP < SLV.NY Then
            FNum = FreeFile()
            FileOpen(FNum, WrnFile, OpenMode.Append)
            PrintLine(FNum, UCase(Msg(1029, -1)))
            PrintLine(FNum, "")
            AnalClasNN(FNum, strNote, NoNN)
            FileClose(FNum)
            If NoNN = 0 Then AppendToFile(RF_Auto.Wrn, "   " & Msg(2074, -1), "")
        End If
        BDT = CType(CloneObj(W), TypeBDT)
        On Error GoTo 0
        '
        '---- NEGATIVE VOLUME FLOWS
        If BDT.Strm.n - BDT.nStS > 0 Then
            ' The first call, with -1, is used only to get the count NoF. The header and the
            ' second call, which writes to the open file, happen only when NoF is positive.
            AnalNegFlows(-1, ErrNum, NoF)
            If NoF > 0 Then
                FNum = FreeFile()
                FileOpen(FNum, WrnFile, OpenMode.Append)
                PrintLine(FNum, UCase(Msg(189, -1)))
                PrintLine(FNum, "")
                AnalNegFlows(FNum, ErrNum, NoF)
                FileClose(FNum)
            End If
        End If
        '
        '---- BAD CONCENTRATIONS
        If BDT.C.n > 1 Then
            ' Same two-pass pattern, with 0 for the counting call. It runs only when BDT.C.n
            ' exceeds 1.
            AnalBadConc(0, ErrNum, NoC)
            If NoC > 0 Then
                FNum = FreeFile()
                FileOpen(FNum, WrnFile, OpenMode.Append)
                PrintLine(FNum, UCase(Msg(208, -1)))
                PrintLine(FNum, "")
                AnalBadConc(FNum, ErrNum, NoC)
                FileClose(FNum)
            End If
        End If
    End Sub

    '------------------------------------------------------------------------
    Public Sub TaskSimulations(SimConf As String(,), SimData As String(,), ByRef CurForm As Form)
        '------------------------------------------------------------------------
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim RunErr As Integer
        Dim K1 As Integer
        Dim K2 As Integer
        Dim Value As Double
        Dim TitleStr As String
        Dim VarStr As String
        '
        Dim ArrV() As String
        Dim Pos() As Integer
        '
        Dim Vln() As String = SimConf(0, 2).Split(",")
        If Vln.Length = 0 Then Exit Sub
        Dim Prd() As String = SimConf(0, 3).Split(",")
        If Prd.Length = 0 Then Exit Sub
        K1 = UBound(SimData)
        ' A single data row whose first cell is blank counts as no scenarios.
        If K1 = 0 And If(SimData(0, 0), "").Trim = "" Then Exit Sub
        K2 = UBound(Prd)
        If src.n = 0 Then ReadSources("", "")
        '
        Dim ScnResults(,) As String
        Dim RemC As Boolean
        G_CurForm = CurForm
        G_NoSaving = True
        ' DLLMode is forced True for the runs. The Finally block restores the caller's value.
        RemC = TSK.DLLMode
        TSK.DLLMode = True
        '
        Dim F As New TypeBDT
        ' F snapshots BDT. BDT is restored from F after every scenario and again in Finally.
        F = CType(CloneObj(BDT), TypeBDT)
        Try
            For i = 0 To UBound(Vln)
                ' Each entry is wrapped in brackets with whitespace removed, then parsed: the text
                ' between "[" and "<" is the variable, and the colon-separated numbers between "<"
                ' and ">" are positions.
                Vln(i) = "[" & OdstranBileZnaky(Vln(i)) & "]"
                Vln(i) = ConvertReferences(Vln(i), True)
            Next
            For i = 0 To K2
                Prd(i) = "[" & OdstranBileZnaky(Prd(i)) & "]"
                Prd(i) = ConvertReferences(Prd(i), True)
            Next
            ' Row layout: column 0 is the scenario number, columns 1 to K2+1 the outputs, K2+2 the
            ' GetMinQ value, and K2+3 the status description.
            ReDim ScnResults(K1, K2 + 3)
            G_SimSteps = K1 + 1
            G_SimStart = Now.AddSeconds(-DateDiff(DateInterval.Second, DtmMC.start, DtmMC.Finish))
            For i = 0 To K1
                G_SimNum = Val(SimConf(0, 0))
                G_CurSimStep = i + 1
                If CurForm IsNot Nothing Then
                    If CurForm.Name = "frmGUI" Then
                        Dim L As Boolean = TSK.DLLMode
                        TSK.DLLMode = False
                        GUI_MessBar("", 8)
                        TSK.DLLMode = L
                    End If
                End If
                For j = 0 To UBound(Vln)
                    VarStr = GetSubstring(Vln(j), "[", "<", 0, 0)
                    TitleStr = GetSubstring(Vln(j), "<", ">", 0, 0)
                    ArrV = TitleStr.Split(":")
                    ReDim Pos(UBound(ArrV))
                    For k = 0 To UBound(ArrV)
                        Pos(k) = Val(ArrV(k))
                    Next
                    ' A single position such as "<4>" is padded, so Pos(0)=4 and Pos(1)=0.
                    If UBound(Pos) < 1 Then ReDim Preserve Pos(1)
                    If IsAppDbl(SimData(i, j), Value) Then
                        SetVarInpValue(VarStr, Pos(0), Pos(1), Value)
                    Else
                        ' A non-numeric cell only beeps, so that variable keeps its value from the
                        ' snapshot.
                        ErrBeep()
                    End If
                Next
                '
                RunErr = RunBase(0, Nothing, Nothing, Nothing, 0)
                ScnResults(i, 0) = Trim(Str(i + 1))
                ScnResults(i, K2 + 2) = Trim(Str(GetMinQ()))
                ScnResults(i, K2 + 3) = GetStatDesc(GetStatVal(0, 0))
                For j = 0 To K2
                    ' A failed run leaves the output cells empty, but the number, quality and
                    ' status columns are still filled.
                    If RunErr <> 0 Then Exit For
                    VarStr = GetSubstring(Prd(j), "[", "<", 0, 0)
                    TitleStr = GetSubstring(Prd(j), "<", ">", 0, 0)
                    ArrV = TitleStr.Split(":")
                    ReDim Pos(UBound(ArrV))
                    For k = 0 To UBound(ArrV)
                        Pos(k) = Val(ArrV(k))
                    Next
                    If UBound(ArrV) < 1 Then ReDim Preserve Pos(1)
                    Value = GetVarOutValue(VarStr, Pos(0), Pos(1))
                    ScnResults(i, j + 1) = Trim(Str(Value))
                Next
                BDT = CType(CloneObj(F), TypeBDT)
            Next
        Catch ex As ExternalException
            ShowErrorNET("TaskSimulations", ex, "")
            Exit Sub
        Catch ex As Exception
            ShowErrorNET("TaskSimulations", ex, "")
            Exit Sub
        Finally
            Vln = Nothing : Prd = Nothing
            ArrV = Nothing
            Pos = Nothing
            BDT = CType(CloneObj(F), TypeBDT)
            CloseSources()
            TSK.DLLMode = RemC
            G_NoSaving = False
        End Try
        ' The workbook title is message 2249 plus the simulation number, with SimConf(0,1)
        ' appended in brackets when it is not empty.
        Dim XLTaskName As String = Msg(2249, -1) & " #" & SimConf(0, 0)
        If SimConf(0, 1) <> "" Then XLTaskName = XLTaskName & " [" & SimConf(0, 1) & "]"
        If CurForm IsNot Nothing Then
            If CurForm.Name = "frmGUI" Then GUI_InfoLabel(Msg(161, -1))
        End If
        SimulationsToExcel(CurForm, XLTaskName, SimConf, SimData, ScnResults, True)
        If CurForm IsNot Nothing Then
            If CurForm.Name = "frmGUI" Then GUI_InfoLabel("")
        End If
    End Sub
End Module
End Namespace
