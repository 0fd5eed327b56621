' Builds the mass and heat balance tables for one node and reports its imbalance. NodeBal walks
' the node's inlet streams and then its outlet streams. It fills one row per stream plus a totals
' row, and passes both totals to NodeImbal, which fills the summary table and the imbalance
' outputs. NodeBal works on the shared BDT structure and the RF log, changing them along the way.
' It restores both from snapshots before it returns or re-raises an error. NodeCBal hands the same
' kind of table-building to NodeCBal2 and NodeCImbal.
Namespace Torlafen.Net
Partial Module M58_History


    ''' <summary>
    ''' Fills In2d and Out2D with one row per stream: column 0 name, 1 mass flow, 2 heat flow, 3
    ''' temperature, 4 pressure, 5 wetness, 6 specific enthalpy, 7 heat capacity. A last row holds
    ''' the totals. If the node has no inlets or no outlets, that table keeps the single empty row
    ''' from the initial ReDim.
    ''' </summary>
    Sub NodeBal(ByVal NodePos As Integer,
                ByVal InputVals As Boolean,
            ByRef In2d(,) As String,
            ByRef Out2D(,) As String,
            ByRef Sum2D(,) As String,
             ByRef AbsImbal As Double,
             ByRef RelImbal As Double)
        On Error GoTo ErrorHandler
        Dim MSum1 As Double, HSum1 As Double
        Dim MSum2 As Double, HSum2 As Double
        Dim FB As Integer
        Dim Temp As Double, Pres As Double, Qual As Double
        ReDim In2d(0, 7)
        ReDim Out2D(0, 7)
        ReDim Sum2D(1, 7)
        ' The log text is cleared for the duration of the balance and put back in the handler at
        ' the end, so messages written by the property calls here do not stay behind.
        Dim Log0 = RF.LOG
        RF.LOG = ""
        AbsImbal = 0
        RelImbal = 0
        Dim HNodePos = GetHNodePos(BDT.Node.ID(NodePos))
        Dim RNodePos = GetRNodePos(BDT.Node.ID(NodePos))
        ' Snapshot taken before TakeVirtResults may change BDT. Restoring it at exit undoes every
        ' BDT change made in this routine, except the component cache vectors copied back in the
        ' handler.
        Dim tmpBDT As TypeBDT = CloneObj(BDT)
        If Not InputVals Then
            If BDT_Solv.nViA > 0 Then TakeVirtResults(True)
        End If
        Dim Out1(0) As String
        FindInlets(NodePos, Out1, Nothing)
        SortAndOrderVector(0, Out1)
        If Out1(0) <> "" Then
            Dim n = UBound(Out1) + 1
            ' n stream rows (0 to n-1) plus row n for the totals, each with the 8 columns listed
            ' above.
            ReDim In2d(n, 7)
            In2d(n, 0) = Msg(446, -1)
            MSum1 = 0.0
            HSum1 = 0.0
            For i = 0 To n - 1
                In2d(i, 0) = Out1(i)
                Dim StrmPos = GetVectorIdx(1, Out1(i), BDT.Strm.ID)
                Dim INodePos = GetIStrmPos(Out1(i), NodePos)
                FB = BDT.FlowBas(StrmPos)
                Dim FlowX = GetStrmFlow(StrmPos, InputVals) ' STM flow, Mass or Molar, as stored

                ' When EnS is 1, the stream's stored flow is written straight into the heat column
                ' and added to the heat sum. No mass or state columns are filled for it.
                If BDT.EnS(StrmPos) = 1 Then 'stream enabled

                    In2d(i, 2) = Round(FlowX)
                    If BDT.Solved And Not InputVals Then
                        ' A solved result marked non-numeric is shown as such and counts as zero
                        ' in the sum.
                        If BDT_Solv.Strm.Tp(StrmPos) = ValTP.NN Then ' NON-NUMERIC
                            In2d(i, 2) = ValTP.NN
                            FlowX = 0
                        End If
                    End If
                    HSum1 += FlowX
                Else
                    ' Inlet rows with StS set are skipped entirely, so only their name appears and
                    ' they add nothing to either sum.
                    If BDT.StS(StrmPos) = 1 Then 'is solvent
                        Continue For
                    End If

                    Dim CF As Double
                    Dim CFrc As Boolean
                    CalcFlowCor(StrmPos, CF, CFrc, InputVals, True)
                    ' A zero correction factor is treated as 1 so the flow is not wiped out.
                    If IsEQZero(CF) Then CF = 1
                    'Total Mass flow
                    Dim u As String = GetStreamUnit(tabMFlows, FB, False)
                    ' FlowX stays in base mass units (kg/s) for the heat product below. xx is the
                    ' same flow in the task's display unit, and only xx goes into the mass sum.
                    FlowX = GetKgPerSec(u, FlowX, 0) * CF

                    Dim tU As String = BaseUnit(tabMFlows)
                    Dim xx = RecalcMF(tU, BDT.U.Flow, FlowX)

                    In2d(i, 1) = Round(xx)
                    If BDT.Solved And Not InputVals Then
                        If BDT_Solv.Strm.Tp(StrmPos) = ValTP.NN Then ' NON-NUMERIC
                            In2d(i, 1) = ValTP.NN
                            xx = 0
                        End If
                    End If
                    MSum1 += xx

                    ' Positions of the node's temperature, pressure and wetness entries for this
                    ' inlet. A position of zero means the value is not defined, so its display
                    ' column stays empty.
                    Dim TempPos = BDT.HNode.Func(HNodePos, INodePos, 1)
                    Dim PresPos = BDT.HNode.Func(HNodePos, INodePos, 2)
                    Dim WetnPos = BDT.HNode.Func(HNodePos, INodePos, 3)

                    Dim ValT As Integer, UseFix As Boolean
                    Dim S As Double

                    ParamsHN(HNodePos, INodePos, InputVals, ValT, Temp, Pres, Qual, S, 0, 0)

                    If TempPos > 0 Then
                        In2d(i, 3) = Round(Temp)
                        ' Displayed in task units, then converted to Kelvin, Pascal and a fraction
                        ' because the property functions take these units.
                        Temp = GetKelvin(BDT.U.Temp, Temp, 0, 1)
                    End If

                    If PresPos > 0 Then
                        In2d(i, 4) = Round(Pres)
                        Pres = GetPascal(BDT.U.Pres, Pres, 0, 1)
                    End If

                    If WetnPos > 0 Then
                        In2d(i, 5) = Round(Qual)
                        Qual = GetFraction(BDT.U.Wetn, Qual, 1)
                    End If

                    Dim Enth As Double, xHCap As Double, xKinE As Double
                    Dim MWa As Double, kDens As Double
                    Dim HFlow As Double = 0

                    ' ValT zero means no state type is known for this stream. Then no enthalpy is
                    ' computed, HFlow stays 0, and the heat column keeps only the flow value
                    ' written above.
                    If ValT <> 0 Then
                        Enth = GetStrmEnthX(StrmPos, ValT, Temp, Pres, Qual, UseFix, InputVals, True)
                        xHCap = GetStrmHCapacX(StrmPos, ValT, Temp, Pres, Qual, UseFix, InputVals, True)

                        xKinE = 0
                        ' Kinetic energy is added only for solved values. With input values it is
                        ' left at zero.
                        If InputVals Then
                        Else 'Because kin.E is already included into the inlet enth.
                            xKinE = GetKineticHNS(HNodePos, StrmPos, INodePos, CF, 0, UseFix, True)
                        End If

                        MWa = 1
                        kDens = 1
                        ' For balance basis 1 the specific enthalpy is scaled by molecular weight;
                        ' for basis 2 it is scaled by density. When UseFix comes back set, the
                        ' factor falls back to 1.
                        If BDT.BalBas = 1 Then
                            MWa = GetStrmMW(StrmPos, Temp, Pres, UseFix, InputVals, True)
                            If UseFix Then MWa = 1
                        ElseIf BDT.BalBas = 2 Then
                            Dim DS = 0

                            ParamsS(StrmPos, DS, 0, 0, 0, InputVals, False)
                            kDens = GetStrmDens(StrmPos,
                                                DS, Temp, Pres, Qual,
                                                0, UseFix, False)
                            If UseFix Then kDens = 1
                        End If

                        Enth += xKinE
                        ' Heat flow = kg/s times specific enthalpy times the basis factor,
                        ' computed in base heat units and then converted to task units. Example: 2
                        ' kg/s at 100 base enthalpy units with factors of 1 gives 200 before
                        ' conversion.
                        HFlow = RecalcToTaskUnits(tabHFlows, BaseUnit(tabHFlows), FlowX * Enth * MWa * kDens, 0) ' HEAT Flow

                        In2d(i, 2) = Round(HFlow)
                        Enth = RecalcToTaskUnits("SE", BaseUnit("SE"), Enth, 0)
                        In2d(i, 6) = Round4(Enth)
                        xHCap = RecalcToTaskUnits("CP", BaseUnit("CP"), xHCap, 0)
                        In2d(i, 7) = Round4(xHCap)
                    End If
                    HSum1 += HFlow
                End If
            Next
            ' Totals row: the mass sum is in the task flow unit. The heat sum mixes converted heat
            ' flows with the raw flows added from EnS streams.
            In2d(n, 1) = Round(MSum1)
            In2d(n, 2) = Round(HSum1)
        End If
        'END of INLETS

        FindOutlets(NodePos, Out1, Nothing)
        SortAndOrderVector(0, Out1)

        If Out1(0) <> "" Then
            Dim n = UBound(Out1) + 1
            ReDim Out2D(n, 7)
            Out2D(n, 0) = Msg(446, -1)
            MSum2 = 0.0
            HSum2 = 0.0
            For i = 0 To n - 1
                Out2D(i, 0) = Out1(i)

                Dim StrmPos = GetVectorIdx(1, Out1(i), BDT.Strm.ID)
                Dim INodePos = GetIStrmPos(Out1(i), NodePos)
                Dim FBOut = BDT.FlowBas(StrmPos)
                Dim FlowX = GetStrmFlow(StrmPos, InputVals) ' STM flow, Mass or Molar, as stored
                ' CFm and CFh are the molecular-weight and density factors for the outlet's own
                ' state. MWa and kDens are used only for the opening-stock state.
                Dim CFm = 1.0, CFh = 1.0, MWa = 1.0, kDens = 1.0
                If BDT.EnS(StrmPos) = 1 Then 'stream enabled
                    Out2D(i, 2) = Round(FlowX)
                    If BDT.Solved And Not InputVals Then
                        If BDT_Solv.Strm.Tp(StrmPos) = ValTP.NN Then ' NON-NUMERIC
                            Out2D(i, 2) = ValTP.NN
                            FlowX = 0
                        End If
                    End If
                    HSum2 += FlowX
                Else

                    ' GetStockFact turns the balance period BalTime1 into a divisor. Flows of StS
                    ' streams are divided by it only when it is positive.
                    Dim BaseFact = GetStockFact(BDT.BalTime1)
                    Dim BaseTime = BDT.BalTime1

                    Dim CF As Double
                    Dim CFrc As Boolean
                    CalcFlowCor(StrmPos, CF, CFrc, InputVals, True)
                    If IsEQZero(CF) Then CF = 1

                    Dim xx As Double
                    ' Streams that are not solvents go through the same mass conversion as inlets.
                    ' StS streams are handled as stock quantities instead.
                    If BDT.StS(StrmPos) = 0 Then 'NOT solvent

                        Dim u As String = GetStreamUnit(tabMFlows, FBOut, False)
                        'Total Mass flow
                        FlowX = GetKgPerSec(u, FlowX, 0) * CF

                        Dim tU As String = BaseUnit(tabMFlows)
                        xx = RecalcMF(tU, BDT.U.Flow, FlowX)

                        Out2D(i, 1) = Round(xx)
                        If BDT.Solved And Not InputVals Then
                            If BDT_Solv.Strm.Tp(StrmPos) = ValTP.NN Then ' NON-NUMERIC
                                Out2D(i, 1) = ValTP.NN
                                xx = 0
                            End If
                        End If

                    Else

                        If (IsGTZero(BaseFact)) Then
                            Dim u As String = GetStreamUnit("M", FBOut, False)
                            ' The stock quantity is converted to kg, corrected by CF, and spread
                            ' over the period. Example: 480 kg with a factor of 24 gives 20.
                            FlowX = GetKg(u, FlowX, 0) * CF
                            FlowX /= BaseFact ' Kg / 24H (HF-FEED Rate)
                        End If

                    End If

                    Dim TempPos = BDT.HNode.Func(HNodePos, INodePos, 1)
                    Dim PresPos = BDT.HNode.Func(HNodePos, INodePos, 2)
                    Dim WetnPos = BDT.HNode.Func(HNodePos, INodePos, 3)

                    Dim ValT As Integer, UseFix As Boolean
                    Dim TempO As Double, PresO As Double, QualO As Double

                    ' Outlet state values are read into separate variables. Temp, Pres and Qual
                    ' are reused below for the opening-stock state.
                    ParamsHN(HNodePos, INodePos, InputVals, ValT, TempO, PresO, QualO, 0, 0, 0)

                    If TempPos > 0 Then Out2D(i, 3) = Round(TempO)
                    If PresPos > 0 Then Out2D(i, 4) = Round(PresO)
                    If WetnPos > 0 Then Out2D(i, 5) = Round(QualO)

                    Dim Enth As Double, xHCap As Double, xKinE As Double
                    Dim PrevE As Double, PrevP As Double, PrevH As Double

                    Dim Enth0 As Double, EnthS As Double, HFlowO As Double

                    HFlowO = 0
                    EnthS = 0
                    ' Only StS streams with a positive period factor get an opening-stock
                    ' correction. For the rest, EnthS stays 0.
                    If BDT.StS(StrmPos) = 0 Then
                    ElseIf (IsGTZero(BaseFact)) Then

                        Dim OpVal = 0.0
                        OpVal = GetOpeningValue("M", StrmPos, 0, BaseTime, "", "", 0, False, FB)

                        ' The stream's flow basis is swapped to FB only so that CalcFlowCor
                        ' computes the opening value's correction, and it is put back right after.
                        ' Later steps therefore see the stream's own basis.
                        Dim P0 = BDT.FlowBas(StrmPos)
                        BDT.FlowBas(StrmPos) = FB
                        Dim OpCF As Double
                        CalcFlowCor(StrmPos, OpCF, CFrc, InputVals, True)
                        If IsEQZero(OpCF) Then OpCF = 1
                        BDT.FlowBas(StrmPos) = P0

                        Dim u As String = GetStreamUnit("M", FB, False)
                        OpVal = GetKg(u, OpVal, 0) * OpCF ' Kg/24H
                        ' The opening quantity is put on the same per-period scale as FlowX so the
                        ' two can be subtracted. Example: 120 kg over a factor of 24 gives 5.
                        OpVal /= BaseFact ' kg / 24H

                        Enth0 = 0
                        If ValT <> 0 Then

                            ' Second snapshot, because the component values of the stream's set
                            ' are about to be overwritten with opening values to evaluate the
                            ' opening state.
                            Dim tmpBDT2 As TypeBDT = CloneObj(BDT)

                            ' Every component gets its opening value as both inlet and outlet
                            ' value, so the enthalpy and property calls see the opening
                            ' composition.
                            For j As Integer = 1 To BDT.C.n

                                BDT.C.InV(BDT.MS(StrmPos), j) = GetOpeningValue("C", StrmPos, j, BaseTime, "", "", 0, False, 0)
                                BDT.C.OutV(BDT.MS(StrmPos), j) = BDT.C.InV(BDT.MS(StrmPos), j)
                            Next

                            ' A state variable is replaced by its opening value only if the node
                            ' defines it. Otherwise the value left over in Temp, Pres or Qual is
                            ' used.
                            If BDT.HNode.Func(HNodePos, INodePos, 1) > 0 Then
                                Temp = GetOpeningValue("T", BDT.HNode.Func(HNodePos, INodePos, 1), 0, BaseTime, "", "", 0, False, 0)

                                Temp = GetKelvin(BDT.U.Temp, Temp, 0, 1)
                            End If

                            If BDT.HNode.Func(HNodePos, INodePos, 2) > 0 Then
                                Pres = GetOpeningValue("P", BDT.HNode.Func(HNodePos, INodePos, 2), 0, BaseTime, "", "", 0, False, 0)

                                Pres = GetPascal(BDT.U.Pres, Pres, 0, 1)
                            End If

                            If BDT.HNode.Func(HNodePos, INodePos, 3) > 0 Then
                                Qual = GetOpeningValue("X", BDT.HNode.Func(HNodePos, INodePos, 3), 0, BaseTime, "", "", 0, False, 0)

                                Qual = GetFraction(BDT.U.Wetn, Qual, 1)
                            End If

                            If BDT.BalBas = 1 Then

                                MWa = GetStrmMW(StrmPos, Temp, Pres, UseFix, True, True)
                                If UseFix Then MWa = 1

                            ElseIf BDT.BalBas = 2 Then

                                Dim DS = 0

                                ParamsS(StrmPos, DS, 0, 0, 0, InputVals, False)
                                kDens = GetStrmDens(StrmPos,
                                                    DS, Temp, Pres, Qual,
                                                    0, UseFix, False)
                                If UseFix Then kDens = 1
                            End If

                            Enth0 = GetStrmEnthX(StrmPos, ValT, Temp, Pres, Qual, False, InputVals, True)
                            xHCap = GetStrmHCapacX(StrmPos, ValT, Temp, Pres, Qual, False, InputVals, True)

                            xKinE = 0
                            If InputVals Then
                            Else 'Because kin.E is already included into the inlet enth.
                                xKinE = GetKineticHNS(HNodePos, StrmPos, INodePos, CF, 0, UseFix, True)
                            End If

                            Enth0 += xKinE

                            ' The component cache vectors and MwOK computed during the opening
                            ' evaluation are carried into the snapshot, so restoring it undoes
                            ' only the overwritten compositions.
                            CopyVect(BDT.C.DtbTp, tmpBDT2.C.DtbTp)
                            CopyVect(BDT.C.MW, tmpBDT2.C.MW)
                            tmpBDT2.C.MwOK = BDT.C.MwOK

                            BDT = CloneObj(tmpBDT2)


                        End If

                        ' Heat held in the opening stock, using the same product as an inlet heat
                        ' flow but with the opening quantity.
                        EnthS = RecalcToTaskUnits(tabHFlows, BaseUnit(tabHFlows), OpVal * Enth0 * MWa * kDens, 0) ' HEAT Flow


                        ' Mass column shows the period flow minus the opening stock. With the
                        ' examples above, 20 minus 5 gives 15 before conversion to task units.
                        xx = RecalcToTaskUnits(tabMFlows, BaseUnit(tabMFlows), FlowX - OpVal, 0)
                        Out2D(i, 1) = Round(xx)
                    Else

                        ' An StS stream without a positive period factor is shown as "***" and
                        ' adds no mass.
                        xx = 0
                        Out2D(i, 1) = "***"

                    End If
                    ' The outlet heat flow uses the outlet's own state, converted to the units the
                    ' property functions take, exactly as for inlets.
                    If ValT <> 0 Then
                        TempO = GetKelvin(BDT.U.Temp, TempO, 0, 1)
                        PresO = GetPascal(BDT.U.Pres, PresO, 0, 1)
                        QualO = GetFraction(BDT.U.Wetn, QualO, 1)

                        PrevE = GetStrmEnthX(StrmPos, ValT, TempO, PresO, QualO, False, InputVals, True)
                        PrevH = GetStrmHCapacX(StrmPos, ValT, TempO, PresO, QualO, False, InputVals, True)

                        PrevP = 0

                        If InputVals Then
                        Else 'Because kin.E is already included into the inlet enth.
                            PrevP = GetKineticHNS(HNodePos, StrmPos, INodePos, CF, 0, UseFix, True)
                        End If

                        If BDT.BalBas = 1 Then
                            CFm = GetStrmMW(StrmPos, TempO, PresO, UseFix, InputVals, True)
                            If UseFix Then CFm = 1

                        ElseIf BDT.BalBas = 2 Then

                            Dim DS = 0

                            ParamsS(StrmPos, DS, 0, 0, 0, InputVals, False)

                            CFh = GetStrmDens(StrmPos,
                                                        DS, TempO, PresO, QualO, 0, UseFix, False)
                            If UseFix Then CFh = 1
                        End If

                        PrevE += PrevP
                        ' FlowX here is kg/s, or the per-period stock for StS streams, so the
                        ' product follows the same rule as the inlet heat flow.
                        HFlowO = RecalcToTaskUnits(tabHFlows, BaseUnit(tabHFlows), FlowX * PrevE * CFm * CFh, 0) ' HEAT Flow

                        ' The net heat is shown: outlet heat flow minus the heat of the opening
                        ' stock, which is zero except for stock-corrected streams.
                        Out2D(i, 2) = Round(HFlowO - EnthS)
                        PrevE = RecalcToTaskUnits("SE", BaseUnit("SE"), PrevE, 0)
                        Out2D(i, 6) = Round4(PrevE)
                        PrevH = RecalcToTaskUnits("CP", BaseUnit("CP"), PrevH, 0)
                        Out2D(i, 7) = Round4(PrevH)
                    End If

                    MSum2 += xx
                    ' The heat sum gets the same net value as the row's heat column.
                    HSum2 = HSum2 + HFlowO - EnthS

                End If
            Next
            Out2D(n, 1) = Round(MSum2)
            Out2D(n, 2) = Round(HSum2)
        End If

        ' NodeImbal rebuilds Sum2D from the four sums and sets the imbalance outputs.
        NodeImbal(RNodePos, MSum1, MSum2, HSum1, HSum2, AbsImbal, RelImbal, Sum2D)

' Reached both by normal fall-through and by any error, so the restore below runs on every exit.
ErrorHandler:
        ' The error details are read before the restore steps run, so the re-raise reports the
        ' original error.
        Dim ErrNum = Err.Number, ErrSrc = Err.Source, ErrDesc = Err.Description
        ' The component cache vectors and MwOK computed during the balance are kept while
        ' everything else in BDT returns to the state it had on entry.
        CopyVect(BDT.C.DtbTp, tmpBDT.C.DtbTp)
        CopyVect(BDT.C.MW, tmpBDT.C.MW)
        tmpBDT.C.MwOK = BDT.C.MwOK

        BDT = CloneObj(tmpBDT)
        RF.LOG = Log0
        ' Err.Number is 0 on normal completion, so the error is re-raised only after a real
        ' failure, and only once the state has been restored.
        If ErrNum <> 0 Then
            Err.Raise(ErrNum, ErrSrc, ErrDesc)
        End If
    End Sub

    ''' <summary>
    ''' Row 0 of Sum2D holds out minus in for mass and heat. Row 1 holds the relative imbalance in
    ''' percent. AbsImbal and RelImbal are set only from the mass difference and are left untouched
    ''' when it is zero.
    ''' </summary>
    Sub NodeImbal(ByVal RNodePos As Integer,
            ByVal MSum1 As Double, ByVal MSum2 As Double,
            ByVal HSum1 As Double, ByVal HSum2 As Double,
            ByRef AbsImbal As Double, ByRef RelImbal As Double,
            ByRef Sum2D(,) As String)
        ReDim Sum2D(1, 7)
        Dim tmp As Double
        Dim tmpM = MSum2 - MSum1
        Dim tmpH = HSum2 - HSum1
        Sum2D(0, 0) = Msg(2003, -1)
        ' A node with an RNode position above zero gets a fixed label instead of the message text.
        If RNodePos > 0 Then Sum2D(0, 0) = "Out - In"
        Sum2D(0, 1) = Round(tmpM)
        Sum2D(0, 2) = Round(tmpH)
        Sum2D(1, 0) = ""
        Sum2D(1, 1) = ""
        Sum2D(1, 2) = ""

        ' RelImbal defaults to 100 whenever mass does not balance. It is replaced by the computed
        ' value only when both sides are nonzero.
        If IsNonZero(tmpM) Then
            AbsImbal = tmpM
            RelImbal = 100
            If IsNonZero(MSum1) And IsNonZero(MSum2) Then
                ' The difference is taken relative to the mean of in and out. Example: in 100, out
                ' 110 gives 200*10/210, about 9.52.
                tmp = 200 * tmpM / (MSum1 + MSum2)
                Sum2D(1, 1) = Round(tmp)
                ' A percentage that rounds to "0" is blanked, and the row label is not set.
                If Sum2D(1, 1) = "0" Then
                    Sum2D(1, 1) = ""
                Else
                    Sum2D(1, 1) += "%"
                    Sum2D(1, 0) = Sum2D(0, 0)
                End If
                RelImbal = tmp
            ElseIf IsNonZero(MSum1 + MSum2) Then
                Sum2D(1, 1) = "100%"
                Sum2D(1, 0) = Sum2D(0, 0)
            End If
        End If

        ' The heat percentage uses the same mean-based formula. It is shown whenever the two heat
        ' sums do not add up to exactly zero, even if it rounds to zero.
        If HSum1 + HSum2 <> 0 Then
            tmpH = 200 * tmpH / (HSum1 + HSum2)
            Sum2D(1, 2) = Round(tmpH) + "%"
            Sum2D(1, 0) = Sum2D(0, 0)
        End If
        ' If no percentage set the row 1 label, the table is cut down to the single difference
        ' row.
        If Sum2D(1, 0) = "" Then
            RedimPreserveStr2(Sum2D, 0, UBound(Sum2D, 2))
        End If
    End Sub

''' <summary>
''' Builds the tables through NodeCBal2, which also returns two imbalance arrays, and passes those
''' arrays to NodeCImbal to fill Sum2D.
''' </summary>
Public Sub NodeCBal(ByVal NodePos As Integer,
            ByRef In2d(,) As String, ByRef Out2D(,) As String,
            ByRef Sum2D(,) As String,
            ByVal InputVals As Boolean)

        On Error GoTo ErrorHandler

        ' AddEqt is passed as True to NodeCBal2.
        Dim AddEqt = True
        Dim Imb1() As Double, Imb2() As Double

        NodeCBal2(NodePos, InputVals, AddEqt, In2d, Out2D, Sum2D, Imb1, Imb2)
        Dim RNodePos = GetRNodePos(BDT.Node.ID(NodePos))
        NodeCImbal(RNodePos, Imb1, Imb2, Sum2D)

' Any error jumps here and ends the Sub without raising it, so callers get whatever the tables
' held at that moment.
ErrorHandler:
    End Sub

End Module
End Namespace
