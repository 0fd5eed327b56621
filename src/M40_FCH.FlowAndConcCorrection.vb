' Converts stream flow rates and component concentrations between the mass, mole and volume bases
' used by the balance, and provides molar-weight and component-lookup helpers. RecalcStreamFlow
' routes a rate through kilograms, cubic metres or kilomoles per time, using the stream's density
' and molar weight. CalcFlowCor and CalcConcCor use BDT.BalBas to pick a mass or mole routine,
' which returns a multiplicative factor. Those routines follow one sequence: make sure molar
' weights are present, build the concentration vector dConc, pass it through WettingStream, then
' derive the mean molar weight and, where volumes are involved, the densities. The flow and
' concentration routines report trouble through CError, and on a runtime error they jump to their
' L0 label and fall back to neutral values instead of raising.
Option Strict Off
Option Explicit On

Imports System.Math
Imports Torlafen.Net.M43_DBConvertors

Namespace Torlafen.Net
Partial Module M40_FCH


#Region "Density, flow and concentration corrections"
    ''' <summary>
    ''' Converts OldRate from OldUnit to NewUnit for stream StrmPos. Units on the same balance basis
    ''' need only RecalcMF. Across bases the rate is first expressed as KG/, M3/ and KMOL/ per the
    ''' same time unit, using stream density and molar weight, and then converted to NewUnit.
    ''' Example: if OldUnit is already kilograms per time and OldRate is 100, RateMS is 100. With
    ''' density 1000 and MW 18 this gives RateVS 0.1 and RateNS 5.56, and a kmol target uses RateNS.
    ''' </summary>
    Public Sub RecalcStreamFlow(StrmPos As Integer, OldUnit As String, NewUnit As String,
                                OldRate As Double, ByRef NewRate As Double, ByRef CError As Boolean,
                                Optional InputVals As Boolean = False)
        On Error GoTo L0
        ' NewRate is preset to OldRate, so every early exit, including the jump to L0 on an error,
        ' leaves the caller a usable value.
        NewRate = OldRate
        CError = False
        If NewUnit = OldUnit Then Exit Sub

        ' BDT.Solved is saved here and written back before each exit that follows, so the solved
        ' flag on return matches the one on entry.
        Dim dSol As Boolean = BDT.Solved
        Dim rate1 As Double = OldRate
        Dim BB As Integer = GetBalanceBasis(OldUnit)
        Dim BA As Integer = GetBalanceBasis(NewUnit)
        If BA <> BB Then
            ' Without a solved balance only input values can be read, so they are forced here;
            ' InputVals is ByVal, so the caller's flag is untouched.
            If Not BDT.Solved Then InputVals = True
            Dim TP As Integer, T As Double, P As Double, X As Double
            ParamsS(StrmPos, TP, T, P, X, InputVals, Not BDT.BasicSI)

            Dim sDens As Boolean, sMW As Boolean
            ' StrmDens is used as density (mass over volume) and StrmMW as molar weight (mass over
            ' moles). A zero value leaves the rates derived from it at the missing marker.
            Dim StrmDens As Double = GetStrmDens(StrmPos, TP, T, P, X, 0.0#, sDens, InputVals)
            Dim StrmMW As Double = GetStrmMW(StrmPos, T, P, sMW, InputVals, Not BDT.BasicSI)
            Dim UnitM As String = ""
            Dim UnitMAlias As String = GetMassUnit(OldUnit, UnitM)
            Dim RateMS As Double = 8.0E+29
            Dim RateNS As Double = 8.0E+29
            Dim RateVS As Double = 8.0E+29
            If BB = 0 Then
                RateMS = RecalcMF(OldUnit, "KG/" & UnitM, rate1)
                If IsGTZero(StrmDens) Then RateVS = RateMS / StrmDens
                If IsGTZero(StrmMW) Then RateNS = RateMS / StrmMW
            ElseIf BB = 2 Then
                ' A volume rate goes through GetM3 with the mass-unit alias to reach cubic metres
                ' per time.
                RateVS = GetM3(UnitMAlias, rate1, 0.0#)
                If IsGTZero(StrmDens) Then RateMS = RateVS * StrmDens
                ' The mole rate is derived only from a non-missing RateMS, so a missing density
                ' passes on as missing instead of yielding a product of the marker.
                If IsGTZero(StrmMW) AndAlso Not IsValMissing(RateMS) Then RateNS = RateMS / StrmMW
            ElseIf BB = 1 Then
                RateNS = rate1
                If IsGTZero(StrmMW) Then RateMS = RateNS * StrmMW
                If IsGTZero(StrmDens) AndAlso Not IsValMissing(RateMS) Then RateVS = RateMS / StrmDens
            Else
                ErrBeep()
                BDT.Solved = dSol
                Exit Sub
            End If

            ' The target branch takes the intermediate rate for the new basis. If it is missing,
            ' CError is set and the converted value is discarded at L0, so NewRate stays OldRate.
            If BA = 0 Then
                CError = IsValMissing(RateMS)
                rate1 = RecalcMF("KG/" & UnitM, NewUnit, RateMS)
            ElseIf BA = 2 Then
                CError = IsValMissing(RateVS)
                rate1 = RecalcMF("M3/" & UnitM, NewUnit, RateVS)
            ElseIf BA = 1 Then
                CError = IsValMissing(RateNS)
                rate1 = RecalcMF("KMOL/" & UnitM, NewUnit, RateNS)
            Else
                ErrBeep()
                BDT.Solved = dSol
                Exit Sub
            End If
        Else
            CError = IsValMissing(rate1)
            ' On the same basis no density or molar weight is needed, and CError reflects only an
            ' OldRate already at the missing marker.
            rate1 = RecalcMF(OldUnit, NewUnit, rate1)
        End If
L0:
        ' Reached both by normal flow and through On Error; a pending runtime error sets CError,
        ' which blocks the assignment to NewRate.
        CError = CError OrElse Err.Number <> 0
        If Not CError Then NewRate = rate1
        BDT.Solved = dSol
    End Sub

    ''' <summary>
    ''' Returns the factor that turns a flow given on the stream's BDT.FlowBas into the balance
    ''' basis BDT.BalBas, where 1.0 means no change. The factor stays 1.0 for nonzero EnS, matching
    ''' bases, balance basis 4, and the pair balance 2 with flow 3. Mass and mole balances are
    ''' delegated, and balance basis 2 only beeps.
    ''' </summary>
    Public Sub CalcFlowCor(StrmPos As Integer, ByRef FlowCor As Double, ByRef CError As Boolean,
                           Optional InputVals As Boolean = False, Optional ToBasicSI As Boolean = False)
        On Error GoTo L0
        Dim FB As Integer
        CError = False
        FlowCor = 1.0#
        FB = BDT.FlowBas(StrmPos)
        If BDT.EnS(StrmPos) <> 0 Then Exit Sub
        If BDT.BalBas = FB Then Exit Sub
        If BDT.BalBas = 2 And FB = 3 Then Exit Sub
        If BDT.BalBas = 4 Then Exit Sub

        Select Case BDT.BalBas
            Case 0
                CalcFlowCorMass(StrmPos, InputVals, ToBasicSI, FlowCor, CError)
            Case 1
                CalcFlowCorMole(StrmPos, InputVals, ToBasicSI, FlowCor, CError)

            Case 2
                ErrBeep()
            Case 4
                ErrBeep()
        End Select
L0:
        If Err.Number <> 0 Then
            CError = True
            FlowCor = 1.0#
        End If
    End Sub

    ''' <summary>
    ''' Factor for a mass balance. Flow basis 1 is multiplied by the stream molar weight WMW, so a
    ''' flow of 10 with WMW 18 becomes 180. Basis 2 uses the mixture density at the stream's own T,
    ''' P and X, and basis 3 uses the mixture density at a fixed temperature and pressure. FlowCor
    ''' stays 1.0 unless the balance basis is 0 and the flow basis is not.
    ''' </summary>
    Public Sub CalcFlowCorMass(StrmPos As Integer, InputVals As Boolean, ToBasicSI As Boolean,
                           ByRef FlowCor As Double, ByRef CError As Boolean)
        On Error GoTo L0

        Dim FB As Integer
        Dim ModelPos As Integer
        Dim T As Double, P As Double, X As Double
        Dim WMW As Double = 1.0#
        Dim rDens As Double = 1.0#
        CError = False
        FlowCor = 1.0#

        FB = BDT.FlowBas(StrmPos)
        If BDT.BalBas <> 0 Then Exit Sub
        If FB = 0 Then Exit Sub
        If BDT.BalBas = 4 Then Exit Sub

        Dim ErrNum As Integer
        ErrNum = 0
        ' A zero first molar weight is taken to mean molar weights are not loaded yet; ProvideMW
        ' reports failure through ErrNum.
        If IsEQZero(BDT.C.MW(1)) Then ProvideMW(ErrNum)
        CError = ErrNum <> 0
        If CError Then Exit Sub
        Dim dConc() As Double = {}
        ' DissolveMixtures fills dConc, and WettingStream then receives it and reports the wetting
        ' component WID and its concentration WConc. CalcStreamMW reads the resulting vector, so
        ' this order must be kept.
        DissolveMixtures(StrmPos, InputVals, dConc)
        Dim WID As Integer, WConc As Double
        WettingStream(StrmPos, InputVals, ToBasicSI, WID, WConc, CError, dConc)

        Select Case FB
            Case 0
                ErrBeep()
            Case 1
                CalcStreamMW(dConc, WMW, CError)
                If CError Then Exit Sub
                FlowCor = WMW
            Case 2
                ParamsS(StrmPos, ModelPos, T, P, X, InputVals, ToBasicSI)
                ' GetCompDensMix reports failure through CError, which is checked before the
                ' density becomes the factor.
                rDens = GetCompDensMix(StrmPos, ModelPos, InputVals, ToBasicSI, T, P, X, CError, 0.0#)
                If CError Then Exit Sub
                FlowCor = rDens
            Case 3
                ParamsS(StrmPos, ModelPos, T, P, X, InputVals, ToBasicSI)
                ' Same density call as basis 2, but at temperature 273.15 and pressure 101325 with
                ' zero concentration, so the factor does not follow the stream's actual state.
                rDens = GetCompDensMix(StrmPos, ModelPos, InputVals, ToBasicSI, 273.15, 101325.0#, 0,
                                       CError, 0.0#)
                If CError Then Exit Sub
                FlowCor = rDens
        End Select
L0:
        If Err.Number <> 0 Then
            CError = True
            FlowCor = 1.0#
        End If
    End Sub

    ''' <summary>
    ''' Factor for a mole balance. Flow basis 0 gives 1/WMW and bases 2 and 3 give density/WMW.
    ''' Examples: a flow of 180 on basis 0 with WMW 18 gives 180 × (1/18) = 10, and a flow of 2 on
    ''' basis 2 with density 1000 gives 2 × 1000/18 ≈ 111.1. WettingStream and CalcStreamMW are
    ''' checked before any case, since each factor set below divides by WMW.
    ''' </summary>
    Public Sub CalcFlowCorMole(StrmPos As Integer, InputVals As Boolean, ToBasicSI As Boolean,
                           ByRef FlowCor As Double, ByRef CError As Boolean)
        On Error GoTo L0

        Dim FB As Integer
        Dim ModelPos As Integer
        Dim T As Double, P As Double, X As Double
        Dim WMW As Double = 1.0#
        Dim rDens As Double = 1.0#
        CError = False
        FlowCor = 1.0#

        FB = BDT.FlowBas(StrmPos)
        If BDT.BalBas <> 1 Then Exit Sub
        If FB = 1 Then Exit Sub
        If BDT.BalBas = 4 Then Exit Sub

        Dim ErrNum As Integer
        ErrNum = 0
        If IsEQZero(BDT.C.MW(1)) Then ProvideMW(ErrNum)
        CError = (ErrNum <> 0)
        If CError Then Exit Sub
        Dim dConc() As Double = {}
        DissolveMixtures(StrmPos, InputVals, dConc)
        Dim WID As Integer, WConc As Double
        WettingStream(StrmPos, InputVals, ToBasicSI, WID, WConc, CError, dConc)
        If CError Then Exit Sub
        CalcStreamMW(dConc, WMW, CError)
        If CError Then Exit Sub

        Select Case FB
            Case 0
                FlowCor = 1 / WMW
            Case 1
                ErrBeep()
            Case 2
                ParamsS(StrmPos, ModelPos, T, P, X, InputVals, ToBasicSI)
                rDens = GetCompDensMix(StrmPos, ModelPos, InputVals, ToBasicSI, T, P, X, CError, 0.0#)
                If CError Then Exit Sub
                FlowCor = rDens / WMW
            Case 3
                ParamsS(StrmPos, ModelPos, T, P, X, InputVals, ToBasicSI)
                rDens = GetCompDensMix(StrmPos, ModelPos, InputVals, ToBasicSI, 273.15, 101325.0#, 0,
                                       CError, 0.0#)
                If CError Then Exit Sub
                FlowCor = rDens / WMW
        End Select
L0:
        If Err.Number <> 0 Then
            CError = True
            FlowCor = 1.0#
        End If
    End Sub


    ''' <summary>
    ''' Returns factors that convert component ConcPos of stream StrmPos from the concentration
    ''' basis of its BDT.MS entry into the balance basis. ConcCor defaults to 1 and ConcCor2 to 0.
    ''' Those defaults are kept for a single-component system, nonzero EnS, matching bases and
    ''' balance basis 4. Mass and mole balances are delegated, and balance basis 2 only beeps.
    ''' </summary>
    Public Sub CalcConcCor(StrmPos As Integer, ConcPos As Integer,
                           ByRef ConcCor As Double, ByRef ConcCor2 As Double,
                           ByRef CError As Boolean,
                           Optional InputVals As Boolean = False, Optional ToBasicSI As Boolean = False)
        On Error GoTo L0
        Dim CB As Integer
        CError = False
        ConcCor = 1.0#
        ConcCor2 = 0.0#

        CB = BDT.ConcBas(BDT.MS(StrmPos))
        If BDT.C.n = 1 Then Exit Sub
        If BDT.EnS(StrmPos) <> 0 Then Exit Sub
        If BDT.BalBas = CB Then Exit Sub
        If BDT.BalBas = 4 Then Exit Sub

        Select Case BDT.BalBas
            Case 0
                CalcConcCorMass(StrmPos, ConcPos, InputVals, ToBasicSI, ConcCor, ConcCor2, CError)
            Case 1
                CalcConcCorMole(StrmPos, ConcPos, InputVals, ToBasicSI, ConcCor, ConcCor2, CError)

            Case 2
                ErrBeep()
            Case 4
                ErrBeep()
        End Select

L0:
        If Err.Number <> 0 Then
            CError = True
            ConcCor = 1.0#
            ConcCor2 = 0.0#
        End If
    End Sub


    ''' <summary>
    ''' Factors into mass fractions. Basis 1 gives MW_i/WMW, so a mole fraction of 0.5 for a
    ''' component with MW 44 in a mixture with WMW 29 becomes 0.5 × 44/29 ≈ 0.759. Basis 2 gives
    ''' pure density over mixture density. Bases 10 and 11 account for the wetting component, and
    ''' basis 12 sets CError.
    ''' </summary>
    Public Sub CalcConcCorMass(StrmPos As Integer, ConcPos As Integer, InputVals As Boolean,
                               ToBasicSI As Boolean, ByRef ConcCor As Double, ByRef ConcCor2 As Double,
                               ByRef CError As Boolean)
        On Error GoTo L0

        Dim CB As Integer
        Dim ModelPos As Integer, iDum1 As Integer, iDum2 As Integer
        Dim T As Double, P As Double, X As Double
        Dim WMW As Double = 1.0#
        Dim rDens As Double = 1.0#
        Dim CDens As Double, V As Double
        CError = False
        ConcCor = 1.0#
        ConcCor2 = 0.0#

        If BDT.BalBas <> 0 Then Exit Sub
        CB = BDT.ConcBas(BDT.MS(StrmPos))
        If CB = 0 Then Exit Sub
        V = GetVarValue("C", StrmPos, ConcPos, InputVals)
        If ToBasicSI Then V = RecalcC(BDT.U.Conc, "%/100", V)

        Dim dConc() As Double = {}
        DissolveMixtures(StrmPos, InputVals, dConc)
        Dim WID As Integer, WConc As Double
        WettingStream(StrmPos, InputVals, ToBasicSI, WID, WConc, CError, dConc)

        CalcStreamMW(dConc, WMW, CError)
        ' Bases 10 and above involve the wetting component WID. For that component the factor is
        ' 0, and ConcCor2 carries WConc converted to a mass fraction, WConc × MW/WMW, instead of
        ' scaling its own concentration.
        If Not CB < 10 Then
            iDum2 = WID
            If ConcPos = iDum2 Then
                ConcCor = 0.0#
                ConcCor2 = WConc * BDT.C.MW(iDum2) / WMW
                Exit Sub
            End If
        End If

        Select Case CB
            Case 0
                ErrBeep()
            Case 1
                ConcCor = BDT.C.MW(ConcPos) / WMW
            Case 2
                ParamsS(StrmPos, ModelPos, T, P, X, InputVals, ToBasicSI)
                rDens = GetCompDensMix(StrmPos, ModelPos, InputVals, ToBasicSI, T, P, X,
                                       CError, 0.0#)
                If CError Then Exit Sub
                CDens = GetCompDensPure(StrmPos, ConcPos, ModelPos, InputVals, T, P, X, CError)
                If CError Then Exit Sub
                ConcCor = CDens / rDens
            Case 10
                ' iDum2 holds WID here, because CB 10 passed the block above. Example: WConc 0.1,
                ' wetting MW 18 and WMW 29 give 1 − 0.062 = 0.938.
                ConcCor = 1.0# - WConc * (BDT.C.MW(iDum2) / WMW)
            Case 11
                ' The dry share is multiplied by the mole-to-mass ratio. Example: WConc 0.1, MW 44
                ' and WMW 29 give 0.9 × 44/29 ≈ 1.366.
                ConcCor = (1.0# - WConc) * (BDT.C.MW(ConcPos) / WMW)
            Case 12
                ErrBeep()
                CError = True
        End Select
L0:
        If Err.Number <> 0 Then
            CError = True
            ConcCor = 1.0#
            ConcCor2 = 0.0#
        End If
    End Sub

    ''' <summary>
    ''' Mole-balance counterpart of CalcConcCorMass. Basis 0 gives WMW/MW_i, for example 0.759 ×
    ''' 29/44 ≈ 0.5. Basis 2 also multiplies by CDens/rDens, basis 11 is 1 − WConc, and basis 10
    ''' rescales the dry mass share by WMW/MW_i. The wetting component itself gets a factor of 0
    ''' with ConcCor2 = WConc.
    ''' </summary>
    Public Sub CalcConcCorMole(StrmPos As Integer, ConcPos As Integer, InputVals As Boolean,
                              ToBasicSI As Boolean, ByRef ConcCor As Double, ByRef ConcCor2 As Double,
                              ByRef CError As Boolean)
        On Error GoTo L0

        Dim CB As Integer
        Dim ModelPos As Integer, iDum1 As Integer
        Dim T As Double, P As Double, X As Double
        Dim WMW As Double = 1.0#
        Dim rDens As Double = 1.0#
        Dim CDens As Double, V As Double
        CError = False
        ConcCor = 1.0#
        ConcCor2 = 0.0#

        CB = BDT.ConcBas(BDT.MS(StrmPos))
        V = GetVarValue("C", StrmPos, ConcPos, InputVals)
        If BDT.BalBas <> 1 Then Exit Sub
        If CB = 1 Then Exit Sub

        Dim dConc() As Double = {}
        DissolveMixtures(StrmPos, InputVals, dConc)
        Dim WID As Integer, WConc As Double
        WettingStream(StrmPos, InputVals, ToBasicSI, WID, WConc, CError, dConc)
        If CError Then Exit Sub
        CalcStreamMW(dConc, WMW, CError)
        If Not CB < 10 Then
            iDum1 = WID
            If ConcPos = iDum1 Then
                ConcCor = 0.0#
                ConcCor2 = WConc
                Exit Sub
            End If
        End If

        If CError Then Exit Sub
        Select Case CB
            Case 0
                ConcCor = WMW / BDT.C.MW(ConcPos)
            Case 1
                ErrBeep()
            Case 2
                ParamsS(StrmPos, ModelPos, T, P, X, InputVals, ToBasicSI)
                rDens = GetCompDensMix(StrmPos, ModelPos, InputVals, ToBasicSI, T, P, X,
                                       CError, 0.0#)
                If CError Then Exit Sub
                CDens = GetCompDensPure(StrmPos, ConcPos, ModelPos, InputVals, T, P, X,
                                        CError)
                If CError Then Exit Sub
                ConcCor = WMW / BDT.C.MW(ConcPos) * (CDens / rDens)
            Case 10
                ' Example with WConc 0.1, wetting MW 18, WMW 29 and MW_i 44: (1 − 0.062)/44 × 29 ≈
                ' 0.618.
                ConcCor = (1.0# - WConc * BDT.C.MW(iDum1) / WMW) / BDT.C.MW(ConcPos) * WMW
            Case 11
                ConcCor = (1.0# - WConc)
            Case 12
                ErrBeep()
                CError = True
        End Select
L0:
        If Err.Number <> 0 Then
            CError = True
            ConcCor = 1.0#
            ConcCor2 = 0.0#
        End If
    End Sub

#End Region

#Region "MW functions"
    ''' <summary>
    ''' Returns a molar weight for strCName from the rows of Comp2D, whose columns hold the code,
    ''' the concentration text and the molar-weight text. CTp 0 or 1 returns the stored basic MW,
    ''' loading it from GetTableMW and caching it when it is zero. Other CTp values rebalance and
    ''' normalise the concentrations and write the fractions back into column 1. They then return
    ''' the concentration-weighted MW for CTp −1, and the basic MW otherwise.
    ''' </summary>
    Public Function CetCustomMW2(strCName As String, CTp As Integer,
                                 ByRef Comp2D(,) As String) As Double
        Dim i As Integer, CPos As Integer, NPos As Integer
        Dim Conc As Double, SumConc As Double
        Dim CNotDef As Boolean, BaseCr As Double
        Dim MW As Double = 0.0#, SumConc2 As Double = 0.0#
        Dim CodeC_S As String, WMW() As Double, WConc2() As Double, IsNotDef() As Boolean
        ' UBound(Comp2D) is the upper bound of the first dimension, so this catches a one-row
        ' array whose first code is empty; it returns 0.
        If (UBound(Comp2D) = 0) And (Comp2D(0, 0) = "") Then Return 0.0#
        SumConc2 = 0.0#
        SumConc = 0.0#
        If (CTp = 0) Or (CTp = 1) Then
            'get Basic MW
            i = GetVectorIdx(1, strCName, BDT.C.DtbID)
            MW = BDT.C.MW(i)
            If IsEQZero(MW) Then
                MW = GetTableMW(BDT.C.DtbID(i), BDT.C.DtbTp(i), BDT.C.DtbPos(i).ToString)
                BDT.C.MW(i) = MW
            End If
        Else
            'get MW of mixture
            NPos = UBound(Comp2D) + 1 '1 more for total value
            ' Arrays are sized for 1-based use to match the loops, and index 0 stays unused.
            ReDim IsNotDef(NPos), WConc2(NPos), WMW(NPos)
            For i = 1 To NPos
                CodeC_S = Comp2D(i - 1, 0)
                ' Val reads only a dot as the decimal separator regardless of culture, so the text
                ' is passed through PutDot first.
                Conc = Val(PutDot(Comp2D(i - 1, 1)))
                WMW(i) = Val(PutDot(Comp2D(i - 1, 2)))
                WConc2(i) = GetCustomConc(Conc, strCName, CodeC_S, CNotDef, CPos)
                ' Only rows flagged by GetCustomConc are summed. When CTp is above 0, their value
                ' is recalculated into % from the unit given for BDT.A.ID(CPos).
                If CNotDef Then
                    IsNotDef(i) = CNotDef
                    If CTp > 0 Then 'convert to Base Mass (%wt)
                        Dim sU As String = AuxUnitFromDesc2(BDT.A.ID(CPos), "[%]", True)
                        WConc2(i) = RecalcC(sU, "%", WConc2(i))
                    End If
                    SumConc += Conc
                    SumConc2 += WConc2(i)
                End If
            Next
            If CTp > 0 Then SumConc /= 100.0#   '>>> only for Mass (%wt)
            If CTp > 0 Then SumConc2 /= 100.0#     '>>> only for Mass (%wt)
            BaseCr = 0.0#
            ' BaseCr rescales the unflagged rows so they fill the share the flagged rows leave.
            ' Example with CTp above 0: a flagged Conc of 20 converted to 30 gives SumConc 0.2 and
            ' SumConc2 0.3, so BaseCr = 0.7/0.8 = 0.875. If either sum reaches 1, BaseCr stays 0
            ' and the unflagged rows drop to zero.
            If IsGTZero(1.0# - SumConc) AndAlso IsGTZero(1.0# - SumConc2) Then BaseCr = (1.0# - SumConc2) / (1.0# - SumConc)
            MW = 0.0#
            SumConc = 0.0#
            For i = 1 To NPos
                If Not IsNotDef(i) Then WConc2(i) = WConc2(i) * BaseCr
                MW += WMW(i) * WConc2(i)
                SumConc += WConc2(i)
            Next
            If IsLEZero(SumConc) Then Return 0.0#
            For i = 1 To NPos
                ' Str always writes a dot and puts a leading space before non-negative numbers,
                ' which Trim removes.
                Comp2D(i - 1, 1) = Trim(Str(WConc2(i) / SumConc))
            Next
            If CTp = -1 Then
                ' Dividing by SumConc normalises the weighted sum, so the result is a mean molar
                ' weight even when the fractions did not add to 1.
                MW /= SumConc
            Else    'get Basic MW
                i = GetVectorIdx(1, strCName, BDT.C.DtbID)
                MW = BDT.C.MW(i)
                If IsEQZero(MW) Then
                    ' This branch looks up the table by strCName and CTp, unlike the simple
                    ' branch, which uses the DtbID, DtbTp and DtbPos of the component.
                    MW = GetTableMW(strCName, CTp, "")
                    BDT.C.MW(i) = MW
                End If
            End If
        End If

        Return MW
    End Function

    ''' <summary>
    ''' Returns the position of DtbName in BDT.C.DtbID; the helpers below treat 0 as not found.
    ''' </summary>
    Public Function GetCompPos(DtbName As String) As Integer
        GetCompPos = GetItemPosition(1, DtbName, BDT.C.DtbID)
    End Function

    Public Function GetWaterPos() As Integer
        Return GetCompPos("Water")
    End Function

    Public Function GetSteamPos() As Integer
        Return GetCompPos("Steam")
    End Function

    ''' <summary>
    ''' Prefers the component named Water and falls back to Steam when Water's position is 0.
    ''' </summary>
    Public Function GetAnyWaterPos() As Integer
        GetAnyWaterPos = GetWaterPos()
        If GetAnyWaterPos = 0 Then GetAnyWaterPos = GetSteamPos()
    End Function

    ''' <summary>
    ''' For concentration bases 10 and above, returns the steam fraction PC/P for stream StrmPos,
    ''' where PC comes from GetSP at the stream temperature and T, P and X come from ParamsS.
    ''' Returns 0 for other bases. CError is set when there is no Steam component, when P is not
    ''' positive, when GetSP fails, or when PC exceeds P.
    ''' </summary>
    Public Function GetSteamMFrac(StrmPos As Integer, InputVals As Boolean, ToBasicSI As Boolean,
                                  ByRef SteamPos As Integer, ByRef CError As Boolean,
                                  ByRef T As Double, ByRef P As Double, ByRef X As Double) As Double
        '   StrmPos    index (L-tok) veze
        '   CError     TRUE ako je greska
        '   SteamPos   delfr kompon. (RefComp) veze
        Dim CB As Integer  'Concentration basis = BasWetMod         
        Dim TP As Integer  'sistemski index stanja con StrmPos      
        '   X       u     konCentracija - koristi se uz TP samo kod concentracija    
        '   T       u     temp stanja                             
        '   P       u     pres stanja                             
        '   InputVals  ulazni podatak                             
        Dim PC As Double   'pressure corrected                     
        Dim X_SP As Double  'conc kor saturation pressure          
        GetSteamMFrac = 0
        CError = False
        SteamPos = 0
        T = 0
        P = 0
        X = 0

        CB = BDT.ConcBas(BDT.MS(StrmPos))
        If CB < 10 Then Exit Function

        SteamPos = GetSteamPos()
        CError = (SteamPos = 0)
        If CError Then Exit Function
        ParamsS(StrmPos, TP, T, P, X, InputVals, ToBasicSI)
        TP = -2 'steam base
        CError = IsLEZero(P)
        If CError Then Exit Function
        PC = GetSP(0, TP, T, CError, False, 0)
        If CError Then Exit Function
        CError = IsGTZero(PC - P)
        If CError Then Exit Function
        ' When the stream's SWetn entry has a positive Var, X scales PC. Example: PC 20000, X 0.5
        ' and P 100000 give 10000/100000 = 0.1.
        If BDT.SWetn(StrmPos).Var > 0 Then PC *= X
        X_SP = PC / P
        GetSteamMFrac = X_SP
    End Function

    ''' <summary>
    ''' Checks that each component in BDT.C has a database ID and a nonzero database position,
    ''' looking up missing positions with LookForCompCounter and storing them back. On failure
    ''' WrongPos holds the index of the failing component, and on success it is 0. Positions stored
    ''' before a failure remain stored.
    ''' </summary>
    Function IsEachDtbNameOK(Optional ByRef WrongPos As Integer = 0) As Boolean
        Dim Cpos As Integer, DtbPos As Integer
        WrongPos = 0
        For Cpos = 1 To BDT.C.n
            WrongPos = Cpos
            If BDT.C.DtbID(Cpos) = "" Then Return False
            DtbPos = BDT.C.DtbPos(Cpos)
            If DtbPos = 0 Then DtbPos = LookForCompCounter(BDT.C.DtbID(Cpos), 0)
            If DtbPos = 0 Then Return False
            BDT.C.DtbPos(Cpos) = DtbPos
        Next
        WrongPos = 0
        Return True
    End Function

    ''' <summary>
    ''' Collects the IDs in DtbID, from index 1, that have no row in column 1 of FCH_Arr, and reads
    ''' their parameters through ReadAllCompParams. Found rows then have columns 0, 2, 3 and 4
    ''' copied into DtbPos, DtbTp, MW and FHeat at the matching index. Nothing is read when every ID
    ''' is already present.
    ''' </summary>
    Public Sub ReadMissCompParams(DtbID() As String, ByRef DtbPos() As Integer,
                                  ByRef DtbTp() As Integer, ByRef MW() As Double,
                                  ByRef FHeat() As Double, ByRef FCH_Arr(,) As String)
        Dim DtbID2() As String = {}
        Dim DtbPos2() As Integer = {}
        Dim DtbTp2() As Integer = {}
        Dim MW2() As Double = {}
        Dim FHeat2() As Double = {}
        Dim iPos As Integer
        Dim iP As Integer, iPos1 As Integer
        Dim iC As Integer
        Dim j As Integer
        iC = 0
        For j = 1 To DtbID.GetUpperBound(0)
            iPos = GetMatrixRowIdx(1, DtbID(j), FCH_Arr, 1) 'dtbid je u koloni 1
            If iPos = 0 Then
                iC += 1
                ' The collected arrays grow one slot per missing ID and are used from index 1,
                ' like the input arrays.
                ReDim Preserve DtbID2(iC), DtbPos2(iC), DtbTp2(iC), MW2(iC), FHeat2(iC)
                DtbID2(iC) = DtbID(j)
            End If
        Next
        If iC = 0 Then Exit Sub

        Call ReadAllCompParams(DtbID2, DtbPos2, DtbTp2, MW2, FHeat2, FCH_Arr)

        For j = 1 To iC
            ' The search runs again after ReadAllCompParams, and an ID that still has no row is
            ' skipped.
            iPos = GetMatrixRowIdx(1, DtbID2(j), FCH_Arr, 1) 'dtbid je u koloni 1
            If iPos > 0 Then
                iPos1 = GetItemPosition(1, DtbID2(j), DtbID)
                If iPos1 > 0 Then
                    DtbPos(iPos1) = CInt(Val(FCH_Arr(iPos, 0))) 'ovo = iPos  uvijek po istom redu
                    ' The ID itself is replaced from FCH.Comp rather than from FCH_Arr.
                    DtbID(iPos1) = FCH.Comp(iPos, 1)
                    DtbTp(iPos1) = CInt(Val(FCH_Arr(iPos, 2)))
                    MW(iPos1) = Val(FCH_Arr(iPos, 3))
                    FHeat(iPos1) = Val(FCH_Arr(iPos, 4))
                End If
            End If
        Next
    End Sub
#End Region

End Module
End Namespace
