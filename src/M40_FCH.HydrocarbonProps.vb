' Computes hydrocarbon properties for the M40_FCH module. It gives mixture density and pure or
' mixture viscosity chosen by a negative model code, a natural-gas reduced density and
' compressibility, resizing of the parallel property arrays, lookups of linked concentration and
' FHeat values in BDT, and lower temperature and pressure limits. IsViscMixHC calls IsMDensPureHC
' and IsViscPureHC for each component present, mixes the results, and for gas codes applies a
' high-pressure correction from mixture values computed by CalcMixtureCritHC. The Is* functions
' report success through IsGTZero on the computed value and pass the last correlation error code
' to CE.ErrNum. The Redim routines keep the TypeAPI, TypeCRT and TypeTHP arrays and the
' module-level FCH.vvCRT and FCH.vvTHP at matching bounds.
Option Strict Off
Option Explicit On

Namespace Torlafen.Net
Partial Module M40_FCH
    ''' <summary>
    ''' ModelPos picks the correlation: -8 and -9 call liquid routines, -10 to -12 call gas
    ''' routines, and any other code returns False with Dens untouched. Success is decided by
    ''' IsGTZero on Dens, not by the error code, which only goes to CE.ErrNum.
    ''' </summary>
    Public Function IsMDensMixHC(StrmPos As Integer, ModelPos As Integer, ByRef xMole() As Double, T As Double, P As Double, ByRef utpCRT As TypeCRT, ByRef utpAPI As TypeAPI, ByRef Dens As Double) As Boolean
        Dim ErrNum As Integer
        Select Case ModelPos
            Case -8
                ErrNum = CalcLiquidDensMixR(2, 2, T, xMole, utpCRT.TC, utpCRT.PC, utpCRT.VC, utpAPI.Zra, Dens)
                ' When the CalcLiquidDensMixR route returns a nonzero error, the
                ' CalcLiquidDensMixC route is tried with the API Vol and AFsrk arrays, overwriting
                ' both Dens and the error.
                If ErrNum Then ErrNum = CalcLiquidDensMixC(2, 2, T, xMole, utpCRT.TC, utpAPI.Vol, utpAPI.AFsrk, Dens)
            Case -9
                ErrNum = CalcLiquidDensMix2(2, 2, T, P, xMole, utpCRT.TC, utpAPI.Vol, utpAPI.AFsrk, Dens)
            Case -10
                ErrNum = CalcDensNonpolarGasMix(2, 2, T, P, xMole, utpCRT.TC, utpCRT.PC, utpCRT.AF, Dens)
            Case -11
                ErrNum = CalcDensNonpolarGasMix(2, 2, T, P, xMole, utpCRT.TC, utpCRT.PC, utpCRT.AF, Dens)
            Case -12
                ErrNum = CalcDensNonpolarGasMix3(2, 2, T, P, xMole, utpCRT.TC, utpCRT.PC, utpCRT.AF, Dens)
            Case Else
                Return False
        End Select
        CE.ErrNum = ErrNum
        Return IsGTZero(Dens)
    End Function
    ''' <summary>
    ''' Computes one component's viscosity from row CompPos of utpCRT. Dens is used only by the gas
    ''' high-pressure step, where it must be positive. Visc is cleared first, so every False exit
    ''' leaves it at 0.
    ''' </summary>
    Public Function IsViscPureHC(StrmPos As Integer, CompPos As Integer, FuncPos As Integer, T As Double, P As Double, Dens As Double, ByRef utpCRT As TypeCRT, ByRef Visc As Double) As Boolean
        Dim ErrNum As Integer
        Dim TC As Double, PC As Double, VC As Double, AF As Double, MW As Double, Vol As Double
        Dim xMole(1) As Double
        Dim CName As String, ApiName As String
        Visc = 0.0
        If StrmPos = 0 Then Return False
        If CompPos = 0 Then Return False
        ErrNum = 0
        CName = utpCRT.CName(CompPos) : ApiName = GetApiName(CName)
        TC = utpCRT.TC(CompPos) : PC = utpCRT.PC(CompPos) : VC = utpCRT.VC(CompPos)
        AF = utpCRT.AF(CompPos) : MW = utpCRT.MW(CompPos)
        xMole(1) = 1.0
        Select Case FuncPos
            Case -8
                ErrNum = CalcLiquidViscPure(2, 2, ApiName, T, Visc)
            Case -9
                ErrNum = CalcLiquidViscPure(2, 2, ApiName, T, Visc)
                ' The high-pressure step runs only when P exceeds 0.6 of the critical pressure,
                ' and it takes the low-pressure result V0 as its base. MW below 282 goes through
                ' GetLiquidViscHeighP, heavier components through GetLiquidViscHeighP2.
                If ErrNum = 0 And (P / PC > 0.6) Then
                    Dim V0 As Double = Visc
                    If IsLTZero(MW - 282) Then
                        ErrNum = GetLiquidViscHeighP(2, 2, T, P, TC, PC, AF, Vol, V0, Visc)
                    Else
                        ErrNum = GetLiquidViscHeighP2(2, 2, V0, P, Visc)
                    End If
                End If
            Case -10, -11, -12, -13
                ErrNum = CalcGasViscPure(2, 2, ApiName, T, Visc)
                ' For -10, -11 and -13 a failed lookup falls back to CalcGasViscHC from MW and
                ' critical data; -12 keeps the lookup's error and value.
                If ErrNum <> 0 And FuncPos <> -12 Then ErrNum = CalcGasViscHC(2, 2, MW, T, TC, PC, Visc)
                ' All three critical constants must be positive, since PC and VC act as divisors
                ' in the reduced pressure and density.
                If IsGTZero(TC) And IsGTZero(PC) And IsGTZero(VC) Then
                    If P / PC > 0.6 Then
                        If IsLEZero(Dens) Then Return False
                        ' Dividing Dens by MW/VC gives rho_m = Dens·VC/MW. For example, Dens 50,
                        ' MW 16 and VC 0.099 give zRa 161.6 and rho_m about 0.309.
                        Dim zRa As Double = MW / VC
                        Dim rho_m As Double = Dens / zRa
                        Dim V0 As Double = Visc
                        ErrNum = CalcGasViscMixHeighP(2, 2, V0, MW, rho_m, TC, PC, Visc)
                    End If
                End If
            Case Else : Return False
        End Select
        CE.ErrNum = ErrNum
        Return IsGTZero(Visc)
    End Function
    ''' <summary>
    ''' Each component with a positive mole fraction gets its own density and viscosity, and any
    ''' failing component makes the whole call return False. The Dens argument is the mixture
    ''' density, used only by the gas high-pressure step.
    ''' </summary>
    Public Function IsViscMixHC(StrmPos As Integer, FuncPos As Integer, ByRef xMole() As Double, T As Double, P As Double, Dens As Double, ByRef utpCRT As TypeCRT, ByRef utpAPI As TypeAPI, ByRef Visc As Double) As Boolean
        Dim N As Integer, maxN As Integer, i As Integer
        Dim CompPos As Integer, Dens1 As Double, ErrNum As Integer
        Dim TCR As Double = 0.0, PCR As Double = 0.0, VCR As Double = 0.0, MWR As Double = 0.0
        Visc = 0.0
        maxN = UBound(xMole)
        ' Slot 0 is unused; components occupy 1..maxN, matching the 1-based loop.
        Dim xMole2(maxN) As Double, MW2(maxN) As Double, Visc2(maxN) As Double
        N = 0
        For i = 1 To maxN
            If IsGTZero(xMole(i)) Then
                CompPos = i
                If Not IsMDensPureHC(StrmPos, CompPos, FuncPos, T, P, utpCRT, utpAPI, Dens1) Then Return False
                ' The pure density is multiplied by the component MW before IsViscPureHC, which
                ' divides it by MW/VC in its high-pressure step.
                Dens1 *= utpCRT.MW(i)
                ' Visc receives each component result in turn; the mixed value overwrites it after
                ' the loop.
                If Not IsViscPureHC(StrmPos, CompPos, FuncPos, T, P, Dens1, utpCRT, Visc) Then Return False
                N += 1
                ' Present components are packed into positions 1..N. For example, fractions (0.7,
                ' 0, 0.3) become xMole2(1)=0.7 and xMole2(2)=0.3 with N=2.
                xMole2(N) = xMole(i)
                MW2(N) = utpCRT.MW(i)
                Visc2(N) = Visc
            End If
        Next
        ' The mixture critical values use the full xMole array, not the packed one. The ErrNum set
        ' here is overwritten by the mixing call below.
        CalcMixtureCritHC(xMole, utpCRT.MW, utpCRT, MWR, TCR, PCR, VCR, ErrNum)
        ' After trimming, the upper bound of each packed array equals the component count N.
        ReDim Preserve xMole2(N)
        ReDim Preserve MW2(N)
        ReDim Preserve Visc2(N)
        Select Case FuncPos
            Case -8, -9
                ErrNum = CalcLiquidViscMix(xMole2, Visc2, Visc)
            Case -10, -11, -12, -13
                ErrNum = CalcGasViscMix(2, 2, xMole2, MW2, Visc2, Visc)
                ' The same 0.6 threshold and density scaling as IsViscPureHC apply here, using
                ' MWR, VCR, TCR and PCR.
                If IsGTZero(TCR) And IsGTZero(PCR) And IsGTZero(VCR) Then
                    If P / PCR > 0.6 Then
                        If IsLEZero(Dens) Then Return False
                        Dim zRa As Double = MWR / VCR
                        Dim rho_m As Double = Dens / zRa
                        Dim V0 As Double = Visc
                        ErrNum = CalcGasViscMixHeighP(2, 2, V0, MWR, rho_m, TCR, PCR, Visc)
                    End If
                End If
            Case Else : Return False
        End Select
        CE.ErrNum = ErrNum
        Return IsGTZero(Visc)
    End Function
    ''' <summary>
    ''' Returns a reduced density for TR and PR, sets z to the matching compressibility, and sets
    ''' CError when the result is not positive. Inside the range accepted by GetZforNG2, that z is
    ''' used directly and the search is skipped.
    ''' </summary>
    Public Function GetRedDensforNG(TR As Double, PR As Double, ByRef z As Double, ByRef CError As Boolean) As Double
        CError = False
        Dim GD As Integer, N As Integer, I As Integer
        Dim FuncVal As Double, DFDX As Double, CheckZ As Boolean
        Dim D0 As Double, DX As Double
        Dim es As Double, ea As Double, es1 As Double

        es = 0.0000001
        D0 = TR
        ' The starting Y for the search depends on the TR band; for example, TR 1.2 starts at 0.4.
        ' For TR above 3, DX stays 0 and every pass exits at once, while z stays at the 0 returned
        ' by GetZforNG2, so the result is 0.
        If D0 < 1 Then
            DX = 0.55
        ElseIf D0 < 1.1 Then
            DX = 0.5
        ElseIf D0 < 1.4 Then
            DX = 0.4
        ElseIf D0 < 1.8 Then
            DX = 0.3
        ElseIf D0 < 2.6 Then
            DX = 0.2
        ElseIf D0 < 3.0 Then
            DX = 0.15
        End If
        ' es1 is the step by which Y is lowered. ea holds the last residual and starts at ten
        ' times the tolerance so the first loop test passes.
        es1 = 0.02
        ea = 10.0 * Math.Abs(es)
        N = 0
        I = 300
        z = GetZforNG2(TR, PR, CheckZ)
        ' Y is lowered by es1 until the residual turns non-positive, then stepped back once while
        ' es1 is divided by 10. Steps run 0.02, 0.002 down to 2e-7; the next step, 2e-8, no longer
        ' exceeds es, so z takes a half-residual correction and the loop ends. It also ends once
        ' the residual magnitude falls below es.
        Do Until CheckZ
            If IsLTZero(ea - Math.Abs(es)) Then Exit Do
            For GD = 1 To I
                N = N + 1
                DX -= es1
                If IsLEZero(DX) Then Exit For
                z = GetZforNG(TR, DX)
                ' A change of this residual from positive to non-positive brackets the root
                ' between the last two Y values.
                FuncVal = z - 0.06125 * PR * Math.Exp(-1.2 * (1 - 1 / TR) ^ 2) / TR / DX
                ea = Math.Abs(FuncVal)
                If IsLEZero(FuncVal) Then Exit For
            Next
            If IsGTZero(es1 - Math.Abs(es)) Then
                DX += es1 : es1 = es1 / 10.0
            Else
                z = z - FuncVal / 2.0 : Exit Do
            End If
        Loop
        ' For example, PR 2, TR 1.5 and z 0.85 give 0.27·2/1.275 ≈ 0.424.
        If N <= I And IsGTZero(TR * z) Then GetRedDensforNG = 0.27 * PR / (TR * z)
        CError = IsLEZero(GetRedDensforNG)
    End Function
    ''' <summary>
    ''' Compressibility as an explicit function of TR and a reduced density Y. FRY1 divides by
    ''' (1−Y)^3, so Y must stay below 1; the search keeps it at or below its starting value of at
    ''' most 0.55.
    ''' </summary>
    Public Function GetZforNG(TR As Double, Y As Double) As Double
        GetZforNG = 0.0
        Dim A1 As Double = 1.0 / (1.87 + 0.001 * TR ^ 63)
        Dim A2 As Double = 171.8 * TR ^ 13
        Dim A3 As Double = -3525.0 * (1.0 - Math.Exp(-219.0 / TR ^ 63))
        Dim FRY1 As Double = (((-Y + 1.0) * Y + 1.0) * Y + 1.0) / (1.0 - Y) ^ 3
        Dim FRY2 As Double = -(14.54 / TR - 8.23 / TR / TR + 3.39 / TR ^ 3.5) * Y
        Dim FRY3 As Double = (90.7 / TR - 242.2 / TR / TR + 42.4 / TR ^ 3) * Y ^ (1.18 + 2.82 / TR)
        Dim FRY4 As Double = A1 * Y * Math.Exp(-A2 * (Y - 0.421) ^ 2)
        Dim FRY5 As Double = A3 * Y ^ 10 * Math.Exp(-69279.0 * (Y - 0.374) ^ 4)
        GetZforNG = FRY1 + FRY2 + FRY3 + FRY4 + FRY5
    End Function
    ''' <summary>
    ''' Explicit rational form z = M61/M62, accepted only for 0 &lt; PR ≤ 8 and 1.35 &lt; TR ≤ 3;
    ''' outside that range it returns 0 with blnSuccess False. A zero M62 returns 1.0 and still
    ''' reports success.
    ''' </summary>
    Public Function GetZforNG2(TR As Double, PR As Double, Optional ByRef blnSuccess As Boolean = False) As Double
        blnSuccess = False : GetZforNG2 = 1.0
        If PR <= 0 Then Return 0.0
        If PR > 8.0 Then Return 0.0
        If TR <= 1.35 Then Return 0.0
        If TR > 3.0 Then Return 0.0
        '*** calculations ***
        Dim A As Double = 0.997265, B As Double = 0.120108
        Dim C As Double = -1.51296, D As Double = -0.330498, E As Double = 0.213813
        Dim F As Double = 0.082281499, G As Double = -0.0317047
        Dim H As Double = 7.287, I As Double = -13.06
        Dim J As Double = 8.83248, K As Double = -2.581, L As Double = 0.274914
        Dim M As Double = -0.899, N As Double = 1.527
        Dim O As Double = -0.980396, P As Double = 0.278, Q As Double = -2.922038 * 1.0E-02
        Dim R As Double = 5.79784, S As Double = -11.53563693
        Dim V As Double = 8.3475, W As Double = -2.603, X As Double = 2.95672578 * 1.0E-01
        Dim M1 As Double, M2 As Double, M3 As Double, M4 As Double, M5 As Double
        Dim M61 As Double, M62 As Double
        M1 = A + B * Math.Exp(C * TR)
        M2 = D + E * TR + F * TR ^ 2 + G * TR ^ 3
        M3 = H + I * TR + J * TR ^ 2 + K * TR ^ 3 + L * TR ^ 4
        M4 = M + N * TR + O * TR ^ 2 + P * TR ^ 3 + Q * TR ^ 4
        M5 = R + S * TR + V * TR ^ 2 + W * TR ^ 3 + X * TR ^ 4
        M61 = M1 + M2 * PR + M5 * PR ^ 0.428138
        M62 = 1.0 + M3 * PR + M4 * PR ^ 2
        GetZforNG2 = 1.0#
        If IsNonZero(M62) Then GetZforNG2 = M61 / M62
        blnSuccess = True
    End Function
    ''' <summary>
    ''' Ideal-gas density P/(R·T), with P first divided by 101325, the number of pascals in one
    ''' standard atmosphere. Non-positive T or P returns 0 with ErrNum 5.
    ''' </summary>
    Public Function GetIGasDens(P As Double, T As Double, ByRef ErrNum As Integer) As Double
        If T <= 0 Or P <= 0 Then
            ErrNum = 5 : Return 0
        Else
            ErrNum = 0
        End If
        GetIGasDens = P / 101325.0 / G_GasConst / T
    End Function
    ''' <summary>
    ''' Reallocates every TypeAPI array to indices 0..n, discarding contents, and resets the count
    ''' to 0.
    ''' </summary>
    Public Sub RedimAPI(ByVal n As Integer, ByRef utpAPI As TypeAPI)
        utpAPI.n = 0
        ReDim utpAPI.CName(n), utpAPI.SpGr(n), utpAPI.MeABP(n), utpAPI.KV100(n)
        ReDim utpAPI.KV210(n), utpAPI.D60(n), utpAPI.AFsrk(n), utpAPI.Vol(n), utpAPI.Zra(n)
    End Sub
    ''' <summary>
    ''' Keeps existing entries and leaves the count unchanged. A size of 0 goes through RedimAPI
    ''' instead, which also resets the count.
    ''' </summary>
    Public Sub RedimPresAPI(ByVal n As Integer, ByRef utpAPI As TypeAPI)
        If n = 0 Then RedimAPI(n, utpAPI) : Exit Sub
        ReDim Preserve utpAPI.CName(n), utpAPI.SpGr(n), utpAPI.MeABP(n), utpAPI.KV100(n)
        ReDim Preserve utpAPI.KV210(n), utpAPI.D60(n), utpAPI.AFsrk(n), utpAPI.Vol(n), utpAPI.Zra(n)
    End Sub
    ''' <summary>
    ''' Resets TypeCRT the same way and resizes FCH.vvCRT with it, so the shared array keeps the
    ''' bounds of utpCRT.
    ''' </summary>
    Public Sub RedimCRT(ByVal n As Integer, ByRef utpCRT As TypeCRT)
        utpCRT.n = 0
        ReDim utpCRT.TC(n), utpCRT.PC(n), utpCRT.VC(n), utpCRT.ZC(n), utpCRT.AF(n), utpCRT.MW(n), utpCRT.CName(n)
        ReDim utpCRT.xMole(n), utpCRT.cPos(n), utpCRT.CTp(n)
        ReDim FCH.vvCRT(n)
    End Sub
    Public Sub RedimPresCRT(ByVal n As Integer, ByRef utpCRT As TypeCRT)
        If n = 0 Then RedimCRT(0, utpCRT) : Exit Sub
        ReDim Preserve utpCRT.TC(n), utpCRT.PC(n), utpCRT.VC(n), utpCRT.ZC(n), utpCRT.AF(n), utpCRT.MW(n), utpCRT.CName(n)
        ReDim Preserve utpCRT.xMole(n), utpCRT.cPos(n), utpCRT.CTp(n)
        ReDim Preserve FCH.vvCRT(n)
    End Sub
    ''' <summary>
    ''' Resets TypeTHP and resizes FCH.vvTHP alongside it to the same bounds.
    ''' </summary>
    Public Sub RedimTHP(ByVal n As Integer, ByRef utpTHP As TypeTHP)
        utpTHP.n = 0
        ReDim utpTHP.A(n), utpTHP.b(n), utpTHP.C(n), utpTHP.D(n), utpTHP.E(n), utpTHP.f(n), utpTHP.G(n), utpTHP.MW(n)
        ReDim utpTHP.Tmin(n), utpTHP.Tmax(n), utpTHP.CName(n)
        ReDim utpTHP.xMole(n), utpTHP.cPos(n), utpTHP.CTp(n)
        ReDim FCH.vvTHP(n)
    End Sub
    Public Sub RedimPresTHP(ByVal n As Integer, ByRef utpTHP As TypeTHP)
        If n = 0 Then RedimTHP(n, utpTHP) : Exit Sub
        ReDim Preserve utpTHP.A(n), utpTHP.b(n), utpTHP.C(n), utpTHP.D(n), utpTHP.E(n), utpTHP.f(n), utpTHP.G(n), utpTHP.MW(n)
        ReDim Preserve utpTHP.Tmin(n), utpTHP.Tmax(n), utpTHP.CName(n)
        ReDim Preserve utpTHP.xMole(n), utpTHP.cPos(n), utpTHP.CTp(n)
        ReDim Preserve FCH.vvTHP(n)
    End Sub
    ''' <summary>
    ''' Returns dblX, or the value of a linked variable when component strCName has an element named
    ''' strCName2 whose ECX text holds a variable index between "&lt;" and "&gt;". ConcChanged and
    ''' AuxPos report that link.
    ''' </summary>
    Public Function GetCustomConc(ByVal dblX As Double, ByVal strCName As String, ByVal strCName2 As String, Optional ByRef ConcChanged As Boolean = False, Optional ByRef AuxPos As Integer = 0) As Double
        Dim Cpos As Integer, CCount As Integer, CPos2 As Integer
        Dim CPos3 As Integer, strCv As String, strOV As String
        Dim oldX As Double = dblX : ConcChanged = False : AuxPos = 0
        Try
            If BDT.A.n > 0 Then
                If Not strCName = "" Then
                    If Not strCName2 = "" Then
                        CPos2 = GetItemPosition(1, strCName, BDT.C.DtbID)
                        If CPos2 > 0 Then
                            Cpos = CPos2
                            ' NEC can be negative, so its absolute value is the element count.
                            ' Only the first matching element is used.
                            For CCount = 1 To Math.Abs(BDT.C.NEC(Cpos))
                                If strCName2 = BDT.C.EC(Cpos, CCount) Then
                                    strCv = BDT.C.ECX(Cpos, CCount)
                                    strOV = GetSubstring(strCv, "<", ">", 0, 0)
                                    If Not strOV = "" Then
                                        CPos3 = CInt(Val(strOV))
                                        dblX = BDT.A.OutV(CPos3)
                                        ' Before BDT is solved, the input value InV replaces OutV
                                        ' for HNODE or RNODE variable types, or when the
                                        ' component's DtbTp is positive.
                                        If Not BDT.Solved Then
                                            If PAR.VarTP = "HNODE" Or PAR.VarTP = "RNODE" Then
                                                dblX = BDT.A.InV(CPos3)
                                            Else
                                                If BDT.C.DtbTp(CPos2) > 0 Then
                                                    dblX = BDT.A.InV(CPos3)
                                                End If
                                            End If
                                        End If
                                        ConcChanged = True
                                        AuxPos = CPos3
                                    End If
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Exceptions are swallowed, and dblX keeps whatever value it held at that point.
            Dim sMsg As String = ex.Message
        End Try
        ' Only ConcChanged is cleared when the value is unchanged; AuxPos keeps the linked index.
        If IsEQZero(oldX - dblX) Then ConcChanged = False
        GetCustomConc = dblX
    End Function
    ''' <summary>
    ''' Chooses the heat value for strCName by its DtbTp. Every failed calculation, and any DtbTp
    ''' outside -1..2, returns 8.0E+29.
    ''' </summary>
    Public Function GetCustomFHeat(strCName As String, Optional CCount As Integer = 0) As Double
        Dim dblIN As Double, dblAux As Double = 0, dblAux2 As Double = 0, dblAux3 As Double, intAux As Integer
        Dim blnVar As Boolean, Cpos As Integer = GetItemPosition(1, strCName, BDT.C.DtbID)
        If CCount = 0 Then CCount = BDT.C.DtbPos(Cpos)
        ' Str puts a leading space before non-negative numbers, so Trim is needed for the key.
        Dim strN As String = Trim(Str(CCount))
        Dim intPos As Integer = CInt(Val(GetSubstring(BDT.C.CHL(Cpos), "<", ">", 0, 0)))
        ' Link text starting with "+" gives blnVar False; any other link text gives True.
        If intPos > 0 Then blnVar = (Not BDT.C.CHL(Cpos).Substring(0, 1) = "+")
        If intPos > 0 Then
            dblIN = BDT.A.OutV(intPos)
            ' OutV is used unless it is zero while InV is nonzero.
            If IsNonZero(BDT.A.InV(intPos)) And IsEQZero(dblIN) Then dblIN = BDT.A.InV(intPos)
            dblAux = dblIN
        Else
            dblAux = 8.0E+29
        End If
        dblAux2 = 8.0E+29
        Select Case BDT.C.DtbTp(Cpos)
            Case -1
                If intPos > 0 Then
                    If Not IsCustomFHeatCalc(strN, blnVar, dblAux, dblAux2, intAux) Then dblAux2 = 8.0E+29
                Else
                    ' Without a link, components with elements use ReadMixComps2 and GetMixFHeat;
                    ' those without elements use the table value.
                    If Math.Abs(BDT.C.NEC(Cpos)) > 0 Then
                        Dim mxID(-1, -1) As String, Cid As String = BDT.C.DtbID(Cpos)
                        Call ReadMixComps2(Cid, mxID, False)
                        dblAux2 = GetMixFHeat(mxID)
                    Else
                        dblAux2 = GetTableFHeat(strN)
                    End If
                End If
            Case 0
                dblAux2 = GetTableFHeat(strN)
            Case 1
                Dim dblCh As Double = 8.0E+29
                ' Without a link, the input comes from IsTableCHeatCalc: its dblAux3 becomes the
                ' input and blnVar is forced False. On failure dblAux is set to 8.0E+29, and
                ' IsValMissing then skips the custom calculation.
                If intPos = 0 Then
                    Dim dblX As Double
                    If Not IsTableCHeatCalc(strN, dblX, dblAux, dblAux3, intAux) Then
                        dblAux = 8.0E+29 : dblAux3 = 8.0E+29
                    Else
                        blnVar = False : dblCh = dblAux3
                    End If
                Else
                    dblCh = dblAux
                End If
                If Not IsValMissing(dblAux) Then
                    If Not IsCustomFHeatCalc(strN, blnVar, dblCh, dblAux2, intAux) Then dblAux2 = 8.0E+29
                End If
            Case 2
                If intPos > 0 Then
                    If Not IsCustomFHeatCalc(strN, blnVar, dblAux, dblAux2, intAux) Then dblAux2 = 8.0E+29
                Else
                    If Math.Abs(BDT.C.NEC(Cpos)) > 0 Then
                        If Not IsCustomFHeatCalc(strN, True, 0, dblAux2, intAux) Then
                            dblAux2 = 8.0E+29
                        Else
                            Dim dblCNet As Double
                            If Not IsTableFHeatCalc(-1, strN, True, Nothing, dblCNet, intAux) Then
                                dblAux2 = 8.0E+29
                            Else
                                ' For example, dblCNet 100, custom heat 40 and table heat 10 give
                                ' 70.
                                dblAux2 = dblCNet - dblAux2 + GetTableFHeat(strN)
                            End If
                        End If
                    Else
                        dblAux2 = GetTableFHeat(strN)
                    End If
                End If
        End Select
        GetCustomFHeat = dblAux2
    End Function
    Public Function GetWaterMinT() As Double
        ' GetWaterMinP evaluates GetSP at this same 272.15, so the two values must change
        ' together.
        GetWaterMinT = 272.15
    End Function
    Public Function GetWaterMinP() As Double
        GetWaterMinP = GetSP(0, -2, 272.15, False, False, 0)
    End Function
    Public Function GetPetroMinT() As Double
        ' RecalcT converts -200 from F to K, which is about 144.26 K.
        GetPetroMinT = RecalcT("F", "K", -200)
    End Function
    ''' <summary>
    ''' MW and Dens start at 1.0 and stay there when the stream is skipped (EnS of 1 or BalBas of 0)
    ''' or the result is zero. BalBas 1 sets only MW, and 2 sets only Dens.
    ''' </summary>
    Public Sub PropsHN(HNodePos As Integer, StrmPos As Integer, IStrmPos As Integer, ByRef MW As Double, ByRef Dens As Double, ByRef CError As Boolean)
        Dim ModelPos As Integer, T As Double, P As Double, X As Double, S As Double
        MW = 1.0 : Dens = 1.0 : CError = False
        If BDT.EnS(StrmPos) = 1 Then Exit Sub
        If BDT.BalBas = 0 Then Exit Sub
        ' The node model, T, P and X come from ParamsHN for IStrmPos and drive both stream
        ' calculations below.
        Call ParamsHN(HNodePos, IStrmPos, False, ModelPos, T, P, X, S, 0, 0)
        Select Case BDT.BalBas
            Case 1
                MW = GetStrmMW(StrmPos, T, P, CError, False, False)
            Case 2
                Dim StrmModelPos As Integer
                Dim Tdum As Double, Pdum As Double, Xdum As Double
                Call ParamsS(StrmPos, StrmModelPos, Tdum, Pdum, Xdum, False, False)
                ' A stream without its own model borrows one derived from the node model. T, P and
                ' X come from the node, and the stream's own values are ignored.
                If StrmModelPos = 0 Then StrmModelPos = GetFakeModel(ModelPos)
                Dens = GetStrmDens(StrmPos, StrmModelPos, T, P, X, Nothing, CError, False)
        End Select
        If IsEQZero(MW) Then MW = 1.0
        If IsEQZero(Dens) Then Dens = 1.0
    End Sub
End Module
End Namespace
