Option Strict Off
Option Explicit On

Namespace Torlafen.Net
Module M42_Friction

    Function GetPipeDrop(ByVal StrmPos As Integer, ByRef Dens As Double, ByRef mAccum As Double,
                         ByRef CError As Boolean) As Double
        ' Aim: Calculation of the pressure drop in a pipe segment.

        Dim H1, H2, PDrop As Double

        PDrop = GetFrictDrop(StrmPos, mAccum, Dens, 0.0, 0.0, 0.0, CError) 'Pressure drop

        If CError = True Then
            CE.NodeTP = "HS"
            CE.NodeID = BDT.Strm.ID(StrmPos)
            CE.ErrNum = 12 'Friction:wrong ID
            AppendError(RF.LOG, CError, Nothing)
            Return 0.0
        End If

        H1 = BDT.Node.HyH(BDT.SN1(StrmPos))
        H2 = BDT.Node.HyH(BDT.SN2(StrmPos))

        ' The elevation change between the end nodes is removed from the friction drop using g =
        ' 9.80665. For example, with H1 = 10, H2 = 0 and Dens = 1000, the result is 98066.5 lower.
        Return PDrop - (H1 - H2) * Dens * G

    End Function


    Function GetFrictDrop(ByVal StrmPos As Integer, ByRef Accum As Double, ByRef Dens As Double,
                          ByRef Visc As Double, ByRef FF As Double, ByRef Re As Double,
                          ByRef CError As Boolean) As Double
        ' Aim: Calculation of the friction for the stream segment.

        Dim Flow, vm, QMS As Double
        Dim MW As Double
        Dim QM As Double
        Dim EpsPipe, L, DInt As Double
        Dim T1, P1 As Double
        Dim H1, H2 As Double
        Dim Comp As Integer
        Dim Wetn As Double
        Dim Params As Integer 'T,P,x,V1,V2,MxID1,MxID2,etc.
        ' GetFrictDrop value returns the frictional pressure drop between 2 points.
        ' CError is True if wrong user ID e.x. wrong pipe ID

        CError = False 'initial value
        Comp = StrmPos 'Stream number
        Params = 0 'T,P,x,V1,V2,MxID1,MxID2,etc.
        ' The outputs are reset first, so every early return leaves them at zero.
        Accum = 0 : Dens = 0 : Visc = 0 : FF = 0 : Re = 0

        Call ParamsS(Comp, Params, T1, P1, Wetn, False, False)
        H1 = BDT.Node.HyH(BDT.SN1(Comp)) 'HyH at the start of the pipe
        H2 = BDT.Node.HyH(BDT.SN2(Comp)) 'HyH at the end of the pipe
        L = BDT.LPipe(Comp)
        DInt = BDT.DPipe(Comp)
        EpsPipe = BDT.Eps.OutV(BDT.EpsPipe(Comp))

        ' Dens is filled by the viscosity call through ByRef. It must be set before the flow is
        ' divided by it below.
        If BDT.ConcBas(BDT.MS(Comp)) < 10 Then
            Wetn = 0.0
            Visc = GetStrmVisc(Comp, Params, T1, P1, 0, Wetn, Dens, CError, False) '- viscosity
        Else
            Visc = GetWStrmVisc(Comp, False, False, Dens, CError) '- viscosity
        End If

        If CError = True Then Return 0.0

        Flow = GetStrmFlow(Comp, False)
        Flow /= BDT.StockFact
        Select Case BDT.BalBas
            Case 0 '- flow mass basis
                vm = Flow / Dens
            Case 1 '- flow molar basis
                MW = GetStrmMW(Comp, T1, P1, CError, False, True) 'Molecular weight
                If CError = True Then Return 0.0
                vm = Flow * MW / Dens
                Flow *= MW
            Case 2 '- flow volume basis
                vm = Flow
            Case 4 '- flow standard volume basis
                ' This basis returns before FF, Re and Accum are computed, so they remain zero.
                Return 0.0
        End Select
        CError = False

        ' This is vm divided by the pipe cross-section. For example, D = 0.1 and vm = 0.01 give
        ' about 1.273.
        QMS = 4.0 * vm / 3.14159265358979 / (DInt ^ 2.0) '- mass velocity
        FF = GetDarcyFF(DInt, EpsPipe, Dens, QMS, Visc) 'Friction factor - GetDarcyFF function
        Re = GetRe(DInt, Dens, QMS, Visc) 'Reynolds number - GetRe function
        Accum = GetAccumD(Dens, DInt, L)
        ' Math.Sign(vm) keeps the direction of flow. The squared QMS is always positive, so
        ' reverse flow gives a negative drop.
        GetFrictDrop = CDbl(Math.Sign(vm)) * FF * L / DInt / 2 * Dens * QMS * QMS
        QM = FF * L / DInt

    End Function

    Function GetPumpHead(ByVal i As Integer) As Double
        ' Aim: Calculation of the pressure drop in a pump.
        Dim NP As Integer

        Dim C0, C1, C2, C3 As Double
        Dim Sth, UFlow, UConc As String
        Dim F0 As Double
        Dim F1 As Boolean

        GetPumpHead = 0.0 : Sth = "" : UFlow = "" : UConc = "" : F0 = 0.0 : F1 = False
        If BDT.EnS(i) = 1 Then Exit Function
        If BDT.StS(i) = 1 Then Exit Function
        NP = BDT.NPump(i)
        ' At least one pump is required, because the flow is divided by NP below.
        If NP < 1 Then Exit Function

        C0 = BDT.PPump(i, 0)
        C1 = BDT.PPump(i, 1)
        C2 = BDT.PPump(i, 2)
        C3 = BDT.PPump(i, 3)

        Sth = GetStrmSymbol(i)
        UFlow = GetStreamUnit(Sth, BDT.FlowBas(i), False)
        UConc = GetStreamBasic("MF", BDT.BalBas, False)

        Call RecalcStreamFlow(i, UConc, UFlow, BDT.Strm.OutV(i), F0, F1, False)
        F0 /= BDT.StockFact
        F0 /= NP '- flow per pump
        ' A negative flow is clamped to 0, so the curve is evaluated at shutoff.
        If IsLTZero(F0) Then F0 = 0.0

        ' This is the cubic C0 + C1*F + C2*F^2 + C3*F^3 in nested form. For example, C0 = 50, C2 =
        ' -0.01 and F0 = 10 give 49.
        GetPumpHead = C0 + (C1 + (C2 + C3 * F0) * F0) * F0 '- Head
        GetPumpHead *= uFactP

    End Function

    Function GetDarcyFF(ByVal D As Double, ByVal Rough As Double, ByVal Rho As Double,
                        ByVal w As Double, ByVal Visc As Double) As Double
        ' Aim: Calculation of the Darcy friction factor for cylindrical pipes.

        Dim Re, ff, MaxOut As Double

        Re = GetRe(D, Rho, w, Visc)

        ' Roughness is kept within 0 to D / 2 before the friction factor is computed.
        If IsLEZero(Rough) Then Rough = 0.0
        MaxOut = D / 2.0
        If IsGTZero(Rough - MaxOut) Then Rough = MaxOut 'Rough is limited to half of pipe diameter

        ff = GetDarcyFFbyCBMN(Re, D, Rough) 'using Colebrook /Moody Nikuradse with Blasius - CBMN

        Return ff

    End Function

    Function GetDarcyFFbyBeldevan(ByVal dblRe As Double, ByVal dblD As Double, ByVal dblEps As Double) As Double
        ' Eliminating iteration process during calculation.
        ' Unstable in solutions (occasionally) for laminar flow.

        Dim dblAlfaRed As Double
        Dim dblAlfaT As Double
        Dim dblFF As Double
        Dim dblA As Double

        If IsLEZero(dblRe) Then dblRe += 0.00000001 'Avoid dividing by zero

        ' The laminar branch ends at Re 2300 here, not at the 2000 used in GetDarcyFFbyCBMN.
        If dblRe <= 2300 Then 'laminar flow

            dblA = 0.004943535 + dblEps / dblD / 3.71
            dblAlfaRed = 0.008184416 / dblA / Math.Log(dblA)
            dblAlfaT = 0.281771 - Math.Log(Math.Pow(Math.Log(dblA), 2)) - 7.741099 * dblAlfaRed
            dblFF = Math.Exp(dblAlfaT) * Math.Pow(1 + dblRe, dblAlfaRed)

        Else
            dblFF = 1.325475 / Math.Pow(Math.Log(1.962142 / dblRe * Math.Log(dblRe / 7) +
                                      dblEps / dblD / 3.71), 2)
        End If

        Return dblFF

    End Function

    Function GetDarcyFFbySerghide(ByVal dblRe As Double, ByVal dblD As Double, ByVal dblEps As Double) As Double
        ' Derived by: Serghide, 1981. It is a blend of 3 formulas (for small, medium and high Re number). To avoid iteration process is used.
        ' Recomended for 200'000 < dblRe < 9'999'999 and for eps/D < 0.000'1.
        ' Laminar flow calculation changed to 64 / Re (instead of original 67.5).

        Dim dblFFLam As Double
        Dim dblFFH As Double 'high turbulence
        Dim dblSmallNo As Double = dblEps / dblD

        If IsLEZero(dblRe) Then dblRe += 0.00000001 'Avoid dividing by zero

        dblFFLam = 64.0 / dblRe

        Dim dblArgF As Double = dblSmallNo / 3.7 + 12.0 / dblRe
        ' Each log needs a positive argument. If any check fails, dblFFH stays 0 and the maximum
        ' below returns the laminar 64 / Re.
        If IsGTZero(dblArgF) Then
            'High turbulence
            Dim dblAlfaF As Double = -0.86858896 * Math.Log(dblArgF)
            'Medium turbulence
            Dim dblArgM As Double = dblSmallNo / 3.7 + 2.51 * dblAlfaF / dblRe
            If IsGTZero(dblArgM) Then

                Dim dblAlfaM As Double = -0.86858896 * Math.Log(dblArgM)
                'Low turbulence
                Dim dblArgMN As Double = dblSmallNo / 3.7 + 2.51 * dblAlfaM / dblRe
                If IsGTZero(dblArgMN) Then

                    Dim dblAlfaMN As Double = -0.86858896 * Math.Log(dblArgMN)
                    'Friction factor calculation

                    dblFFH = Math.Pow(dblAlfaF - Math.Pow(dblAlfaM - dblAlfaF, 2) /
                                      (dblAlfaMN - 2 * dblAlfaM + dblAlfaF), -2)
                End If
            End If
        End If

        ' Taking the larger value lets 64 / Re win at low Re, where it exceeds the turbulent
        ' estimate.
        Return GetMaxDbl(New Double() {dblFFLam, dblFFH})

    End Function

    Function GetDarcyFFbySerghide2(ByVal dblRe As Double, ByVal dblD As Double, ByVal dblEps As Double) As Double
        ' Derived by: Serghide, 1981. It is a blend of 3 formulas (for small, medium and high Re number). To avoid iteration process is used.
        ' Recomended for 200'000 < dblRe < 9'999'999 and for eps/D < 0.000'1.
        ' Laminar flow calculation changed to 64 / Re (instead of original 67.5).

        Dim dblFF As Double
        Dim dblFFH As Double
        Dim dblFFL As Double
        Dim dblSmallNo As Double

        If IsLEZero(dblRe) Then dblRe += 0.00000001 'Avoid dividing by zero

        dblSmallNo = dblEps / dblD
        ' From 2300 to 4000 the factor is interpolated between the Serghide values at both bounds,
        ' which bridges laminar and turbulent flow.
        If dblRe <= 2300 Then
            dblFF = 64.0 / dblRe
        ElseIf dblRe < 4000 Then
            dblFFL = GetDarcyFFbySerghide(2300, dblD, dblEps)
            dblFFH = GetDarcyFFbySerghide(4000, dblD, dblEps)
            dblFF = GetInterpol(dblFFL, dblFFH, 2300, 4000, dblRe)
        Else
            'High turbulence
            Dim dblAlfaF As Double = -0.86858896 * Math.Log(dblSmallNo / 3.7 + 12.0 / dblRe)
            'Medium turbulence
            Dim dblAlfaM As Double = -0.86858896 * Math.Log(dblSmallNo / 3.7 + 2.51 * dblAlfaF / dblRe)
            'Low turbulence
            Dim dblAlfaMN As Double = -0.86858896 * Math.Log(dblSmallNo / 3.7 + 2.51 * dblAlfaM / dblRe)
            'Friction factor calculation
            dblFF = Math.Pow(dblAlfaF - Math.Pow(dblAlfaM - dblAlfaF, 2) / (dblAlfaMN - 2 * dblAlfaM + dblAlfaF), -2)
        End If

        Return dblFF

    End Function

    Function GetDarcyFFSmooth(ByVal dblRe As Double) As Double
        ' Derived by: Olle, R. Olsson, Ind. and Eng. Chemistry Design, Proces, Develop., Vol. 20, pp 514-515, 1981.
        ' Strictly recomended for smooth pipes. Roughness will be neglected.

        Dim dblA As Double = 4.0 / Math.Log(10.0) 'dimensionless multiplier
        Dim dblw1 As Double
        Dim dblw2 As Double
        Dim dblCl As Double = dblRe / dblA * Math.Exp(-0.4 / dblA)

        dblw1 = Math.Exp(-1.12449198977781 / (0.422502820245976 + Math.Log(dblCl)))
        Dim dblw2x As Double = Math.Log(dblCl / Math.Log(dblCl / Math.Pow(Math.Log(dblCl), dblw1)))
        dblw2 = 1 / Math.Pow(dblA * dblw2x, 2)

        Return dblw2 * 4

    End Function

    Function GetDarcyFFbyGoudar(ByVal dblRe As Double, ByVal dblD As Double, ByVal dblEps As Double) As Double
        ' Derived by: R. H. Goudar
        ' Oil and Gas Journal, March 2004 page 52.
        ' Proved to have maximum error in total range -0.86% to +0.42%
        ' Recommended for heavy oil and chemical flows

        Dim dblFF As Double
        Dim dblFFL As Double 'low part turbulence
        Dim dblFFH As Double 'high part turbulence
        Dim dblSmallNo As Double = dblEps / dblD

        If IsLEZero(dblRe) Then dblRe += 0.00000001 'Avoid dividing by zero

        dblFFL = 64.0 / dblRe 'laminar flow

        dblFFH = 0.0
        Dim dblBetta As Double = 0.124 * dblSmallNo * dblRe + Math.Log(0.4587 * dblRe)

        ' If dblBetta is not positive, the power and log are skipped and only the laminar value
        ' can be returned.
        If IsGTZero(dblBetta) Then
            Dim dblLambda As Double = Math.Pow(dblBetta, dblBetta / (dblBetta + 1))
            Dim dblNezter As Double = 0.4587 * dblRe / dblLambda
            Dim dblAlfa As Double = 0.8686 * Math.Log(dblNezter)
            dblFFH = 1 / dblAlfa / dblAlfa
        End If

        dblFF = GetMaxDbl(New Double() {dblFFL, dblFFH})

        Return dblFF * 1

    End Function

    Function GetDarcyFFbyCBMN(ByVal dblRe As Double, ByVal dblD As Double, ByVal dblEps As Double) As Double
        ' Derived by: Colebrook Moody Nikuradse
        ' Blasius equation for smooth pipe, corrected by Colebrook for roughness, up to Re 66964
        ' Turbulent flow above Re 66964:
        ' General formula by Colebrook has been approximated
        ' for entire turbulent range with maximum error +0.4% to -0.25% throughout.
        ' Laminar flow:
        ' ff = 64 / dblRe

        Dim dblFF As Double
        Dim dblNi As Double 'correlation coefficient Ni
        Dim Zi, Epsy As Double
        Dim Re1 As Double

        ' A tiny value is added so a zero Re does not divide by zero. The laminar result is then
        ' very large.
        If IsLEZero(dblRe) Then dblRe += 0.00000001 'Avoid dividing by zero

        If dblRe <= 2000 Then
            dblFF = 64.0 / dblRe
        Else
            If dblRe <= 66964 Then
                If dblRe < 3080 Then
                    Re1 = 3080
                Else
                    Re1 = dblRe
                End If
                dblFF = 0.3164 / Re1 ^ 0.25

                ' This is one Colebrook step seeded with the Blasius value. With zero roughness
                ' the inner term 10 ^ (-1 / (2 * sqrt(ff))) gives back ff unchanged, which is why
                ' it is only applied for positive roughness.
                If dblEps > 0 Then dblFF = ((-2 * Math.Log(dblEps / (3.7 * dblD) +
                                                         10 ^ (-1 / (2 * Math.Sqrt(dblFF)))) /
                                                   Math.Log(10)) ^ -2)

                ' Between Re 2000 and 3080 the result is blended linearly from 0.032 at Re 2000,
                ' which equals 64 / 2000 so it joins the laminar branch, to the turbulent value at
                ' 3080. For example, at Re 2540 it is 0.032 plus half the difference.
                If dblRe < 3080 Then dblFF = 0.032 + (dblFF - 0.032) * (dblRe - 2000) / 1080
            Else
                Epsy = dblEps / (3.7 * dblD)
                Zi = 7.2
                ' This is a fixed-point iteration on Zi = 1 / sqrt(ff), starting from 7.2. It
                ' stops when successive values differ by less than 1e-7 relative.
                Do
                    dblNi = Zi
                    Zi = -2 * Math.Log(Epsy +
                                       1.855667 * (dblNi / dblRe) ^ 0.965) / Math.Log(10)
                Loop Until (Math.Abs(dblNi / Zi - 1) < 0.0000001)
                dblFF = Zi ^ -2
            End If
        End If

        Return dblFF

    End Function

    ''' <summary>
    ''' Math.Abs makes Re positive for reverse flow.
    ''' </summary>
    Function GetRe(ByVal D As Double, ByVal Rho As Double, ByVal w As Double, ByVal Visc As Double) As Double
        ' Aim: Calculation of the Reynolds number.

        GetRe = D * Rho * Math.Abs(w) / Visc

    End Function

    Function GetAccumV2(ByVal Rho1 As Double, ByVal Rho2 As Double, ByVal H1 As Double, ByVal H2 As Double, ByVal w1 As Double,
                        ByVal z1 As Double, ByVal z2 As Double, ByVal P1 As Double, ByVal P2 As Double, ByVal FricFac1 As Double,
                        ByVal D As Double, ByVal l As Double) As Double
        ' Aim: Calculation of the adiabatic water hammer accumulator.

        Dim Mi As Double
        Dim bb As Double
        Dim a As Double
        Dim c1 As Double
        Dim Om As Double
        Dim dble_1 As Double
        Dim dble_2 As Double

        ' bb  - half of the coeff. of kinetic energy
        ' Mi  - Friction coefficient
        ' a   - pressure expansion coefficient

        Om = FricFac1 * Rho1 * w1 * Math.Abs(w1) / D / 2
        ' bb is zero for a level pipe (H1 = H2) or zero velocity. Either case takes the closed
        ' form in the Else branch.
        bb = CDbl(Math.Sign(w1)) * (Rho1 + Rho2) * G * (H2 - H1) / (l) / 2
        c1 = 1 - P2 / P1
        ' watch out c1 can not be zero
        dble_2 = (z2 / z1 - 1) 'pipe volumetric expansion
        dble_1 = dble_2 / c1 'compression ratio

        If bb <> 0 Then
            Mi = dble_1 * (dble_1 * Om - bb) ' next substitute coefficients (I skip the first factor Rho1*P1)
            a = 2 * dble_1 * Om - (1 - dble_1) * bb
            a = a / Mi / 2
            Om = (dble_1 + 1) * bb
            Om = Om / Mi / 2
            a = c1 - (1 + a) * Math.Log((Math.Pow(a + c1, 2) - Math.Pow(Om, 2)) /
                                 (Math.Pow(a, 2) - Math.Pow(Om, 2))) +
                ((1 + a) ^ 2 + Om ^ 2) / Om / 2 *
                Math.Log((a - Om + c1) / (a + Om + c1) *
                                   (a + Om) / (a - Om))

            a = a / Mi
            a = Rho1 * P1 * a
        Else
            a = (dble_1 + 1) ^ 2 * (1 - 1 / (1 + dble_2)) - 2 * (dble_1 + 1) * Math.Log(1 + dble_2) + dble_2
            a = a / dble_1 ^ 3
            a = Rho1 * P1 / Om * a
        End If

        ' The result is scaled by the cross-section area, pi * D^2 / 4.
        GetAccumV2 = 3.14159265358979 * D ^ 2 / 4 * a

    End Function

    Function GetAccumK(ByVal Rho0 As Double, ByVal P1 As Double, ByVal P2 As Double, ByVal D As Double, ByVal l As Double) As Double
        ' Aim: Calculation of the isothermal accumulator.

        Dim a1, alfa, a0, a1x, a2, a3, a4, a5, Vol_0 As Double

        ' rho0  - gas density [kg/m3]
        ' l     - length of the pipe segment
        ' P1,P2 - Pressure in [Pa]
        ' alfa  - pressure ratio
        ' a1    - pressure related to 101325 Pa
        ' a0, a2, a3, a4 - coefficients
        ' a1x   - total [-]
        ' Vol_0 - result of this calculation

        alfa = P2 / P1
        ' This is the pressure in atmospheres. For example, P1 = 202650 gives 2.
        a1 = P1 / 101325
        ' In Visual Basic the / operator divides in floating point, so 2 / 3 and 1 / 2 keep their
        ' fractions.
        a0 = 2 / 3 * (alfa + 1 / (alfa + 1))
        a2 = 1 / 2 * (alfa ^ 2 + 1)
        a3 = 2 / 5 * (alfa ^ 3 + alfa + 1 / (alfa + 1))
        a4 = 1 / 3 * (1 + alfa ^ 2 + alfa ^ 4)
        ' The coefficients are successive powers of 0.0026: 0.0026^2 = 6.76E-06 and 0.0026^3 =
        ' 1.7576E-08.
        a5 = a0 * 1 * Math.Pow(a1, 1) - a2 * 0.0026 * Math.Pow(a1, 2) + a3 * 0.00000676 * Math.Pow(a1, 3) +
             a4 * 1.7575999999999998E-08 * Math.Pow(a1, 4)
        a1x = a5
        Vol_0 = 3.14159265358979 * (D ^ 2) / 4 * l * Rho0 * a1x

        GetAccumK = Vol_0

    End Function

    ''' <summary>
    ''' This is area times length times density. For example, D = 0.2, l = 100 and Rho = 50 give
    ''' about 157.08.
    ''' </summary>
    Function GetAccumD(ByVal Rho As Double, ByVal D As Double, ByVal l As Double) As Double
        ' Aim: Calculation of the total amount gas in the pipe segment

        GetAccumD = 3.14159265358979 * (D ^ 2) / 4 * l * Rho

    End Function

End Module
End Namespace
