' Assembles the solver's equation system by writing residuals into SLV.GC and, unless JustRHS is
' set, Jacobian entries through the Deriv* routines. The equation families are element balances at
' a node, concentration normalization per stream, heat exchanger energy, heated node energy
' (stream terms plus reaction or firing heat), pipe hydraulics, and user defined expressions.
' SLV.iEQ is the shared equation counter, and each equation advances it by one. In RHS-only mode,
' EqNorm, EqHE, EqHN, EqHyS and EqUDE start numbering from the ByRef iEQ argument, return the end
' of their block in iEQ and restore SLV.iEQ; in full mode they leave it advanced for the next
' family. EqUDE first appends virtual UDEs through CreateVirtUDE, CreateVirtUDE2 and
' CreateVirtElemUDE, evaluates them, then trims the UDE arrays back before returning.
Imports System.Math

Namespace Torlafen.Net
Partial Module M62_Solver

    ''' <summary>
    ''' Adds one equation per element (1..ELM.n) at the node; its residual is the signed sum of the
    ''' element flows of the node's streams with EnS = 0, and other streams add neither residual nor
    ''' derivatives. Dependencies is only ever set to True here, never reset, so the caller decides
    ''' its starting value.
    ''' </summary>
    Sub EqMultiIR(NodePos As Integer, JustRHS As Boolean, CreatePointers As Boolean, ByRef Dependencies As Boolean)
        'equations for MultiIRs attached to a node
        Dim i As Integer 'ELM tag 1...NEL
        Dim j_C As Integer 'Conc tag 1...NC
        Dim i_S As Integer 'position in the list of node streams
        Dim j_S As Integer 'stream tag 1...NS
        Dim Flw As Double 'volume flow [m3/h]
        Dim Sig As Integer
        Dim dConc As Double
        Dim ElemComposExists As Boolean
        Dim ElemAux As Integer
        Dim LocDep As Long
        ' ConcVect starts empty but is indexed 1..BDT.C.n after GetEFlowStream, so that call has
        ' to supply it with at least that many entries.
        Dim ConcVect(-1) As Double
        Dim NEL As Integer
        ' ELM is read right after this call, so it must be ready before the element loop starts.
        Call ProvideELM(NEL)
        For i = 1 To ELM.n
            ELM.ID(i) = ELM.ID(i)
            SLV.iEQ = SLV.iEQ + 1
            ' The residual of each element equation starts at zero and accumulates the signed
            ' flows of all qualifying node streams.
            SLV.GC(SLV.iEQ) = 0
            LocDep = SLV.KGX + SLV.KGY
            For i_S = 1 To BDT.Node.nInS(NodePos)
                ' The sign of the InS entry gives the stream direction and its magnitude gives the
                ' stream tag: an entry of -5 means stream 5 with Sig = -1.
                Sig = Sign(BDT.Node.InS(NodePos, i_S))
                j_S = Abs(BDT.Node.InS(NodePos, i_S))
                BDT.Strm.ID(j_S) = BDT.Strm.ID(j_S)
                If BDT.EnS(j_S) = 0 Then
                    Flw = Sig * GetEFlowStream(j_S, i, False, ConcVect)
                    SLV.GC(SLV.iEQ) += Flw
                    If Not JustRHS Then
                        Call DerivIR_M(Sig, j_S, i, Flw, CreatePointers)
                        ElemComposExists = False
                        For j_C = 1 To BDT.C.n
                            BDT.C.ID(j_C) = BDT.C.ID(j_C)
                            dConc = ConcVect(j_C)
                            ' Every component gets a concentration derivative, even when its dConc
                            ' is zero.
                            Call DerivIR_C(Sig, j_S, i, j_C, CreatePointers, dConc)
                            ElemAux = ELM.Aux(j_C, i)
                            ' The extra derivative through DerivIR_V is added only for components
                            ' with a positive ELM.Aux entry for this element and a nonzero dConc.
                            If ElemAux > 0 Then
                                If IsNonZero(dConc) Then
                                    ElemComposExists = True
                                    Call DerivIR_V(Sig, j_S, i, j_C, dConc, CreatePointers)
                                End If
                            End If
                        Next j_C
                        ' A stream whose MS entry points to another stream marks the system as
                        ' having dependencies.
                        If BDT.MS(j_S) <> j_S Then
                            Dependencies = True
                        End If
                    End If
                End If
            Next i_S
            ' In RHS-only mode each element equation stores its GetQEQ value in SLV.Qeq.
            If JustRHS Then
                SLV.Qeq = GetQEQ(SLV.iEQ)
            End If
        Next i
    End Sub
    ''' <summary>
    ''' Adds one equation per stream with non-fixed concentrations, requiring the stream's
    ''' concentrations to sum to one: GC starts at -1 and adds each C.OutV, so 0.2 + 0.3 + 0.5 gives
    ''' a residual of 0. Setting SLV.BezNorm = 1 skips the whole family before any equation is
    ''' numbered.
    ''' </summary>
    Sub EqNorm(JustRHS As Boolean, Optional ByRef iEQ As Integer = Nothing)
        'equations for normalization of concentrations
        Dim iEQteC As Integer 'tag of the equation - tepelne bilance
        Dim i_S As Integer 'stream tag 1...NS
        Dim j_C As Integer  'conc tag tj.1...NC
        Dim LocDep As Integer

        ' The current counter is saved so RHS-only mode can put it back at the end; full mode
        ' leaves SLV.iEQ advanced past these equations.
        iEQteC = SLV.iEQ
        If JustRHS Then SLV.iEQ = iEQ
        With BDT
            For i_S = 1 To .Strm.n
                If SLV.BezNorm = 1 Then Exit For
                If IsNonFixedConc(i_S) Then
                    SLV.iEQ = SLV.iEQ + 1
                    ' CheckSLV runs after the counter is advanced and before GC is written at the
                    ' new index.
                    CheckSLV()
                    SLV.GC(SLV.iEQ) = -1
                    LocDep = SLV.KGX + SLV.KGY
                    For j_C = 1 To .C.n
                        SLV.GC(SLV.iEQ) = SLV.GC(SLV.iEQ) + .C.OutV(i_S, j_C)
                        If Not JustRHS Then
                            ' Each concentration gets its derivative in the same pass that adds it
                            ' to the residual.
                            Call DerivNorm_C(i_S, j_C)
                        End If
                    Next j_C
                    If JustRHS Then
                        SLV.Qeq = GetQEQ(SLV.iEQ)
                    Else
                        If LocDep = SLV.KGX + SLV.KGY Then
                        End If
                    End If
                End If
            Next i_S
        End With
        If JustRHS Then
            iEQ = SLV.iEQ
            SLV.iEQ = iEQteC
        End If
    End Sub
    ''' <summary>
    ''' Adds one energy equation per heat exchanger with Exch.BAL = 1, and only when SLV.BilTep = 1.
    ''' The residual is the heating side term from GetRhsHS plus the cooling side term from
    ''' GetRhsCS.
    ''' </summary>
    Sub EqHE(JustRHS As Boolean, Optional ByRef iEQ As Integer = Nothing)
        'equations for energy of process heat exchangers
        Dim iEQ_HE As Integer 'tag of the equation - tepelne bilance
        Dim iHE As Integer 'tag of he heat exchanger 1...NEXCH 
        Dim j_C As Integer 'tag of the conditions 1...NC for NQF formulation
        Dim GlobHS As Double 'global part of the energy equation - heating
        Dim GlobCS As Double 'global part of the energy equation - cooling
        Dim CError As Boolean
        Dim dHS As Double
        Dim dCS As Double

        iEQ_HE = SLV.iEQ
        If JustRHS Then SLV.iEQ = iEQ
        With BDT
            For iHE = 1 To .Exch.n
                If SLV.BilTep <> 1 Then Exit For 'bez teplot
                If .Exch.BAL(iHE) = 1 Then
                    If Not JustRHS Then CE.NodeID = .Exch.ID(iHE)
                    SLV.iEQ += 1
                    ' If either RHS call sets CError, GC is left untouched and the derivatives are
                    ' skipped; the cooling side is evaluated only when the heating side did not
                    ' set it.
                    GlobHS = GetRhsHS(iHE, 1, dHS, CError)
                    If Not CError Then
                        GlobCS = GetRhsCS(iHE, 1, dCS, CError)
                        If Not CError Then SLV.GC(SLV.iEQ) = GlobHS + GlobCS
                    End If

                    ' The derivative order is flows, inlet and outlet temperatures, pressures and
                    ' X values of both sides, then concentrations; none of them are taken once
                    ' either RHS call reported CError.
                    If Not JustRHS And Not CError Then
                        Call DerivCS_M(iHE, dCS, CError)
                        Call DerivHS_M(iHE, dHS, CError)
                        Call DerivCS_T1(iHE, GlobCS, CError)
                        Call DerivCS_T2(iHE, GlobCS, CError)
                        Call DerivHS_T1(iHE, GlobHS, CError)
                        Call DerivHS_T2(iHE, GlobHS, CError)
                        Call DerivCS_P1(iHE, GlobCS, CError)
                        Call DerivCS_P2(iHE, GlobCS, CError)
                        Call DerivHS_P1(iHE, GlobHS, CError)
                        Call DerivHS_P2(iHE, GlobHS, CError)
                        Call DerivCS_X1(iHE, GlobCS, CError)
                        Call DerivCS_X2(iHE, GlobCS, CError)
                        Call DerivHS_X1(iHE, GlobHS, CError)
                        Call DerivHS_X2(iHE, GlobHS, CError)
                        For j_C = 1 To .C.n 'deriv wrt concentrations
                            ' Concentration derivatives are skipped when component balances are
                            ' off or only one component exists.
                            If SLV.BilSlo = 0 Or .C.n = 1 Then Exit For 'components not balanced
                            Call DerivCS_C(iHE, j_C, GlobCS, False)
                            Call DerivHS_C(iHE, j_C, GlobHS, False)
                        Next j_C
                    Else
                        ' Reached in RHS-only mode and also when CError was set.
                        SLV.Qeq = GetQEQ(SLV.iEQ)
                    End If
                End If
            Next iHE
        End With
        If JustRHS Then
            iEQ = SLV.iEQ
            SLV.iEQ = iEQ_HE
        End If
    End Sub
    ''' <summary>
    ''' Adds one energy equation per heated node with BaN = 1, and only when SLV.BilTep = 1. EqHNS
    ''' writes the stream heat terms into the fresh GC entry, then EqHNR or EqHNIR adds the
    ''' generated heat at the node.
    ''' </summary>
    Sub EqHN(JustRHS As Boolean, CreatePointers As Boolean, Optional ByRef iEQ As Integer = Nothing)
        'equations for energy balance of heated nodes
        Dim iEQteH As Integer 'tag of the equation - tepelne bilance
        Dim iHN As Integer 'tag of the heated node 1...NHN 
        Dim HeatOut As Double
        Dim GlobIn As Double
        Dim GlobOut As Double
        Dim ReacNodePos As Integer

        iEQteH = SLV.iEQ
        If JustRHS Then SLV.iEQ = iEQ
        With BDT
            For iHN = 1 To .HNode.n
                If SLV.BilTep <> 1 Then Exit For 'bez teplot
                If .Node.BaN(.HNode.Node(iHN)) = 1 Then
                    If Not JustRHS Then CE.NodeID = .Node.ID(.HNode.Node(iHN))
                    SLV.iEQ = SLV.iEQ + 1
                    ' CheckSLV is called before the new GC entry is cleared, so the write lands
                    ' inside the checked range.
                    Call CheckSLV() 'check boundaries of GC
                    SLV.GC(SLV.iEQ) = 0

                    Call EqHNS(iHN, JustRHS) 'EQ for input streams
                    HeatOut = 0
                    ' GlobIn holds the stream part of the residual, and GlobOut is then taken as
                    ' the difference the reaction or firing routine added on top.
                    GlobIn = SLV.GC(SLV.iEQ)

                    GlobOut = 0 'EQ for reactions at node - envelope
                    ' Nodes that IsReacNode2 does not report use the reaction heat path; EqHNR
                    ' checks IsReacNode again on its own and returns without adding anything if
                    ' there is no reaction.
                    If Not IsReacNode2(BDT.HNode.Node(iHN), ReacNodePos) Then
                        Call EqHNR(iHN, JustRHS, CreatePointers)
                    Else
                        Call EqHNIR(iHN, ReacNodePos, JustRHS, CreatePointers)
                    End If
                    GlobOut = SLV.GC(SLV.iEQ) - GlobIn

                    If JustRHS Then
                        SLV.Qeq = GetQEQ(SLV.iEQ)
                    End If
                End If
            Next iHN
        End With
        If JustRHS Then
            iEQ = SLV.iEQ
            SLV.iEQ = iEQteH
        End If
    End Sub
    ''' <summary>
    ''' Adds the heat carried by each stream of the heated node to the current equation, signed by
    ''' the stream's direction, and in full mode adds the derivatives for that stream.
    ''' </summary>
    Sub EqHNS(HNodePos As Integer, JustRHS As Boolean)
        'creating the equations for energy of the heated nodes - streams
        Dim HN_ID As String = BDT.Node.ID(BDT.HNode.Node(HNodePos))
        Dim HeatOut As Double = 0
        Dim RelHeatOut As Double = 0
        Dim NodeHasReac As Boolean
        Dim ReacNodePos As Integer = Nothing
        Dim NodeHasReac2 As Boolean
        Dim i_S As Integer 'node tag
        Dim ConcID As String 'component ID
        Dim Sig As Integer 'sign
        Dim j_S As Integer 'stream tag 1...Nin for the given node
        Dim j_C As Integer 'conc tag 1...NC@S
        Dim HeatOutS As Double
        Dim H As Double
        Dim KE As Double
        Dim CError As Boolean
        Dim InputConcBas As Integer

        NodeHasReac = IsReacNode(BDT.HNode.Node(HNodePos), ReacNodePos)
        ' ReacNodePos is reset to 0 before IsReacNode2, so the value passed in is not the one
        ' IsReacNode left.
        ReacNodePos = 0
        NodeHasReac2 = IsReacNode2(BDT.HNode.Node(HNodePos), ReacNodePos)

        For i_S = 1 To BDT.Node.nInS(BDT.HNode.Node(HNodePos))
            Sig = Sign(BDT.Node.InS(BDT.HNode.Node(HNodePos), i_S))
            j_S = Abs(BDT.Node.InS(BDT.HNode.Node(HNodePos), i_S))
            CE.StrmID = BDT.Strm.ID(j_S)
            InputConcBas = BDT.ConcBas(BDT.MS(j_S))
            BDT.ConcBas(BDT.MS(j_S)) = BDT.BalBas
            'calculate total heat
            HeatOutS = GetRhsHN(HNodePos, j_S, i_S, 1, H, KE, CError)
            HeatOut = Sig * HeatOutS
            SLV.GC(SLV.iEQ) += HeatOut

            If Not JustRHS Then
                If Not CError Then
                    ' The flow derivative is taken for every stream whose heat came back without
                    ' CError, including streams with EnS other than 0.
                    Call DerivHNS_M(HNodePos, i_S, H, KE, CError)
                    ' T, P, X and concentration derivatives are taken only for streams with EnS =
                    ' 0; the flow derivative covers every stream whose heat came without error.
                    If BDT.EnS(j_S) = 0 Then
                        Call DerivHNS_T(HNodePos, i_S, H, KE, CError)
                        Call DerivHNS_P(HNodePos, i_S, H, KE, CError)
                        Call DerivHNS_X(HNodePos, i_S, H, KE, CError)
                        For j_C = 1 To BDT.C.n
                            ConcID = BDT.C.ID(j_C)
                            If SLV.BilSlo = 0 Or BDT.C.n = 1 Then Exit For 'components not balanced
                            ' Concentration derivatives are added only for components with a
                            ' nonzero concentration at the node.
                            If IsNonZeroConc(BDT.HNode.Node(HNodePos), j_C) Then
                                Call DerivHNS_C(HNodePos, i_S, j_C, HeatOut, False)
                            End If
                        Next j_C
                    End If
                End If
            End If
            BDT.ConcBas(BDT.MS(j_S)) = InputConcBas
        Next i_S
    End Sub
    ''' <summary>
    ''' Adds the heat of the node's reactions, each reaction's extent SLV.RExt times its heat qR. It
    ''' exits early when component balances are off, no reactions exist, or the node is not a
    ''' reaction node.
    ''' </summary>
    Sub EqHNR(HNodePos As Integer, JustRHS As Boolean, CreatePointers As Boolean)
        'equations for heated nodes - reactions at node
        Dim HN_ID As String = BDT.Node.ID(BDT.HNode.Node(HNodePos))
        Dim CError As Boolean
        Dim ReacPos As Integer
        Dim i_R As Integer
        Dim qR As Double 'heat generated by reaction i
        Dim HeatGen As Double
        Dim StartTime As Date

        If SLV.BilSlo = 0 Then Exit Sub
        If BDT.Reac.n = 0 Then Exit Sub 'no reactions defined
        If Not IsReacNode(BDT.HNode.Node(HNodePos), ReacPos) Then Exit Sub 'no reaction at node
        StartTime = Now
        With BDT.RNode
            For i_R = 1 To .NR(ReacPos)
                ' Only reaction entries with a positive index contribute.
                If .Reac(ReacPos, i_R) > 0 Then 'nenuloval reakcia
                    qR = GetRHeat(ReacPos, i_R, CError)
                    qR = qR / 1
                    HeatGen = SLV.RExt(ReacPos, i_R) * qR 'heat generate in node
                    SLV.GC(SLV.iEQ) += HeatGen
                    If Not JustRHS Then
                        If Not CError Then
                            ' The derivative of RExt*qR with respect to the extent is qR: an
                            ' extent of 2 and a heat of 3 add 6 to GC and 3 to the Jacobian at the
                            ' IRPOS entry of that reaction.
                            Call DerivVar(ValTP.n, qR, SLV.IRPOS(ReacPos, i_R))
                        End If
                    End If
                End If
            Next i_R
        End With
        If Not JustRHS Then
            ' Elapsed time is recorded only in full mode.
            Call SaveElapsedTime($"EqHNR Node {HN_ID}", StartTime)
        End If
    End Sub
    ''' <summary>
    ''' Adds firing heat at a heated node: for each stream with EnS = 0, when the reaction node's
    ''' ReH flag is 1, every component with nonzero concentration adds Flw*Concen*HeatGen. For
    ''' example, a flow of 10 with concentrations 0.2 and 0.1 and heats 50 and 30 adds 100 + 30 =
    ''' 130, and HeatGen0 ends at 13, the heat per unit flow used for the flow derivative.
    ''' </summary>
    Sub EqHNIR(HNodePos As Integer, RNodePos2 As Integer, JustRHS As Boolean, CreatePointers As Boolean)
        'equations for heated nodes - energy firing at node
        Dim HN_ID As String = BDT.Node.ID(BDT.HNode.Node(HNodePos))
        Dim CError As Boolean
        Dim ConcID As String
        Dim qR As Double 'heat generated by reaction i
        Dim HeatGen As Double
        Dim Flw As Double
        Dim HeatGen0 As Double
        Dim Concen As Double
        Dim i_S As Integer
        Dim j_C As Integer
        Dim CompErr As Boolean
        Dim Sig As Integer
        Dim j_S As Integer
        Dim StartTime As Date

        If SLV.BilSlo = 0 Then Exit Sub
        ' A zero reaction node position means there is no firing data for this node, so nothing is
        ' added.
        If RNodePos2 = 0 Then Exit Sub
        StartTime = Now
        With BDT.HNode
            For i_S = 1 To BDT.Node.nInS(.Node(HNodePos))
                Sig = Sign(BDT.Node.InS(.Node(HNodePos), i_S))
                j_S = Abs(BDT.Node.InS(.Node(HNodePos), i_S))
                CE.StrmID = BDT.Strm.ID(j_S)
                HeatGen0 = 0
                With BDT.RNode
                    If .ReH(RNodePos2) = 1 And BDT.EnS(j_S) = 0 Then
                        ' Flw already carries the stream's sign, so outgoing and incoming streams
                        ' enter the residual with opposite signs.
                        Flw = Sig * GetStrmFlow(j_S, False)
                        CompErr = False
                        For j_C = 1 To BDT.C.n
                            ConcID = BDT.C.ID(j_C)
                            ' Concentrations are read from the stream's master stream.
                            Concen = BDT.C.OutV(BDT.MS(j_S), j_C)
                            If IsNonZero(Concen) Then
                                ' Components with a CHL entry get their FHeat overwritten before
                                ' GetFHeat, and GetFHeat is told so through its last argument.
                                If BDT.C.CHL(j_C) <> "" Then
                                    BDT.C.FHeat(j_C) = 8.0E+29
                                End If
                                HeatGen = GetFHeat(j_S, j_C, CError, BDT.C.CHL(j_C) <> "")
                                HeatGen = HeatGen / 1
                                qR = Flw * Concen * HeatGen 'heat generate in node
                                SLV.GC(SLV.iEQ) += qR
                                HeatGen0 += Concen * HeatGen
                                If CError Then CompErr = True
                                If Not JustRHS Then
                                    If Not CError Then
                                        Call DerivHNIR_C(HNodePos, i_S, j_C, 1, 1, HeatGen, False)
                                        Call DerivHNIR_V(HNodePos, i_S, j_C, HeatGen, Concen)
                                    End If
                                End If
                            End If
                        Next j_C
                        If Not JustRHS Then
                            ' A single component heat with an error is enough to drop the flow
                            ' derivative for the whole stream.
                            If Not CompErr Then
                                Call DerivHNIR_M(HNodePos, i_S, 1, HeatGen0)
                            End If
                        End If
                    End If
                End With
            Next i_S
        End With
        If Not JustRHS Then
            Call SaveElapsedTime($"EqHNIR Node {HN_ID}", StartTime)
        End If
    End Sub
    ''' <summary>
    ''' Adds one hydraulic equation per stream with HyS = 1 and PRPipe = 0, and only when
    ''' SLV.HydrVyp = 1. The residual is (p1 - p2 - pipe drop + pump head) * SLV.QNH: node pressures
    ''' of 5 and 3, a drop of 1.5 and a head of 0.5 give dp = 1.0 before scaling.
    ''' </summary>
    Sub EqHyS(JustRHS As Boolean, Optional ByRef iEQ As Integer = Nothing)
        'equation for pipe - flow
        Dim iEQ_HE As Integer 'tag of the equation - tepelne bilance
        Dim [iS] As Integer 'stream tag 1...NS
        Dim CError As Boolean
        Dim p1 As Double
        Dim p2 As Double
        Dim dp As Double
        Dim dpP As Double
        Dim dpF As Double

        iEQ_HE = SLV.iEQ
        If JustRHS Then SLV.iEQ = iEQ
        With BDT
            For [iS] = 1 To .Strm.n
                If SLV.HydrVyp <> 1 Then Exit For 'bez hydrauliky
                If .HyS([iS]) = 1 And .PRPipe([iS]) = 0 Then
                    ' A stream missing either end node jumps past the counter increment, so no
                    ' equation number is used for it.
                    If .SN1([iS]) = 0 Or .SN2([iS]) = 0 Then GoTo NxtStrm 'stream is not related to nodes
                    SLV.iEQ = SLV.iEQ + 1

                    ' Each end node's pressure is read through the node's index into the pressure
                    ' variables.
                    p1 = .P.OutV(.Node.Pres(.SN1([iS])))
                    p2 = .P.OutV(.Node.Pres(.SN2([iS])))
                    dpF = GetPipeDrop([iS], 0, 0, CError)
                    dpP = GetPumpHead([iS])
                    dp = p1 - p2 - dpF + dpP
                    ' The residual is scaled by SLV.QNH, while the derivative routines receive the
                    ' unscaled dp.
                    SLV.GC(SLV.iEQ) = dp * SLV.QNH

                    If Not JustRHS Then
                        Call DerivHyS_M([iS], dp, CError)
                        Call DerivHyS_T1([iS], dp, CError)
                        Call DerivHyS_T2([iS], dp, CError)
                        Call DerivHyS_P1([iS], dp, CError)
                        Call DerivHyS_P2([iS], dp, CError)
                        Call DerivHyS_Eps([iS], dp, CError)
                    Else
                        SLV.Qeq = GetQEQ(SLV.iEQ)
                    End If
                End If
NxtStrm:
            Next [iS]
        End With
        If JustRHS Then
            iEQ = SLV.iEQ
            SLV.iEQ = iEQ_HE
        End If
    End Sub
    ''' <summary>
    ''' Builds one equation per UDE whose Used flag is 1, including virtual UDEs appended for this
    ''' call. When SLV.UzivVyp is False, numbering starts after the user UDEs, so only the virtual
    ''' ones become equations.
    ''' </summary>
    Sub EqUDE(JustRHS As Boolean, Optional ByRef iEQ As Integer = Nothing)
        'equations for User Defined Expressions
        Dim iEQ2 As Integer 'actual equation tag
        Dim Ude_ID As Integer 'equation tag 1...NUude 
        Dim x_S As Integer
        Dim x_C As Integer
        Dim x_P As Integer
        Dim x_T As Integer
        Dim x_X As Integer
        Dim x_E As Integer
        Dim KGPos As Integer 'position in KG
        Dim dVar As Double
        Dim CError As Boolean
        Dim uboUDE As Integer 'original UboundUDE.Body
        Dim iUDE0 As Integer 'first UDE to be processed
        Dim k As Integer

        On Error GoTo Chyba
        iEQ2 = SLV.iEQ
        If JustRHS Then SLV.iEQ = iEQ
        If SLV.UzivVyp = False Then
            iUDE0 = BDT.UDE.n + 1
        Else
            iUDE0 = 1
        End If
        ' The UDE arrays are sized for the user UDEs plus one virtual entry per virtual A and two
        ' per virtual X, since each X description can hold two expressions.
        Call RedimPresUDE(BDT.UDE.n + BDT.nViA + 2 * BDT.nViX)
        Call CreateVirtUDE() 'create virtual UDE
        Call CreateVirtUDE2() 'create virtual UDE2
        ' uboUDE marks the size before CreateVirtElemUDE, and the arrays are cut back to it at the
        ' end, so the element UDEs live only for this call.
        uboUDE = UBound(BDT.UDE.Body)
        ' CreateVirtElemUDE raises nViA for each UDE it adds; restoring the saved count keeps the
        ' V derivative loop to A.n plus the count from before that call.
        k = BDT.nViA
        Call CreateVirtElemUDE()
        BDT.nViA = k
        For Ude_ID = iUDE0 To UBound(BDT.UDE.Body)
            If BDT.UDE.Used(Ude_ID) = 1 Then
                If Not JustRHS Then
                    CE.NodeID = BDT.UDE.ID(Ude_ID)
                    CE.Quantity = "UDE"
                    CE.Temp = 8.0E+29
                    CE.Pres = 8.0E+29
                End If
                SLV.iEQ += 1
                dVar = GetRhsUDE(Ude_ID, CError)
                ' When the UDEs outnumber the planned equations, NEQ is raised and GC, GL, GCres
                ' and jPY grow to match.
                If SLV.iEQ > SLV.NEQ Then
                    SLV.NEQ = SLV.iEQ
                    ReDim Preserve SLV.GC(SLV.NEQ)
                    ReDim Preserve SLV.GL(SLV.NEQ)
                    ReDim Preserve SLV.GCres(SLV.NEQ)
                    ReDim Preserve SLV.jPY(SLV.NEQ)
                End If
                SLV.GC(SLV.iEQ) = dVar
                ' Derivatives are taken for every stream flow, concentrations if balanced and more
                ' than one, temperatures, pressures, X values including virtual ones, Eps values
                ' and A values including virtual ones.
                If Not JustRHS And Not CError Then
                    KGPos = SLV.KGX + SLV.KGY
                    With BDT
                        For x_S = 1 To .Strm.n
                            Call DerivUDE_M(Ude_ID, x_S, dVar, CError)

                            For x_C = 1 To .C.n
                                If SLV.BilSlo = 0 Or .C.n = 1 Then Exit For 'components not balanced
                                Call DerivUDE_C(Ude_ID, x_S, x_C, dVar, CError)
                            Next x_C
                        Next x_S
                        For x_T = 1 To .T.n
                            Call DerivUDE_T(Ude_ID, x_T, dVar, CError)
                        Next x_T
                        For x_P = 1 To .P.n
                            Call DerivUDE_P(Ude_ID, x_P, dVar, CError)
                        Next x_P
                        For x_X = 1 To .X.n + BDT.nViX
                            Call DerivUDE_X(Ude_ID, x_X, dVar, CError)
                        Next x_X
                        For x_E = 1 To .Eps.n
                            Call DerivUDE_Eps(Ude_ID, x_E, dVar, CError)
                        Next x_E
                        For x_E = 1 To .A.n + BDT.nViA
                            Call DerivUDE_V(Ude_ID, x_E, dVar, CError)
                        Next x_E
                    End With
                Else
                    SLV.Qeq = GetQEQ(SLV.iEQ)
                End If
            End If
        Next Ude_ID
        If JustRHS Then
            iEQ = SLV.iEQ
            SLV.iEQ = iEQ2
        End If
' Both normal completion and any runtime error reach this label, so the UDE arrays are trimmed
' back in either case.
Chyba:
        If uboUDE < UBound(BDT.UDE.Body) Then 'reduce UDE????
            Call RedimPresUDE(uboUDE)
        End If
        ' Only a nonzero error number triggers the beep.
        If Err.Number Then
            Call ErrBeep()
        End If
    End Sub
    ''' <summary>
    ''' Appends virtual UDEs after the user UDEs: one per virtual A, built as a flow or a
    ''' concentration expression depending on what AnalVirtAux finds, then up to two per virtual X,
    ''' taken from the X description.
    ''' </summary>
    Sub CreateVirtUDE()
        'creating aditional UDE for physical parameters
        Dim Pos As Integer
        Dim PosEnd As Integer
        Dim NewUDEpos As Integer 'position in UDE
        Dim k As Integer 'UDE Flag - set if use is for UDE
        Dim i_S As Integer 'stream tag
        Dim ConcTP As Integer 'conc tag
        Dim Virtual As String = "" 'virtualny UDE
        Dim UdeID As String 'UDE identifier
        Dim CError As Boolean
        Dim VirtConcPos As Integer 'conc pos for virtual UDE
        Dim Delka As Integer 'number of empty virtual UDE parts
        Dim WetNode As Integer
        Dim nHelp As Integer
        Dim Exprs() As String

        If BDT.nViA = 0 AndAlso BDT.nViX = 0 Then Exit Sub
        NewUDEpos = BDT.UDE.n
        Pos = BDT.A.n + 1
        PosEnd = BDT.A.n + BDT.nViA
        Try
            For Pos = Pos To PosEnd
                ConcTP = 0
                Call AnalVirtAux(BDT.A.ID(Pos), i_S, ConcTP) 'analyse of the wet line Pos
                ' Used = 1 makes EqUDE turn the entry into an equation; entries given 2 are stored
                ' but skipped there.
                k = 1 'default
                ' The flow expression gets 2 when the stream is neither heated, required for heat
                ' nor used by a UDE, or when its type is ValTP.f.
                If ConcTP = 0 Then 'flow for the flowrate
                    Virtual = GetVirtFlowUDE(Pos, i_S, CError)
                    If Not IsStrmN(i_S) Then 'stream is not heated not heated - can be physical or content
                        If Not IsStrmHE(i_S) Then 'stream is not required heat
                            If Not IsStrmUDE(i_S) Then k = 2
                        End If
                    End If
                    If BDT.Strm.Tp(i_S) = ValTP.f Then k = 2
                Else   'flow for conc
                    Virtual = GetVirtConcUDE(Pos, i_S, ConcTP, VirtConcPos, CError)
                    ' The concentration expression gets 2 when that concentration on the master
                    ' stream has type ValTP.f.
                    If BDT.C.Tp(BDT.MS(i_S), ConcTP) = ValTP.f Then k = 2
                End If
                NewUDEpos = NewUDEpos + 1
                ' Trim drops the leading space Str puts before positive numbers, so position 12
                ' gives "UDE<12>".
                UdeID = "UDE<" & Trim(Str(NewUDEpos)) & ">"
                BDT.UDE.ID(NewUDEpos) = UdeID
                BDT.UDE.Desc(NewUDEpos) = "virtual"
                BDT.UDE.Body(NewUDEpos) = Virtual
                BDT.UDE.Used(NewUDEpos) = k
            Next Pos 'vyraz
            Delka = 0
            k = 1
            Pos = BDT.X.n + 1
            PosEnd = BDT.X.n + BDT.nViX
            For Pos = Pos To PosEnd
                Call AnalVirtWetn(BDT.X.ID(Pos), WetNode)
                ReDim Exprs(2)
                ' The description holds up to two expressions separated by "&"; Exprs(0) is not
                ' used.
                Call LineSplitting(BDT.X.Desc(Pos), "&", Exprs(1), Exprs(2))
                nHelp = 1
                Do
                    If Not String.IsNullOrEmpty(Exprs(nHelp)) Then
                        NewUDEpos = NewUDEpos + 1
                        BDT.UDE.ID(NewUDEpos) = "UDE<" & NewUDEpos & ">"
                        BDT.UDE.Desc(NewUDEpos) = "virtual"
                        BDT.UDE.Body(NewUDEpos) = Exprs(nHelp)
                        BDT.UDE.Used(NewUDEpos) = k
                    Else
                        ' Delka counts empty expression slots so the arrays can be shrunk by that
                        ' many entries afterwards.
                        Delka += 1
                    End If
                    nHelp += 1
                Loop While nHelp <= 2
            Next Pos
            ' With nViX = 3 and one description lacking its second expression, Delka is 1 and the
            ' arrays shrink to UDE.n + nViA + 5.
            If Delka > 0 Then Call RedimPresUDE(BDT.UDE.n + BDT.nViA + 2 * BDT.nViX - Delka)
        Catch ex As Exception
            ' Any exception ends the loops with a beep; entries written before it stay in place.
            Call ErrBeep()
        End Try
    End Sub
    ''' <summary>
    ''' For each concentration with non-fixed elements, adds a virtual UDE summing the element
    ''' positions "[V&lt;a&gt;]+[V&lt;b&gt;]" minus 100 times the share not fixed by ElemPos.
    ''' </summary>
    Sub CreateVirtElemUDE()

        Dim AuxPos As Integer() = {}
        Dim ElemPos As Integer() = {}
        Dim EcPos As Integer() = {}
        Dim KompCelk As Double() = {}
        Dim k As Integer
        Dim i As Integer
        Dim iELM As Integer
        Dim ElemFind As Boolean

        ' Every element UDE added here gets Used = 1, so EqUDE evaluates it.
        k = 1
        For i = 1 To BDT.C.n
            BDT.C.ID(i) = BDT.C.ID(i)
            ElemFind = IsNonFixedElem(i, iELM, AuxPos, ElemPos, EcPos)
            If ElemFind Then
                Dim Help As String = ""
                Dim SumFix As Double = 1
                ' KompCelk starts as a copy of the component's element fractions from ELM.Frac.
                ReDim KompCelk(ELM.n)
                Dim EP As String
                For j As Integer = 1 To ELM.n
                    KompCelk(j) = ELM.Frac(i, j)
                Next j
                ' IsNonFixedElem returns iELM entries in AuxPos, which become "[V<n>]" terms, and
                ' in ElemPos, which pick the fractions to zero.
                For j As Integer = 0 To iELM - 1
                    Dim jELM As Integer = AuxPos(j)
                    EP = Trim(Str(jELM))
                    Help = Help & "+[V<" & EP & ">]"
                    Dim m As Integer = ElemPos(j)
                    ' Elements tied to a component through ElemPos are zeroed, so only the
                    ' remaining fractions are subtracted from 1.
                    If m > 0 Then KompCelk(m) = 0
                Next j
                ' If GetVectSum returns 0.7 for the remaining fractions, SumFix is 0.3 and the
                ' constant becomes "30", giving a body such as "[V<4>]+[V<7>]-30".
                If iELM > 0 Then SumFix -= GetVectSum(1, KompCelk, 0)
                EP = Trim(Str(SumFix * 100))
                If Help <> "" Then
                    Help = Help & "-" & EP
                    ' Mid drops the leading "+" added before the first term.
                    Help = Mid(Help, 2)
                    BDT.nViA = BDT.nViA + 1
                    ' The new UDE goes one past the current upper bound of Body, and the arrays
                    ' are grown first if ID is too short to hold it.
                    Dim KorUDE As Integer = UBound(BDT.UDE.Body) + 1
                    If KorUDE > UBound(BDT.UDE.ID) Then
                        Call RedimPresUDE(KorUDE)
                    End If
                    BDT.UDE.ID(KorUDE) = "UDE<" & KorUDE & ">"
                    BDT.UDE.Desc(KorUDE) = "virtual"
                    BDT.UDE.Body(KorUDE) = Help
                    BDT.UDE.Used(KorUDE) = k
                End If
            End If
        Next i
    End Sub

End Module
End Namespace
