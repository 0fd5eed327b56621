Namespace Torlafen.Net
Partial Module M40_FCH

#Region "Global Declarations"

    Public Const G_Salt As String = "Sodium chloride"
    Public Const G_Salinity As String = "Salinity"

#End Region

#Region "Enthalpy"

    Public Function GetEnthPetro(StrmPos As Integer, ByVal T As Double, ByVal P As Double, ByRef HVapor As Double, _
            ByRef CError As Boolean, Optional InputVals As Boolean = False, Optional ToBasicSI As Boolean = False) As Double

    'Purpose: to return Enthalpy of petroleum fraction of specified stream
    '         component at specific temperature.
    'Inputs: StrmPos - position of the stream to evaluate;
    '        T - specific temperature(K, SI);
    '(Although the calculated petroleum enthalpy has second pressure dependency
    '       the effect of pressure on enthalpy is not included in this function.
    '       It for Tb = 316 K, WF = 0.1, and 69 < P < 690 bars is less than 2%
    '       and have general declining tendency with raise of temperature.)
    'Reference: 1.Technical Data Book - Petroleum Refining (1997), 4-th edition.
    '           American Petroleum Institute, p.7A-8, Eqs.(7A1.2-1) and (7A1.2-6).
        Dim DtbPos, IError As Integer
        Dim WatsonK, SpGr, MeABP As Double
        Dim DtbTpPos As Integer

        ' CError stays True on every early exit. Only the GetEnthPetro2 call at the end can clear
        ' it.
        CError = True
        GetEnthPetro = 0#
        If StrmPos = 0 Then Exit Function
        CE.ErrNum = 0
        CE.Quantity = "Enthalpy"
        CE.Temp = T
        CE.Pres = P
        ProvideApi(IError)
        If IError Then Exit Function
        Dim ArrMix() As Double = {}
        If Not IsMoleFractOK(StrmPos, InputVals, ToBasicSI, T, P, 0.0#, ArrMix, CError) Then Exit Function
        DtbTpPos = GetMixTypeNum(StrmPos, ArrMix, DtbPos)
        If DtbPos = 0 Then Exit Function
        ' Only type 2 is handled here; any other type returns 0 with CError True.
        If DtbTpPos <> 2 Then Exit Function

        MeABP = Api.MeABP(DtbPos)
        If IsLEZero(MeABP) Then Exit Function
        SpGr = Api.SpGr(DtbPos)
        If IsLEZero(SpGr) Then Exit Function
        ' MeABP and SpGr must both be above zero; either guard above returns 0 otherwise.
        WatsonK = GetWatsonFact(2, MeABP, SpGr, IError)
        If IError Then Exit Function

        GetEnthPetro = GetEnthPetro2(DtbPos, WatsonK, SpGr, T, P, HVapor, CError)

    End Function

    Public Function GetEnthHC(StrmPos As Integer, ByVal T As Double, ByVal P As Double, _
            ByRef HVapor As Double, ByRef CError As Boolean, _
            Optional InputVals As Boolean = False, Optional ToBasicSI As Boolean = False) As Double
      
        'Purpose: to return Enthalpy of specific hydrocarbon of liquid fraction
        '         at specific temperature and pressure.

        Dim DtbPos, DtbTpPos As Integer
        CError = True
        If StrmPos = 0 Then
            Return 0#
        ElseIf IsLEZero(T) Then
            Return 0#
        ElseIf IsLEZero(P) Then
            Return 0#
        Else
            CError = False
            GetEnthHC = 0#
            CE.ErrNum = 0
            CE.Quantity = "Enthalpy"
            CE.Temp = T
            CE.Pres = P
            Dim IError As Integer = 0
            ProvideCRT(IError)
            If IError Then Return 0#
            ProvideTHP(IError)
            If IError Then Return 0#

            Dim ArrMix() As Double = {}
            ' CError is cleared only so that IsMoleFractOK can set it. It is then held True until
            ' a Select branch completes, so every Return 0# inside reports failure.
            If Not IsMoleFractOK(StrmPos, InputVals, ToBasicSI, T, P, 0.0#, ArrMix, CError) Then Return 0#
            CError = True
            DtbTpPos = GetMixTypeNum(StrmPos, ArrMix, DtbPos)
            If DtbPos = 0 Then Return 0#
            ' Type 2 has no branch here and ends in Case Else with CError True.
            Select Case DtbTpPos

                Case 1 'if component is present in Light hydrocarbon database (module M20)

                    '!Note:  all functions of module M20_FC1.vb called from this part
                    '        return global variable KeyIGasTb = TRUE if critical
                    '        temperature T > Tcrit (for temperature range for
                    '        Ideal Gas calculation see Appendix 1-i).
                    If Not IsEnthHC(DtbPos, T, P, CRT, THP, GetEnthHC, HVapor) Then
                        If Not IsEnthIGas(DtbPos, T, CRT, THP, GetEnthHC, HVapor, 0#) Then Return 0#
                    End If

                Case 3 'if component is present in Mix database

                    If Not IsEnthHCMix(CRTmix(DtbPos).xMole, T, P, CRTmix(DtbPos), THPmix(DtbPos), _
                        GetEnthHC, HVapor, 0#) Then
                        If Not IsEnthIGasMix(CRTmix(DtbPos).xMole, T, CRTmix(DtbPos), THPmix(DtbPos), _
                            GetEnthHC, HVapor, 0#) Then Return 0#
                    End If


                Case 5 'if component is present in Petro-Fraction database of Units
                    'if Liquid fraction case

                    If Not IsEnthHCMix(ArrMix, T, P, CRT, THP, GetEnthHC, HVapor, 0#) Then
                        If Not IsEnthIGasMix(ArrMix, T, CRT, THP, GetEnthHC, HVapor, 0#) Then Return 0#
                    End If

                Case 6 'if component is present in Petro-Fraction database of Units
                    'if Solid fraction case

                    If Not IsEnthHCMix(ArrMix, T, P, CRT, THP, GetEnthHC, HVapor, 0#) Then
                        If Not IsEnthIGasMix(ArrMix, T, CRT, THP, GetEnthHC, HVapor, 0#) Then Return 0#
                    End If

                Case Else
                    Return 0#

            End Select
            CError = False

        End If

    End Function


    Public Function GetEnthIGas(StrmPos As Integer, ByVal T As Double, ByVal P As Double, ByRef HVapor As Double, _
                        ByRef CP As Double, ByRef CError As Boolean, _
                      Optional InputVals As Boolean = False, Optional ToBasicSI As Boolean = False) As Double

        'Purpose: to return ideal gas Enthalpy of the specified stream
        '         at specific temperature.

        Dim DtbPos, DtbTpPos As Integer
        CError = True
        If StrmPos = 0 Then
            Return 0#
        ElseIf IsLEZero(T) Then
            Return 0#
        Else
            CError = False
            GetEnthIGas = 0#
            CE.ErrNum = 0
            CE.Quantity = "Enthalpy"
            CE.Temp = T
            CE.Pres = P
            Dim IError As Integer = 0
            ProvideCRT(IError)
            If IError Then Return 0#
            ProvideTHP(IError)
            If IError Then Return 0#
            Dim StrName As String = BDT.Strm.ID(StrmPos)
            Dim TmpC(BDT.C.n) As Integer
            Dim TmpPos(BDT.C.n) As Integer
            Dim OutV(,) As Double = {}
            CopyMatr(BDT.C.OutV, OutV)
            For i As Integer = 1 To BDT.C.n
                TmpC(i) = BDT.C.DtbTp(BDT.C.n)
                TmpPos(i) = BDT.C.DtbPos(BDT.C.n)
            Next
            Dim blnDissolved As Boolean
            ' BDT.C.OutV is copied before DissolveMixtureC and restored at the end. Early returns
            ' below restore it as well.
            DissolveMixtureC(StrmPos, False, blnDissolved)
            If Not blnDissolved Then CopyMatr(OutV, BDT.C.OutV)
            Dim ArrMix() As Double = {}
            If Not IsMoleFractOK(StrmPos, InputVals, ToBasicSI, T, P, 0.0#, ArrMix, CError) Then
                CopyMatr(OutV, BDT.C.OutV)
                Return 0#
            End If
            CError = True
            DtbTpPos = GetMixTypeNum(StrmPos, ArrMix, DtbPos)
            If DtbPos = 0 Then
                CopyMatr(OutV, BDT.C.OutV)
                Return 0#
            End If
            Dim Res As Boolean = False
            Select Case DtbTpPos

                Case 1 'if component is present in Light hydrocarbon database (module M20)
                    Res = IsEnthIGas(DtbPos, T, CRT, THP, GetEnthIGas, HVapor, CP)
                Case 3 'if component is present in Mix database
                    Res = IsEnthIGasMix(CRTmix(DtbPos).xMole, T, CRTmix(DtbPos), _
                        THPmix(DtbPos), GetEnthIGas, HVapor, CP)

                Case 5, 6 'if component is present in Petro-Fraction database of Units
                    Res = IsEnthIGasMix(ArrMix, T, CRT, THP, GetEnthIGas, HVapor, CP)

                Case Else
                    ErrBeep()
            End Select
            ' A failed or unmatched branch zeroes the result; CError is then set below.
            If Not Res Then GetEnthIGas = 0#
            CopyMatr(OutV, BDT.C.OutV)
            CError = Not Res
        End If

    End Function

    Public Function GetEnthWater(ByVal ModelPos As Integer, ByVal T As Double, ByVal P As Double, ByVal X As Double, _
                                ByRef HVapor As Double, ByRef CError As Boolean, _
                                Optional ByRef intReg As Integer = 0) As Double

        '*************************************************************************
        '* Purpose: To find the Enthalpy of Water at specified temperature
        '         and pressure.
        '* Inputs: T - temperature, K;
        '                when ModelPos == 1 or 2 a liquid phase temperature;
        '                when ModelPos <= 0
        '                     (0 - T < 273.15 K and P >= 3000 Pa and
        '                         P >= psvap(T) or
        '                         T < 273.15 K P and is for three phase equil);
        '                     (-1 - T == Tice00 K and P >= Psvap00 Pa)
        '                     (-2 - T == Tmelt K and P >= Ps00 Pa)
        '                     
        '        P - pressure, Pa;
        '        X - vapor mole (or mass) fraction;
        '        ModelPos - code of the model for calculating of Enthalpy:
        '                   1 - liquid;
        '                   2 - solid at melting point and upper;
        '                   <= 0 - solid at lower boundary of melting point and
        '                           mixture of solid and liquid (if ModelPos = 0,
        '                           temperature of three phase equilibrium);
        '        intReg optional input parameter for specification of enthalpy
        '                calcualtion when the temperature of ModelPos equals 0 and
        '               near to pressure of three phase equilibrium (-1 - solid, 1 - liquid,
        '               0 -  calculation all region of Ice-Liquid-Vapor
        '               equilibrium).
        '* Errors definition: 0 - the liquid phase enthalpy is calculated for 273.15 <= T <= 647 K
        '          (the vapor phase enthalpy is calculated for 273.15 <= T <= 647 K);
        '                     2 -  the enthalpy is calculated for 273.16 <= T <= 647 K);
        '                     4 -  the enthalpy is calculated for 0 <= T <= 273.15 K (enthalpy of Ice);
        '                     12 - iteration for calculation of pressure of three phase equilibrium
        '                          have gone beyond of allowed limits;
        '                     31 - the enthalpy is calculated for 273.15 <= T <= 2273.15 K.
        '*************************************************************************

        On Error GoTo ErrorHandler

        Dim ErrNum As Integer
        CE.ErrNum = 0
        CE.Quantity = "Enthalpy"
        CE.Temp = T
        CE.Pres = P

        GetEnthWater = 0.0#
        HVapor = 0.0#
        intReg = 0

        Dim Ts As Double = GetWaterMinT()
        Dim Ps As Double = GetWaterMinP()

        Dim EnthL, EnthG As Double
        Dim EnthV, EnthL2, XFrac As Double
        Dim TmpTemp, TmpPres As Double
        TmpTemp = T
        TmpPres = P

        Select Case ModelPos

            Case -1 ' L
                EnthL = GetEnthWater1(P, EnthG, ErrNum)
                CError = (IsValMissing(EnthL) Or ErrNum <> 0)
                If Not CError Then
                    ' X weights the EnthL value and 1 - X the EnthG value; for example X = 0.25
                    ' gives 0.25 * EnthL + 0.75 * EnthG. HVapor is the gap between the two values.
                    GetEnthWater = X * EnthL + (1.0# - X) * EnthG
                    'partial Enthalpy
                    HVapor = EnthG - EnthL
                Else
                    GetEnthWater = 0.0#
                    HVapor = 0.0#
                End If

            Case -2 ' S
                EnthL = GetEnthWater2(T, EnthG, ErrNum)
                CError = (IsValMissing(EnthL) Or ErrNum <> 0)
                If Not CError Then
                    GetEnthWater = X * EnthL + (1.0# - X) * EnthG
                    'partial Enthalpy
                    HVapor = EnthG - EnthL
                Else
                    GetEnthWater = 0.0#
                    HVapor = 0.0#
                End If

            Case -3
                GetEnthWater = GetEnthWater3(T, P, XFrac, ErrNum, intReg)
                CError = (IsValMissing(GetEnthWater) Or ErrNum <> 0)

            Case -4 ' SV - calculate liquid enthalpies
                GetEnthWater = GetEnthWater3(T, P, XFrac, ErrNum, intReg)
                CError = (IsValMissing(GetEnthWater) Or ErrNum <> 0)
                ' Only XFrac above 0.5 is accepted directly. Any other value, or any error, falls
                ' back to the nearest equilibrium point found in mode 1.
                If Not CError And XFrac > 0.5 Then
                    'Enthalpy have been calculated
                    GetEnthWater = GetEnthWater
                Else
                    'for subcooled liquid use enthalpy at the liquid line
                    GetEnthWater = 0.0#
                    FindNearestEquiPoint(1, TmpTemp, TmpPres, ErrNum)
                    CError = (ErrNum > 0)
                    If Not CError Then
                        EnthL = GetEnthWater2(TmpTemp, EnthG, ErrNum)
                        CError = (ErrNum > 0)
                        EnthL2 = GetEnthWater1(TmpPres, EnthV, ErrNum)
                        CError = CError Or (ErrNum > 0)
                        If Not CError Then
                            ' If neither pair has its first value below its second, no branch
                            ' applies. The result then stays 0 and CError stays False.
                            If (EnthL < EnthG And EnthL2 < EnthV) Then
                                'Use average enthalpy value if liquid enthalpy at
                                'three-phase equilibrium temperature is less than
                                'enthalpy of V and I states
                                GetEnthWater = (EnthL + EnthL2) / 2.0
                                ' HVapor is the mean of the two upper values minus the averaged
                                ' lower value.
                                HVapor = (EnthG + EnthV) / 2.0 - GetEnthWater
                            ElseIf EnthL < EnthG Then
                                GetEnthWater = EnthL
                                HVapor = EnthG - GetEnthWater
                            ElseIf EnthL2 < EnthV Then
                                GetEnthWater = EnthL2
                                HVapor = EnthV - GetEnthWater
                            End If
                        End If
                    End If
                End If

            Case -5 ' SI - calculate vapour enthalpies
                GetEnthWater = GetEnthWater3(T, P, XFrac, ErrNum, intReg)
                CError = (IsValMissing(GetEnthWater) Or ErrNum <> 0)
                ' In this case only XFrac below 0.5 is accepted directly, the mirror of Case -4.
                ' The fallback uses mode 2 of FindNearestEquiPoint.
                If Not CError And XFrac < 0.5 Then
                    'Enthalpy have been calculated
                    GetEnthWater = GetEnthWater
                Else
                    GetEnthWater = 0.0#
                    'for saturated vapor use temperature of three phase equilibrium
                    FindNearestEquiPoint(2, TmpTemp, TmpPres, ErrNum)
                    CError = (ErrNum > 0)
                    If Not CError Then
                        'to define nature of superheated vapor
                        EnthL = GetEnthWater2(TmpTemp, EnthG, ErrNum)
                        CError = (ErrNum > 0)
                        EnthL2 = GetEnthWater1(TmpPres, EnthV, ErrNum)
                        CError = CError Or (ErrNum > 0)
                        If Not CError Then
                            If (EnthL < EnthG And EnthL2 < EnthV) Then
                                'Use average enthalpy value if vapor enthalpy at
                                'three-phase equilibrium temperature is less than
                                'enthalpy of V and I states
                                GetEnthWater = (EnthG + EnthV) / 2.0
                                ' This equals the mean upper value minus the mean lower value, the
                                ' same form as in Case -4.
                                HVapor = (EnthG - EnthL + EnthV - EnthL2) / 2.0
                            ElseIf EnthL < EnthG Then
                                GetEnthWater = EnthG
                                HVapor = EnthG - EnthL
                            ElseIf EnthL2 < EnthV Then
                                GetEnthWater = EnthV
                                HVapor = EnthV - EnthL2
                            End If
                        End If
                    End If
                End If


            Case Else
                ErrBeep()
                CError = True
                Exit Function

        End Select

        If CError Then
            CE.ErrNum = ErrNum
            Return 0.0#
        End If

    ErrorHandler:
        If Err.Number <> 0 Then ErrNum = -Err.Number : GetEnthWater = 0.0# : CError = True

        CE.ErrNum = ErrNum
        ' Every non-error exit reaches this point, including the normal path, which falls through
        ' the ErrorHandler label with Err.Number 0. The sub-functions work in kJ/kg, so the result
        ' and HVapor leave here in J/kg. Exits at the error return above and in Case Else skip
        ' this scaling.
        GetEnthWater *= 1000.0
        HVapor = HVapor * 1000.0

    End Function

    Public Function GetEnthWater1(ByVal P As Double, ByRef EnthG As Double, ByRef ErrNum As Integer) As Double

        '*************************************************************************
        '* Get Enthalpy along the three phase equilibrium curve
        '*************************************************************************

        Dim Tsat As Double
        Dim EnthV, EnthL As Double
        Dim EnthIce, EnthStm As Double
        Dim StFlag As Boolean

        ' 8.0E+29 is the not-computed value in these routines. It is set at entry and again
        ' whenever ErrNum ends nonzero.
        GetEnthWater1 = 8.0000000E+29
        EnthG = 8.0000000E+29
        ErrNum = 0

        'get pressure of three phase equilibrium
        Dim TMin As Double = GetWaterMinT()
        Dim TMax As Double = TMin + 1.0#
        Dim Psv As Double = GetWaterMinP()
        Dim Pp As Double = GetSP(0, -2, TMax, False, False, 0)

        On Error GoTo ErrorHandler

        ' Three pressure bands are used. From Pp up, CalcSteam1 applies directly. Between Psv and
        ' Pp, values are interpolated between the states at Pp and at the saturation temperature
        ' for Psv. Below Psv, ice and ideal steam at the saturation temperature of P are used.
        If P >= Pp Then
            ErrNum = CalcSteam1(P, Tsat, GetEnthWater1, EnthG, 0.0#, 0.0#, 0.0#, 0.0#)
        ElseIf P > Psv Then
            ErrNum = CalcSteam1(Pp, 0.0#, EnthL, EnthV, 0.0#, 0.0#, 0.0#, 0.0#)
            If ErrNum = 0 Then
                'interpolate value in TP-area
                Tsat = GetST(0, -1, Psv, StFlag, False, 0)
                EnthIce = GetEnthIce(Tsat, ErrNum)
                If ErrNum = 0 Then
                    If Not IsValMissing(EnthIce) Then
                        GetEnthWater1 = GetInterpol(EnthL, EnthIce, Pp, Psv, P)
                    End If
                End If
                EnthStm = GetEnthISteam(Tsat, ErrNum)
                If ErrNum = 0 Then
                    If Not IsValMissing(EnthStm) Then
                        EnthG = GetInterpol(EnthV, EnthStm, Pp, Psv, P)
                    End If
                End If
            Else
                ' Any nonzero code from CalcSteam1 in this band is replaced by 1.
                ErrNum = 1
            End If
        Else
            Tsat = GetST(0, -1, P, StFlag, False, 0)
            GetEnthWater1 = GetEnthIce(Tsat, ErrNum)
            ' The ErrNum left by this call replaces the one from GetEnthIce.
            EnthG = GetEnthISteam(Tsat, ErrNum)
        End If

        If ErrNum <> 0 Then
            GetEnthWater1 = 8.0000000E+29
            EnthG = 8.0000000E+29
        End If

LineExit:
        Exit Function
ErrorHandler:
        GoTo LineExit
    End Function

    Public Function GetEnthWater2(ByVal T As Double, ByRef EnthG As Double, ByRef ErrNum As Integer) As Double

        '*************************************************************************
        '* Get Enthalpy along the three phase equilibrium curve
        '*************************************************************************

        Dim EnthL, EnthV As Double
        Dim EnthIce, EnthStm As Double

        GetEnthWater2 = 8.0000000E+29
        EnthG = 8.0000000E+29
        ErrNum = 0

        'obtain three-phase equilibrium temperature
        Dim Tp As Double = GetWaterMinT()
        Dim Ts As Double = Tp + 1.0#

        On Error GoTo ErrorHandler

        ' Three temperature bands are used. From Ts = Tp + 1 up, CalcSteam2 applies directly.
        ' Between Tp and Ts, values are interpolated. At Tp and below, ice and ideal steam at T
        ' are used.
        If T >= Ts Then
            'calculate enthalpy for super heated steam
            ErrNum = CalcSteam2(T, 0.0#, GetEnthWater2, EnthG, 0.0#, 0.0#, 0.0#, 0.0#)
        ElseIf T > Tp Then
            'get enthalpies and interpolate value in TP-area
            ErrNum = CalcSteam2(Ts, 0.0#, EnthL, EnthV, 0.0#, 0.0#, 0.0#, 0.0#)
            If ErrNum = 0 Then
                EnthIce = GetEnthIce(Tp, ErrNum)
                If ErrNum = 0 Then
                    If Not IsValMissing(EnthIce) Then
                        GetEnthWater2 = GetInterpol(EnthL, EnthIce, Ts, Tp, T)
                    End If
                End If
                EnthStm = GetEnthISteam(Tp, ErrNum)
                If ErrNum = 0 Then
                    If Not IsValMissing(EnthStm) Then
                        EnthG = GetInterpol(EnthV, EnthStm, Ts, Tp, T)
                    End If
                End If
            Else
                ' Any nonzero code from CalcSteam2 in this band is replaced by 1.
                ErrNum = 1
            End If
        Else
            GetEnthWater2 = GetEnthIce(T, ErrNum)
            EnthG = GetEnthISteam(T, ErrNum)
        End If

        If ErrNum <> 0 Then
            GetEnthWater2 = 8.0000000E+29
            EnthG = 8.0000000E+29
        End If

LineExit:
        Exit Function
ErrorHandler:
        GoTo LineExit
    End Function

    Public Function GetEnthWater3(ByVal T As Double, ByVal P As Double, ByRef X As Double, _
                                 ByRef ErrNum As Integer, Optional ByRef intReg As Integer = 0) As Double

        '*************************************************************************
        '* Get enthalpy of Water in two-phase equil.
        '*************************************************************************

        Dim X1 As Double
        Dim Enth1 As Double
        Dim Tmp As Double

        GetEnthWater3 = 8.0000000E+29
        ErrNum = 0
        intReg = 0

        'at pressure P ambigious region exist therefore
        'pressure of three phase equilibrium is used as criterion
        Dim TMin As Double = GetWaterMinT()
        Dim TMax As Double = TMin + 1.0#
        Dim Ps As Double = GetWaterMinP()
        Dim Pp As Double = GetSP(0, -2, 273.15, False, False, 0)

        On Error GoTo ErrorHandler

        ' Within the 1 K band above TMin the result is interpolated between the value at TMax and
        ' a value at TMin. X1 below 0.5 picks steam at TMin; otherwise ice at TMin is used.
        If T >= TMax Then
            If P > Ps Then
                'in vapor region use isothermic correction
                ErrNum = CalcSteam3(P, T, GetEnthWater3, 0.0#, X, intReg, 0.0#)
            Else
                'in transition region isobaric correction is used
                'get enthalpy of superheated water -> T == Ts
                GetEnthWater3 = GetEnthISteam(T, ErrNum)
                X = 0.0#
            End If
        ElseIf T > TMin Then
            If P > Pp Then
                'in transition region isobaric correction is used
                'critic pressure at temperature Tmax
                'get enthalpy for vapor (dryness fraction = 1) -> T == Ts
                ErrNum = CalcSteam3(P, TMax, Enth1, 0.0#, X1, intReg, 0.0#)
            Else
                'for region when pressure less than pressure of three equilibrium
                'get enthalpy of saturated steam -> T == Ts
                Enth1 = GetEnthISteam(TMax, ErrNum)
                X1 = 0.0#
            End If
            If ErrNum = 0 Then
                'get enthalpy  along the liquid line
                If X1 < 0.5 Then
                    Tmp = GetEnthISteam(TMin, ErrNum)
                Else
                    Tmp = GetEnthIce(TMin, ErrNum)
                End If
                If ErrNum = 0 Then
                    If Not IsValMissing(Tmp) Then
                        GetEnthWater3 = GetInterpol(Enth1, Tmp, TMax, TMin, T)
                    End If
                End If
                'assign spec. volume
                X = X1
            End If
        Else
            'for temperature less than temperature of three equilibrium
            'define the line
            Dim TempTr, PresTr As Double
            TempTr = T
            PresTr = P
            FindNearestEquiPoint(2, TempTr, PresTr, ErrNum)
            ' Below the equilibrium pressure at T the result is steam with X = 0; otherwise it is
            ' ice with X = 1.
            If IsLTZero(P - PresTr) Then
                GetEnthWater3 = GetEnthISteam(T, ErrNum)
                X = 0.0#
            Else
                GetEnthWater3 = GetEnthIce(T, ErrNum)
                X = 1.0#
            End If
        End If

        If ErrNum <> 0 Then
            GetEnthWater3 = 8.0000000E+29
        End If

LineExit:
        Exit Function
ErrorHandler:
        GoTo LineExit
    End Function

    Public Function GetEnthIce(ByVal T As Double, ByRef ErrNum As Integer) As Double
        '*************************************************************************
        '* Purpose: calculates ice enthalpy using the Eq.(2) from [1]. The ice enthalpy
        '* reference state is saturated ice at 273.15 K and 7.98 kPa.
        '* The Eq.(2) is presented  in the form obtained by data approximation for ice
        '* enthalpy. The data [1] are obtained using Eq.(1) from [2]. Despite of tha
        '* Eq.(2) is obtained for the region [-20.0, 0.01] oC, its uses for extrapolation
        '* into more wide range [0,273.15] K shows error between data calculated by
        '* using Eq.(1) and extrapolation values less than 0.13 J/g for all temperature
        '* range.
        '*
        '* References:
        '*                1. R.T.Jacobsen, L.C.Tunkin, J.S.Gallagher, P.G.Hill,
        '*                   E.J.Zarenbski, J.T.R Watson, J.M.H.Levelt Sengers.
        '*                   1995 ASME International Steam Tables for Industrial Use, Based on the
        '*                   1995 Skeleton Steam Tables by the ASME Research Committ on Power Plant
        '*                   and Prime Movers Water and Steam Properties. ASME 1996.
        '*                2. J.S.Gallagher, R.C.Crovet, M.J.Moran, V.Fiellenberg, R.T.Jacobsen.
        '*                   NBS/NRC Steam tables : thermodynamic and transport properties and
        '*                   computer program for vapor and liquid states of water in SI Units.
        '*                   Hemisphere, Washington, D.C. 1984.
        '*
        '* Inputs:
        '*          T, K
        '*
        '* Errors definition:
        '*                   4 - zero or negative value of T is used.
        '*                  31 - too large value of T is used (T > 273.15 K).
        '*************************************************************************

        GetEnthIce = 8.0000000E+29
        ErrNum = 0

        On Error GoTo ErrorHandler

        ' Valid inputs are 0 < T <= 273.15 K; code 4 or 31 leaves the 8.0E+29 marker.
        If T <= 0.0 Then
            ErrNum = 4
        ElseIf T > 273.15 Then
            ErrNum = 31
        End If
        If ErrNum = 0 Then
            'convert to kJ/kg and add enthalpy at the reference state
            GetEnthIce = 0.00335 * T ^ 2 + 0.2505 * T - 651.921
        End If
LineExit:
        Exit Function
ErrorHandler:
        GoTo LineExit

    End Function

    Public Function GetEnthISteam(ByVal T As Double, ByRef ErrNum As Integer) As Double
        '*************************************************************************
        '* Purpose: calculates enthalpy of superheated steam. That is used as the first
        '*          approximation of reference state h'o = 2500.91(kJ/kg) in [1] - the table
        '*          A-4, calculated at 0.01 oC by using functions from [2], by using the value
        '*          at temperature 273.16 K.
        '*
        '* References:
        '*                1. Staff of Hiuaschi Ltd. of Power Eng., Kyoiti Hiuaschi and others.
        '*                   Handbook of Thermodynamic Properties of Substances.
        '*                   Ed. Yu.D. Voylenko-Krasnosheko, Energoizdat, Moscow, 1986 - English
        '*                   transl._The Hemisphere Publ.Corp. - 1979 (for English).
        '                 2. R.T.Jacobsen, L.C.Tunkin, J.S.Gallagher, P.G.Hill,
        '*                   E.J.Zarenbski, J.T.R Watson, J.M.H.Levelt Sengers.
        '*                   1995 ASME International Steam Tables for Industrial Use, Based on the
        '*                   1995 Skeleton Steam Tables by the ASME Research Committ on Power Plant
        '*                   and Prime Movers Water and Steam Properties. ASME 1996.
        '*
        '* Inputs:
        '*          T, K
        '*
        '* Errors definition:
        '*                   32 - too large value of T is used (T > 2273.15 K).
        '*************************************************************************

        Static cr, cs As Double

        On Error GoTo ErrorHandler

        GetEnthISteam = 8.0000000E+29
        ErrNum = 0
        'obtain the enthalpy of superheated steam
        Dim Tmin As Double = GetWaterMinT()
        Dim Ts As Double = Tmin + 1.0#
        Dim Tmax As Double = 2273.15
        Dim Hf As Double

        If T < Tmin Then
            GetEnthISteam = GetEnthISteam2(Tmin, ErrNum)
            If (ErrNum = 0) Then
                If IsEQZero(cr) Then
                    ' cr and cs are Static, so each slope is computed once per process and then
                    ' reused. They are recomputed only while they are still exactly zero.
                    cr = GetEnthISteam2(Ts, ErrNum) - GetEnthISteam
                End If
            End If
            If (ErrNum = 0) Then
                ' Below Tmin the value is extended linearly with the slope over 1 K. For example,
                ' if cr = 1.9 and T = Tmin - 10, the value drops by 19 from the value at Tmin.
                GetEnthISteam = GetEnthISteam - cr * (Tmin - T)
            End If
        ElseIf T > Tmax Then
            GetEnthISteam = GetEnthISteam2(Tmax, ErrNum)
            If (ErrNum = 0) Then
                If IsEQZero(cs) Then
                    cs = GetEnthISteam - GetEnthISteam2(Tmax - 1.0#, ErrNum)
                End If
            End If
            If (ErrNum = 0) Then
                GetEnthISteam = GetEnthISteam + cs * (T - Tmax)
            End If
            If (ErrNum = 0) Then
                GetEnthISteam = GetEnthISteam + Hf
            End If
        Else
            GetEnthISteam = GetEnthISteam2(T, ErrNum)
        End If

        If (ErrNum = 0) Then
            If Not IsValMissing(GetEnthISteam) Then
                ' GetEnthISteam2 multiplies by 1000, so this division restores the scale of the
                ' CalcSteam results.
                GetEnthISteam = GetEnthISteam / 1000.0#
            End If
        End If
LineExit:
        Exit Function
ErrorHandler:
        GoTo LineExit

    End Function

    Public Function GetEnthISteam2(ByVal T As Double, ByRef ErrNum As Integer) As Double

        '*************************************************************************
        '* Get Enthalpy of Water for Ideal gas
        '*************************************************************************

        GetEnthISteam2 = 8.0000000E+29
        Dim P0, XE As Double
        Dim ErrBool As Boolean = False
        ErrNum = 0

        If T < 283.15 Then
            ErrNum = CalcSteam2(T, 0.0#, 0.0#, GetEnthISteam2, 0.0#, 0.0#, 0.0#, 0.0#)
            ErrBool = (ErrNum <> 0)
        Else
            P0 = 1228.1818181818182
            ErrNum = CalcSteam3(P0, T, GetEnthISteam2, 0.0#, XE, 0, 0.0#)
            ' In this branch only an error together with XE below 0.5 blocks the scaling.
            ' ErrNum itself is still returned to the caller unchanged.
            ErrBool = (ErrNum <> 0 And XE < 0.5)
        End If

        If Not ErrBool Then
            If Not IsValMissing(GetEnthISteam2) Then
                GetEnthISteam2 *= 1000.0
            End If
        End If

    End Function

    Public Function GetApiEnthIGas(ByVal strDtbName As String, ByVal T As Double, ByRef ErrOut As Integer) As Double
        Const PosEqu As Integer = 2
        Dim DoF, DoG, DoTminEq, DoTmaxEq, DoE As Double
        Dim DoA, DoB, DoC, DoD As Double

        GetApiEnthIGas = 8.0000000E+29
        If IsLEZero(T) Then
            ' Code 101 marks a non-positive temperature. The result then keeps the 8.0E+29 marker.
            ErrOut = 101
            Exit Function
        End If

        'define name of hydrocarbon's type 
        Dim strDtbTpName As String
        strDtbTpName = GetApiName(strDtbName)
        'read Equation coefficients
        ErrOut = ReadTab7A1_2(PosEqu, strDtbTpName, DoA, DoB, DoC, DoD, DoE, DoF, DoG, DoTminEq, DoTmaxEq)
        ' A nonzero code from ReadTab7A1_2 leaves the 8.0E+29 marker as the result.
        If ErrOut Then Exit Function
        'find enthalpy
        GetApiEnthIGas = GetApiEq7A1_1_1(DoA, DoB, DoC, DoD, DoE, DoF, T)
        ' A zero DoTminEq or DoTmaxEq means no limit on that side. Outside a given limit the value
        ' is extended linearly with the slope over 1 K. For example, H(Tmin) = 100, H(Tmin + 1) =
        ' 102 and T = Tmin - 5 give 100 - 2 * 5 = 90.
        If IsNonZero(DoTminEq) Then
            If IsLTZero(T - DoTminEq) Then
                GetApiEnthIGas = GetApiEq7A1_1_1(DoA, DoB, DoC, DoD, DoE, DoF, DoTminEq)
                GetApiEnthIGas -= (GetApiEq7A1_1_1(DoA, DoB, DoC, DoD, DoE, _
                    DoF, DoTminEq + 1.0#) - GetApiEnthIGas) * (DoTminEq - T)
            End If
        End If
        If IsNonZero(DoTmaxEq) Then
            If IsGTZero(T - DoTmaxEq) Then
                GetApiEnthIGas = GetApiEq7A1_1_1(DoA, DoB, DoC, DoD, DoE, DoF, DoTmaxEq)
                GetApiEnthIGas = GetApiEnthIGas + (GetApiEnthIGas - GetApiEq7A1_1_1(DoA, DoB, DoC, _
                    DoD, DoE, DoF, DoTmaxEq - 1.0#)) * (T - DoTmaxEq)
            End If
        End If

    End Function

    Public Function GetEnthCustom(ByVal FuncPos As Integer, ByVal T As Double, ByVal P As Double, ByRef HVapor As Double, _
        ByRef CError As Boolean) As Double

        On Error GoTo ErrorHandler
        Dim ErrNum As Integer
        CError = False
        CE.ErrNum = 0
        CE.Quantity = "Enthalpy"
        CE.Temp = T
        CE.Pres = P
        Dim i As Integer
        Dim Tmp As Double
        Dim Res(1), CompT(1) As Double
        CompT(0) = 273.15
        CompT(1) = T
        GetEnthCustom = 0.0#
        HVapor = 0.0#
        ' Pass 0 evaluates the correlation at the reference temperature of 273.15 K and pass 1 at
        ' T. The result is the difference of the two passes.
        For i = 0 To 1
            Select Case CInt(BDT.F.Coef(FuncPos, 0))
                Case 1 '"Heat Capacity, Ideal Gas (linear eq., cal/gmole*K)"
                    ' T is reused here as the Celsius value of CompT(i). It is ByVal, so the
                    ' caller's T is not changed.
                    T = RecalcT("K", "C", CompT(i))
                    Tmp = GetFCoef(FuncPos, 3, False) / 3.0#
                    Tmp = Tmp * T + GetFCoef(FuncPos, 2, False) / 2.0#
                    Tmp = Tmp * T + GetFCoef(FuncPos, 1, False)
                    ' After these steps Tmp = c3/3*t^3 + c2/2*t^2 + c1*t + c4, with t in degrees
                    ' Celsius.
                    Tmp = Tmp * T + GetFCoef(FuncPos, 4, False)
                    HVapor = GetFCoef(FuncPos, 4, False)
                    ' At the reference pass t is 0 °C, so only c4 would remain. Zeroing it makes
                    ' c4 part of the final difference.
                    If i = 0 Then Tmp = 0.0#
                Case 2 '"Heat Capacity, Crude Oil (Watson (UOP) eq., cal/gmole*K)"
                    Dim SpGr, Tb As Double
                    Tb = GetFCoef(FuncPos, 2, False)
                    SpGr = GetFCoef(FuncPos, 1, False)
                    If IsGTZero(SpGr) Then
                        T = RecalcT("K", "C", CompT(i))
                        ' At the reference pass t = 0 °C, so this term is 0 and the result is the
                        ' value at T.
                        Tmp = 4.1868 * (0.403 * T + 0.00045 * T * T)
                        Tmp = Tmp * (0.0547 * Tb + 0.35) / Math.Sqrt(SpGr)
                    Else
                        ErrNum = 201
                        CError = True
                    End If
                Case 3 '"Heat Capacity, Crude Oil(Rowlinson and Watson eq., kJ/kg*K)", 1190, "Crude Oil"
                    Dim SpGr, Tb As Double
                    Tb = GetFCoef(FuncPos, 2, False)
                    SpGr = GetFCoef(FuncPos, 1, False)
                    T = CompT(i)
                    ' Tb is passed in the WF position of GetEnthPetro2. The 0.0# argument below
                    ' takes HVapor by reference, so that call does not change HVapor.
                    Tmp = GetEnthPetro2(0, Tb, SpGr, T, P, HVapor, CError)
                    Tmp -= GetEnthPetro2(0, Tb, SpGr, 273.15, P, 0.0#, CError)
                    ' Dividing by 1000 here is undone by the multiplication after the loop. Only
                    ' the last pass sets HVapor.
                    Tmp /= 1000.0#
                    HVapor = HVapor / 1000.0#
                Case Else
                    ErrNum = 213
                    CError = True
            End Select

            If CError Then
                CE.ErrNum = ErrNum
                Exit Function
            End If
            Res(i) = Tmp
        Next i
        Tmp = (Res(1) - Res(0)) * 1000.0#
        HVapor = HVapor * 1000.0#

' The normal path falls through this label. Err.Number is 0 there, so the result is only assigned.
' Exits through the CError branch above return 0.
ErrorHandler:
        If Err.Number <> 0 Then CE.ErrNum = -Err.Number : CError = True : Exit Function
        GetEnthCustom = Tmp

    End Function

    Public Function GetEnthPetro2(ByVal CompPos As Integer, ByVal WF As Double, _
                            ByVal SpGr As Double, ByVal T As Double, ByVal P As Double, ByRef HVapor As Double, ByRef CError As Boolean) As Double

        'define estimator calculating heat of vaporization in kJ/kg
        CError = False
        Dim ErrNum As Integer
        Dim Ent0, EntT0 As Double
        If IsLEZero(P) Then
            'calculate critical pressure
            Dim MeABP As Double = WF * SpGr
            MeABP = MeABP ^ 3.0#
            ErrNum = CalcPCritPresPetro(1, 2, MeABP, SpGr, P)
            CError = (ErrNum <> 0)
        End If

        If Not CError Then
            ErrNum = CalcEnthPetro(2, 2, WF, SpGr, T, P, Ent0, HVapor)
            CError = (ErrNum <> 0)
        End If

        If Not CError Then
            Dim Tmp, Tcrit, EntTcrit, EntFict As Double
            ErrNum = CalcEnthPetro(2, 2, WF, SpGr, 273.15, P, EntT0, 0.0#)
            CError = (ErrNum <> 0)
            ' Code 102 from the call at the reference temperature of 273.15 K is not final. The
            ' reference enthalpy is instead extended linearly from a point derived from the
            ' critical temperature.
            If (ErrNum - 100 = 2) Then
                'Find critical point for temperature
                Tmp = WF * SpGr
                Tmp = Tmp ^ 3.0#
                ErrNum = CalcPCritTempPetro(1, 2, Tmp, SpGr, Tcrit)
                If ErrNum = 0 Then
                    ' The critical temperature is scaled by 0.3 * 1.001; for example, Tcrit = 700
                    ' gives 210.21.
                    Tcrit = 0.3 * Tcrit * 1.001
                    'find the limit(critical) value of liquid enthalpy
                    ErrNum = CalcEnthPetro(2, 2, WF, SpGr, Tcrit, P, EntTcrit, 0.0#)
                    If ErrNum = 0 Then
                        'find the fictitious value of liquid enthalpy
                        ErrNum = CalcEnthPetro(2, 2, WF, SpGr, (Tcrit + 1.0#), P, EntFict, 0.0#)
                        'find value of liquid enthalpy at reference point ( T =273.15 K)
                        EntT0 = EntTcrit - (EntFict - EntTcrit) * (Tcrit - 273.15)
                    End If
                    CError = (ErrNum <> 0)
                End If
            End If
        End If
        CE.ErrNum = ErrNum
        If CError Then
            Return 0.0#
        Else
            'finally We found the Enthalpy Value in kJ/kg
            Return Ent0 - EntT0
        End If

    End Function

    Public Function GetEnthAshNASA(ByVal DtbName As String, ByVal T As Double, ByVal T0 As Double) As Double

        Dim Ent0, Hs0, Cp0(4), Hs, Cp(4), Hf As Double
        Dim Ent1, Ent2 As Double
        Select Case DtbName

            Case "ASH", "AH"

                'NASA ASH Material data (MATERIALS AND PROCESS ENGINEERING DIVISION
                'THERMODYNAMIC DATABASE Report No. AS-G-1A STATUS: February 25, 1998)
                Hf = 18.22637
                Cp0(0) = 0.03606155
                Cp0(1) = 0.0004325735
                Cp0(2) = -1.984149E-07
                Cp0(3) = 4.839543E-11
                Cp0(4) = -4.614088E-15

                'Setting coefficients
                Hs0 = -32.30338
                Cp(0) = -0.2431404
                Cp(1) = 0.001787701
                Cp(2) = -2.59823E-06
                Cp(3) = 2.054892E-09
                Cp(4) = -6.366886E-13
        End Select

        'Evaluating H/h thermodynamic values
        Select Case T
            ' Above 1000 K the first coefficient set is used, and from 255 K to 1000 K the second.
            ' Between 1000 and 1001 K the value is interpolated between the second set at 1000 K
            ' and the first set at 1001 K, so the two sets meet without a jump.
            Case Is > 1000.0#
                Ent0 = GetApiEq7A1_1_1(Hf, Cp0(0), Cp0(1), Cp0(2), Cp0(3), Cp0(4), T)
                If T < 1001.0# Then
                    Ent1 = GetApiEq7A1_1_1(Hs0, Cp(0), Cp(1), Cp(2), Cp(3), Cp(4), 1000.0#)
                    Ent2 = GetApiEq7A1_1_1(Hf, Cp0(0), Cp0(1), Cp0(2), Cp0(3), Cp0(4), 1001.0#)
                    Ent0 = GetInterpol(Ent1, Ent2, 1000.0#, 1001.0#, T)
                End If
            ' Below 255 K no branch applies and the value stays 0. The same holds for T0 below.
            Case Is >= 255.0#
                Ent0 = GetApiEq7A1_1_1(Hs0, Cp(0), Cp(1), Cp(2), Cp(3), Cp(4), T)
        End Select

        Select Case T0
            Case Is > 1000.0#
                Hs = GetApiEq7A1_1_1(Hf, Cp0(0), Cp0(1), Cp0(2), Cp0(3), Cp0(4), T0)
                If T0 < 1001.0# Then
                    Ent1 = GetApiEq7A1_1_1(Hs0, Cp(0), Cp(1), Cp(2), Cp(3), Cp(4), 1000.0#)
                    Ent2 = GetApiEq7A1_1_1(Hf, Cp0(0), Cp0(1), Cp0(2), Cp0(3), Cp0(4), 1001.0#)
                    Hs = GetInterpol(Ent1, Ent2, 1000.0#, 1001.0#, T0)
                End If
            Case Is >= 255.0#
                Hs = GetApiEq7A1_1_1(Hs0, Cp(0), Cp(1), Cp(2), Cp(3), Cp(4), T0)
        End Select

        GetEnthAshNASA = Ent0 - Hs
        ' The coefficient sets give values in BTU/LB, which RecalcSE converts to J/KG. A DtbName
        ' other than "ASH" or "AH" leaves all coefficients at 0.
        GetEnthAshNASA = RecalcSE("BTU/LB", "J/KG", GetEnthAshNASA)

    End Function


#End Region

End Module
End Namespace
