' Computes stream physical properties (density, viscosity, enthalpy and heat capacity), as well as
' component heat capacity and pure-component density, by dispatching on a negative model or
' function code to model-specific routines. Density and viscosity first honour a per-stream
' override: a variable (Var) or a user-defined expression (UDE). A model is used only when neither
' is set. The top-level getters fill the shared CE record with quantity, temperature, pressure and
' stream ID before evaluating. They pass failures to AppendError on RF.LOG and return 0. Component
' and mixture routines temporarily rewrite the shared BDT concentration data to a pure or
' water-free composition and restore it from clones taken beforehand, so each save must be paired
' with its restore.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System
Imports System.Math
Imports VBMath = Microsoft.VisualBasic.VBMath
Namespace Torlafen.Net
Partial Module M40_FCH
    ''' <summary>
    ''' Returns a component's heat capacity per unit molar mass, using the five coefficients stored
    ''' for CompPos in utpTHP.
    ''' </summary>
    Public Function CalcHCapacityIGas(ByVal CompPos As Integer, ByVal T As Double, ByRef utpTHP As TypeTHP, ByRef CError As Boolean) As Double
        ' CError stays True on both early exits below and is cleared only when the coefficient sum
        ' proves non-zero.
        CError = True
        'UPGRADE_WARNING: Couldn't resolve default property of object utpTHP.b(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        If Not IsArrayOK(utpTHP.b) Then Return 0

        Dim A As Double, b As Double, C As Double, D As Double, E As Double, Tmin As Double, Tmax As Double
        Dim CV As Double, Compound As String, isWater As Boolean
        With utpTHP
            ' The coefficients shift by one letter: .b feeds A, the constant term of the
            ' GetApiEq7A1_1_2 polynomial, and .f feeds E, its T^4 term.
            A = .b(CompPos)
            b = .C(CompPos)
            C = .D(CompPos)
            D = .E(CompPos)
            E = .f(CompPos)
        End With
        'UPGRADE_WARNING: Couldn't resolve default property of object utpTHP.f(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        CError = IsEQZero(Abs(A) + Abs(b) + Abs(C) + Abs(D) + Abs(E))
        ' An all-zero coefficient set means the component has no usable data, so 0 is returned
        ' with CError True.
        If CError Then Return 0
        'UPGRADE_WARNING: Couldn't resolve default property of object utpTHP.CName(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        Compound = utpTHP.CName(CompPos)
        ' Water and steam are recognised by exact, case-sensitive name and use the steam routine
        ' instead of the polynomial.
        isWater = Compound = "Water" OrElse Compound = "Steam"
        ' The steam value is multiplied by 1000 and MW here and divided by MW on return, so the
        ' water result is the steam routine's value times 1000.
        If isWater Then
            Dim iError As Integer
            ' Only a missing-value result from GetHCapacISteam counts as a failure here; iError is
            ' not inspected.
            CV = GetHCapacISteam(T, iError)
            If IsValMissing(CV) Then
                CError = True
                CV = 0
                Return 0
            End If
            'UPGRADE_WARNING: Couldn't resolve default property of object utpTHP.MW(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            CV = CV * 1000 * utpTHP.MW(CompPos)
        Else
            CV = GetApiEq7A1_1_2(A, b, C, D, E, T)
            'UPGRADE_WARNING: Couldn't resolve default property of object utpTHP.Tmin(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            Tmin = utpTHP.Tmin(CompPos)
            'UPGRADE_WARNING: Couldn't resolve default property of object utpTHP.Tmax(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            Tmax = utpTHP.Tmax(CompPos)
            ' Tmin and Tmax clamp the evaluation temperature, and a zero limit means no bound.
            ' Example: with Tmin 200 and T 150, the polynomial is evaluated at 200, so
            ' temperatures outside the range get the edge value.
            If IsNonZero(Tmin) AndAlso IsLTZero(T - Tmin) Then CV = GetApiEq7A1_1_2(A, b, C, D, E, Tmin)
            If IsNonZero(Tmax) AndAlso IsGTZero(T - Tmax) Then CV = GetApiEq7A1_1_2(A, b, C, D, E, Tmax)
        End If
        'UPGRADE_WARNING: Couldn't resolve default property of object utpTHP.MW(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        Return CV / utpTHP.MW(CompPos)
    End Function
    ''' <summary>
    ''' Horner evaluation of A + bT + CT^2 + DT^3 + ET^4 + fT^5.
    ''' </summary>
    Public Function GetApiEq7A1_1_1(ByVal A As Double, ByVal b As Double, ByVal C As Double, ByVal D As Double, ByVal E As Double, ByVal f As Double, ByVal T As Double) As Double
        Return ((((f * T + E) * T + D) * T + C) * T + b) * T + A
    End Function
    ''' <summary>
    ''' Derivative with respect to T of the GetApiEq7A1_1_1 polynomial, b + 2CT + 3DT^2 + 4ET^3 +
    ''' 5fT^4, in Horner form. Example: b=1, C=2, the rest 0 and T=10 give 1 + 40 = 41.
    ''' </summary>
    Public Function GetApiEq7A1_1_2(ByVal b As Double, ByVal C As Double, ByVal D As Double, ByVal E As Double, ByVal f As Double, ByVal T As Double) As Double
        Return (((5 * f * T + 4 * E) * T + 3 * D) * T + 2 * C) * T + b
    End Function
    ''' <summary>
    ''' Integral of the GetApiEq7A1_1_2 polynomial divided by T: b·ln T + 2CT + 1.5DT^2 + (4/3)ET^3
    ''' + 1.25fT^4 + g, with g as the integration constant. Log is the natural logarithm, so T must
    ''' be positive.
    ''' </summary>
    Public Function GetApiEq7A1_1_3(ByVal b As Double, ByVal C As Double, ByVal D As Double, ByVal E As Double, ByVal f As Double, ByVal g As Double, ByVal T As Double) As Double
        Return (((5 * f * T / 4 + 4 * E / 3) * T + 3 * D / 2) * T + 2 * C) * T + b * Log(T) + g
    End Function
    ''' <summary>
    ''' Density with fixed precedence: a stream variable, then a user-defined expression converted
    ''' from the user density unit to KG/M^3, then the model through GetStrmDensM. Only the model
    ''' path can set CError or Wetn; the override paths return with Wetn 0.
    ''' </summary>
    Public Function GetStrmDens(ByVal StrmPos As Integer, ByVal ModelPos As Integer, ByVal T As Double, ByVal P As Double, ByVal X As Double, ByRef Wetn As Double, ByRef CError As Boolean, Optional ByVal InputVals As Boolean = False) As Double
        Dim Dens As Double
        CError = False
        ' The CE fields describe this request for AppendError, so they are set before any
        ' evaluation that can fail.
        CE.ErrNum = 0
        CE.Quantity = "Density"
        CE.Temp = T
        CE.Pres = P
        CE.StrmID = BDT.Strm.ID(StrmPos)
        Dens = 0
        Wetn = 0
        If BDT.SDens(StrmPos).Var > 0 Then
            Dens = GetVarValue("V", BDT.SDens(StrmPos).Var, 0, InputVals)
        ElseIf BDT.SDens(StrmPos).UDE > 0 Then
            Dim iUDS As Integer = BDT.SDens(StrmPos).UDE
            Dens = GetRhsUDF(iUDS, False, InputVals)
            'UPGRADE_WARNING: Couldn't resolve default property of object BDT.U.Dens. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            Dens = RecalcD(BDT.U.Dens, "KG/M^3", Dens)
        Else
            Dens = GetStrmDensM(StrmPos, ModelPos, T, P, X, Wetn, CError, InputVals)
        End If
        If CError Then
            AppendError(RF.LOG, CError, Nothing)
            Return 0
        Else
            Return Dens
        End If
    End Function

    ''' <summary>
    ''' Codes -16 to -6 go to the non-water routine and -5 to -1 to the water routine, which alone
    ''' reports wetness. Zero sets CError. Positive codes and codes below -16 return 0 without
    ''' changing CError, so callers clear it beforehand, as GetStrmDens does.
    ''' </summary>
    Public Function GetStrmDensM(ByVal StrmPos As Integer, ByVal ModelPos As Integer, ByVal T As Double, ByVal P As Double, ByVal X As Double, ByRef Wetn As Double, ByRef CError As Boolean, Optional ByVal InputVals As Boolean = False) As Double
        Dim Dens As Double, Wet As Double
        Dens = 0 : Wetn = 0 : Wet = 0
        Select Case ModelPos
            Case Is > 0
                Return 0
            Case 0
                CError = True
                Return 0
            Case -16 To -6
                Dens = GetDensNonWater(StrmPos, ModelPos, T, P, CError, InputVals, False)
            Case -5 To -1
                Dens = GetDensWater(ModelPos, T, P, X, Wet, CError)
            Case Else
                ErrBeep()
                Return 0
        End Select
        Wetn = Wet
        Return Dens
    End Function
    ''' <summary>
    ''' Mixture density is the concentration-weighted sum of pure-component densities from
    ''' GetCompDensPure. MWm is that sum divided by the sum of Conc*density/MW. Example: Conc 0.5
    ''' and 0.5, densities 1000 and 800, and MW 18 and 100 give DensMix 900 and wm 27.78 + 4 =
    ''' 31.78, so MWm is about 28.3.
    ''' </summary>
    Public Function GetCompDensMix(ByVal StrmPos As Integer, ByVal ModelPos As Integer, ByVal InputVals As Boolean, ByVal ToBasicSI As Boolean, ByVal T As Double, ByVal P As Double, ByVal X As Double, ByRef CError As Boolean, Optional ByRef MWm As Double = 0) As Double
        Dim c As Integer, iError As Integer
        Dim CompDens As Double, DensMix As Double, wm As Double
        Dim Conc(-1) As Double, Wt() As Double
        DensMix = 0 : MWm = 0
        CError = False
        ' When ID holds more entries than n and the stream uses basis 2, SwapVirtValues runs
        ' before MakeConcVector and again after it, so the swap only affects building Conc.
        If UBound(BDT.A.ID) > BDT.A.n Then
            If BDT.ConcBas(BDT.MS(Abs(StrmPos))) = 2 Then SwapVirtValues()
        End If
        MakeConcVector(StrmPos, InputVals, Conc)
        If UBound(BDT.A.ID) > BDT.A.n Then
            If BDT.ConcBas(BDT.MS(Abs(StrmPos))) = 2 Then SwapVirtValues()
        End If
        If ToBasicSI Then
            ' Converts each concentration from the user unit to a fraction when ToBasicSI is
            ' requested.
            For c = 1 To BDT.C.n
                'UPGRADE_WARNING: Couldn't resolve default property of object BDT.U.Conc. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                Conc(c) = RecalcC(BDT.U.Conc, "%/100", Conc(c))
            Next c
        End If
        ReconcConc(Conc)
        iError = 0
        ProvideMW(iError)
        If ModelPos = 0 Then ParamsS(StrmPos, ModelPos, T, P, X, False, False)
        ' Wt is indexed 1..n like the components, and slot 0 stays unused.
        ReDim Wt(BDT.C.n)
        wm = 0
        For c = 1 To BDT.C.n
            ' A non-zero iError from ProvideMW ends the loop before any component is added, which
            ' leaves wm at 0 and reports error 206 below.
            If iError Then Exit For
            ' Components with zero molar mass are skipped, since their weight term would divide by
            ' zero.
            If IsNonZero(BDT.C.MW(c)) Then
                CompDens = GetCompDensPure(StrmPos, c, ModelPos, InputVals, T, P, X, CError)
                ' A failed pure density aborts the mixture only when that component is actually
                ' present.
                If CError AndAlso IsNonZero(Conc(c)) Then Return 0
                Wt(c) = Conc(c) * CompDens / BDT.C.MW(c)
                wm = wm + Wt(c)
                DensMix = DensMix + Conc(c) * CompDens
            End If
        Next c
        ' A wm at or below zero means no component contributed, so MWm cannot be formed.
        If IsLEZero(wm) Then
            CE.ErrNum = 206
            CError = True
            Return 0
        End If
        MWm = DensMix / wm
        Return DensMix
    End Function

    ''' <summary>
    ''' Treats the stream as a water phase plus a water-free remainder, takes each phase density
    ''' from its own model, and combines the two by mass fractions. Overrides and the water-only,
    ''' ideal-gas and brine models return early through their own routines.
    ''' </summary>
    Public Function GetStrmDensWMix(ByVal StrmPos As Integer, ByVal ModelPos As Integer, ByVal t As Double, ByVal P As Double, ByVal x As Double, ByRef Wetn As Double, ByRef CError As Boolean, Optional ByVal InputVals As Boolean = False) As Double
        Const IGASPOS As Integer = -15
        Const BRINEPOS As Integer = -16

        Dim Compound As TypeC
        Dim Dens As Double, DensIGas As Double
        Dim c As Integer, iWater As Integer, WaterConc As Double, MW2 As Double
        Dim iPh As Integer, DensW As Double
        Dim iError As Integer, DensHC As Double, Conc As Double, Wet As Double
        Dim CMp() As Double
        Dim Wpct As Double, wm As Double, Wtp() As Double, Xp() As Double
        ' BDT.C is cloned because the stream's water entries are zeroed below; the clone is
        ' restored before the mixing step.
        Compound = CloneObj(BDT.C)
        Dens = 0 : Wetn = 0
        CError = False
        If BDT.SDens(StrmPos).Var > 0 Then
            Dens = GetVarValue("V", BDT.SDens(StrmPos).Var, 0, InputVals)
            Return Dens
        End If
        If BDT.SDens(StrmPos).UDE > 0 Then
            Dim iUDS As Integer = BDT.SDens(StrmPos).UDE
            Dens = GetRhsUDF(iUDS, False, InputVals)
            'UPGRADE_WARNING: Couldn't resolve default property of object BDT.U.Dens. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            Dens = RecalcD(BDT.U.Dens, "KG/M^3", Dens)
            Return Dens
        End If
        If ModelPos = 0 Then ParamsS(StrmPos, ModelPos, t, P, x, InputVals, Not BDT.BasicSI)
        ' Only model codes -16 to -1 are accepted.
        If ModelPos > -1 Or ModelPos < BRINEPOS Then
            CError = True
            Return 0
        End If
        ReDim CMp(-1)
        Dim ConcBas As Integer
        'UPGRADE_WARNING: Couldn't resolve default property of object BDT.ConcBas(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        ConcBas = BDT.ConcBas(BDT.MS(StrmPos))
        Select Case ModelPos
            Case -5 To -1
                Dens = GetDensWater(ModelPos, t, P, x, Wet, CError)
                Wetn = Wet
                Return Dens
            Case -14 To -6
                iWater = GetWaterPos()
            Case IGASPOS
                iWater = GetAnyWaterPos()
                DensIGas = BDT.C.MW(iWater) * GetIGasDens(P, t, iError)
                ' CError takes the integer iError; under Option Strict Off any non-zero code
                ' becomes True.
                CError = iError
                If Not CError Then
                    WaterConc = GetVectSum(1, CMp, 0)
                    ' DissolveMixtures fills CMp with the stream's component concentrations, which
                    ' GetDensIGas then uses.
                    DissolveMixtures(StrmPos, InputVals, CMp)
                    Dens = GetDensIGas(StrmPos, CMp, t, P, CError)
                End If
                Return Dens
            Case BRINEPOS
                Dens = GetDensBrine(StrmPos, t, P, CError, InputVals)
                Return Dens
        End Select
        DissolveMixtures(StrmPos, InputVals, CMp)
        ' WettingStream reports the water-bearing phase index iPh and its share Wpct. A zero share
        ' falls back to the free water component's concentration.
        WettingStream(StrmPos, InputVals, Not BDT.BasicSI, iPh, Wpct, CError, CMp)
        iWater = GetWaterPos()
        If IsEQZero(Wpct) Then
            iPh = iWater
            Wpct = CMp(iPh)
        End If
        If iPh > 0 Then
            DensW = GetDensWater(-3, t, P, x, Wet, CError)
            ' A stream that is all water returns the water density directly, before any shared
            ' data is changed.
            If IsEQZero(1 - Wpct) Then Dens = DensW : Return Dens
            MW2 = BDT.C.MW(iPh)
            ' The water share is removed from CMp and from the stream's input and output values.
            ' The remainder is divided by 1 - Wpct to renormalise it. Example: Wpct 0.2 turns a
            ' remaining 0.4 into 0.5.
            CMp(iPh) = 0
            BDT.C.InV(BDT.MS(StrmPos), iPh) = 0
            BDT.C.OutV(BDT.MS(StrmPos), iPh) = 0
            For c = 1 To BDT.C.n
                CMp(c) = CMp(c) / (1 - Wpct)
            Next c
        Else
            ' With no water phase, Wpct 0 makes the water terms vanish, and the result reduces to
            ' DensHC.
            Wpct = 0
        End If
        ' Remainder density: GetDensPetro for -7 and -6, GetDensHC for -12 to -8, GetDensSRK for
        ' -13 and GetDensNG for -14.
        Select Case ModelPos
            Case -7 To -6
                DensHC = GetDensPetro(StrmPos, ModelPos, CMp, t, P, CError)
            Case -12 To -8
                DensHC = GetDensHC(StrmPos, ModelPos, CMp, t, P, CError, InputVals, False)
            Case -13
                DensHC = GetDensSRK(StrmPos, CMp, t, P, Conc, CError, InputVals, False)
            Case -14
                DensHC = GetDensNG(StrmPos, CMp, t, P, CError)
            Case IGASPOS
                DensHC = GetDensIGas(StrmPos, CMp, t, P, CError)
        End Select
        ' Restores the component data whose water entries were zeroed above.
        BDT.C = CloneObj(Compound)
        Dim MW As Double, Dphm As Double
        CalcStreamMW(CMp, MW, CError)
        ReDim Wtp(2), Xp(2)
        ' wm weights each share by its molar mass, turning Wpct into the water mass fraction
        ' Wtp(1). Dphm is the mixture's specific volume and Xp are volume fractions, so Dens
        ' equals 1/Dphm. Example: Wpct 0.5, MW 18 and 100, and densities 1000 and 800 give Wtp
        ' 0.153 and 0.847, Dphm 0.001212 and Dens about 825.
        wm = Wpct * MW2 + (1 - Wpct) * MW
        Wtp(1) = Wpct * MW2 / wm
        Wtp(2) = (1 - Wpct) * MW / wm
        If IsGTZero(DensW) Then Dphm = Wtp(1) / DensW
        If IsGTZero(DensHC) Then Dphm = Dphm + Wtp(2) / DensHC
        If IsGTZero(DensW) Then Xp(1) = Wtp(1) / DensW / Dphm
        If IsGTZero(DensHC) Then Xp(2) = Wtp(2) / DensHC / Dphm
        Dens = (Xp(1) * DensW + Xp(2) * DensHC) / (Xp(1) + Xp(2))
        ' The returned flag depends only on the sign of the mixture density.
        CError = IsLEZero(Dens)
        Return Dens
    End Function

    ''' <summary>
    ''' Returns the density of one component alone. It temporarily makes the stream a pure ConcPos
    ''' stream on basis 1 and evaluates GetStrmDensM. Water under non-ideal-gas models, and water or
    ''' steam under ideal-gas model -15, are answered directly before any shared data is touched.
    ''' </summary>
    Public Function GetCompDensPure(ByVal StrmPos As Integer, ByVal ConcPos As Integer, ByVal ModelPos As Integer, ByVal InputVals As Boolean, ByVal t As Double, ByVal P As Double, ByVal x As Double, ByRef CError As Boolean) As Double
        'This function is intended to be called from ContSolver.CompDensOrVisc & GetCompDensMix only
        Dim iWater As Integer, iSteam As Integer
        Dim c As Integer, iError As Integer
        Dim CompND As TypeC, ConcBas As Integer
        Dim WaterDens As Double, XsV As Double, XsFr As Double
        ' The clone and the saved basis are put back at ErrHandler. Both the normal path and any
        ' runtime error reach it, so the caller's composition survives either way.
        CompND = CloneObj(BDT.C)
        ConcBas = BDT.ConcBas(BDT.MS(StrmPos))
        On Error GoTo ErrHandler
        CError = False
        GetCompDensPure = 0 : WaterDens = 0
        If ModelPos = 0 Then ParamsS(StrmPos, ModelPos, t, P, x, InputVals, Not BDT.BasicSI)
        iWater = GetWaterPos()
        iSteam = GetSteamPos()
        If ModelPos <> -15 Then
            If iWater = ConcPos Then
                XsFr = GetVarValue("C", BDT.MS(StrmPos), iWater, InputVals)
                If IsNonZero(XsFr) Then
                    WaterDens = GetDensWater(-3, t, P, x, XsV, CError)
                    ' The water density is used only when the water model reports positive XsV and
                    ' no error; otherwise the general pure-stream path below runs.
                    If Not CError And IsGTZero(XsV) Then Return WaterDens
                End If
            End If
        Else
            If iSteam = ConcPos Or iWater = ConcPos Then
                ' Ideal-gas molar density times molar mass. A non-zero iError sets CError, which
                ' is then cleared, and execution falls through to the general path.
                GetCompDensPure = BDT.C.MW(ConcPos) * GetIGasDens(P, t, iError)
                CError = iError
                If Not CError Then Exit Function
            End If
        End If
        CError = False
        BDT.ConcBas(BDT.MS(StrmPos)) = 1
        ' Every concentration is zeroed and typed ValTP.f, then ConcPos is set to 1, so the model
        ' sees a pure component.
        For c = 1 To BDT.C.n
            SetVarValue("C", BDT.MS(StrmPos), c, 0, InputVals)
            BDT.C.Tp(BDT.MS(StrmPos), c) = ValTP.f
        Next c
        SetVarValue("C", BDT.MS(StrmPos), ConcPos, 1, InputVals)
        ' No Exit Function precedes ErrHandler, so execution continues into the restore.
        GetCompDensPure = GetStrmDensM(StrmPos, ModelPos, t, P, x, 0, CError, InputVals)
ErrHandler:
        BDT.ConcBas(BDT.MS(StrmPos)) = ConcBas
        BDT.C = CloneObj(CompND)
        If Err.Number Then
            GetCompDensPure = 0
            CError = True
        End If
    End Function
    ''' <summary>
    ''' Uses the same pure-component approach as GetCompDensPure, but also saves and restores ELM,
    ''' and calls ParamsS with zero T, P and x when ModelPos is 0. A ConcPos of 0 is answered with
    ''' the water density from model -3.
    ''' </summary>
    Public Function GetCompDens(ByVal StrmPos As Integer, ByVal ConcPos As Integer, ByVal ModelPos As Integer, ByVal InputVals As Boolean, ByVal T As Double, ByVal P As Double, ByVal X As Double, ByRef CError As Boolean) As Double
        Dim c As Integer, Dens As Double, iWater As Integer
        Dim CompND As TypeC, ELMm As TypeELM, ConcBas As Integer
        CError = False
        ConcBas = BDT.ConcBas(BDT.MS(StrmPos))
        Dens = 0
        iWater = 0
        If ConcPos = iWater Then
            Dens = GetDensWater(-3, T, P, X, 0, CError)
            Return Dens
        End If
        If ModelPos = 0 Then ParamsS(StrmPos, ModelPos, 0, 0, 0, False, False)
        CompND = CloneObj(BDT.C) : ELMm = CloneObj(ELM)
        ' Basis 1 with only ConcPos set to 1 gives a pure stream. The clones taken above are
        ' reapplied after the model call.
        BDT.ConcBas(BDT.MS(StrmPos)) = 1
        For c = 1 To BDT.C.n
            SetVarValue("C", BDT.MS(StrmPos), c, 0, InputVals)
            BDT.C.Tp(BDT.MS(StrmPos), c) = ValTP.f
        Next c
        SetVarValue("C", BDT.MS(StrmPos), ConcPos, 1, InputVals)
        Dens = GetStrmDensM(StrmPos, ModelPos, T, P, X, 0, CError, InputVals)
        ELM = CloneObj(ELMm)
        BDT.C = CloneObj(CompND)
        BDT.ConcBas(BDT.MS(StrmPos)) = ConcBas

        Return Dens
    End Function

    ''' <summary>
    ''' Viscosity with the same precedence as GetStrmDens: variable, then user-defined expression
    ''' converted to PAS, then model. The override paths take density and wetness from GetStrmDens
    ''' with InputVals False. The model paths get them from the viscosity routines.
    ''' </summary>
    Public Function GetStrmVisc(ByVal StrmPos As Integer, ByVal ModelPos As Integer, ByVal T As Double, ByVal P As Double, ByVal X As Double, ByRef Wetn As Double, ByRef Dens As Double, ByRef CError As Boolean, Optional ByVal InputVals As Boolean = False) As Double
        Dim Visc As Double, Wet As Double
        CError = False
        CE.ErrNum = 0
        CE.Quantity = "Viscosity"
        CE.Temp = T
        CE.Pres = P
        'UPGRADE_WARNING: Couldn't resolve default property of object BDT.Strm.ID(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        CE.StrmID = BDT.Strm.ID(StrmPos)
        Dens = 0
        Wetn = 0
        Visc = 0 : Wet = 0
        If BDT.SVisc(StrmPos).Var > 0 Then
            ' The variable's output value is used as is, with no unit conversion.
            Visc = BDT.A.OutV(BDT.SVisc(StrmPos).Var)
            Dens = GetStrmDens(StrmPos, ModelPos, T, P, X, Wet, CError, False) 'GetRhoP
        ElseIf BDT.SVisc(StrmPos).UDE > 0 Then
            Dim iUDS As Integer = BDT.SVisc(StrmPos).UDE
            Visc = GetRhsUDF(iUDS, False, False)
            'UPGRADE_WARNING: Couldn't resolve default property of object BDT.U.Visc. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            Visc = RecalcDV(BDT.U.Visc, "PAS", Visc)
            Dens = GetStrmDens(StrmPos, ModelPos, T, P, X, Wet, CError, False) 'GetRhoP
        Else
            Select Case ModelPos
                ' Exit Function returns the unassigned result 0; only code 0 sets CError here.
                Case Is > 0
                    Exit Function
                Case 0
                    ErrBeep()
                    CError = True
                    Exit Function
                Case -16 To -6
                    Visc = GetViscNonWater(StrmPos, ModelPos, T, P, Dens, CError, InputVals, False)
                Case -5 To -1
                    Visc = GetViscWater(ModelPos, T, P, X, Wet, Dens, CError)
                Case Else
                    ErrBeep()
                    Exit Function
            End Select
        End If
        ' On failure, all three outputs are zeroed together so no partial result reaches the
        ' caller.
        If CError Then
            AppendError(RF.LOG, CError, Nothing)
            Dens = 0 : Visc = 0 : Wet = 0
        End If
        Wetn = Wet
        Return Visc
    End Function

    ''' <summary>
    ''' Handles streams on a concentration basis of 10 or more by converting them with
    ''' RecalcStrmConcs to concentration, balance and flow basis 1, evaluating viscosity, and then
    ''' restoring everything. ParamsS is called first with the locals ModelPos, T, P and x, which
    ''' are then passed to GetStrmVisc.
    ''' </summary>
    Public Function GetWStrmVisc(ByVal StrmPos As Integer, ByVal InputVals As Boolean, ByVal ToBasicSI As Boolean, ByRef Dens As Double, ByRef CError As Boolean) As Double
        Dim WVisc As Double, ConcBas As Integer, FlowBas As Integer, BalBas As Integer
        Dim ModelPos As Integer, T As Double, P As Double, x As Double
        Dim Compound As TypeC, ELMm As TypeELM, AsIs As Boolean, ConvError As Boolean
        Dens = 0
        ParamsS(StrmPos, ModelPos, T, P, x, InputVals, ToBasicSI)
        'UPGRADE_WARNING: Couldn't resolve default property of object BDT.SDens(StrmPos).Var. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        If BDT.SDens(StrmPos).Var > 0 Then GoTo 325
        'UPGRADE_WARNING: Couldn't resolve default property of object BDT.SDens(StrmPos).UDE. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        If BDT.SDens(StrmPos).UDE > 0 Then GoTo 325
        ' Density overrides and water models -5 to -1 skip the conversion and jump straight to
        ' label 325.
        If ModelPos >= -5 And ModelPos < 0 Then GoTo 325
        ' The clones and saved bases are taken only here, and AsIs marks that they must be put
        ' back after evaluation.
        If BDT.ConcBas(BDT.MS(StrmPos)) >= 10 Then
            Compound = CloneObj(BDT.C) : ELMm = CloneObj(ELM)
            BalBas = BDT.BalBas : FlowBas = BDT.FlowBas(StrmPos) : ConcBas = BDT.ConcBas(BDT.MS(StrmPos))
            BDT.BalBas = 1 : BDT.FlowBas(StrmPos) = 1
            RecalcStrmConcs(StrmPos, InputVals, ToBasicSI, CError)
            ' A conversion failure skips the viscosity call, and the function then returns 0 with
            ' CError set.
            ConvError = CError
            BDT.ConcBas(BDT.MS(StrmPos)) = 1
            AsIs = True
        End If
325:    If Not ConvError Then WVisc = GetStrmVisc(StrmPos, ModelPos, T, P, x, 0, Dens, CError, InputVals)
        ' Restores the caller's bases and component data, undoing the conversion above.
        If AsIs Then
            BDT.FlowBas(StrmPos) = FlowBas : BDT.ConcBas(BDT.MS(StrmPos)) = ConcBas : BDT.BalBas = BalBas
            BDT.C = CloneObj(Compound) : ELM = CloneObj(ELMm)
        End If
        If CError Then Return 0
        Return WVisc
    End Function

    ''' <summary>
    ''' Enthalpy by function code. Positive codes are custom functions; -5 to -1 are water, -6
    ''' petroleum, -7 HC, -8 ideal gas, -9 SRK in mode 1 and -10 brine. These codes differ from the
    ''' density model codes, where -8 falls in the non-water range.
    ''' </summary>
    Public Function GetStrmEnth(ByVal StrmPos As Integer, ByVal FuncPos As Integer, ByVal T As Double, ByVal P As Double, ByVal X As Double, ByRef CError As Boolean, Optional ByVal InputVals As Boolean = False, Optional ByVal ToBasicSI As Boolean = False) As Double
        Dim Enth As Double, A As Double, b As Double, C As Double
        CError = False
        CE.ErrNum = 0
        CE.Quantity = "Enthalpy"
        CE.Temp = T
        CE.Pres = P
        'UPGRADE_WARNING: Couldn't resolve default property of object BDT.Strm.ID(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        CE.StrmID = BDT.Strm.ID(StrmPos)
        Enth = 0
        Select Case FuncPos
            Case Is > 0
                Enth = GetEnthCustom(FuncPos, T, P, C, CError)
            Case 0
                ErrBeep()
                CError = True
            Case -5 To -1
                Enth = GetEnthWater(FuncPos, T, P, X, C, CError, 0)
            Case -6
                Enth = GetEnthPetro(StrmPos, T, P, C, CError, InputVals, False)
            Case -7
                Enth = GetEnthHC(StrmPos, T, P, C, CError, InputVals, ToBasicSI)
            Case -8
                Enth = GetEnthIGas(StrmPos, T, P, C, A, CError, InputVals, ToBasicSI)
            Case -9
                Enth = GetEnthSRK(StrmPos, 1, T, P, b, C, CError, InputVals, ToBasicSI)    'Get Enth and Entr first
            Case -10
                Enth = GetEnthBrine(StrmPos, T, P, CError, InputVals)
            Case Else
                ErrBeep()
                CError = True
        End Select
        ' Errors are logged here and reported as 0.
        If CError Then
            AppendError(RF.LOG, CError, Nothing)
            Return 0
        Else
            Return Enth
        End If
    End Function

    ''' <summary>
    ''' For water code -3 in the two-phase region, averages two water evaluations. Every other code
    ''' goes straight to GetStrmEnth.
    ''' </summary>
    Public Function GetStrmEnthX(ByVal StrmPos As Integer, ByVal FuncPos As Integer, ByVal T As Double, ByVal P As Double, ByVal X As Double, ByRef CError As Boolean, Optional ByVal InputVals As Boolean = False, Optional ByVal ToBasicSI As Boolean = False) As Double
        Dim H As Double, H1 As Double, H2 As Double
        GetStrmEnthX = 0
        Select Case FuncPos
            Case -3
                Dim Tcc As Double, Pcc As Double
                ' CritWater fills Tcc and Pcc, the limits for the subcritical test below.
                CritWater(Tcc, Pcc, 0, 0, 0)             '45_Api2005
                H = GetStrmEnth(StrmPos, FuncPos, T, P, 0, CError, InputVals, ToBasicSI)
                If Not CError Then GetStrmEnthX = H
                ' H is replaced only when T and P are both below critical and X lies strictly
                ' between 0 and 1. If X is at or below 0, or at or above 1, H is kept.
                If IsLTZero(T - Tcc) And IsLTZero(P - Pcc) Then
                    If IsLEZero(X) Then
                    ElseIf IsLEZero(1 - X) Then
                    Else
                        ' H1 uses code -1 with T passed as 0, and H2 uses code -2 with P passed as
                        ' 0. The result is their plain mean (1000 and 1200 give 1100), and X only
                        ' selects this branch. If H1 fails, H2 is not computed.
                        H1 = GetStrmEnth(StrmPos, -1, 0, P, X, CError, InputVals, ToBasicSI)
                        If Not CError Then
                            GetStrmEnthX = H1
                            H2 = GetStrmEnth(StrmPos, -2, T, 0, X, CError, InputVals, ToBasicSI)
                        End If
                        If Not CError Then GetStrmEnthX = (H1 + H2) / 2
                    End If
                End If
            Case Else
                GetStrmEnthX = GetStrmEnth(StrmPos, FuncPos, T, P, X, CError, InputVals, ToBasicSI)
        End Select
        If CError Then
            AppendError(RF.LOG, CError, Nothing)
            Return 0
        Else
            Return GetStrmEnthX
        End If
    End Function
    ''' <summary>
    ''' Heat capacity with the same function codes as GetStrmEnth. Where no direct routine exists,
    ''' it is the backward difference H(T) - H(T-1); for example, H 500 at 300 and 480 at 299 give
    ''' 20. Water, SRK mode 2 and brine return a heat capacity directly.
    ''' </summary>
    Public Function GetStrmHCapac(ByVal StrmPos As Integer, ByVal FuncPos As Integer, ByVal T As Double, ByVal P As Double, ByVal X As Double, ByRef CError As Boolean, Optional ByVal InputVals As Boolean = False, Optional ByVal ToBasicSI As Boolean = False) As Double
        Dim Cp As Double, A As Double, b As Double, C As Double
        CError = False
        CE.ErrNum = 0
        CE.Quantity = "Heat capacity"
        CE.Temp = T
        CE.Pres = P
        'UPGRADE_WARNING: Couldn't resolve default property of object BDT.Strm.ID(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        CE.StrmID = BDT.Strm.ID(StrmPos)
        Cp = 0
        Select Case FuncPos
            Case Is > 0
                Cp = GetEnthCustom(FuncPos, T, P, C, CError)
                ' The lower point is T - 1, so the difference is already per unit temperature and
                ' needs no division.
                Cp = Cp - GetEnthCustom(FuncPos, T - 1, P, 0, CError)
            Case 0
                ErrBeep()
                CError = True
            Case -5 To -1
                Cp = GetHCapacWater(FuncPos, T, P, X, CError)
            Case -6
                Cp = GetEnthPetro(StrmPos, T, P, C, CError, InputVals, False)
                Cp = Cp - GetEnthPetro(StrmPos, T - 1, P, C, CError, InputVals, False)
            Case -7
                Cp = GetEnthHC(StrmPos, T, P, C, CError, InputVals, ToBasicSI)
                Cp = Cp - GetEnthHC(StrmPos, T - 1, P, C, CError, InputVals, ToBasicSI)
            Case -8
                Cp = GetEnthIGas(StrmPos, T, P, C, A, CError, InputVals, ToBasicSI)
                Cp = Cp - GetEnthIGas(StrmPos, T - 1, P, C, A, CError, InputVals, ToBasicSI)
            Case -9
                Cp = GetEnthSRK(StrmPos, 2, T, P, b, C, CError, InputVals, ToBasicSI)    'Get Enth and Entr first
            Case -10
                Cp = GetHCapacityBrine(StrmPos, T, P, CError, InputVals)
            Case Else
                ErrBeep()
                CError = True
        End Select
        If CError Then
            AppendError(RF.LOG, CError, Nothing)
            Return 0
        Else
            Return Cp
        End If
    End Function

End Module
End Namespace
