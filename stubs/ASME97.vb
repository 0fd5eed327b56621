' Stand-in for the native ASME97.DLL (water and steam property library), which can't be had here; src/ASME97.vb,
' its DllImport declarations, stays out of the build. Only the exports that M44_ASME97 calls are here: STMPROP1/1X
' (saturation at a pressure), STMPROP2/2X (saturation at a temperature) and STMPROP3/3X (a state at pressure and
' temperature). They compute with the IAPWS Industrial Formulation 1997 (IF97): region 1 (liquid), region 2 (vapour),
' region 3 (near the critical point; its density found from the pressure), region 4 (saturation line) and region 5
' (high-temperature steam), with the 2/3 boundary of M44_ASME97 (Boundary23P/T), and the viscosity of the IAPWS 2008
' formulation (without its critical enhancement). The line and states are taken down to 272.15 K (GetWaterMinT), one
' kelvin below IF97's lower limit, where the program blends the steam values towards its own ice correlations.
' Unit code 2, the one the wrappers pass: MPa, K, kJ/kg, kJ/(kg K), m3/kg, Pa s, m2/s. The error code is 3 for an
' argument out of range or another unit code. Outputs that no caller reads (surface tension, isentropic exponent,
' critical velocity and flow, conductivity, Prandtl number) stay 0.
Namespace Torlafen.Net
''' <summary>
''' Answers the three kinds of steam-table call through shared private helpers: each public entry
''' passes its inputs to SatAtPressure, SatAtTemperature or StateAt, which check the unit codes and
''' ranges and return the error code. The entry copies WaterState fields into its ByRef outputs only
''' when that code is 0, so on an error every output keeps the value the caller passed in. The
''' saturation helpers find the other coordinate of the line with the region 4 equations, and
''' SatStates then builds both phases: from regions 1 and 2 up to 623.15 K, and from two region 3
''' density roots above it. StateAt picks one region from P and T, and each region function takes
''' the viscosity from the density it derived. The X entries also give kinematic viscosity as
''' dynamic viscosity times specific volume.
''' </summary>
Friend Class ASME97

    Private Const ErrArgs As Short = 3
    Private Const SI As Short = 2
    Private Const R As Double = 0.461526            ' kJ/(kg K)
    Private Const TCrit As Double = 647.096         ' K
    Private Const PCrit As Double = 22.064          ' MPa
    Private Const RhoCrit As Double = 322.0         ' kg/m3
    Private Const TMin As Double = 272.15           ' K
    Private Const TMax As Double = 2273.15          ' K
    Private Const PMax As Double = 100.0            ' MPa

    ''' <summary>Specific volume, enthalpy, entropy, heat capacity and viscosity of one state.</summary>
    Private Structure WaterState
        Public V As Double, H As Double, S As Double, Cp As Double, Visc As Double
    End Structure

    '    1) Saturation properties when the pressure is known
    Public Shared Sub STMPROP1(ByRef IunitIn As Short, ByRef IunitOut As Short,
                    ByRef Pin As Double, ByRef Tout As Double,
                    ByRef Hfout As Double, ByRef Hgout As Double,
                    ByRef Sfout As Double, ByRef Sgout As Double,
                    ByRef Vfout As Double, ByRef Vgout As Double,
                    ByRef IerrOut As Short)
        Dim Liq As WaterState, Vap As WaterState
        IerrOut = SatAtPressure(IunitIn, IunitOut, Pin, Tout, Liq, Vap)
        If IerrOut <> 0 Then Exit Sub
        Hfout = Liq.H : Hgout = Vap.H
        Sfout = Liq.S : Sgout = Vap.S
        Vfout = Liq.V : Vgout = Vap.V
    End Sub

    Public Shared Sub STMPROP1X(ByRef IunitIn As Short, ByRef IunitOut As Short,
                    ByRef Pin As Double, ByRef Tout As Double,
                    ByRef Hfout As Double, ByRef Hgout As Double,
                    ByRef Sfout As Double, ByRef Sgout As Double,
                    ByRef Vfout As Double, ByRef Vgout As Double,
                    ByRef SurfTenOut As Double, ByRef GamaOut As Double,
                    ByRef CritVelOut As Double, ByRef CritFlowOut As Double,
                    ByRef Cpfout As Double, ByRef Cpgout As Double,
                    ByRef Condfout As Double, ByRef Condgout As Double,
                    ByRef Viscfout As Double, ByRef Viscgout As Double,
                    ByRef Viskfout As Double, ByRef Viskgout As Double,
                    ByRef PrandNumfOut As Double, ByRef PrandNumgOut As Double,
                    ByRef IerrOut As Short)
        Dim Liq As WaterState, Vap As WaterState
        IerrOut = SatAtPressure(IunitIn, IunitOut, Pin, Tout, Liq, Vap)
        If IerrOut <> 0 Then Exit Sub
        SetSatOutputs(Liq, Vap, Hfout, Hgout, Sfout, Sgout, Vfout, Vgout, Cpfout, Cpgout, Viscfout, Viscgout, Viskfout, Viskgout)
    End Sub

    '    2) Saturation properties when the temperature is known
    Public Shared Sub STMPROP2(ByRef IunitIn As Short, ByRef IunitOut As Short,
                    ByRef Tin As Double, ByRef Pout As Double,
                    ByRef Hfout As Double, ByRef Hgout As Double,
                    ByRef Sfout As Double, ByRef Sgout As Double,
                    ByRef Vfout As Double, ByRef Vgout As Double,
                    ByRef IerrOut As Short)
        Dim Liq As WaterState, Vap As WaterState
        IerrOut = SatAtTemperature(IunitIn, IunitOut, Tin, Pout, Liq, Vap)
        If IerrOut <> 0 Then Exit Sub
        Hfout = Liq.H : Hgout = Vap.H
        Sfout = Liq.S : Sgout = Vap.S
        Vfout = Liq.V : Vgout = Vap.V
    End Sub

    Public Shared Sub STMPROP2X(ByRef IunitIn As Short, ByRef IunitOut As Short,
                    ByRef Tin As Double, ByRef Pout As Double,
                    ByRef Hfout As Double, ByRef Hgout As Double,
                    ByRef Sfout As Double, ByRef Sgout As Double,
                    ByRef Vfout As Double, ByRef Vgout As Double,
                    ByRef SurfTenOut As Double, ByRef GamaOut As Double,
                    ByRef CritVelOut As Double, ByRef CritFlowOut As Double,
                    ByRef Cpfout As Double, ByRef Cpgout As Double,
                    ByRef Condfout As Double, ByRef Condgout As Double,
                    ByRef Viscfout As Double, ByRef Viscgout As Double,
                    ByRef Viskfout As Double, ByRef Viskgout As Double,
                    ByRef PrandNumfOut As Double, ByRef PrandNumgOut As Double,
                    ByRef IerrOut As Short)
        Dim Liq As WaterState, Vap As WaterState
        IerrOut = SatAtTemperature(IunitIn, IunitOut, Tin, Pout, Liq, Vap)
        If IerrOut <> 0 Then Exit Sub
        SetSatOutputs(Liq, Vap, Hfout, Hgout, Sfout, Sgout, Vfout, Vgout, Cpfout, Cpgout, Viscfout, Viscgout, Viskfout, Viskgout)
    End Sub

    '    3) State properties when the pressure and the temperature are known
    Public Shared Sub STMPROP3(ByRef IunitIn As Short, ByRef IunitOut As Short,
                    ByRef Pin As Double, ByRef Tin As Double,
                    ByRef Hout As Double, ByRef Sout As Double, ByRef Vout As Double,
                    ByRef Xmoistout As Double, ByRef TsuphtOut As Double,
                    ByRef IregionOut As Short, ByRef IerrOut As Short)
        Dim St As WaterState
        IerrOut = StateAt(IunitIn, IunitOut, Pin, Tin, St, Xmoistout, TsuphtOut, IregionOut)
        If IerrOut <> 0 Then Exit Sub
        Hout = St.H : Sout = St.S : Vout = St.V
    End Sub

    Public Shared Sub STMPROP3X(ByRef IunitIn As Short, ByRef IunitOut As Short,
                    ByRef Pin As Double, ByRef Tin As Double,
                    ByRef Hout As Double, ByRef Sout As Double, ByRef Vout As Double,
                    ByRef Xmoistout As Double, ByRef TsuphtOut As Double,
                    ByRef IregionOut As Short,
                    ByRef SurfTenOut As Double, ByRef GamaOut As Double,
                    ByRef CritVelOut As Double, ByRef CritFlowOut As Double,
                    ByRef CPout As Double, ByRef Condout As Double, ByRef Viscout As Double,
                     ByRef Viskout As Double, ByRef PrandNumOut As Double,
                    ByRef IerrOut As Short)
        Dim St As WaterState
        IerrOut = StateAt(IunitIn, IunitOut, Pin, Tin, St, Xmoistout, TsuphtOut, IregionOut)
        If IerrOut <> 0 Then Exit Sub
        Hout = St.H : Sout = St.S : Vout = St.V
        CPout = St.Cp : Viscout = St.Visc : Viskout = St.Visc * St.V
    End Sub

    ''' <summary>
    ''' The X forms' saturated-liquid and -vapour outputs. M44_ASME97 hands one variable in both as
    ''' specific volume and kinematic viscosity (CalcSteam1X, CalcSteam2X) and its callers read the
    ''' volume there, so the volumes are written last.
    ''' </summary>
    Private Shared Sub SetSatOutputs(ByRef Liq As WaterState, ByRef Vap As WaterState,
                    ByRef Hf As Double, ByRef Hg As Double, ByRef Sf As Double, ByRef Sg As Double,
                    ByRef Vf As Double, ByRef Vg As Double, ByRef Cpf As Double, ByRef Cpg As Double,
                    ByRef Viscf As Double, ByRef Viscg As Double, ByRef Viskf As Double, ByRef Viskg As Double)
        Viskf = Liq.Visc * Liq.V : Viskg = Vap.Visc * Vap.V
        Hf = Liq.H : Hg = Vap.H
        Sf = Liq.S : Sg = Vap.S
        Cpf = Liq.Cp : Cpg = Vap.Cp
        Viscf = Liq.Visc : Viscg = Vap.Visc
        Vf = Liq.V : Vg = Vap.V
    End Sub

    Private Shared Function SatAtPressure(ByVal UnitIn As Short, ByVal UnitOut As Short, ByVal P As Double, ByRef T As Double,
                                          ByRef Liq As WaterState, ByRef Vap As WaterState) As Short
        If UnitIn <> SI Or UnitOut <> SI Then Return ErrArgs
        If Double.IsNaN(P) OrElse P < SatPressure(TMin) OrElse P > PCrit Then Return ErrArgs
        T = SatTemperature(P)
        SatStates(P, T, Liq, Vap)
        Return 0
    End Function

    Private Shared Function SatAtTemperature(ByVal UnitIn As Short, ByVal UnitOut As Short, ByVal T As Double, ByRef P As Double,
                                             ByRef Liq As WaterState, ByRef Vap As WaterState) As Short
        If UnitIn <> SI Or UnitOut <> SI Then Return ErrArgs
        If Double.IsNaN(T) OrElse T < TMin OrElse T > TCrit Then Return ErrArgs
        P = SatPressure(T)
        SatStates(P, T, Liq, Vap)
        Return 0
    End Function

    ''' <summary>
    ''' Single-phase state at P, T with its IF97 region; the moisture is 1 for liquid (region 1, or
    ''' region 3 denser than the critical density) and 0 for vapour, the superheat T - Tsat(P)
    ''' below the critical pressure.
    ''' </summary>
    Private Shared Function StateAt(ByVal UnitIn As Short, ByVal UnitOut As Short, ByVal P As Double, ByVal T As Double,
                                    ByRef St As WaterState, ByRef Moist As Double, ByRef Superheat As Double, ByRef Region As Short) As Short
        If UnitIn <> SI Or UnitOut <> SI Then Return ErrArgs
        If Double.IsNaN(P) OrElse Double.IsNaN(T) OrElse P <= 0 OrElse P > PMax OrElse T < TMin OrElse T > TMax Then Return ErrArgs
        If T > 1073.15 And P > 50.0 Then Return ErrArgs
        If T <= 623.15 Then
            Region = If(P >= SatPressure(T), 1S, 2S)
        ElseIf T <= 863.15 Then
            Region = If(P * 1000000.0 >= Boundary23P(T), 3S, 2S)
        ElseIf T <= 1073.15 Then
            Region = 2
        Else
            Region = 5
        End If
        Select Case Region
            Case 1 : St = Region1(P, T) : Moist = 1
            Case 2 : St = Region2(P, T) : Moist = 0
            Case 3
                Dim Liquid As Boolean = (T >= TCrit OrElse P >= SatPressure(T))
                St = Region3(Region3Density(P, T, Liquid), T)
                Moist = If(1.0 / St.V > RhoCrit, 1.0, 0.0)
            Case 5 : St = Region5(P, T) : Moist = 0
        End Select
        Superheat = If(P < PCrit, T - SatTemperature(P), 0.0)
        Return 0
    End Function

    ''' <summary>Saturated liquid and vapour at P, T on the saturation line.</summary>
    Private Shared Sub SatStates(ByVal P As Double, ByVal T As Double, ByRef Liq As WaterState, ByRef Vap As WaterState)
        If T <= 623.15 Then
            Liq = Region1(P, T)
            Vap = Region2(P, T)
        Else
            Liq = Region3(Region3Density(P, T, True), T)
            Vap = Region3(Region3Density(P, T, False), T)
        End If
    End Sub

#Region "IF97 region 4: the saturation line"
    Private Shared ReadOnly N4() As Double = {0, 1167.0521452767, -724213.16703206, -17.073846940092, 12020.82470247,
        -3232555.0322333, 14.91510861353, -4823.2657361591, 405113.40542057, -0.23855557567849, 650.17534844798}

    ''' <summary>Saturation pressure (MPa) at T (K).</summary>
    Private Shared Function SatPressure(ByVal T As Double) As Double
        Dim Th As Double = T + N4(9) / (T - N4(10))
        Dim A As Double = Th * Th + N4(1) * Th + N4(2)
        Dim B As Double = N4(3) * Th * Th + N4(4) * Th + N4(5)
        Dim C As Double = N4(6) * Th * Th + N4(7) * Th + N4(8)
        Return (2 * C / (-B + Math.Sqrt(B * B - 4 * A * C))) ^ 4
    End Function

    ''' <summary>Saturation temperature (K) at P (MPa).</summary>
    Private Shared Function SatTemperature(ByVal P As Double) As Double
        Dim Be As Double = P ^ 0.25
        Dim E As Double = Be * Be + N4(3) * Be + N4(6)
        Dim F As Double = N4(1) * Be * Be + N4(4) * Be + N4(7)
        Dim G As Double = N4(2) * Be * Be + N4(5) * Be + N4(8)
        Dim D As Double = 2 * G / (-F - Math.Sqrt(F * F - 4 * E * G))
        Return (N4(10) + D - Math.Sqrt((N4(10) + D) ^ 2 - 4 * (N4(9) + N4(10) * D))) / 2
    End Function
#End Region

#Region "IF97 region 1: Gibbs free energy of the liquid"
    Private Shared ReadOnly I1() As Integer = {0, 0, 0, 0, 0, 0, 0, 0, 1, 1, 1, 1, 1, 1, 2, 2, 2, 2, 2, 3, 3, 3, 4, 4, 4, 5, 8, 8, 21, 23, 29, 30, 31, 32}
    Private Shared ReadOnly J1() As Integer = {-2, -1, 0, 1, 2, 3, 4, 5, -9, -7, -1, 0, 1, 3, -3, 0, 1, 3, 17, -4, 0, 6, -5, -2, 10, -8, -11, -6, -29, -31, -38, -39, -40, -41}
    Private Shared ReadOnly N1() As Double = {0.14632971213167, -0.84548187169114, -3.756360367204, 3.3855169168385, -0.95791963387872,
        0.15772038513228, -0.016616417199501, 0.00081214629983568, 0.00028319080123804, -0.00060706301565874, -0.018990068218419,
        -0.032529748770505, -0.021841717175414, -0.00005283835796993, -0.00047184321073267, -0.00030001780793026, 0.000047661393906987,
        -0.0000044141845330846, -7.2694996297594E-16, -0.000031679644845054, -0.0000028270797985312, -8.5205128120103E-10,
        -0.0000022425281908, -6.5171222895601E-07, -1.4341729937924E-13, -4.0516996860117E-07, -1.2734301741641E-09,
        -1.7424871230634E-10, -6.8762131295531E-19, 1.4478307828521E-20, 2.6335781662795E-23, -1.1947622640071E-23,
        1.8228094581404E-24, -9.3537087292458E-26}

    Private Shared Function Region1(ByVal P As Double, ByVal T As Double) As WaterState
        Dim Pi As Double = P / 16.53, Tau As Double = 1386.0 / T
        Dim A As Double = 7.1 - Pi, B As Double = Tau - 1.222
        Dim G As Double, Gp As Double, Gt As Double, Gtt As Double
        For k As Integer = 0 To N1.Length - 1
            Dim Ai As Double = A ^ I1(k), Bj As Double = B ^ J1(k)
            G += N1(k) * Ai * Bj
            Gp -= N1(k) * I1(k) * Ai / A * Bj
            Gt += N1(k) * Ai * J1(k) * Bj / B
            Gtt += N1(k) * Ai * J1(k) * (J1(k) - 1) * Bj / (B * B)
        Next
        Dim St As WaterState
        St.V = R * T / (P * 1000.0) * Pi * Gp
        St.H = R * T * Tau * Gt
        St.S = R * (Tau * Gt - G)
        St.Cp = -R * Tau * Tau * Gtt
        St.Visc = Viscosity(1.0 / St.V, T)
        Return St
    End Function
#End Region

#Region "IF97 regions 2 and 5: Gibbs free energy of the vapour (ideal-gas part and residual part)"
    Private Shared ReadOnly J02() As Integer = {0, 1, -5, -4, -3, -2, -1, 2, 3}
    Private Shared ReadOnly N02() As Double = {-9.6927686500217, 10.086655968018, -0.005608791128302, 0.071452738081455,
        -0.40710498223928, 1.4240819171444, -4.383951131945, -0.28408632460772, 0.021268463753307}
    Private Shared ReadOnly I2() As Integer = {1, 1, 1, 1, 1, 2, 2, 2, 2, 2, 3, 3, 3, 3, 3, 4, 4, 4, 5, 6, 6, 6, 7, 7, 7, 8, 8, 9, 10, 10, 10, 16, 16, 18, 20, 20, 20, 21, 22, 23, 24, 24, 24}
    Private Shared ReadOnly J2() As Integer = {0, 1, 2, 3, 6, 1, 2, 4, 7, 36, 0, 1, 3, 6, 35, 1, 2, 3, 7, 3, 16, 35, 0, 11, 25, 8, 36, 13, 4, 10, 14, 29, 50, 57, 20, 35, 48, 21, 53, 39, 26, 40, 58}
    Private Shared ReadOnly N2() As Double = {-0.0017731742473213, -0.017834862292358, -0.045996013696365, -0.057581259083432,
        -0.05032527872793, -0.000033032641670203, -0.00018948987516315, -0.0039392777243355, -0.043797295650573,
        -0.000026674547914087, 0.000000020481737692309, 4.3870667284435E-07, -0.00003227767723857, -0.0015033924542148,
        -0.040668253562649, -7.8847309559367E-10, 0.000000012790717852285, 4.8225372718507E-07, 0.0000022922076337661,
        -1.6714766451061E-11, -0.0021171472321355, -23.895741934104, -5.905956432427E-18, -0.0000012621808899101,
        -0.038946842435739, 1.1256211360459E-11, -8.2311340897998, 0.000000019809712802088, 1.0406965210174E-19,
        -1.0234747095929E-13, -1.0018179379511E-09, -8.0882908646985E-11, 0.10693031879409, -0.33662250574171,
        8.9185845355421E-25, 3.0629316876232E-13, -0.0000042002467698208, -5.9056029685639E-26, 0.0000037826947613457,
        -1.2768608934681E-15, 7.3087610595061E-29, 5.5414715350778E-17, -0.0000009436970724121}

    Private Shared ReadOnly J05() As Integer = {0, 1, -3, -2, -1, 2}
    Private Shared ReadOnly N05() As Double = {-13.179983674201, 6.8540841634434, -0.024805148933466, 0.36901534980333, -3.1161318213925, -0.32961626538917}
    Private Shared ReadOnly I5() As Integer = {1, 1, 1, 2, 2, 3}
    Private Shared ReadOnly J5() As Integer = {1, 2, 3, 3, 9, 7}
    Private Shared ReadOnly N5() As Double = {0.0015736404855259, 0.00090153761673944, -0.0050270077677648, 0.0000022440037409485, -0.0000041163275453471, 0.000000037919454822955}

    Private Shared Function Region2(ByVal P As Double, ByVal T As Double) As WaterState
        Return VapourState(P, T, 540.0 / T, 0.5, J02, N02, I2, J2, N2)
    End Function

    Private Shared Function Region5(ByVal P As Double, ByVal T As Double) As WaterState
        Return VapourState(P, T, 1000.0 / T, 0.0, J05, N05, I5, J5, N5)
    End Function

    ''' <summary>
    ''' A vapour region's state from gamma = ln(pi) + sum n0 tau^J0 + sum n pi^I (tau - Shift)^J,
    ''' pi = P / 1 MPa.
    ''' </summary>
    Private Shared Function VapourState(ByVal P As Double, ByVal T As Double, ByVal Tau As Double, ByVal Shift As Double,
                                        ByVal J0() As Integer, ByVal N0() As Double, ByVal Ir() As Integer, ByVal Jr() As Integer, ByVal Nr() As Double) As WaterState
        Dim Pi As Double = P, B As Double = Tau - Shift
        Dim G As Double = Math.Log(Pi), Gp As Double = 1.0 / Pi, Gt As Double, Gtt As Double
        For k As Integer = 0 To N0.Length - 1
            Dim Tj As Double = Tau ^ J0(k)
            G += N0(k) * Tj
            Gt += N0(k) * J0(k) * Tj / Tau
            Gtt += N0(k) * J0(k) * (J0(k) - 1) * Tj / (Tau * Tau)
        Next
        For k As Integer = 0 To Nr.Length - 1
            Dim Pii As Double = Pi ^ Ir(k), Bj As Double = B ^ Jr(k)
            G += Nr(k) * Pii * Bj
            Gp += Nr(k) * Ir(k) * Pii / Pi * Bj
            Gt += Nr(k) * Pii * Jr(k) * Bj / B
            Gtt += Nr(k) * Pii * Jr(k) * (Jr(k) - 1) * Bj / (B * B)
        Next
        Dim St As WaterState
        St.V = R * T / (P * 1000.0) * Pi * Gp
        St.H = R * T * Tau * Gt
        St.S = R * (Tau * Gt - G)
        St.Cp = -R * Tau * Tau * Gtt
        St.Visc = Viscosity(1.0 / St.V, T)
        Return St
    End Function
#End Region

#Region "IF97 region 3: Helmholtz free energy near the critical point"
    Private Shared ReadOnly I3() As Integer = {0, 0, 0, 0, 0, 0, 0, 1, 1, 1, 1, 2, 2, 2, 2, 2, 2, 3, 3, 3, 3, 3, 4, 4, 4, 4, 5, 5, 5, 6, 6, 6, 7, 8, 9, 9, 10, 10, 11}
    Private Shared ReadOnly J3() As Integer = {0, 1, 2, 7, 10, 12, 23, 2, 6, 15, 17, 0, 2, 6, 7, 22, 26, 0, 2, 4, 16, 26, 0, 2, 4, 26, 1, 3, 26, 0, 2, 26, 2, 26, 2, 26, 0, 1, 26}
    Private Shared ReadOnly N3() As Double = {-15.732845290239, 20.944396974307, -7.6867707878716, 2.6185947787954, -2.808078114862,
        1.2053369696517, -0.0084566812812502, -1.2654315477714, -1.1524407806681, 0.88521043984318, -0.64207765181607,
        0.38493460186671, -0.85214708824206, 4.8972281541877, -3.0502617256965, 0.039420536879154, 0.12558408424308,
        -0.2799932969871, 1.389979956946, -2.018991502357, -0.0082147637173963, -0.47596035734923, 0.0439840744735,
        -0.44476435428739, 0.90572070719733, 0.70522450087967, 0.10770512626332, -0.32913623258954, -0.50871062041158,
        -0.022175400873096, 0.094260751665092, 0.16436278447961, -0.013503372241348, -0.014834345352472, 0.00057922953628084,
        0.0032308904703711, 0.000080964802996215, -0.00016557679795037, -0.000044923899061815}
    Private Const N31 As Double = 1.0658070028513

    ''' <summary>State at density Rho (kg/m3) and T; Pres gets the pressure in MPa.</summary>
    Private Shared Function Region3(ByVal Rho As Double, ByVal T As Double, Optional ByRef Pres As Double = 0) As WaterState
        Dim D As Double = Rho / RhoCrit, Tau As Double = TCrit / T
        Dim F As Double = N31 * Math.Log(D), Fd As Double = N31 / D, Fdd As Double = -N31 / (D * D)
        Dim Ft As Double, Ftt As Double, Fdt As Double
        For k As Integer = 0 To N3.Length - 1
            Dim Di As Double = D ^ I3(k), Tj As Double = Tau ^ J3(k)
            F += N3(k) * Di * Tj
            Fd += N3(k) * I3(k) * Di / D * Tj
            Fdd += N3(k) * I3(k) * (I3(k) - 1) * Di / (D * D) * Tj
            Ft += N3(k) * Di * J3(k) * Tj / Tau
            Ftt += N3(k) * Di * J3(k) * (J3(k) - 1) * Tj / (Tau * Tau)
            Fdt += N3(k) * I3(k) * Di / D * J3(k) * Tj / Tau
        Next
        Pres = Rho * R * T * D * Fd / 1000.0
        Dim St As WaterState
        St.V = 1.0 / Rho
        St.H = R * T * (Tau * Ft + D * Fd)
        St.S = R * (Tau * Ft - F)
        St.Cp = R * (-Tau * Tau * Ftt + (D * Fd - D * Tau * Fdt) ^ 2 / (2 * D * Fd + D * D * Fdd))
        St.Visc = Viscosity(Rho, T)
        Return St
    End Function

    ''' <summary>
    ''' Density at P (MPa) and T: the largest root of p(rho, T) = P for the liquid (or above the
    ''' critical temperature), the smallest for the vapour; the root is bracketed by 1 kg/m3 steps
    ''' from the dense side (800 kg/m3, above region 3's pressures up to 100 MPa) or the dilute side
    ''' and then halved to machine precision.
    ''' </summary>
    Private Shared Function Region3Density(ByVal P As Double, ByVal T As Double, ByVal Liquid As Boolean) As Double
        Dim Pr As Double, Lo As Double, Hi As Double, Stp As Double = If(Liquid, -1.0, 1.0)
        Dim Rho As Double = If(Liquid, 800.0, Math.Max(1.0, P * 1000.0 / (R * T) / 2))
        Do
            Region3(Rho, T, Pr)
            If (Liquid And Pr < P) Or (Not Liquid And Pr > P) Then Exit Do
            Rho += Stp
            If Rho <= 0 Or Rho > 800.0 Then Return Double.NaN
        Loop
        Lo = Math.Min(Rho, Rho - Stp) : Hi = Math.Max(Rho, Rho - Stp)
        For k As Integer = 1 To 60
            Dim Mid As Double = (Lo + Hi) / 2
            Region3(Mid, T, Pr)
            If Pr < P Then Lo = Mid Else Hi = Mid
        Next
        Return (Lo + Hi) / 2
    End Function
#End Region

#Region "IAPWS 2008 viscosity"
    Private Shared ReadOnly H0() As Double = {1.67752, 2.20462, 0.6366564, -0.241605}
    Private Shared ReadOnly Hi1() As Integer = {0, 1, 2, 3, 0, 1, 2, 3, 5, 0, 1, 2, 3, 4, 0, 1, 0, 3, 4, 3, 5}
    Private Shared ReadOnly Hj1() As Integer = {0, 0, 0, 0, 1, 1, 1, 1, 1, 2, 2, 2, 2, 2, 3, 3, 4, 4, 5, 6, 6}
    Private Shared ReadOnly H1() As Double = {0.520094, 0.0850895, -1.08374, -0.289555, 0.222531, 0.999115, 1.88797, 1.26613,
        0.120573, -0.281378, -0.906851, -0.772479, -0.489837, -0.25704, 0.161913, 0.257399, -0.0325372, 0.0698452, 0.00872102,
        -0.00435673, -0.000593264}

    ''' <summary>Dynamic viscosity (Pa s) at density Rho (kg/m3) and T (K).</summary>
    Private Shared Function Viscosity(ByVal Rho As Double, ByVal T As Double) As Double
        Dim Tb As Double = T / TCrit, Rb As Double = Rho / RhoCrit
        Dim Sum0 As Double, Sum1 As Double
        For k As Integer = 0 To 3
            Sum0 += H0(k) / Tb ^ k
        Next
        For k As Integer = 0 To H1.Length - 1
            Sum1 += H1(k) * (1.0 / Tb - 1.0) ^ Hi1(k) * (Rb - 1.0) ^ Hj1(k)
        Next
        Return 100.0 * Math.Sqrt(Tb) / Sum0 * Math.Exp(Rb * Sum1) * 0.000001
    End Function
#End Region

End Class
End Namespace
