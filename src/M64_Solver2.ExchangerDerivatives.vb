' These routines fill solver derivative entries for heat-node balances, heat-exchanger side
' equations and a hydraulic stream equation. The node routines scale a supplied heat term by the
' stream's signed direction and flow, and pass it to DerivVar or DerivConc. Most exchanger and
' hydraulic routines use a one-sided difference: they perturb one value held in BDT, re-evaluate
' the residual with GetRhsCS, GetRhsHS or the pipe-drop and pump-head routines, put the value
' back, and divide by the step. Callers must pass the base residual computed at the current state,
' because each routine compares against that value instead of recomputing it. Each routine that
' sets a perturbed value puts it back before it checks CError, and the exchanger routines reset
' CError at entry and set it when the step size rounds to nothing.
Namespace Torlafen.Net
Partial Module M64_Solver2

    ''' <summary>
    ''' Adds the derivative of a heat-node balance with respect to one connected stream's flow
    ''' variable. The stream is found through the node's InS list: the sign of that entry gives the
    ''' direction and its absolute value gives the stream index. The result is direction times
    ''' FlowCor times SFHeat, after the basis-2 scaling. It goes to the stream's SLV.iHmot column.
    ''' Streams that are fixed, that have EnS equal to 1, or that have a zero SFHeat add nothing.
    ''' </summary>
    Public Sub DerivHNIR_M(HNodePos As Integer, IStrmPos As Integer, FlowCor As Double, SFHeat As Double)
        Dim Node As Integer = BDT.HNode.Node(HNodePos)
        Dim FllStrm As Integer = Math.Sign(BDT.Node.InS(Node, IStrmPos))
        Dim IStrm As Integer = Math.Abs(BDT.Node.InS(Node, IStrmPos))
        ' A fixed stream variable has no solver column, so the routine leaves before doing any
        ' property work.
        If IsFixedVar("S", IStrm, 0) Then Exit Sub
        If IsEQZero(SFHeat) Then Exit Sub
        If BDT.EnS(IStrm) = 1 Then Exit Sub
        Dim CError As Boolean
        ' Bases 0 and 1 use SFHeat unchanged. Only basis 2 rescales it by Dens/MW from the node
        ' properties.
        Select Case BDT.BalBas
            Case 0 : SFHeat = SFHeat
            Case 1 : SFHeat = SFHeat
            Case 2
                Dim MW As Double, Dens As Double
                PropsHN(HNodePos, IStrm, IStrmPos, MW, Dens, CError)
                If CError Then Exit Sub
                SFHeat = SFHeat * Dens / MW
        End Select
        ' Worked case: InS entry -7, FlowCor 1 and SFHeat 2.5 on basis 0 give stream 7 and an
        ' entry of -2.5.
        Dim StrmFHeat As Double = FllStrm * FlowCor * SFHeat
        ' The phase code is the first character of the stream's type string, and DerivVar receives
        ' it together with the value.
        Dim StrmPhase = Left(BDT.Strm.Tp(IStrm), 1)
        DerivVar(StrmPhase, StrmFHeat, SLV.iHmot(IStrm))
    End Sub

    ''' <summary>
    ''' Adds the derivative of a heat-node balance with respect to one concentration of a connected
    ''' stream. The stream's current flow, signed by the InS entry, is multiplied by FHeat. The
    ''' concentration is the ConcPos entry of the stream's substance BDT.MS. The result goes through
    ''' DerivConc, which also receives CreatePointers.
    ''' </summary>
    Public Sub DerivHNIR_C(HNodePos As Integer, IStrmPos As Integer, ConcPos As Integer, FlowCor As Double, ConcCor As Double, FHeat As Double, CreatePointers As Boolean)
        Dim Node As Integer = BDT.HNode.Node(HNodePos)
        Dim FllStrm As Integer = Math.Sign(BDT.Node.InS(Node, IStrmPos))
        Dim IStrm As Integer = Math.Abs(BDT.Node.InS(Node, IStrmPos))
        Dim Subs As Integer = BDT.MS(IStrm)
        Dim Conc As Integer = ConcPos
        If BDT.EnS(IStrm) = 1 Then Exit Sub
        If IsFixedVar("C", IStrm, Conc) Then Exit Sub
        ' The flow is read fresh from GetStrmFlow, so a stream with zero current flow adds no
        ' entry even if FHeat is nonzero. For example, a flow of 4 with a negative InS entry and
        ' FHeat 0.5 gives -2.
        Dim StrmFlow As Double = FllStrm * GetStrmFlow(IStrm, False)
        If IsEQZero(StrmFlow) Then Exit Sub
        Dim CError As Boolean
        Select Case BDT.BalBas
            Case 0
            Case 1
            Case 2
                Dim MW As Double, Dens As Double
                PropsHN(HNodePos, IStrm, IStrmPos, MW, Dens, CError)
                If CError Then Exit Sub
                ' Basis 2 rescales the signed flow by Dens/MW, as in DerivHNIR_M.
                StrmFlow = StrmFlow * Dens / MW
        End Select
        Dim ConcFHeat As Double = StrmFlow * FHeat
        ' In this routine the phase comes from the concentration's own type, not from the stream's
        ' type.
        Dim StrmPhase = Left(BDT.C.Tp(Subs, Conc), 1)
        DerivConc(StrmPhase, ConcFHeat, SLV.iKonc(Subs, Conc), CreatePointers)
    End Sub

    ''' <summary>
    ''' Adds the derivative of a heat-node balance with respect to a unit value whose number is
    ''' written between '&lt;' and '&gt;' in the concentration label CHL(ConcPos). A label
    ''' containing "&lt;12&gt;" selects unit 12. A label with no number gives Val = 0 and no entry.
    ''' The derivative is a one-sided difference of GetFHeat after A.OutV(Unit) is perturbed. It is
    ''' scaled by the signed, basis-adjusted stream flow and by ConcVal, and it goes to the SLV.iRuz
    ''' column.
    ''' </summary>
    Public Sub DerivHNIR_V(HNodePos As Integer, IStrmPos As Integer, ConcPos As Integer, FHeat As Double, ConcVal As Double)
        Dim Node As Integer = BDT.HNode.Node(HNodePos)
        Dim FllStrm As Integer = Math.Sign(BDT.Node.InS(Node, IStrmPos))
        Dim IStrm As Integer = Math.Abs(BDT.Node.InS(Node, IStrmPos))
        If BDT.EnS(IStrm) = 1 Then Exit Sub
        Dim ConS As String = BDT.C.CHL(ConcPos)
        Dim sLF As String = "<"
        Dim sRT As String = ">"
        Dim Unit As Integer = Val(GetSubstring(ConS, sLF, sRT, 0, 0))
        If Unit = 0 Then Exit Sub
        If IsFixedVar("V", Unit, 0) Then Exit Sub
        If IsEQZero(ConcVal) Then Exit Sub
        Dim StrmFlow As Double = FllStrm * GetStrmFlow(IStrm, False)
        If IsEQZero(StrmFlow) Then Exit Sub
        Dim CError As Boolean
        Select Case BDT.BalBas
            Case 0
            Case 1
            Case 2
                Dim MW As Double, Dens As Double
                PropsHN(HNodePos, IStrm, IStrmPos, MW, Dens, CError)
                If CError Then Exit Sub
                StrmFlow = StrmFlow * Dens / MW
        End Select
        ' The stored FHeat of the concentration is saved here because it is overwritten for the
        ' perturbed GetFHeat call.
        Dim ConcFHeat As Double = BDT.C.FHeat(ConcPos)
        Dim CorVal As Double = BDT.A.OutV(Unit)
        Dim Step1 As Double = GetDerivStep("V", (CorVal), 200)
        Dim VolA As Double = CorVal
        Dim VolB As Double = CorVal + Step1
        If IsEQZero(VolB - VolA) Then CError = True : Exit Sub
        ' The FHeat argument serves as the unperturbed value in the difference. It is not
        ' recomputed here, so it must match the current state.
        Dim StrmFHeat As Double = FHeat
        ' Both shared values are changed only around the GetFHeat call. They are put back before
        ' the error check, so a failed evaluation leaves BDT as it was.
        BDT.A.OutV(Unit) = VolB
        BDT.C.FHeat(ConcPos) = 8.0E+29
        Dim EnthPlus As Double = GetFHeat(IStrm, ConcPos, CError, True) / 1.0#
        BDT.C.FHeat(ConcPos) = ConcFHeat
        BDT.A.OutV(Unit) = CorVal
        If CError Then Exit Sub
        ' Worked case: StrmFlow 2, ConcVal 0.1, EnthPlus 105, FHeat 100 and a step of 0.5 give 2 ×
        ' 0.1 × 5 / 0.5 = 2.
        Dim Deriv As Double = StrmFlow * ConcVal * (EnthPlus - StrmFHeat) / (VolB - VolA)
        If IsEQZero(Deriv) Then Exit Sub
        Dim StrmPhase = Left(BDT.A.Tp(Unit), 1)
        DerivVar(StrmPhase, Deriv, SLV.iRuz(Unit))
    End Sub

    ''' <summary>
    ''' Adds the derivative of an exchanger's cold-side equation with respect to the flow of its
    ''' cold stream Exch.CS. The supplied HC is multiplied by MW and Dens, which PropsHE returns for
    ''' the "CI" side. A stream index of zero means the side has no stream, and nothing is added.
    ''' Worked case: HC 3, MW 18 and Dens 0.05 give 2.7 at the stream's iHmot column. A PropsHE
    ''' failure is passed back through CError.
    ''' </summary>
    Public Sub DerivCS_M(ExchPos As Integer, HC As Double, ByRef CError As Boolean)
        CError = False
        Dim IStrm As Integer = BDT.Exch.CS(ExchPos)
        If IStrm = 0 Then Exit Sub
        If IsFixedVar("S", IStrm, 0) Then Exit Sub
        Dim CSDeriv As Double = HC
        If IsEQZero(CSDeriv) Then Exit Sub
        Dim Dens As Double, MW As Double
        PropsHE(ExchPos, "CI", MW, Dens, CError)
        If CError Then Exit Sub
        ' Exchanger streams multiply by MW*Dens, unlike the node routines, which divide Dens by
        ' MW.
        CSDeriv = CSDeriv * MW * Dens
        Dim StrmPhase = Left(BDT.Strm.Tp(BDT.Exch.CS(ExchPos)), 1)
        DerivVar(StrmPhase, CSDeriv, SLV.iHmot(BDT.Exch.CS(ExchPos)))
    End Sub

    ''' <summary>
    ''' Hot-side counterpart of DerivCS_M. It takes the stream from Exch.HS and the properties for
    ''' the "HI" side, and applies the same MW × Dens scaling to HH.
    ''' </summary>
    Public Sub DerivHS_M(ExchPos As Integer, HH As Double, ByRef CError As Boolean)
        CError = False
        Dim IStrm As Integer = BDT.Exch.HS(ExchPos)
        If IStrm = 0 Then Exit Sub
        If IsFixedVar("S", IStrm, 0) Then Exit Sub
        Dim HSDeriv As Double = HH
        If IsEQZero(HSDeriv) Then Exit Sub
        Dim Dens As Double, MW As Double
        PropsHE(ExchPos, "HI", MW, Dens, CError)
        If CError Then Exit Sub
        HSDeriv = HSDeriv * MW * Dens
        Dim StrmPhase = Left(BDT.Strm.Tp(BDT.Exch.HS(ExchPos)), 1)
        DerivVar(StrmPhase, HSDeriv, SLV.iHmot(BDT.Exch.HS(ExchPos)))
    End Sub

    ''' <summary>
    ''' Adds the derivative of the cold-side exchanger equation with respect to one concentration of
    ''' the cold stream's substance. It is a one-sided difference: the concentration is perturbed,
    ''' GetRhsCS is re-evaluated, and the result is compared with HFlow, which must be the residual
    ''' at the current concentration.
    ''' </summary>
    Public Sub DerivCS_C(ExchPos As Integer, CompPos As Integer, HFlow As Double, ByRef CError As Boolean)
        CError = False
        Dim IStrm As Integer = BDT.Exch.CS(ExchPos)
        If IStrm = 0 Then Exit Sub
        If IsFixedVar("C", IStrm, CompPos) Then Exit Sub
        Dim Subs As Integer = BDT.MS(IStrm)
        Dim Conc As Integer = CompPos
        Dim Konc As Double = BDT.C.OutV(Subs, Conc)
        Dim CSMU As Double = HFlow 'Rozdil mezi Prenosem a Bilanci
        Dim Step1 As Double = GetDerivStep("C", (Konc), 200)
        Dim KoncA As Double = Konc
        Dim KoncB As Double = Konc + Step1
        ' If the forward step would push the value past 1, the step is taken downward instead. For
        ' example, Konc 0.999 with a step of 0.002 uses 0.997, and the divisor becomes -0.002, so
        ' the slope keeps its correct sign.
        If IsGTZero(KoncB - 1.0#) Then KoncB = Konc - Step1

        If IsEQZero(KoncB - Konc) Then
            CError = True : Exit Sub
        End If
        ' The concentration is overwritten only for the GetRhsCS call and is put back before
        ' CError is checked.
        BDT.C.OutV(Subs, Conc) = KoncB
        Dim KoncMU = GetRhsCS(ExchPos, 1.0#, 0.0#, CError)
        BDT.C.OutV(Subs, Conc) = Konc
        If CError Then Exit Sub
        Dim CSDeriv As Double = (KoncMU - CSMU) / (KoncB - Konc)
        Dim StrmPhase = Left(BDT.C.Tp(Subs, Conc), 1)
        DerivVar(StrmPhase, CSDeriv, SLV.iKonc(Subs, Conc))
    End Sub

    ''' <summary>
    ''' Hot-side counterpart of DerivCS_C. It takes the stream from Exch.HS, re-evaluates GetRhsHS,
    ''' and applies the same downward-step rule near 1.
    ''' </summary>
    Public Sub DerivHS_C(ExchPos As Integer, CompPos As Integer, HFlow As Double, ByRef CError As Boolean)
        CError = False
        Dim IStrm As Integer = BDT.Exch.HS(ExchPos)
        If IStrm = 0 Then Exit Sub
        If IsFixedVar("C", IStrm, CompPos) Then Exit Sub
        Dim Subs As Integer = BDT.MS(IStrm)
        Dim Conc As Integer = CompPos
        Dim Konc As Double = BDT.C.OutV(Subs, Conc)
        Dim CSMU As Double = HFlow
        Dim Step1 As Double = GetDerivStep("C", (Konc), 200)
        Dim KoncA As Double = Konc
        Dim KoncB As Double = Konc + Step1
        If IsGTZero(KoncB - 1.0#) Then KoncB = Konc - Step1
        If IsEQZero(KoncB - Konc) Then CError = True : Exit Sub
        BDT.C.OutV(Subs, Conc) = KoncB
        Dim KoncMU = GetRhsHS(ExchPos, 1.0#, 0.0#, CError)
        BDT.C.OutV(Subs, Conc) = Konc
        If CError Then Exit Sub
        Dim CSDeriv As Double = (KoncMU - CSMU) / (KoncB - Konc)
        Dim StrmPhase = Left(BDT.C.Tp(Subs, Conc), 1)
        DerivVar(StrmPhase, CSDeriv, SLV.iKonc(Subs, Conc))
    End Sub

    ''' <summary>
    ''' Adds the derivative of the cold-side exchanger equation with respect to the cold-inlet
    ''' temperature. The temperature index is Exch.CI(e_,1), and the flag Q is Exch.CI(e_,0). The
    ''' base temperature comes from ParamsHE. It is perturbed by GetDerivStep and written to T.OutV,
    ''' GetRhsCS is re-evaluated, and the slope against CSVal goes to the SLV.iTep column. After the
    ''' call the temperature is set back to the value ParamsHE returned.
    ''' </summary>
    Public Sub DerivCS_T1(ExchPos As Integer, CSVal As Double, ByRef CError As Boolean)
        CError = False
        Dim e_ As Integer = ExchPos, Q As Integer
        Q = BDT.Exch.CI(e_, 0)
        ' The single-line nested If exits only when Q is negative and coefficient 1 of IHF2 for
        ' that entry is exactly zero. A Q of zero or more always continues, unlike the pressure
        ' routines.
        If Q < 0 Then If IHF2.Coef(Math.Abs(BDT.Exch.CI(e_, 0)), 1) = 0 Then Exit Sub
        Dim It As Integer = BDT.Exch.CI(e_, 1)
        Dim StrmTemp As Double, TemA As Double, TemB As Double, CSMU As Double, Deriv As Double, Step1 As Double
        ' A temperature whose phase code equals ValTP.f gets no entry.
        Dim StrmPhase = Left(BDT.T.Tp(It), 1) : If StrmPhase = ValTP.f Then Exit Sub
        Dim EntroPos As Integer, Conc As Integer
        ParamsHE(e_, "CI", False, Q, StrmTemp, 0, 0, 0, 0, EntroPos)
        ' Any positive EntroPos returned by ParamsHE ends the routine without an entry.
        If EntroPos > 0 Then Exit Sub
        TemA = StrmTemp : CSMU = CSVal
        Step1 = GetDerivStep("T", (StrmTemp), 20000) : TemB = TemA + Step1
        If IsEQZero(TemB - TemA) Then CError = True : Exit Sub
        BDT.T.OutV(It) = TemB
        Dim CBMU As Double = GetRhsCS(e_, 1.0#, 0.0#, CError) : BDT.T.OutV(It) = StrmTemp
        If CError Then Exit Sub
        Deriv = (CBMU - CSMU) / (TemB - TemA)
        DerivVar(StrmPhase, Deriv, SLV.iTep(BDT.Exch.CI(e_, 1)))
    End Sub

    ''' <summary>
    ''' Same difference as DerivCS_T1, applied to the cold-outlet temperature taken from Exch.CO and
    ''' ParamsHE's "CO" side.
    ''' </summary>
    Public Sub DerivCS_T2(ExchPos As Integer, CSVal As Double, ByRef CError As Boolean)
        CError = False
        Dim e_ As Integer = ExchPos, Q As Integer
        Q = BDT.Exch.CO(e_, 0)
        If Q < 0 Then If IHF2.Coef(Math.Abs(Q), 1) = 0 Then Exit Sub
        Dim It As Integer = BDT.Exch.CO(e_, 1)
        Dim StrmTemp As Double, TemA As Double, TemB As Double, CSMU As Double, Deriv As Double, Step1 As Double
        Dim StrmPhase = Left(BDT.T.Tp(It), 1) : If StrmPhase = ValTP.f Then Exit Sub
        Dim EntroPos As Integer, Conc As Integer
        ParamsHE(e_, "CO", False, Q, StrmTemp, 0, 0, 0, 0, EntroPos)
        If EntroPos > 0 Then Exit Sub
        TemA = StrmTemp : CSMU = CSVal
        Step1 = GetDerivStep("T", (StrmTemp), 20000) : TemB = TemA + Step1
        If IsEQZero(TemB - TemA) Then CError = True : Exit Sub
        BDT.T.OutV(It) = TemB
        Dim CBMU As Double = GetRhsCS(e_, 1.0#, 0.0#, CError) : BDT.T.OutV(It) = StrmTemp
        If CError Then Exit Sub
        Deriv = (CBMU - CSMU) / (TemB - TemA)
        DerivVar(StrmPhase, Deriv, SLV.iTep(BDT.Exch.CO(e_, 1)))
    End Sub

    ''' <summary>
    ''' Same difference as DerivCS_T1 for the hot-inlet temperature from Exch.HI. It re-evaluates
    ''' GetRhsHS and compares the result with HSVal.
    ''' </summary>
    Public Sub DerivHS_T1(ExchPos As Integer, HSVal As Double, ByRef CError As Boolean)
        CError = False
        Dim e_ As Integer = ExchPos, Q As Integer
        Q = BDT.Exch.HI(e_, 0)
        If Q < 0 Then If IHF2.Coef(Math.Abs(Q), 1) = 0 Then Exit Sub
        Dim It As Integer = BDT.Exch.HI(e_, 1)
        Dim StrmTemp As Double, TemA As Double, TemB As Double, CSMU As Double, Deriv As Double, Step1 As Double
        Dim StrmPhase = Left(BDT.T.Tp(It), 1) : If StrmPhase = ValTP.f Then Exit Sub
        Dim EntroPos As Integer, Conc As Integer
        ParamsHE(e_, "HI", False, Q, StrmTemp, 0, 0, 0, 0, EntroPos)
        If EntroPos > 0 Then Exit Sub
        TemA = StrmTemp : CSMU = HSVal
        Step1 = GetDerivStep("T", (StrmTemp), 20000) : TemB = TemA + Step1
        If IsEQZero(TemB - TemA) Then CError = True : Exit Sub
        BDT.T.OutV(It) = TemB
        Dim CBMU As Double = GetRhsHS(e_, 1.0#, 0.0#, CError) : BDT.T.OutV(It) = StrmTemp
        If CError Then Exit Sub
        Deriv = (CBMU - CSMU) / (TemB - TemA)
        DerivVar(StrmPhase, Deriv, SLV.iTep(BDT.Exch.HI(e_, 1)))
    End Sub

    ''' <summary>
    ''' Same difference as DerivHS_T1 for the hot-outlet temperature from Exch.HO.
    ''' </summary>
    Public Sub DerivHS_T2(ExchPos As Integer, HSVal As Double, ByRef CError As Boolean)
        CError = False
        Dim e_ As Integer = ExchPos, Q As Integer
        Q = BDT.Exch.HO(e_, 0)
        If Q < 0 Then If IHF2.Coef(Math.Abs(Q), 1) = 0 Then Exit Sub
        Dim It As Integer = BDT.Exch.HO(e_, 1)
        Dim StrmTemp As Double, TemA As Double, TemB As Double, CSMU As Double, Deriv As Double, Step1 As Double
        Dim StrmPhase = Left(BDT.T.Tp(It), 1) : If StrmPhase = ValTP.f Then Exit Sub
        Dim EntroPos As Integer, Conc As Integer
        ParamsHE(e_, "HO", False, Q, StrmTemp, 0, 0, 0, 0, EntroPos)
        If EntroPos > 0 Then Exit Sub
        TemA = StrmTemp : CSMU = HSVal
        Step1 = GetDerivStep("T", (StrmTemp), 20000) : TemB = TemA + Step1
        If IsEQZero(TemB - TemA) Then CError = True : Exit Sub
        BDT.T.OutV(It) = TemB
        Dim CBMU As Double = GetRhsHS(e_, 1.0#, 0.0#, CError) : BDT.T.OutV(It) = StrmTemp
        If CError Then Exit Sub
        Deriv = (CBMU - CSMU) / (TemB - TemA)
        DerivVar(StrmPhase, Deriv, SLV.iTep(BDT.Exch.HO(e_, 1)))
    End Sub

    ''' <summary>
    ''' Adds the derivative of the cold-side exchanger equation with respect to the cold-inlet
    ''' pressure P.OutV(Exch.CI(e_,2)). Only a negative flag Q whose IHF2 coefficient 2 is nonzero
    ''' gets an entry. The pressure is perturbed by GetDerivStep, GetRhsCS is re-evaluated, the
    ''' pressure is put back before the error check, and the slope against CSVal goes to the
    ''' SLV.iTlak column.
    ''' </summary>
    Public Sub DerivCS_P1(ExchPos As Integer, CSVal As Double, ByRef CError As Boolean)
        CError = False
        Dim e_ As Integer = ExchPos, Q As Integer
        Q = BDT.Exch.CI(e_, 0)
        If Q >= 0 Then Exit Sub
        If IsEQZero(IHF2.Coef(Math.Abs(Q), 2)) Then Exit Sub
        Dim Ip As Integer = BDT.Exch.CI(e_, 2)

        Dim StrmPress As Double, PreA As Double, PreB As Double, CSMU As Double, Deriv As Double, Step1 As Double
        Dim StrmPhase = Left(BDT.P.Tp(Ip), 1) : If StrmPhase = ValTP.f Then Exit Sub
        PreA = BDT.P.OutV(Ip) : CSMU = CSVal
        ' Unlike the concentration and X routines, no upper bound is checked, so the pressure step
        ' is always forward.
        Step1 = GetDerivStep("P", (PreA), 20000) : PreB = PreA + Step1
        If IsEQZero(PreB - PreA) Then CError = True : Exit Sub
        BDT.P.OutV(Ip) = PreB
        Dim CBMU As Double = GetRhsCS(e_, 1.0#, 0.0#, CError) : BDT.P.OutV(Ip) = PreA
        If CError Then Exit Sub
        Deriv = (CBMU - CSMU) / (PreB - PreA)
        DerivVar(StrmPhase, Deriv, SLV.iTlak(BDT.Exch.CI(e_, 2)))
    End Sub

    ''' <summary>
    ''' Same as DerivCS_P1 for the cold-outlet pressure, using Exch.CO.
    ''' </summary>
    Public Sub DerivCS_P2(ExchPos As Integer, CSVal As Double, ByRef CError As Boolean)
        CError = False
        Dim e_ As Integer = ExchPos, Q As Integer
        Q = BDT.Exch.CO(e_, 0)
        If Q >= 0 Then Exit Sub
        If IsEQZero(IHF2.Coef(Math.Abs(Q), 2)) Then Exit Sub
        Dim Ip As Integer = BDT.Exch.CO(e_, 2)

        Dim StrmPress As Double, PreA As Double, PreB As Double, CSMU As Double, Deriv As Double, Step1 As Double
        Dim StrmPhase = Left(BDT.P.Tp(Ip), 1) : If StrmPhase = ValTP.f Then Exit Sub
        PreA = BDT.P.OutV(Ip) : CSMU = CSVal
        Step1 = GetDerivStep("P", (PreA), 20000) : PreB = PreA + Step1
        If IsEQZero(PreB - PreA) Then CError = True : Exit Sub
        BDT.P.OutV(Ip) = PreB
        Dim CBMU As Double = GetRhsCS(e_, 1.0#, 0.0#, CError) : BDT.P.OutV(Ip) = PreA
        If CError Then Exit Sub
        Deriv = (CBMU - CSMU) / (PreB - PreA)
        DerivVar(StrmPhase, Deriv, SLV.iTlak(BDT.Exch.CO(e_, 2)))
    End Sub

    ''' <summary>
    ''' Same pressure difference for the hot-inlet side Exch.HI. It uses GetRhsHS and HSVal.
    ''' </summary>
    Public Sub DerivHS_P1(ExchPos As Integer, HSVal As Double, ByRef CError As Boolean)
        CError = False
        Dim e_ As Integer = ExchPos, Q As Integer
        Q = BDT.Exch.HI(e_, 0)
        If Q >= 0 Then Exit Sub
        If IsEQZero(IHF2.Coef(Math.Abs(Q), 2)) Then Exit Sub
        Dim Ip As Integer = BDT.Exch.HI(e_, 2)

        Dim StrmPress As Double, PreA As Double, PreB As Double, CSMU As Double, Deriv As Double, Step1 As Double
        Dim StrmPhase = Left(BDT.P.Tp(Ip), 1) : If StrmPhase = ValTP.f Then Exit Sub
        PreA = BDT.P.OutV(Ip) : CSMU = HSVal
        Step1 = GetDerivStep("P", (PreA), 20000) : PreB = PreA + Step1
        If IsEQZero(PreB - PreA) Then CError = True : Exit Sub
        BDT.P.OutV(Ip) = PreB
        Dim CBMU As Double = GetRhsHS(e_, 1.0#, 0.0#, CError) : BDT.P.OutV(Ip) = PreA
        If CError Then Exit Sub
        Deriv = (CBMU - CSMU) / (PreB - PreA)
        DerivVar(StrmPhase, Deriv, SLV.iTlak(BDT.Exch.HI(e_, 2)))
    End Sub

    ''' <summary>
    ''' Same pressure difference for the hot-outlet side Exch.HO. It uses GetRhsHS and HSVal.
    ''' </summary>
    Public Sub DerivHS_P2(ExchPos As Integer, HSVal As Double, ByRef CError As Boolean)
        CError = False
        Dim e_ As Integer = ExchPos, Q As Integer
        Q = BDT.Exch.HO(e_, 0)
        If Q >= 0 Then Exit Sub
        If IsEQZero(IHF2.Coef(Math.Abs(Q), 2)) Then Exit Sub
        Dim Ip As Integer = BDT.Exch.HO(e_, 2)

        Dim StrmPress As Double, PreA As Double, PreB As Double, CSMU As Double, Deriv As Double, Step1 As Double
        Dim StrmPhase = Left(BDT.P.Tp(Ip), 1) : If StrmPhase = ValTP.f Then Exit Sub
        PreA = BDT.P.OutV(Ip) : CSMU = HSVal
        Step1 = GetDerivStep("P", (PreA), 20000) : PreB = PreA + Step1
        If IsEQZero(PreB - PreA) Then CError = True : Exit Sub
        BDT.P.OutV(Ip) = PreB
        Dim CBMU As Double = GetRhsHS(e_, 1.0#, 0.0#, CError) : BDT.P.OutV(Ip) = PreA
        If CError Then Exit Sub
        Deriv = (CBMU - CSMU) / (PreB - PreA)
        DerivVar(StrmPhase, Deriv, SLV.iTlak(BDT.Exch.HO(e_, 2)))
    End Sub

    ''' <summary>
    ''' Adds the derivative of the cold-side exchanger equation with respect to the X variable of
    ''' the unit linked to the cold inlet. Only a negative flag in Exch.CI(e_,0) gets an entry. The
    ''' unit normally comes from slot 3 and the solver column is SLV.iVlh.
    ''' </summary>
    Public Sub DerivCS_X1(ExchPos As Integer, CSVal As Double, ByRef CError As Boolean)
        CError = False
        Dim e_ As Integer = ExchPos
        Dim SignVal As Integer = BDT.Exch.CI(e_, 0)
        If SignVal >= 0 Then Exit Sub
        Dim Unit As Integer = BDT.Exch.CI(e_, 3)
        Dim Unit2 As Integer
        ' A flag of -3 takes the unit from slot 4 and marks Unit2. This turns off the
        ' downward-step fallback below, so X may be perturbed above 1 on this branch.
        If SignVal = -3 Then
            Unit = BDT.Exch.CI(e_, 4)
            Unit2 = Unit
        End If 'Vetev adiabaticke expanze
        If Unit = 0 Then Exit Sub
        If IsFixedVar("X", Unit, 0) Then Exit Sub
        Dim StrmVapFr As Double, VapFrA As Double, VapFrB As Double, CSMU As Double, Deriv As Double, Step1 As Double
        Dim StrmPhase = Left(BDT.X.Tp(Unit), 1) : If StrmPhase = ValTP.f Then Exit Sub
        VapFrA = BDT.X.OutV(Unit) : CSMU = CSVal
        Step1 = GetDerivStep("X", (VapFrA), 20000) : VapFrB = VapFrA + Step1
        ' Worked case: X 0.998 with a step of 0.004 normally uses 0.994. On the -3 branch it uses
        ' 1.002, which stays forward.
        If IsGTZero(VapFrB - 1) Then If Unit2 = 0 Then VapFrB = VapFrA - Step1
        If IsEQZero(VapFrB - VapFrA) Then CError = True : Exit Sub
        ' X is overwritten only for the GetRhsCS call and is put back before the error check.
        BDT.X.OutV(Unit) = VapFrB
        Dim CBMU As Double = GetRhsCS(e_, 1.0#, 0.0#, CError)
        BDT.X.OutV(Unit) = VapFrA
        If CError Then Exit Sub
        Deriv = (CBMU - CSMU) / (VapFrB - VapFrA)
        DerivVar(StrmPhase, Deriv, SLV.iVlh(Unit))
    End Sub

    ''' <summary>
    ''' Same X difference as DerivCS_X1 for the cold-outlet side, with the unit taken from Exch.CO
    ''' slot 3, or slot 4 when the flag is -3.
    ''' </summary>
    Public Sub DerivCS_X2(ExchPos As Integer, CSVal As Double, ByRef CError As Boolean)
        CError = False
        Dim e_ As Integer = ExchPos
        Dim SignVal As Integer = BDT.Exch.CO(e_, 0)
        If SignVal >= 0 Then Exit Sub
        Dim Unit As Integer = BDT.Exch.CO(e_, 3), Unit2 As Integer
        If SignVal = -3 Then
            Unit = BDT.Exch.CO(e_, 4)
            Unit2 = Unit
        End If 'Vetev adiabaticke expanze
        If Unit = 0 Then Exit Sub
        If IsFixedVar("X", Unit, 0) Then Exit Sub
        Dim StrmVapFr As Double, VapFrA As Double, VapFrB As Double, CSMU As Double, Deriv As Double, Step1 As Double
        Dim StrmPhase = Left(BDT.X.Tp(Unit), 1) : If StrmPhase = ValTP.f Then Exit Sub
        VapFrA = BDT.X.OutV(Unit) : CSMU = CSVal
        Step1 = GetDerivStep("X", (VapFrA), 20000) : VapFrB = VapFrA + Step1
        If IsGTZero(VapFrB - 1) Then If Unit2 = 0 Then VapFrB = VapFrA - Step1
        If IsEQZero(VapFrB - VapFrA) Then CError = True : Exit Sub
        BDT.X.OutV(Unit) = VapFrB
        Dim CBMU As Double = GetRhsCS(e_, 1.0#, 0.0#, CError)
        BDT.X.OutV(Unit) = VapFrA
        If CError Then Exit Sub
        Deriv = (CBMU - CSMU) / (VapFrB - VapFrA)
        DerivVar(StrmPhase, Deriv, SLV.iVlh(Unit))
    End Sub

    ''' <summary>
    ''' Same X difference for the hot-inlet side Exch.HI. It uses GetRhsHS and compares with HSVal.
    ''' </summary>
    Public Sub DerivHS_X1(ExchPos As Integer, HSVal As Double, ByRef CError As Boolean)
        CError = False
        Dim e_ As Integer = ExchPos
        Dim SignVal As Integer = BDT.Exch.HI(e_, 0)
        If SignVal >= 0 Then Exit Sub
        Dim Unit As Integer = BDT.Exch.HI(e_, 3)
        Dim Unit2 As Integer
        If SignVal = -3 Then
            Unit = BDT.Exch.HI(e_, 4)
            Unit2 = Unit
        End If 'Vetev adiabaticke expanze
        If Unit = 0 Then Exit Sub
        If IsFixedVar("X", Unit, 0) Then Exit Sub
        Dim StrmVapFr As Double, VapFrA As Double, VapFrB As Double, CSMU As Double, Deriv As Double, Step1 As Double
        Dim StrmPhase = Left(BDT.X.Tp(Unit), 1) : If StrmPhase = ValTP.f Then Exit Sub
        VapFrA = BDT.X.OutV(Unit) : CSMU = HSVal
        Step1 = GetDerivStep("X", (VapFrA), 20000) : VapFrB = VapFrA + Step1
        If IsGTZero(VapFrB - 1) Then If Unit2 = 0 Then VapFrB = VapFrA - Step1
        If IsEQZero(VapFrB - VapFrA) Then CError = True : Exit Sub
        BDT.X.OutV(Unit) = VapFrB
        Dim CBMU As Double = GetRhsHS(e_, 1.0#, 0.0#, CError)
        BDT.X.OutV(Unit) = VapFrA
        If CError Then Exit Sub
        Deriv = (CBMU - CSMU) / (VapFrB - VapFrA)
        DerivVar(StrmPhase, Deriv, SLV.iVlh(Unit))
    End Sub

    ''' <summary>
    ''' Same X difference for the hot-outlet side Exch.HO. It uses GetRhsHS and compares with HSVal.
    ''' </summary>
    Public Sub DerivHS_X2(ExchPos As Integer, HSVal As Double, ByRef CError As Boolean)
        CError = False
        Dim e_ As Integer = ExchPos
        Dim SignVal As Integer = BDT.Exch.HO(e_, 0)
        If SignVal >= 0 Then Exit Sub
        Dim Unit As Integer = BDT.Exch.HO(e_, 3)
        Dim Unit2 As Integer
        If SignVal = -3 Then
            Unit = BDT.Exch.HO(e_, 4)
            Unit2 = Unit
        End If 'Vetev adiabaticke expanze
        If Unit = 0 Then Exit Sub
        If IsFixedVar("X", Unit, 0) Then Exit Sub
        Dim StrmVapFr As Double, VapFrA As Double, VapFrB As Double, CSMU As Double, Deriv As Double, Step1 As Double
        Dim StrmPhase = Left(BDT.X.Tp(Unit), 1) : If StrmPhase = ValTP.f Then Exit Sub
        VapFrA = BDT.X.OutV(Unit) : CSMU = HSVal
        Step1 = GetDerivStep("X", (VapFrA), 20000) : VapFrB = VapFrA + Step1
        If IsGTZero(VapFrB - 1) Then If Unit2 = 0 Then VapFrB = VapFrA - Step1
        If IsEQZero(VapFrB - VapFrA) Then CError = True : Exit Sub
        BDT.X.OutV(Unit) = VapFrB
        Dim CBMU As Double = GetRhsHS(e_, 1.0#, 0.0#, CError)
        BDT.X.OutV(Unit) = VapFrA
        If CError Then Exit Sub
        Deriv = (CBMU - CSMU) / (VapFrB - VapFrA)
        DerivVar(StrmPhase, Deriv, SLV.iVlh(Unit))
    End Sub

    ''' <summary>
    ''' Adds the derivative of a stream's hydraulic residual with respect to its own flow. The
    ''' residual is the end-node pressure difference Pre1 - Pre2, minus GetPipeDrop, plus
    ''' GetPumpHead. Baze must be that residual at the current flow. The flow is perturbed by
    ''' GetHyPerturb, and the slope times SLV.QNH goes to the SLV.iHmot column. Worked case: Baze
    ''' 0.2, a perturbed residual of 0.26, a step of 0.01 and QNH 1 give 6.
    ''' </summary>
    Public Sub DerivHyS_M(StrmPos As Integer, Baze As Double, ByRef CError As Boolean)
        CError = False
        Dim i_ As Integer = StrmPos
        Dim StrmPhase = Left(BDT.Strm.Tp(i_), 1) : If StrmPhase = ValTP.f Then Exit Sub
        Dim PresA As Double, PresB As Double, HFlowPD As Double, Dens As Double
        Dim StrmFlow As Double, HFlowMP As Double, Entha As Double, Step1 As Double, HFlowModif As Double
        ' The node pressures are read before the perturbation. Only the flow changes, so they
        ' match both evaluations.
        Dim Pre1 As Double = BDT.P.OutV(BDT.Node.Pres(BDT.SN1(i_)))
        Dim Pre2 As Double = BDT.P.OutV(BDT.Node.Pres(BDT.SN2(i_)))
        StrmFlow = BDT.Strm.OutV(i_)
        Step1 = GetHyPerturb(StrmFlow)
        ' Every exit from here on puts the original flow back first, so the shared flow value is
        ' never left perturbed.
        BDT.Strm.OutV(i_) = StrmFlow + Step1
        HFlowPD = GetPipeDrop(i_, Dens, 0, CError)
        If CError Then BDT.Strm.OutV(i_) = StrmFlow : Exit Sub
        ' A non-positive Dens from GetPipeDrop ends the derivative without an error flag.
        If IsLEZero(Dens) Then BDT.Strm.OutV(i_) = StrmFlow : Exit Sub
        HFlowMP = GetPumpHead(i_) 'prip. tlak
        HFlowModif = Pre1 - Pre2 - HFlowPD + HFlowMP
        Entha = (HFlowModif - Baze) / Step1 * SLV.QNH
        BDT.Strm.OutV(i_) = StrmFlow
        If CError Then Exit Sub
        DerivVar(StrmPhase, Entha, SLV.iHmot(i_))
    End Sub

    ''' <summary>
    ''' Same hydraulic difference as DerivHyS_M, but it perturbs the temperature T.OutV(T1Pipe(i_)).
    ''' The entry goes to that temperature's SLV.iTep column, and the phase comes from the
    ''' temperature's own type.
    ''' </summary>
    Public Sub DerivHyS_T1(StrmPos As Integer, Baze As Double, ByRef CError As Boolean)
        CError = False
        Dim i_ As Integer = StrmPos
        Dim Pres1 As Integer = BDT.Node.Pres(BDT.SN1(i_))
        Dim Pres2 As Integer = BDT.Node.Pres(BDT.SN2(i_))
        Dim Pip1 As Integer = BDT.T1Pipe(i_), Pip2 As Integer = BDT.T2Pipe(i_)
        Dim StrmPhase = Left(BDT.T.Tp(Pip1), 1) : If StrmPhase = ValTP.f Then Exit Sub
        Dim StrmTemp As Double, Temper As Double, HFlowPD As Double, Dens As Double
        Dim HFlowMP As Double, Pre1 As Double, Pre2 As Double, PreDif As Double, Deriv As Double
        Dim Step1 As Double, HFlowModif As Double
        StrmTemp = BDT.T.OutV(Pip1)
        Step1 = GetHyPerturb(StrmTemp)
        BDT.T.OutV(Pip1) = StrmTemp + Step1
        HFlowPD = GetPipeDrop(i_, Dens, 0, CError)
        If CError Then BDT.T.OutV(Pip1) = StrmTemp : Exit Sub
        ' Each exit after the perturbation puts back the original temperature, including the
        ' non-positive-density case, which returns without setting CError.
        If IsLEZero(Dens) Then BDT.T.OutV(Pip1) = StrmTemp : Exit Sub
        HFlowMP = GetPumpHead(i_) 'prip. tlak
        Pre1 = BDT.P.OutV(Pres1)
        Pre2 = BDT.P.OutV(Pres2)
        HFlowModif = Pre1 - Pre2 - HFlowPD + HFlowMP
        Deriv = (HFlowModif - Baze) / Step1 * SLV.QNH
        BDT.T.OutV(Pip1) = StrmTemp
        If CError Then Exit Sub
        DerivVar(StrmPhase, Deriv, SLV.iTep(Pip1))
    End Sub

End Module
End Namespace
