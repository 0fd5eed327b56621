' Runs an iterative balance solver over shared state held in SLV, BDT and CE. Solve records the
' start times and calls Solve2, which fills in default tolerances, snapshots BDT and runs Solve3.
' Solve3 calls Prepare and RHS once, then repeats Prepare2, BilEqp, Elim, Reconc, Coapt, Adjoin
' and RHS until the task is solved, an iteration, SQP or time limit is reached, or a step fails.
' BilEqp and RHS run the same equation builders in the same order, so equation numbers match
' between them. BilEqp passes JustRHS False to build derivatives and sparse entries; RHS passes
' True to recompute only the right-hand sides GC and count the equations.
Imports System.Math

Namespace Torlafen.Net
Partial Module M62_Solver

    '=====================================================================
    Public Function Prepare2() As Integer
        ' Copies the InV and OutV values of every entry whose type starts with ValTP.M into xPlus
        ' and xVyr, one slot per entry in the order visited: streams, then T, P, X, Eps, A. If
        ' more entries are marked than NX allows, the assignment raises and the handler returns
        ' the negated error number.
        Dim i As Integer, j As Integer, k As Integer
        '-------------------------------------------------------------------------------
        On Error GoTo ERR_

        ' ReDim drops the previous iteration's values; slots 1..NX are filled and slot 0 is left
        ' unused.
        ReDim SLV.xPlus(SLV.NX)
        ReDim SLV.xVyr(SLV.NX)
        ReDim SLV.VK(SLV.NX)
        ReDim SLV.GL1(SLV.IterX)

        If SLV.NX > 0 Then
            k = 1
            For i = 1 To BDT.Strm.n
                If Left(BDT.Strm.Tp(i), 1) = ValTP.M Then
                    SLV.xPlus(k) = BDT.Strm.InV(i)
                    SLV.xVyr(k) = BDT.Strm.OutV(i)
                    k = k + 1
                End If
                ' With BilSlo=1, the measured component entries of a stream follow that stream's
                ' own entry directly. For example, measured stream 1 with two measured components
                ' fills positions 1, 2 and 3.
                If SLV.BilSlo = 1 Then
                    If AreCompsBalanced(i) Then
                        For j = 1 To BDT.C.n
                            If Left(BDT.C.Tp(i, j), 1) = ValTP.M Then
                                SLV.xPlus(k) = BDT.C.InV(i, j)
                                SLV.xVyr(k) = BDT.C.OutV(i, j)
                                k = k + 1
                            End If
                        Next j
                    End If
                End If
            Next i

            For i = 1 To BDT.T.n
                If Left(BDT.T.Tp(i), 1) = ValTP.M Then
                    SLV.xPlus(k) = BDT.T.InV(i)
                    SLV.xVyr(k) = BDT.T.OutV(i)
                    k = k + 1
                End If
            Next i

            For i = 1 To BDT.P.n
                If Left(BDT.P.Tp(i), 1) = ValTP.M Then
                    SLV.xPlus(k) = BDT.P.InV(i)
                    SLV.xVyr(k) = BDT.P.OutV(i)
                    k = k + 1
                End If
            Next i

            ' The upper bound adds nViX entries beyond X.n, and the A loop below likewise adds
            ' nViA.
            For i = 1 To BDT.X.n + BDT.nViX
                If Left(BDT.X.Tp(i), 1) = ValTP.M Then
                    SLV.xPlus(k) = BDT.X.InV(i)
                    SLV.xVyr(k) = BDT.X.OutV(i)
                    k = k + 1
                End If
            Next i

            For i = 1 To BDT.Eps.n
                If Left(BDT.Eps.Tp(i), 1) = ValTP.M Then
                    SLV.xPlus(k) = BDT.Eps.InV(i)
                    SLV.xVyr(k) = BDT.Eps.OutV(i)
                    k = k + 1
                End If
            Next i

            For i = 1 To BDT.A.n + BDT.nViA
                If Left(BDT.A.Tp(i), 1) = ValTP.M Then
                    SLV.xPlus(k) = BDT.A.InV(i)
                    SLV.xVyr(k) = BDT.A.OutV(i)
                    k = k + 1
                End If
            Next i
        End If

        Prepare2 = 0
        Exit Function
ERR_:
        QuitProcess("Prepare2")
        ' Zero means success and a negative value is the failing error number; Solve3 treats any
        ' nonzero result as failure.
        Prepare2 = -Err.Number
    End Function

    ''' <summary>
    ''' Numbers the entries of TypV: measured ones get consecutive positions after IPM and type-n
    ''' ones after IPN, while others keep 0. Because IPM and IPN are ByRef, successive calls
    ''' continue one numbering across groups. Pocet 0 means all TypV.n entries.
    ''' </summary>
    Public Sub PrepareV(ByRef TypV As TypeV, ByRef PoziceV() As Integer, ByRef IPM As Integer, ByRef IPN As Integer, Optional Pocet As Integer = 0)
        Dim i As Integer
        Dim sTp As String
        '-------------------------------------------------------------------------------
        If Pocet = 0 Then Pocet = TypV.n
        ReDim PoziceV(Pocet)

        For i = 1 To Pocet
            sTp = Left(TypV.Tp(i), 1)
            ' A measured entry with zero error or zero input value is retyped to ValTP.f before
            ' counting. It then gets no position and is left out of NX, and the new type stays in
            ' TypV.
            If sTp = ValTP.M Then If IsEQZero(TypV.MErr(i)) Or IsEQZero(TypV.InV(i)) Then TypV.Tp(i) = ValTP.f

            sTp = Left(TypV.Tp(i), 1)
            If sTp = ValTP.M Then
                IPM = IPM + 1
                PoziceV(i) = IPM
            ElseIf sTp = ValTP.n Then
                IPN = IPN + 1
                PoziceV(i) = IPN
            End If
        Next i

        ' Each call overwrites NX and NY with the running counters, so the last call sets the
        ' totals that Prepare2 and BilEqp size their arrays by.
        SLV.NY = IPN
        SLV.NX = IPM
    End Sub

    '=====================================================================
    Public Function BilEqp() As Integer
        ' Allocates the sparse derivative storage, then builds every equation with derivatives.
        ' The NEQ used for sizing is the count currently held in SLV, and it is replaced by the
        ' number actually built at the end.
        Dim Dependencies As Boolean
        Dim nGX As Integer, nGY As Integer
        Dim iEQ0 As Integer, KGX0 As Integer, KGY0 As Integer
        '-------------------------------------------------------------------------------
        On Error GoTo ERR_

        ReDim SLV.GV(SLV.NX)
        ReDim SLV.Y(SLV.NY)
        ' The saved copies GVpuv and Ypuv are allocated only on the first iteration, so their
        ' contents carry over to later iterations.
        If SLV.IT = 1 Then
            ReDim SLV.GVpuv(SLV.NX)
            ReDim SLV.Ypuv(SLV.NY)
        End If

        ReDim SLV.IX(SLV.NEQ, SLV.NX)
        ReDim SLV.IY(SLV.NEQ, SLV.NY)

        ' The buffer holds one slot per equation and unknown plus a fixed margin. For example,
        ' NEQ=10 and NX=20 gives 10*20+1050 = 1250.
        nGX = SLV.NEQ * SLV.NX + 50 + 1000
        ReDim SLV.GX(nGX)
        ReDim SLV.iGX(nGX)
        nGY = SLV.NEQ * SLV.NY + 50 + 1000
        ReDim SLV.GY(nGY)
        ReDim SLV.iGY(nGY)

        ReDim SLV.iPX(SLV.NX)
        ReDim SLV.iPY(SLV.NY)
        ReDim SLV.iSP(SLV.NY)
        ReDim SLV.GL(SLV.NEQ)
        ReDim SLV.jPY(SLV.NEQ)
        ReDim SLV.GC(SLV.NEQ)
        ReDim SLV.GCres(SLV.NEQ)

        ' KGX and KGY start at 1 and are decremented once at the end, so during building they
        ' stand one past the last filled slot.
        SLV.iEQ = 0
        SLV.KGX = 1
        SLV.KGY = 1

        ' CE is reset from a fresh clone of CE_Init on every build. Ignore is False here, while
        ' RHS sets it True.
        CE = CType(CloneObj(CE_Init), TypeCE)
        CE.Iter = SLV.IT
        CE.Ignore = False

        ClearCE()
        CE.NodeTP = "N"
        ' The single-equation form is used when BilSlo=0, when there is one component, or when
        ' BezNorm=1. With BilSlo=1, more than one component and BezNorm=1, both the single and the
        ' multi-component forms are built.
        If SLV.BilSlo = 0 Or BDT.C.n = 1 Or SLV.BezNorm = 1 Then
            EqSingle(False, 0)
        End If

        If SLV.BilSlo = 1 And BDT.C.n > 1 Then
            iEQ0 = SLV.iEQ
            KGX0 = SLV.KGX
            KGY0 = SLV.KGY
            EqMulti(False, True, Dependencies, 0)
            ' When dependent streams were found, the sparse counters and buffers are reset to where
            ' they stood before the multi-component equations, which are built again without
            ' creating pointers. Entries from that point on are zeroed; earlier ones are kept.
            If Dependencies Then
                SLV.iEQ = iEQ0
                SLV.KGX = KGX0
                SLV.KGY = KGY0
                Array.Clear(SLV.GX, KGX0, SLV.GX.Length - KGX0)
                Array.Clear(SLV.GY, KGY0, SLV.GY.Length - KGY0)
                Array.Clear(SLV.GC, iEQ0 + 1, SLV.GC.Length - iEQ0 - 1)
                EqMulti(False, False, Dependencies, 0)
            End If
            ' EqNorm is appended after the multi-component balances, in the same position as in
            ' RHS, so equation numbers match.
            EqNorm(False, 0)
        End If

        ' Each builder group is preceded by ClearCE and tagged through NodeTP. EqHN receives True
        ' as its second argument here but False in RHS.
        ClearCE()
        CE.NodeTP = "E"
        EqHE(False, 0)

        ClearCE()
        CE.NodeTP = "HN"
        EqHN(False, True, 0)

        ClearCE()
        CE.NodeTP = "HS"
        EqHyS(False, 0)

        ClearCE()
        CE.NodeTP = "UE"
        EqUDE(False, 0)

        ClearCE()

        SLV.KGX = SLV.KGX - 1
        SLV.KGY = SLV.KGY - 1
        ' The count of equations actually built replaces the estimate used for sizing; RHS later
        ' recounts it.
        SLV.NEQ = SLV.iEQ

        BilEqp = 0
        Exit Function
ERR_:
        QuitProcess("BilEqp")
        BilEqp = -Err.Number
    End Function

    '=====================================================================
    Public Function RHS() As Integer
        ' Recomputes GC for every equation without touching derivatives, using the same builder
        ' sequence as BilEqp so rows line up. nEQ is passed ByRef through the builders to collect
        ' the equation count, and SLV.QEQ is updated from GetQEQ after each equation.
        Dim nEQ As Integer
        Dim tStart As Date, tHN As Date, tUDE As Date
        '-------------------------------------------------------------------------------
        On Error GoTo ERR_

        tStart = Now
        SaveElapsedTime("RHS - start ===================================", tStart.AddMilliseconds(-1))

        nEQ = 0
        SLV.QEQ = 0
        ' GC is sized from the NEQ currently held, since the new count is known only after the
        ' builders have run.
        ReDim SLV.GC(SLV.NEQ)

        CE = CType(CloneObj(CE_Init), TypeCE)
        CE.Ignore = True

        If SLV.BilSlo = 0 Or BDT.C.n = 1 Or SLV.BezNorm = 1 Then
            EqSingle(True, nEQ)
        End If

        If SLV.BilSlo = 1 And BDT.C.n > 1 Then
            EqMulti(True, False, False, nEQ)
            EqNorm(True, nEQ)
        End If

        EqHE(True, nEQ)

        tHN = Now
        SaveElapsedTime("RHS - EqHN ...", tHN)
        EqHN(True, False, nEQ)
        SaveElapsedTime("... RHS - EqHN", tHN)

        EqHyS(True, nEQ)

        tUDE = Now
        SaveElapsedTime("RHS - EqUDE ...", tUDE)
        EqUDE(True, nEQ)
        SaveElapsedTime("... RHS - EqUDE", tUDE)

        SLV.NEQ = nEQ
        ' With no equations the function returns 222. Interactive runs show the message and delete
        ' the result and warning files. Auto mode logs a fixed English text, and DLL mode logs the
        ' message texts.
        If SLV.NEQ = 0 Then
            If Not TSK.DLLMode AndAlso Not TSK.AutoMode Then
                ShowError(Msg(972, -1) & vbCrLf & Msg(1507, -1), "")
                KillFile(RF.Res)
                KillFile(RF.Wrn)
            Else
                If Not TSK.DLLMode Then
                    AppendToFile(RF.LOG, "No equation found in the task solved.", "Can't continue !")
                Else
                    AppendToFile(RF.LOG, Msg(972, -1), Msg(1507, -1))
                End If
            End If
            RHS = 222
            Exit Function
        End If

        ' The early exit above keeps NEQ nonzero here. For example, QEQ=16 with NEQ=4 gives
        ' Sqrt(16)/4 = 1.
        SLV.QEQ = Sqrt(SLV.QEQ) / SLV.NEQ

        SaveElapsedTime("RHS - end ===================================", tStart)
        RHS = 0
        Exit Function
ERR_:
        If Err.Number <> 0 Then
            QuitProcess("RHS")
            RHS = -Err.Number
        End If
    End Function

    '=====================================================================
    Public Function Solve(Optional MaxCalcTime As Integer = 0) As Integer
        ' All four timestamps start equal, and Solve3's time limit is measured from Dtm.BegTime. A
        ' nonzero result from Solve2 is returned as it stands after the failure message is shown.
        Try
            Dtm.start = DateTime.Now
            Dtm.Finish = Dtm.start
            Dtm.BegTime = Dtm.start
            Dtm.EndTime = Dtm.BegTime

            Solve = Solve2(G_CurForm, MaxCalcTime)
            If Solve <> 0 Then
                MessBar(G_CurForm, Msg(12, -1) & ": " & Msg(2115, -1), 4)
                Exit Function
            End If

            ' ChiKrit is 0 when IterX is 0; otherwise it is the chi-squared value for IterX.
            If SLV.IterX = 0 Then
                SLV.ChiKrit = 0
            Else
                SLV.ChiKrit = GetChiSquared(SLV.IterX)
            End If

            Dtm.EndTime = DateTime.Now
            Dtm.Finish = DateTime.Now

            MessBar(G_CurForm, """" & WRK.JustName & """: " & Msg(1508, -1), 4)
        Catch ex As Exception
            QuitProcess("Solve")
            MessBar(G_CurForm, Msg(12, -1) & " """ & WRK.JustName & """: " & Msg(2115, -1), 4)
            Solve = -Err.Number
        Finally
            ' Finally clears the message bar outside DLL mode, including after the early Exit
            ' Function.
            If Not TSK.DLLMode Then MessBar(G_CurForm, "", 6)
        End Try
    End Function

    ''' <summary>
    ''' Fills in tolerances, runs Solve3 on a cloned snapshot of BDT, and restores the snapshot on
    ''' any nonzero result, so a failed solve leaves BDT as it was. On success it propagates errors
    ''' and appends result headings.
    ''' </summary>
    Public Function Solve2(Frm As Form, MaxCalcTime As Integer) As Integer
        Dim nAbsErr As Integer
        Dim BDTsave As TypeBDT
        '-------------------------------------------------------------------------------
        If SLV.EpsA <= 0 Then SLV.EpsA = CFG.EpsA
        If SLV.EpsR <= 0 Then SLV.EpsR = CFG.EpsR
        ' Configuration values are used first, then fixed constants. For example, EpsA -1 with
        ' CFG.EpsA 0 becomes 1e-14.
        If SLV.EpsA <= 0 Then SLV.EpsA = 0.00000000000001
        If SLV.EpsR <= 0 Then SLV.EpsR = 0.0001

        BDTsave = CType(CloneObj(BDT), TypeBDT)

        SaveDebug("Solve3")
        Solve2 = Solve3(Frm, MaxCalcTime)
        If Solve2 <> 0 Then
            BDT = CType(CloneObj(BDTsave), TypeBDT)
        Else
            PropErr()
            nAbsErr = AbsErrors()
            If Not TSK.DLLMode AndAlso Not G_NoSaving Then
                AppendToFile(RF.Res, "", " " & Msg(1038, -1), "")
                AppendToFile(RF.Res, " " & Msg(1126, -1), " " & Msg(1127, -1), " " & Msg(1128, -1), " " & Msg(19, -1), "")
            End If
        End If
    End Function

    '=====================================================================
    Public Function Solve3(Frm As Form, MaxCalcTime As Integer) As Integer
        ' The return code names the step that stopped the run: 333 for preparation, Prepare2 or
        ' BilEqp; 334 Elim; 335 Reconc; 336 Coapt; 337 Adjoin; 338 RHS; 339 the time limit. The
        ' code drops to 0 only after a full pass. The local Err shadows the Err object.
        Dim DQD As Integer
        Dim IterMess As String
        Dim Err As Integer, QuitMode As Integer
        '-------------------------------------------------------------------------------
        Solve3 = 333
        Err = Prepare()  '1.krok !!!!!!!
        If Err <> 0 Then Exit Function

        '2.krok
        DifferentToExcel(0)
        Solve3 = 338
        Err = RHS()
        DifferentToExcel(7)

        ' The result file is started and the warning file removed before the RHS result is
        ' checked, so this also happens when RHS failed.
        If Not TSK.DLLMode AndAlso Not G_NoSaving Then
            SaveResStart(RF.Res)
            KillFile(RF.Wrn)
        End If

        If Err <> 0 Then Exit Function

        QuitMode = 0
        DQD = 0
        SLV.QMIN = 0
        SLV.IT = 0
        SLV.PrevIT = 0
        SLV.IterLimit = GetIterLimit(0)
        SLV.TimeLimit = MaxCalcTime
        SLV.SQPRuns = 0

        SLV.TooMuchIter = False

        ' Each pass resets the per-iteration counters, advances IT, and empties C.MolV and ELM
        ' before building again.
        Do
            SLV.nSP = 0
            SLV.nNOV = 0

            SLV.IT = SLV.IT + 1
            ReDim BDT.C.MolV(0, 0)      'vyprazdni pomocny vektor slozek -> velky setup
            ELM.n = 0

            IterMess = GetIterMessage()

            If Not TSK.DLLMode Then
                MessBar(Frm, "", 6)
            Else
                ' In DLL mode without a form the message step is skipped. For a form whose name
                ' starts with frmWiQ, compared without case, the message is published through
                ' G_IterMess and pending events are processed.
                If Frm Is Nothing Then GoTo QQQ

                If UCase(Frm.Name) Like UCase("frmWiQ*") Then
                    Call CursorWait2Current()
                    G_IterMess = IterMess
                    APP_DoEvents()  '1.1.23
                End If
            End If

QQQ:        '3.krok + 4.krok
            Solve3 = 333
            Err = Prepare2()
            DifferentToExcel(1)
            If Err <> 0 Then Exit Do

            Err = BilEqp()
            If Err <> 0 Then Exit Do
            DifferentToExcel(2)

            '5.krok
            Solve3 = 334
            Err = Elim()
            If Err <> 0 Then Exit Do
            DifferentToExcel(3)

            '6.krok
            Solve3 = 335
            Err = Reconc(QuitMode)
            If Err <> 0 Then Exit Do
            DifferentToExcel(4)

            '7.krok
            Solve3 = 336
            Err = Coapt()
            If Err <> 0 Then Exit Do
            DifferentToExcel(5)

            '8.krok
            Solve3 = 337
            Err = Adjoin()
            If Err <> 0 Then Exit Do
            DifferentToExcel(6)
            '9.krok
            Solve3 = 338
            Err = RHS()
            If Err <> 0 Then Exit Do
            DifferentToExcel(7)

            '20.4.21
            Solve3 = 0

            ' PrevIT receives the iteration at which the last SQP run began, or 0 if none has
            ' begun.
            SLV.PrevIT = DQD

            SLV.TaskSolved = IsModelSolved(SLV.QEB, SLV.QXB * 1, SLV.QXB * 1)
            SLV.TooMuchIter = TooMuchIter(QuitMode, SLV.TaskSolved)

            ' Without SQP the loop stops on a solved task or too many iterations. With SQP each
            ' such event starts a further run, with QuitMode 1 for one pass and the limit extended
            ' from the current IT. For example, with SQP=2 the third event raises SQPRuns to 3 and
            ' ends the loop.
            If SLV.SQPD = 0 Then
                If SLV.TooMuchIter Then Exit Do
                If SLV.TaskSolved Then Exit Do
            Else
                'mam joe SQP
                If QuitMode = 0 Then
                    If SLV.TaskSolved Or SLV.TooMuchIter Then
                        SLV.SQPRuns = SLV.SQPRuns + 1
                        If SLV.SQPRuns > SLV.SQP Then Exit Do

                        QuitMode = 1
                        DQD = SLV.IT
                        SLV.IterLimit = SLV.IT + GetIterLimit(0)
                    End If
                ElseIf QuitMode = 1 Then
                    QuitMode = 0
                End If
            End If

            ' The limit is in seconds from Dtm.BegTime, which Solve sets, and 0 disables it. Only
            ' a strictly greater elapsed time ends the run with 339.
            If SLV.TimeLimit > 0 Then
                Dim difTime As Integer = DateDiff(DateInterval.Second, Dtm.BegTime, Now)
                If difTime > SLV.TimeLimit Then
                    Solve3 = 339
                    Exit Do
                End If
            End If
        Loop
    End Function

    ''' <summary>
    ''' For example, IT 3 with IterLimit 50 gives the message text followed by "3/50", and " (SQP
    ''' 1)" is added once SQP runs have started.
    ''' </summary>
    Public Function GetIterMessage() As String
        GetIterMessage = Msg(1248, -1) & " " & SLV.IT & "/" & SLV.IterLimit
        If SLV.SQPRuns > 0 Then GetIterMessage = GetIterMessage & " (SQP " & SLV.SQPRuns & ")"
    End Function

    Public Function GetSimMessage() As String
        Dim ss As String
        GetSimMessage = Msg(2249, -1) & " #" & G_SimNum.ToString & ": "
        ' Str puts a leading space before non-negative numbers and Trim removes it, giving text
        ' such as "2/10...".
        ss = Trim(Str(G_CurSimStep)) & "/" & Trim(Str(G_SimSteps)) & "..."
        GetSimMessage = GetSimMessage & Msg(2250, -1) & " " & ss
    End Function

    '=====================================================================
    Public Sub EqSingle(JustRHS As Boolean, Optional ByRef iEQ As Integer = 0)
        '-------------------------------------------------------------------------------
        'slozeni jedne bilancni rovnice (pro vsechny slozky) pro slouceny uzel a jeho vstupni series
        '-------------------------------------------------------------------------------
        Dim n As Integer, jj As Integer, jk As Integer, Si As Integer
        ' Builds one equation per node with BaN=1 and a non-energy stream: GC is the signed sum of
        ' OutV over the node's non-energy input-list streams. For example, entries +1 with OutV 10
        ' and -2 with OutV 4 give GC = 10-4 = 6.
        Dim val As Double, Concluded As Boolean
        Dim Inz As Integer, J As Integer, iHeat As Integer
        '-------------------------------------------------------------------------------
        Inz = 0
        For n = 1 To BDT.Node.n
            If BDT.Node.BaN(n) = 1 Then
                J = FirstNonEnStrm(n, 0)
                If J > 0 Then
                    Concluded = IsHeatNode(n, iHeat)

                    Inz = Inz + 1
                    ' Inz starts at 0, so these equations take rows 1 upward whatever SLV.iEQ held
                    ' on entry.
                    SLV.GC(Inz) = 0
                    For jk = 1 To BDT.Node.nInS(n)
                        Si = Sign(BDT.Node.InS(n, jk))
                        jj = Abs(BDT.Node.InS(n, jk))
                        If BDT.EnS(jj) = 0 Then
                            val = Si * BDT.Strm.OutV(jj)

                            SLV.GC(Inz) = SLV.GC(Inz) + val     'hodnota prava strana rovnice

                            If Not JustRHS Then DerivS_M(jj, Si, 1, Inz, True)
                        End If
                    Next jk

                    If JustRHS Then
                        SLV.QEQ = GetQEQ(Inz)
                    End If
                End If
            End If
        Next n

        ' The build pass stores the count in SLV.iEQ and the RHS pass only in the ByRef counter;
        ' in both cases the count is SLV.NNBil, not Inz.
        If Not JustRHS Then
            SLV.iEQ = SLV.NNBil
        Else
            iEQ = SLV.NNBil
        End If
    End Sub

    Public Sub EqMulti(JustRHS As Boolean, CreatePointers As Boolean, ByRef Dependencies As Boolean, Optional ByRef iEQ As Integer = 0)
        '-------------------------------------------------------------------------------
        'Slozeni mnoha bilancnich rovnic pro vicesloz. roztok (pokud vubec) pro vyparu i slouceny uzel
        'pokud jde o vicesloz. proud pred existujici jednosloz. uzlem, pak "iEQ" jednoslozk. uzlu zustava
        'nezmenene (i je musi pak slozit v rovnici "EqSingle")
        '-------------------------------------------------------------------------------
        Dim n As Integer
        ' Dispatches each balanced node: InS(n,0)=2 goes to EqMultiS, nodes that IsReacNode2
        ' rejects go to EqMultiR, and the rest go to EqMultiIR. In RHS mode SLV.iEQ is set from
        ' the caller's counter for the builders, then the counter receives the final count and
        ' SLV.iEQ is restored, on error as well.
        Dim ieq1 As Integer
        Dim ReacPos As Integer

        On Error GoTo ERR_

        ieq1 = SLV.iEQ

        If Not JustRHS Then
            Dependencies = False

        Else
            SLV.iEQ = iEQ

        End If
        '------------------------------------------------------------------------------- 
        For n = 1 To BDT.Node.n
            If BDT.Node.BaN(n) = 1 And FirstNonEnStrm(n, 0) > 0 Then

                If BDT.Node.InS(n, 0) = 2 Then
                    '-------------------------------------------------------------------------------
                    EqMultiS(n, JustRHS, CreatePointers)

                ElseIf Not IsReacNode2(n, ReacPos) Then

                    EqMultiR(n, JustRHS, CreatePointers, Dependencies)
                Else
                    EqMultiIR(n, JustRHS, CreatePointers, Dependencies)
                End If
            End If
        Next n

        If JustRHS Then
            iEQ = SLV.iEQ
            SLV.iEQ = ieq1
        End If

        Exit Sub
ERR_:
        If JustRHS Then
            iEQ = SLV.iEQ
            SLV.iEQ = ieq1
        End If
        Err.Raise(Err.Number, Err.Source, Err.Description)
    End Sub

    Public Sub EqMultiS(NodePos As Integer, JustRHS As Boolean, CreatePointers As Boolean)
        '-------------------------------------------------------------------------------
        'slozeni mnoha bilancnich rovnic pro vicesloz. roztok (pokud vubec) pro vyparu i slouceny uzel
        'pokud jde o vicesloz. proud pred existujici jednosloz. uzlem, pak "iEQ" jednoslozk. uzlu zustava
        'nezmenene (i je musi pak slozit v rovnici "EqSingle")
        '-------------------------------------------------------------------------------
        Dim ieq0 As Integer, ieq1 As Integer, J As Integer

        If BDT.Node.InS(NodePos, 0) <> 2 Then Exit Sub

        '-------------------------------------------------------------------------------
        ieq0 = 0
        ' One equation is built per collected entry, and each entry is read back as a stream index
        ' for MS.
        Dim sTestEmptyLines(0) As String
        For J = 1 To BDT.Node.nInS(NodePos)
            ieq1 = Abs(BDT.Node.InS(NodePos, J))
            If BDT.EnS(ieq1) = 0 Then
                EnhanceList(sTestEmptyLines, BDT.MS(ieq1).ToString)
            End If
        Next J
        ieq0 = UBound(sTestEmptyLines) + 1

        For ieq1 = 1 To ieq0
            SLV.iEQ = SLV.iEQ + 1
            SLV.GC(SLV.iEQ) = 0
            For J = 1 To BDT.Node.nInS(NodePos)
                Dim Si As Integer = Sign(BDT.Node.InS(NodePos, J))
                Dim [iS] As Integer = Abs(BDT.Node.InS(NodePos, J))
                Dim iSm As Integer = CInt(Val(sTestEmptyLines(ieq1 - 1)))
                ' Each equation sums the signed OutV of every input-list stream whose MS value
                ' matches that of the entry's stream, and adds derivatives for it in build mode.
                If BDT.MS([iS]) = BDT.MS(iSm) Then
                    Dim dVal As Double = Si * BDT.Strm.OutV([iS])
                    SLV.GC(SLV.iEQ) = SLV.GC(SLV.iEQ) + dVal    'hodnota prava strana rovnice
                    If Not JustRHS Then DerivS_M([iS], Si, 1, SLV.iEQ, CreatePointers)
                End If
            Next J

            If JustRHS Then SLV.QEQ = GetQEQ(SLV.iEQ)
        Next ieq1
        '-------------------------------------------------------------------------------
    End Sub

    ''' <summary>
    ''' Builds one equation per component with nonzero concentration at the node. The equation is
    ''' the signed sum of OutV times the concentration at the stream's MS. For example, +1 with OutV
    ''' 10 and concentration 0.2, and -1 with OutV 5 and concentration 0.4, give 2-2 = 0.
    ''' </summary>
    Public Sub EqMultiR(NodePos As Integer, JustRHS As Boolean, CreatePointers As Boolean, ByRef Dependencies As Boolean)
        '-------------------------------------------------------------------------------
        'slozeni mnoha bilancnich rovnic pro vicesloz. roztok (pokud vubec) pro vyparu i slouceny uzel
        'pokud jde o vicesloz. proud pred existujici jednosloz. uzlem, pak "iEQ" jednoslozk. uzlu zustava
        'nezmenene (i je musi pak slozit v rovnici "EqSingle")
        '-------------------------------------------------------------------------------
        Dim ApplyReac As Boolean = True
        Dim Reaction As Boolean, ReacPos As Integer, J As Integer, i As Integer, ir As Integer
        Dim ConcSave(-1, -1) As Double
        Dim ConcNonZero As Boolean, iInS As Integer, bDissolved As Boolean
        '-------------------------------------------------------------------------------
        'pokud je v C pred dissolve nejaka nevhodna nula, tak ta dissolve nemusi projit
        'pokud tam je nejaka jinde , tak je i pro takovou nulu vhodne najit rozpoustedla atd.
        'proto si poprve C pro dissolve schovam, pak rovnice spoctu zbytecne pouzivajici zdroj rozpustedel
        'vliv na C provedu pouze pro prvni nalezenou slozku
        CopyMatr(BDT.C.OutV, ConcSave)
        Try
            '-------------------------------------------------------------------------------
            Reaction = False : If BDT.Reac.n > 0 Then Reaction = IsReacNode(NodePos, ReacPos)
            ' The loop runs only at reaction nodes. It stops at the first stream not dissolved and
            ' puts the saved concentrations back at once.
            For J = 1 To BDT.Node.nInS(NodePos)
                If Not Reaction Then Exit For
                'mam na vstupu nejaky reaktor -> musim vypocist v nem slozeni na baz. komponenty (1 je dost)
                'vyskakuju, kdyz reaktor existuje a plati: pro prvni alespon 1 zus. proud je "puvod rozpustedel" <> true
                'jinymi slovy, pro prvni alespon 1 zus. proud je dissolved = false (ktere zde je mozno mit teprv po nekolika iteracich)
                'az bude dissolved = true, tak vypocita ten reaktor i svoje slozeni
                iInS = Abs(BDT.Node.InS(NodePos, J))
                DissolveMixtureC(iInS, False, bDissolved)
                If Not bDissolved Then CopyMatr(ConcSave, BDT.C.OutV) : Exit For
            Next J

            For i = 1 To BDT.C.n
                ConcNonZero = IsNonZeroConc(NodePos, i)
                If ConcNonZero Then
                    SLV.iEQ = SLV.iEQ + 1
                    CheckSLV()
                    SLV.GC(SLV.iEQ) = 0

                    For J = 1 To BDT.Node.nInS(NodePos)
                        Dim Si As Integer = Sign(BDT.Node.InS(NodePos, J))
                        Dim [iS] As Integer = Abs(BDT.Node.InS(NodePos, J))
                        If BDT.EnS([iS]) = 0 Then
                            Dim val As Double = Si * BDT.Strm.OutV([iS])
                            Dim ConcMultiplier As Double = BDT.C.OutV(BDT.MS([iS]), i)
                            Dim valC As Double = val * ConcMultiplier

                            SLV.GC(SLV.iEQ) += valC

                            If Not JustRHS Then
                                DerivN_M(Si, [iS], ConcMultiplier, CreatePointers)
                                DerivN_C([iS], val, i, 1, CreatePointers)
                                ' A stream whose MS points elsewhere marks a dependency, which
                                ' makes BilEqp rebuild the multi-component equations without
                                ' creating pointers.
                                If BDT.MS([iS]) <> [iS] Then Dependencies = True
                            End If
                        End If
                    Next J
                End If

                ' ApplyReac is never changed, so this block runs for every component. Each
                ' reaction term RExt*coefficient with nonzero stoichiometry is subtracted from GC
                ' of the current equation.
                If ConcNonZero Or ApplyReac Then
                    If Reaction Then
                        '25.1.2019
                        For ir = 1 To BDT.RNode.NR(ReacPos)
                            Dim K As Integer = BDT.RNode.Reac(ReacPos, ir)
                            If BDT.Reac.SC(K, i) <> 0 Then
                                Dim value As Double = SLV.RExt(ReacPos, ir) * GetRCoef(K, i, False)
                                SLV.GC(SLV.iEQ) -= value

                                If Not JustRHS Then
                                    DerivR_RE(ReacPos, i, ir, CreatePointers)
                                End If
                            End If
                        Next ir
                    End If

                    If JustRHS Then SLV.QEQ = GetQEQ(SLV.iEQ)
                End If
            Next i
            '-------------------------------------------------------------------------------
        Catch ex As Exception
            ' Errors are signalled by a beep and passed on to the caller. The concentrations are
            ' still restored in Finally.
            ErrBeep()
            Throw
        Finally
            ' Restoring the saved matrix here keeps changes made by DissolveMixtureC from
            ' outlasting this call, whether it ends normally or by an exception.
            CopyMatr(ConcSave, BDT.C.OutV)
        End Try
    End Sub
End Module
End Namespace
