' Prepares and runs one balance calculation, and builds the solver's variable and equation layout.
' RunBase backs up the live balance BDT, resets the history and analysis copies, and checks that
' the result file and an end time exist. It then preprocesses, adds streams, converts to basic SI
' units and calls Solve. On failure it restores the backup. On success it keeps snapshots in
' BDT_Anal and BDT_Solv, saves results, converts units back and restores the preprocessed values.
' Prepare fills SLV with the numbering of measured (X) and unmeasured (Y) quantities, the total
' equation count NEQ and the squared-error vector s.
Namespace Torlafen.Net
Partial Module M62_Solver
    ''' <summary>
    ''' Returns the value of Result. It stays 0 on the branches that jump to KonecPrace before
    ''' Solve, is -1 when no end time is set, and otherwise is the code from Solve. On all of these
    ''' failure branches BDT is still restored from the backup.
    ''' </summary>
    Public Function RunBase(ByVal OpenStock As Integer, Optional ByRef vntTagNm() As String = Nothing, Optional ByRef vntMUnit() As String = Nothing,
       Optional ByRef vntMVal() As String = Nothing, Optional ByVal MaxCalcTime As Integer = 0) As Integer
        Dim Result As Integer
        Dim ResFileName As String = "", ErrMsg As String = ""
        ' BdtBckp is the single restore point. It is used by the failure path, by the Catch block
        ' and, on success, by RestoreValues, RemoveOpeningStocks and RestorePreprocVals.
        Dim BdtBckp As TypeBDT : BdtBckp = New TypeBDT
        ' CisSeq records the stage reached, so the Catch block can log where an exception
        ' occurred.
        Dim CisSeq As String = ""
        Try
            ErrMsg = "Interrupted due to error !"
            ' The fixed English text is replaced by the message-table text only outside DLL mode.
            If TSK.DLLMode = False Then ErrMsg = Msg(1163, -1)
            CisSeq = "1"
            ' backup (potrebuje, aby existovaly toky prepoctene na SI)
            vntTagNm = Nothing : vntMUnit = Nothing
            ' The clone must come before unit factors, preprocessing and stream addition, because
            ' each of these changes BDT.
            BdtBckp = CloneObj(BDT)
            BDT_Hist = CloneObj(BDT_Init)
            BDT_Anal = CloneObj(BDT_Init)
            ' Start and finish begin equal; Finish is set again at KonecPrace, so their difference
            ' covers the whole run.
            DtmMC.start = Now : DtmMC.Finish = DtmMC.start
            DtmMC.BegTime = Now : DtmMC.EndTime = DtmMC.BegTime
            CursorWait2Current() : BDT.Solved = False : BDT.BasicSI = False
            BDTc = CloneObj(BDTc_Init)
            ClearOutputArrays() : CloseStraps() : CisSeq = "2"
            ResFileName = WRK.Path & WRK.JustName & WRK.Ext
            If FilePresent(ResFileName) = False Then : GoTo KonecPrace
            End If
            ' Priprav povodni SI system (potrebuje, aby existovaly toky prepoctene na SI)
            Call BasicUnitFactors(BDT.U.Flow, BDT.U.Conc, BDT.U.Temp, BDT.U.Pres, BDT.U.Wetn,
                BDT.U.Heat, BDT.U.Leng, BDT.U.Dens, BDT.U.Visc, BDT.U.Volu, BDT.U.Spen)
            ' Branches are tested in order: an existing BalTime2 or no stock streams needs
            ' nothing, automatic mode supplies its own time, and otherwise an end time must
            ' already be set.
            If BDT.BalTime2 <> "" Or BDT.nStS = 0 Then
            ElseIf TSK.AutoMode = True And TSK.AutoTime2 <> "" Then
                BDT.BalTime2 = TSK.AutoTime2
            ElseIf IsEndTimeSet(BDT.BalTime2) = False Then
                ' Without an end time the run stops here; KonecPrace restores the balance and
                ' the function returns a non-zero code.
                Result = -1 : GoTo KonecPrace
            End If
            CisSeq = "3"
            ' Monte Carlo handling receives the untouched backup, not the live BDT.
            Call ApplyMonteCarlo(BdtBckp)
            If G_MonteCarlo = True Then
            End If
            Call SaveDebug("RunPreproces-start")
            If RunPreprocess() = False Then : GoTo KonecPrace
            End If
            Call SaveDebug("RunPreproces-end")
            'Aktualizuj zavierkove koncentrace
            Call SaveDebug("StreamsAdded-start")
            ' StockFact must be computed before StreamsAdded. Afterwards the mass and heat unit
            ' factors are scaled by it; for example, a factor of 2 turns uFactMF 1 into 2.
            BDT.StockFact = GetStockFact(BDT.BalTime1)
            If StreamsAdded(OpenStock, vntTagNm, vntMUnit, vntMVal) = False Then : GoTo KonecPrace
            End If
            Call SaveDebug("StreamsAdded-end")
            uFactMF = uFactMF * BDT.StockFact
            uFactHF = uFactHF * BDT.StockFact
            CisSeq = "4"
            ' BasicSI becomes True only after this conversion succeeds, so later code can tell
            ' whether BDT is in basic SI units.
            If UnitsBDT(True, True) = False Then
                Call AppendToFile(RF.LOG, "UnitsBDT: " & ErrMsg) : GoTo KonecPrace
            End If
            BDT.BasicSI = True
            CisSeq = "5" : Call SaveDebug("Calculations proper")
            Result = Solve(MaxCalcTime)
            If Result <> 0 Then : GoTo KonecPrace
            End If
            BDT.Solved = True
            Call CheckStreamPhase(False, Nothing)
' Reached both by normal flow and by every GoTo; BDT.Solved alone decides between the restore
' branch and the success branch.
KonecPrace:
            CloseStraps() : CursorDefault2Current() : DtmMC.Finish = Now
            RunBase = Result
            If BDT.Solved = False Then
                ' vrat puvodni bilanci
                CisSeq = "6" : ClearOutputArrays() : BDT = CloneObj(BdtBckp)
                BDT_Solv = CloneObj(BDT_Init)
                BDT_Hist = CloneObj(BDT_Init)
                ' A positive code writes its DLL description and then ErrMsg; a negative code such
                ' as -1 writes only ErrMsg.
                If Result > 0 Then : Call AppendToFile(RF.LOG, ErrDescDLL(Result))
                End If
                If Result <> 0 Then : Call AppendToFile(RF.LOG, ErrMsg)
                End If
            Else
                ' musi bezet pro soubory s virtualnimi
                CisSeq = "7" : BDT_Anal = CloneObj(BDT)
                SwapVirtValues()
                ' BDT_Solv holds the solved balance only while material streams, exchangers and
                ' exported concentrations are computed, and is then reset to the initial copy.
                CisSeq = "7.1" : BDT_Solv = CloneObj(BDT)
                CalcMaterStreams(RHC) : CalcExchangers()
                TakeConcForExport(0, BDTc)
                BDT_Solv = CloneObj(BDT_Init)
                ' When virtual wetness entries exist, the wetness, node and exchanger arrays are
                ' cut back to their real sizes. nViX is zeroed so this runs only once.
                If BDT.nViX > 0 Then
                    Call RedimPresWetness(BDT.X.n) : BDT.nViX = 0
                    RedimPreserveInt3(BDT.HNode.Func, BDT.HNode.n, BDT.Strm.n, 3)
                    RedimPreserveInt3(BDT.HNode.Func, BDT.HNode.n, BDT.Strm.n, 4)
                    RedimPreserveInt2(BDT.Exch.HI, BDT.Exch.n, 3) : RedimPreserveInt2(BDT.Exch.HO, BDT.Exch.n, 3)
                    RedimPreserveInt2(BDT.Exch.CI, BDT.Exch.n, 3) : RedimPreserveInt2(BDT.Exch.CO, BDT.Exch.n, 3)
                    RedimPreserveInt2(BDT.Exch.HI, BDT.Exch.n, 4) : RedimPreserveInt2(BDT.Exch.HO, BDT.Exch.n, 4)
                    RedimPreserveInt2(BDT.Exch.CI, BDT.Exch.n, 4) : RedimPreserveInt2(BDT.Exch.CO, BDT.Exch.n, 4)
                End If
                If ParAC.Ac = "GEE" AndAlso GetMinQ() <= 1 AndAlso TSK.AutoMode = True Then
                    SaveRes(RF.Res)
                End If
                ' And binds tighter than OrElse, so this branch runs whenever G_NoSaving is False,
                ' and also when neither DLL nor automatic mode is active.
                If TSK.DLLMode = False And TSK.AutoMode = False OrElse G_NoSaving = False Then
                    ' When the import form is current, progress is shown through G_Text and its
                    ' test control instead of the message bar, and G_Text is put back afterwards.
                    If IsNothing(G_CurForm) = False AndAlso G_CurForm.Name = "frmImp2" Then
                        Dim SvTxt As String = G_Text
                        G_Text = Msg(1933, -1)
                        frmImp2.test.Variable = " " & IO.Path.GetFileName(RF.Res)
                        CisSeq = "7.2" : Call SaveRes(RF.Res)
                        G_Text = Msg(1909, -1)
                        frmImp2.test.Variable = " ..."
                        G_Text = SvTxt
                    Else
                        Call MessBar(G_CurForm, Msg(1933, -1) & " " & IO.Path.GetFileName(RF.Res), 4)
                        Call SaveRes(RF.Res)
                        Call MessBar(G_CurForm, Msg(1909, -1), 4)
                    End If
                    CisSeq = "-> IsTaskTemplate"
                    If IsTaskTemplate() = False Then : Call ErrBeep()
                    End If
                    Call MessBar(G_CurForm, "", 4)
                Else : If G_MonteCarlo = True Then
                        Dim MCFile As String = ReplaceCode(RF.Res, ".RES", "@MC_L.RES") : Call KillFile(MCFile)
                    ElseIf BDT.A.n > 0 Then
                        CisSeq = "-> RunRunPostprocess" : Call MessBar(G_CurForm, Msg(2107, -1), 4)
                        If RunPostprocess() = False Then : Call ErrBeep()
                    End If
                    End If
                End If
                ' The conversion back from SI clears BasicSI only if it succeeds; otherwise it
                ' just beeps.
                If UnitsBDT(False, False) = True Then BDT.BasicSI = False Else : Call ErrBeep()
                ' This snapshot, in user units, is taken before RestoreValues overwrites BDT, and
                ' is then used by RestorePreprocVals.
                BDT_Solv = CloneObj(BDT)
                CisSeq = "-> RestoreValues" : Call MessBar(G_CurForm, Msg(2357, -1), 4) : Call RestoreValues(BdtBckp, True)
                CisSeq = "-> RestorePreprocVals" : Call RestorePreprocVals(BDT_Solv)
                CisSeq = "-> RemoveOpeningStocks"
                If BDT.nStS > 0 Then : Call RemoveOpeningStocks(BdtBckp)
                End If
                ' Virtual auxiliaries added by Prepare are trimmed away, and nViA is zeroed.
                If BDT.nViA > 0 Then
                    Call RedimPresAux(BDT.A.n)
                    BDT.nViA = 0
                End If
                Call RedimPresUDE(BDT.UDE.n)
                ' History is updated only outside Monte Carlo runs.
                If G_MonteCarlo = False Then : BDT_Hist = CloneObj(BDT)
                End If
                Call MessBar(G_CurForm, "", 4)
                ' Drawing, browsing and history or target saving happen only in interactive mode.
                If TSK.DLLMode = False AndAlso TSK.AutoMode = False Then
                    CisSeq = "-> DrawSchema"
                    If G_VariMode = False Then : Call DrawSchema(False)
                    End If
                    CisSeq = "-> BrowseText" : Call BrowseText(RF.Res)
                    Call MessBar(G_CurForm, Msg(1933, -1) & " " & GetHistoryName(), 4)
                    If G_MonteCarlo = False Then
                        If HasHist2Data() = True Then : CisSeq = "-> ResultsToHistory" : Call ResultsToHistory(frmGUI)
                        End If
                        CisSeq = "-> SaveToTarget"
                        If BDT.Vari.TempID = 0 Then : Call SaveToTarget(frmGUI)
                        Else
                        End If
                    End If
                    Call MessBar(G_CurForm, "", 4)
                End If
                ' Preprocessed values are restored once more, this time from the pre-run backup,
                ' after the interactive steps.
                Call RestorePreprocVals(BdtBckp)
                If G_MonteCarlo = True Then
                End If
            End If
            CloseFCH()
        Catch ex As Exception
            ' The log line joins the stage, the general message and the exception text in quotes.
            Dim vMsg As String = "RunBase " & CisSeq & ": " & ErrMsg & " """ & ex.Message & """"
            AppendToFile(RF.LOG, vMsg)
            ' Same state reset as the failure path, returning -1.
            BDT = CloneObj(BdtBckp) : BDT_Solv = CloneObj(BDT_Init) : BDT_Hist = CloneObj(BDT_Init)
            CloseStraps() : CursorDefault2Current() : RunBase = -1
        End Try
' RunBase is assigned at KonecPrace or in the Catch block.
Konec:  Return RunBase
    End Function
    ' Priprava pro vypocet - nastaveni hranicnich podminek pro vypocet
    Public Function Prepare() As Integer
        ' Any runtime error calls QuitProcess and returns the negated error number; success
        ' returns 0.
        On Error GoTo ErrorHandler
        Dim ErrNum As Integer, Node As Integer, Stream As Integer, RNodePos As Integer
        Dim C As Integer, NC As Integer, NX As Integer, NY As Integer, NR As Integer, ReacNode As Boolean
        Dim Reac As Integer, StpN As String
        Dim i As Integer
        Dim T1 As Date = Now() : InitSolverVariables()
        Call IncidStreams()
        ' Counts are reset because the numbering below accumulates from zero.
        SLV.NX = 0 : SLV.NY = 0 : SLV.QX = 0 : SLV.QY = 0
        ' With a single component, each stream is mapped to itself in MS.
        If BDT.C.n = 1 Then
            With BDT : For C = 1 To .Strm.n : .MS(C) = C : Next : End With
        End If
        ' Exit Function leaves the Integer result at 0.
        If PrepareOutV() = False Then : Exit Function
        End If
        ' Musi byt provedeno PRED vytvoreni virtualnich auxiliary
        For Node = 1 To BDT.Node.n : BDT.Node.InS(Node, 0) = 0 : Next : Call CreateVirtAuxs() ' Vytvoreni virtualnich auxiliary
        Call CreateVirtWetns()
        ' iHmot stays 0 for streams that are neither M nor n type.
        NX = 0 : NY = 0 : ReDim SLV.iHmot(BDT.Strm.n)
        ' Per-component indexes are sized by component count only when component balancing is on.
        If SLV.BilSlo = 1 Then : ReDim SLV.iKonc(BDT.Strm.n, BDT.C.n)
        Else : ReDim SLV.iKonc(BDT.Strm.n, 1)
        End If
        For Stream = 1 To BDT.Strm.n
            StpN = Left(BDT.Strm.Tp(Stream), 1)
            ' A measured stream with zero error or zero value becomes f. An n stream with zero
            ' value also becomes f, with its values zeroed. A z stream always becomes f.
            If StpN = ValTP.M Then
                If IsEQZero(BDT.Strm.MErr(Stream)) Or IsEQZero(BDT.Strm.InV(Stream)) Then
                    BDT.Strm.Tp(Stream) = ValTP.f
                End If
            ElseIf StpN = ValTP.n Then
                If IsEQZero(BDT.Strm.InV(Stream)) Then
                    BDT.Strm.Tp(Stream) = ValTP.f
                    BDT.Strm.InV(Stream) = 0 : BDT.Strm.OutV(Stream) = 0   ' Zabrani prekroceni presnosti pri vypoctu
                End If
            End If
            If StpN = ValTP.z Then
                BDT.Strm.Tp(Stream) = ValTP.f
                BDT.Strm.InV(Stream) = 0 : BDT.Strm.OutV(Stream) = 0   ' Zabrani prekroceni presnosti pri vypoctu
            End If
            ' The type is re-read after reclassification. M and n use separate counters, so types
            ' M, n, M give iHmot 1, 1, 2.
            StpN = Left(BDT.Strm.Tp(Stream), 1)
            If StpN = ValTP.M Then : NX = NX + 1 : SLV.iHmot(Stream) = NX
            ElseIf StpN = ValTP.n Then : NY = NY + 1 : SLV.iHmot(Stream) = NY
            End If
            ' Component indexes continue the same X and Y counters right after their stream's own
            ' index.
            If SLV.BilSlo = 1 Then
                If AreCompsBalanced(Stream) = True Then
                    For C = 1 To BDT.C.n
                        StpN = Left(BDT.C.Tp(Stream, C), 1)
                        If StpN = ValTP.M Then
                            If IsEQZero(BDT.C.MErr(Stream, C)) Or IsEQZero(BDT.C.InV(Stream, C)) Then
                                BDT.C.Tp(Stream, C) = ValTP.f
                            End If
                        End If
                        StpN = Left(BDT.C.Tp(Stream, C), 1)
                        If StpN = ValTP.M Then
                            NX = NX + 1 : SLV.iKonc(Stream, C) = NX
                        ElseIf StpN = ValTP.n Then
                            NY = NY + 1 : SLV.iKonc(Stream, C) = NY
                        End If
                    Next
                End If
            End If
        Next
        SLV.NY = NY : SLV.NX = NX : If SLV.BilSlo = 1 Then : ReDim SLV.RExt(BDT.RNode.n, BDT.Reac.n) : ReDim SLV.IRPOS(BDT.RNode.n, BDT.Reac.n)
        Else : ReDim SLV.RExt(0, 0) : ReDim SLV.IRPOS(0, 0)
        End If
        If SLV.BilSlo = 1 And BDT.Reac.n > 0 Then
            ' Each reaction of each reaction node gets a Y position after all unmeasured flows and
            ' concentrations.
            For Node = 1 To BDT.RNode.n : NR = BDT.RNode.NR(Node)
                For Reac = 1 To NR : NY = NY + 1 : SLV.IRPOS(Node, Reac) = NY : Next
            Next
        End If
        ' PrepareV continues the X and Y numbering for temperatures, pressures, wetness, Eps and
        ' auxiliaries; X and A pass their upper bound.
        SLV.NY = NY : Call PrepareV(BDT.T, SLV.iTep, NX, NY, 0) : Call PrepareV(BDT.P, SLV.iTlak, NX, NY, 0)
        C = UBound(BDT.X.ID) : Call PrepareV(BDT.X, SLV.iVlh, NX, NY, C) : Call PrepareV(BDT.Eps, SLV.iEps, NX, NY, 0)
        C = UBound(BDT.A.ID) : Call PrepareV(BDT.A, SLV.iRuz, NX, NY, C)
        ' Rovnice
        SLV.iEQ = 0
        ' For a single-balance case, there is one equation per balanced node that has a non-energy
        ' stream.
        If SLV.BilSlo = 0 Or BDT.C.n = 1 Or SLV.BezNorm = 1 Then ' pro jednoslozkovy system nebo komponentu
            SLV.NNBil = 0 : ' Pouzit existujici rovnici
            For Node = 1 To BDT.Node.n
                If BDT.Node.BaN(Node) = 1 And FirstNonEnStrm(Node, 0) > 0 Then : SLV.NNBil = SLV.NNBil + 1
                End If
            Next : SLV.iEQ = SLV.NNBil
        End If
        ' With several components, a splitter adds NC equations. A reaction node adds ELM.n
        ' element equations. Any other node adds one equation per component with non-zero
        ' concentration.
        If SLV.BilSlo = 1 And BDT.C.n > 1 Then ' pro vice slozek
            For Node = 1 To BDT.Node.n
                If BDT.Node.BaN(Node) = 1 And FirstNonEnStrm(Node, 0) > 0 Then
                    If IsSplitter(Node, NC) = True Then : BDT.Node.InS(Node, 0) = 2
                    End If
                    If BDT.Node.InS(Node, 0) = 2 Then : SLV.iEQ = SLV.iEQ + NC
                    Else : ReacNode = IsReacNode2(Node, RNodePos)
                        For i = 1 To BDT.C.n
                            ' A reaction node skips the per-component count entirely.
                            If ReacNode = True Then : Exit For
                            End If ' reakcni uzel projit vsechny rovnice
                            If IsNonZeroConc(Node, i) = True Then : SLV.iEQ = SLV.iEQ + 1
                            End If
                        Next
                        If ReacNode = True Then : Call ProvideELM(ErrNum) : SLV.iEQ = SLV.iEQ + ELM.n
                        End If
                    End If
                End If
            Next
            ' Each stream with non-fixed concentration adds a normalisation equation, unless
            ' BezNorm is 1.
            For Stream = 1 To BDT.Strm.n
                If SLV.BezNorm = 1 Then : Exit For
                End If
                If IsNonFixedConc(Stream) = True Then : SLV.iEQ = SLV.iEQ + 1
                End If
            Next
        End If
        If SLV.BilTep = 1 Then : SLV.iEQ = SLV.iEQ + BalancedExchCount() : SLV.iEQ = SLV.iEQ + BalancedHNodeCount()
        End If
        If SLV.HydrVyp = 1 Then : SLV.iEQ = SLV.iEQ + HydraulicStreamsCount2()
        End If
        If SLV.UzivVyp = 1 Then : SLV.iEQ = SLV.iEQ + UsedUDECount()
        End If
        ' Virtual auxiliaries add one equation each; NEQ is the final total, and iEQ is set back
        ' to it at the end.
        BDT.nViA = VirtAuxsCount() : SLV.iEQ = SLV.iEQ + BDT.nViA : SLV.NEQ = SLV.iEQ
        ' Index 0 is unused. Filling order must match the X numbering above: streams with their
        ' components, then T, P, X, Eps and A.
        ReDim SLV.s(SLV.NX) ' tento vektor je potreba i pro normovani najmensich ctvercu
        If SLV.NX > 0 Then
            NX = 1
            For Stream = 1 To BDT.Strm.n
                StpN = Left(BDT.Strm.Tp(Stream), 1)
                ' Each entry is the variance MErr squared; for example, an error of 0.5 gives
                ' 0.25.
                If StpN = ValTP.M Then : SLV.s(NX) = BDT.Strm.MErr(Stream) * BDT.Strm.MErr(Stream) : NX = NX + 1 : End If
                If SLV.BilSlo = 1 Then
                    If AreCompsBalanced(Stream) = True Then
                        For C = 1 To BDT.C.n
                            StpN = Left(BDT.C.Tp(Stream, C), 1)
                            If StpN = ValTP.M Then : SLV.s(NX) = BDT.C.MErr(Stream, C) * BDT.C.MErr(Stream, C) : NX = NX + 1 : End If
                        Next
                    End If
                End If
            Next
            For Node = 1 To BDT.T.n
                StpN = Left(BDT.T.Tp(Node), 1)
                If StpN = ValTP.M Then : SLV.s(NX) = BDT.T.MErr(Node) * BDT.T.MErr(Node) : NX = NX + 1 : End If
            Next
            For Node = 1 To BDT.P.n
                StpN = Left(BDT.P.Tp(Node), 1)
                If StpN = ValTP.M Then : SLV.s(NX) = BDT.P.MErr(Node) * BDT.P.MErr(Node) : NX = NX + 1 : End If
            Next
            For C = 1 To UBound(BDT.X.ID)
                StpN = Left(BDT.X.Tp(C), 1)
                If StpN = ValTP.M Then : SLV.s(NX) = BDT.X.MErr(C) * BDT.X.MErr(C) : NX = NX + 1 : End If
            Next
            For Stream = 1 To BDT.Eps.n
                StpN = Left(BDT.Eps.Tp(Stream), 1)
                If StpN = ValTP.M Then : SLV.s(NX) = BDT.Eps.MErr(Stream) * BDT.Eps.MErr(Stream) : NX = NX + 1 : End If
            Next
            For C = 1 To UBound(BDT.A.ID)
                StpN = Left(BDT.A.Tp(C), 1)
                If StpN = ValTP.M Then : SLV.s(NX) = BDT.A.MErr(C) * BDT.A.MErr(C) : NX = NX + 1 : End If
            Next
        End If
        ' Hydraulic, energy and stock counts are refreshed last, after all reclassification.
        BDT.nHyS = HydraulicStreamsCount() : BDT.Node.nHyN = HydraulicNodesCount()
        BDT.nEnS = EnergyStreamsCount() : BDT.nStS = StockStreamsCount(False) : SLV.iEQ = SLV.NEQ
        Return 0
ErrorHandler: QuitProcess("Prepare") : Return -Err.Number
    End Function
End Module
End Namespace
