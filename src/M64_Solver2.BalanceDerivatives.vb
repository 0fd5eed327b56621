Namespace Torlafen.Net
Partial Module M64_Solver2

    ' Stream kinds as BDT.StS stores them; BDT.nStS = Stream means no stock (material) stream.
    Public Enum VarGRP
        Stream = 0
        Material = 1
    End Enum

    ''' <summary>
    ''' Mass balance entry of one stream flow in equation EqRow: Sig * Mult at the flow column.
    ''' </summary>
    Public Sub DerivS_M(StrmPos As Integer, Sig As Integer, Mult As Double, EqRow As Integer, CreatePointers As Boolean)
        Dim SavedEq As Integer = SLV.iEQ
        ' DerivMass writes into row SLV.iEQ; EqSingle numbers its rows itself.
        SLV.iEQ = EqRow
        DerivMass(Left(BDT.Strm.Tp(StrmPos), 1), Sig * Mult, SLV.iHmot(StrmPos), CreatePointers)
        SLV.iEQ = SavedEq
    End Sub

    ''' <summary>
    ''' Component balance entry of a stream flow: the sign times the concentration of its main
    ''' stream.
    ''' </summary>
    Public Sub DerivN_M(Sig As Integer, StrmPos As Integer, Conc As Double, CreatePointers As Boolean)
        DerivMass(Left(BDT.Strm.Tp(StrmPos), 1), Sig * Conc, SLV.iHmot(StrmPos), CreatePointers)
    End Sub

    ''' <summary>
    ''' Component balance entry of a concentration: the signed flow (Flow) times Mult at the
    ''' concentration column of the stream's main stream.
    ''' </summary>
    Public Sub DerivN_C(StrmPos As Integer, Flow As Double, CompPos As Integer, Mult As Double, CreatePointers As Boolean)
        Dim M As Integer = BDT.MS(StrmPos)
        DerivConc(Left(BDT.C.Tp(M, CompPos), 1), Flow * Mult, SLV.iKonc(M, CompPos), CreatePointers)
    End Sub

    ''' <summary>
    ''' Reaction extent entry: the residual loses RExt times the stoichiometric coefficient, so the
    ''' derivative by the extent is minus that coefficient.
    ''' </summary>
    Public Sub DerivR_RE(ReacPos As Integer, CompPos As Integer, ReacIdx As Integer, CreatePointers As Boolean)
        Dim K As Integer = BDT.RNode.Reac(ReacPos, ReacIdx)
        DerivConc(ValTP.n, -GetRCoef(K, CompPos, False), SLV.IRPOS(ReacPos, ReacIdx), CreatePointers)
    End Sub

    ''' <summary>
    ''' Normalisation equation (sum of concentrations - 1): 1 at each concentration column.
    ''' </summary>
    Public Sub DerivNorm_C(StrmPos As Integer, CompPos As Integer)
        DerivVar(Left(BDT.C.Tp(StrmPos, CompPos), 1), 1.0#, SLV.iKonc(StrmPos, CompPos))
    End Sub

    ''' <summary>
    ''' Element balance entry of a stream flow. Flw is the signed element flow of the stream, which
    ''' is linear in the stream flow.
    ''' </summary>
    Public Sub DerivIR_M(Sig As Integer, StrmPos As Integer, ElemPos As Integer, Flw As Double, CreatePointers As Boolean)
        Dim ConcVect() As Double = Nothing
        If IsFixedVar("S", StrmPos, 0) Then Exit Sub
        Dim F As Double = BDT.Strm.OutV(StrmPos)
        Dim Step1 As Double = GetDerivStep2("S", (F))
        BDT.Strm.OutV(StrmPos) = F + Step1
        Dim FlwB As Double = Sig * GetEFlowStream(StrmPos, ElemPos, False, ConcVect)
        BDT.Strm.OutV(StrmPos) = F
        DerivMass(Left(BDT.Strm.Tp(StrmPos), 1), (FlwB - Flw) / Step1, SLV.iHmot(StrmPos), CreatePointers)
    End Sub

    ''' <summary>
    ''' Element balance entry of a concentration; dConc is the element flow that component CompPos
    ''' brings, which is linear in its concentration.
    ''' </summary>
    Public Sub DerivIR_C(Sig As Integer, StrmPos As Integer, ElemPos As Integer, CompPos As Integer, CreatePointers As Boolean, dConc As Double)
        Dim M As Integer = BDT.MS(StrmPos)
        If IsFixedVar("C", StrmPos, CompPos) Then Exit Sub
        Dim X As Double = BDT.C.OutV(M, CompPos)
        Dim Step1 As Double = GetDerivStep2("C", (X))
        BDT.C.OutV(M, CompPos) = X + Step1
        Dim FlwB As Double = GetEFlowCompound(StrmPos, CompPos, ElemPos, False)
        BDT.C.OutV(M, CompPos) = X
        DerivConc(Left(BDT.C.Tp(M, CompPos), 1), Sig * (FlwB - dConc) / Step1, SLV.iKonc(M, CompPos), CreatePointers)
    End Sub

    ''' <summary>
    ''' Element balance entry of the auxiliary variable that gives the element content of a
    ''' component (ELM.Aux): the element flow dConc is proportional to it.
    ''' </summary>
    Public Sub DerivIR_V(Sig As Integer, StrmPos As Integer, ElemPos As Integer, CompPos As Integer, dConc As Double, CreatePointers As Boolean)
        Dim Aux As Integer = ELM.Aux(CompPos, ElemPos)
        If Aux <= 0 Then Exit Sub
        If IsFixedVar("V", Aux, 0) Then Exit Sub
        Dim A As Double = BDT.A.OutV(Aux)
        If IsEQZero(A) Then Exit Sub
        DerivConc(Left(BDT.A.Tp(Aux), 1), Sig * dConc / A, SLV.iRuz(Aux), CreatePointers)
    End Sub

    ' Signed heat of one stream of a heated node, as EqHNS adds it to the equation.
    Private Function HNSHeat(HNodePos As Integer, IStrmPos As Integer, ByRef CError As Boolean) As Double
        Dim Node As Integer = BDT.HNode.Node(HNodePos)
        Dim IStrm As Integer = Math.Abs(BDT.Node.InS(Node, IStrmPos))
        Dim H As Double, KE As Double
        Return Math.Sign(BDT.Node.InS(Node, IStrmPos)) * GetRhsHN(HNodePos, IStrm, IStrmPos, 1, H, KE, CError)
    End Function

    ' Forward difference of the heated-node stream heat by one value of a BDT array.
    Private Function HNSDeriv(HNodePos As Integer, IStrmPos As Integer, Vals() As Double, Pos As Integer, VarTP As String, ByRef CError As Boolean) As Double
        Dim Base As Double = HNSHeat(HNodePos, IStrmPos, CError)
        If CError Then Return 0
        Dim X As Double = Vals(Pos)
        Dim Step1 As Double = GetDerivStep2(VarTP, (X))
        If VarTP = "X" AndAlso IsGTZero(X + Step1 - 1) Then Step1 = -Step1
        Vals(Pos) = X + Step1
        Dim Pert As Double = HNSHeat(HNodePos, IStrmPos, CError)
        Vals(Pos) = X
        If CError Then Return 0
        Return (Pert - Base) / Step1
    End Function

    ''' <summary>
    ''' Heated-node energy entry of a stream flow. H and KE are the stream's enthalpy and kinetic
    ''' terms from GetRhsHN; the entry is taken by a forward difference, as the kinetic term grows
    ''' with the flow.
    ''' </summary>
    Public Sub DerivHNS_M(HNodePos As Integer, IStrmPos As Integer, H As Double, KE As Double, ByRef CError As Boolean)
        CError = False
        Dim IStrm As Integer = Math.Abs(BDT.Node.InS(BDT.HNode.Node(HNodePos), IStrmPos))
        If IsFixedVar("S", IStrm, 0) Then Exit Sub
        Dim Deriv As Double = HNSDeriv(HNodePos, IStrmPos, BDT.Strm.OutV, IStrm, "S", CError)
        If CError Then Exit Sub
        DerivVar(Left(BDT.Strm.Tp(IStrm), 1), Deriv, SLV.iHmot(IStrm))
    End Sub

    ''' <summary>
    ''' Heated-node energy entry of the stream temperature (HNode.Func column 1).
    ''' </summary>
    Public Sub DerivHNS_T(HNodePos As Integer, IStrmPos As Integer, H As Double, KE As Double, ByRef CError As Boolean)
        CError = False
        Dim Q As Integer = BDT.HNode.Func(HNodePos, IStrmPos, 0)
        If Q < 0 Then If IHF2.Coef(Math.Abs(Q), 1) = 0 Then Exit Sub
        Dim It As Integer = BDT.HNode.Func(HNodePos, IStrmPos, 1)
        If It <= 0 Then Exit Sub
        Dim StrmPhase As String = Left(BDT.T.Tp(It), 1) : If StrmPhase = ValTP.f Then Exit Sub
        Dim Deriv As Double = HNSDeriv(HNodePos, IStrmPos, BDT.T.OutV, It, "T", CError)
        If CError Then Exit Sub
        DerivVar(StrmPhase, Deriv, SLV.iTep(It))
    End Sub

    ''' <summary>
    ''' Heated-node energy entry of the stream pressure (HNode.Func column 2); as for exchangers,
    ''' only model functions whose second coefficient is set depend on it.
    ''' </summary>
    Public Sub DerivHNS_P(HNodePos As Integer, IStrmPos As Integer, H As Double, KE As Double, ByRef CError As Boolean)
        CError = False
        Dim Q As Integer = BDT.HNode.Func(HNodePos, IStrmPos, 0)
        If Q >= 0 Then Exit Sub
        If IsEQZero(IHF2.Coef(Math.Abs(Q), 2)) Then Exit Sub
        Dim Ip As Integer = BDT.HNode.Func(HNodePos, IStrmPos, 2)
        If Ip <= 0 Then Exit Sub
        Dim StrmPhase As String = Left(BDT.P.Tp(Ip), 1) : If StrmPhase = ValTP.f Then Exit Sub
        Dim Deriv As Double = HNSDeriv(HNodePos, IStrmPos, BDT.P.OutV, Ip, "P", CError)
        If CError Then Exit Sub
        DerivVar(StrmPhase, Deriv, SLV.iTlak(Ip))
    End Sub

    ''' <summary>
    ''' Heated-node energy entry of the stream wetness (HNode.Func column 3, column 4 for the
    ''' adiabatic expansion code -3).
    ''' </summary>
    Public Sub DerivHNS_X(HNodePos As Integer, IStrmPos As Integer, H As Double, KE As Double, ByRef CError As Boolean)
        CError = False
        Dim Q As Integer = BDT.HNode.Func(HNodePos, IStrmPos, 0)
        If Q >= 0 Then Exit Sub
        Dim Ix As Integer = BDT.HNode.Func(HNodePos, IStrmPos, 3)
        If Q = -3 Then Ix = BDT.HNode.Func(HNodePos, IStrmPos, 4)
        If Ix <= 0 Then Exit Sub
        If IsFixedVar("X", Ix, 0) Then Exit Sub
        Dim StrmPhase As String = Left(BDT.X.Tp(Ix), 1) : If StrmPhase = ValTP.f Then Exit Sub
        Dim Deriv As Double = HNSDeriv(HNodePos, IStrmPos, BDT.X.OutV, Ix, "X", CError)
        If CError Then Exit Sub
        DerivVar(StrmPhase, Deriv, SLV.iVlh(Ix))
    End Sub

    ''' <summary>
    ''' Heated-node energy entry of a concentration of the stream's main stream. HeatOut is the
    ''' signed stream heat already in the equation.
    ''' </summary>
    Public Sub DerivHNS_C(HNodePos As Integer, IStrmPos As Integer, CompPos As Integer, HeatOut As Double, CError As Boolean)
        CError = False
        Dim IStrm As Integer = Math.Abs(BDT.Node.InS(BDT.HNode.Node(HNodePos), IStrmPos))
        If BDT.EnS(IStrm) = 1 Then Exit Sub
        If IsFixedVar("C", IStrm, CompPos) Then Exit Sub
        Dim M As Integer = BDT.MS(IStrm)
        Dim Konc As Double = BDT.C.OutV(M, CompPos)
        Dim Step1 As Double = GetDerivStep("C", (Konc), 200)
        Dim KoncB As Double = Konc + Step1
        If IsGTZero(KoncB - 1.0#) Then KoncB = Konc - Step1
        If IsEQZero(KoncB - Konc) Then Exit Sub
        BDT.C.OutV(M, CompPos) = KoncB
        Dim HeatB As Double = HNSHeat(HNodePos, IStrmPos, CError)
        BDT.C.OutV(M, CompPos) = Konc
        If CError Then Exit Sub
        DerivVar(Left(BDT.C.Tp(M, CompPos), 1), (HeatB - HeatOut) / (KoncB - Konc), SLV.iKonc(M, CompPos))
    End Sub

    ''' <summary>
    ''' LMTD correction factor of an exchanger with Pass shell passes (ListOfPasses: 0 is plain
    ''' counterflow, N is N shells with 2N tube passes). Temperatures are hot in, hot out, cold in,
    ''' cold out. Where the factor is not defined the log mean stays uncorrected (1).
    ''' </summary>
    Public Function GetEps(THi As Double, THo As Double, TCi As Double, TCo As Double, Pass As Integer) As Double
        If Pass < 1 Then Return 1
        Dim dC As Double = TCo - TCi, dH As Double = THi - THo, dIn As Double = THi - TCi
        If IsEQZero(dC) OrElse IsEQZero(dIn) OrElse IsEQZero(dH) Then Return 1
        Dim R As Double = dH / dC
        Dim P As Double = dC / dIn
        If P <= 0 OrElse P >= 1 OrElse R <= 0 Then Return 1
        ' Effectiveness of one shell from that of the whole train of Pass shells.
        Dim P1 As Double
        If Math.Abs(R - 1) < 0.000001 Then
            P1 = P / (Pass - Pass * P + P)
        Else
            Dim Z As Double = ((1 - P * R) / (1 - P)) ^ (1.0# / Pass)
            P1 = (Z - 1) / (Z - R)
        End If
        Dim F As Double
        Dim S As Double = Math.Sqrt(R * R + 1)
        If Math.Abs(R - 1) < 0.000001 Then
            F = P1 * Math.Sqrt(2) / (1 - P1) / Math.Log((2 - P1 * (2 - Math.Sqrt(2))) / (2 - P1 * (2 + Math.Sqrt(2))))
        Else
            F = S * Math.Log((1 - P1) / (1 - P1 * R)) / ((R - 1) * Math.Log((2 - P1 * (R + 1 - S)) / (2 - P1 * (R + 1 + S))))
        End If
        If Double.IsNaN(F) OrElse Double.IsInfinity(F) OrElse F <= 0 Then Return 1
        Return F
    End Function

    ''' <summary>
    ''' Reconciled temperature of one exchanger end (Side is Exch.HI, HO, CI or CO, column 1 the
    ''' temperature position); False when the end has no temperature.
    ''' </summary>
    Public Function IsExchTemp(ExchPos As Integer, Side(,) As Integer, ByRef T As Double, ToBasicSI As Boolean) As Boolean
        T = 0
        Dim Pos As Integer = Side(ExchPos, 1)
        If Pos <= 0 OrElse Pos > BDT.T.n Then Return False
        T = BDT.T.OutV(Pos)
        If ToBasicSI Then T = M38_Units.RecalcVAL(T, M62_Solver.uFactT, M62_Solver.uRefT, True)
        Return True
    End Function

    ''' <summary>
    ''' Swaps two members (1-based positions) of group GroupPos, with all their parameters.
    ''' </summary>
    Public Sub SwapGroupMembers(GroupPos As Integer, MembPos1 As Integer, MembPos2 As Integer)
        If MembPos1 = MembPos2 Then Exit Sub
        With BDT.Group
            For k As Integer = 0 To UBound(.Memb, 3)
                Swap(.Memb(GroupPos, MembPos1, k), .Memb(GroupPos, MembPos2, k))
            Next k
        End With
    End Sub

    ''' <summary>
    ''' Solver > simulations: pick or create a simulation (frmSelec "SIM"), edit its INPUT and
    ''' OUTPUT quantities (frmSimul), edit its scenario table &lt;task&gt;@S&lt;n&gt;.DAT, then solve
    ''' every scenario (TaskSimulations) and write the results to Excel. An automatic run skips the
    ''' dialogs and the editing.
    ''' </summary>
    Public Sub RunSimulations()
        Dim SimConf(,) As String = Nothing, SimData(,) As String = Nothing
        ' An automatic run (/A=AS) names the simulation in SEL.SelID and runs it as stored.
        If Not TSK.AutoMode Then
            SEL.DstTP = "SIM" : SEL.SelID = ""
            Using Dlg As New frmSelec
                If Dlg.ShowDialog() <> DialogResult.OK Then Exit Sub
            End Using
            Using Dlg As New frmSimul
                If Dlg.ShowDialog() <> DialogResult.OK Then Exit Sub
            End Using
        End If
        Dim SimID As Integer = CInt(Val(ReplaceCode(ReplaceCode(SEL.SelID, "<", ""), ">", "")))
        If SimID < 1 Then ErrBeep() : Exit Sub
        If Not TSK.AutoMode Then
            Try
                EditSimData(SimID)
            Catch ex As Exception
                ' No editor could be started: the scenario table is run as it stands.
                AppendToFile(RF.LOG, "EditSimData: " & ex.Message)
            End Try
        End If
        SimulationsArray(SimConf, SimID.ToString)
        SimulationsArray2(SimID.ToString, SimData)
        If SimConf(0, 0) = "" OrElse SimConf(0, 2) = "" OrElse SimConf(0, 3) = "" Then ErrBeep() : Exit Sub
        TaskSimulations(SimConf, SimData, G_CurForm)
    End Sub

End Module
End Namespace
