' Wraps the ASME97 steam routines and provides closed-form steam-property correlations in
' pressure, temperature, entropy and enthalpy, plus dispatchers that pick a correlation. The
' correlations work on pressure divided by 1,000,000 and on entropy and enthalpy divided by 1,000,
' and they multiply entropy and enthalpy back by 1,000 on return, so callers use the larger values
' throughout. RegionASME97 runs CalcSteam3 to get a region number; HPTxN and SPTxN switch on that
' number to choose the 1N, 2N, 2MS or 5N function. TPSxN, HPSxN and TPHxN instead compare the
' input with GetEntroWater or GetEnthWater results at the same pressure. The module holds no state
' of its own; the only shared write is CE.Quantity, which TPSxN, HPSxN and XPSxN assign.
Namespace Torlafen.Net
Module M44_ASME97

    ''' <summary>
    ''' Returns the error code that STMPROP1 leaves in iErrCode, widened from Short to Integer;
    ''' every other result comes back through the ByRef arguments exactly as STMPROP1 writes them.
    ''' The call passes the entropies before the volumes, the reverse of this function's own
    ''' parameter order, so any edit must keep each variable in the slot STMPROP1 reads it from.
    ''' </summary>
    Public Function CalcSteam1(ByVal Pin As Double, ByRef Tout As Double, ByRef Hfout As Double, ByRef Hgout As Double, ByRef Vfout As Double, ByRef Vgout As Double, ByRef Sfout As Double, ByRef Sgout As Double) As Integer
        Dim iErrCode As Short
        Dim iUnitOut As Short
        Dim iUnitIn As Short
        iUnitIn = 2
        iUnitOut = 2

        ' Pin is ByVal, so this division changes only the local copy. For example, a caller value
        ' of 2.5E6 reaches STMPROP1 as 2.5.
        Pin = Pin / 1000000.0#

        ASME97.STMPROP1(iUnitIn, iUnitOut, Pin, Tout, Hfout, Hgout, Sfout, Sgout, Vfout, Vgout, iErrCode)

        CalcSteam1 = iErrCode

    End Function

    ''' <summary>
    ''' Uses the same scaling and error return as CalcSteam1 but calls STMPROP1X, which produces
    ''' more properties. Only temperature, volumes, viscosities, Cp values and entropies reach the
    ''' caller; the rest land in locals that go out of scope on return.
    ''' </summary>
    Public Function CalcSteam1X(ByVal Pin As Double, ByRef Tout As Double, ByRef Vfout As Double, ByRef Vgout As Double, ByRef Viscfout As Double, ByRef Viscgout As Double, ByRef Cpfout As Double, ByRef Cpgout As Double, ByRef Sfout As Double, ByRef Sgout As Double) As Integer
        Dim iErrCode As Short
        Dim iUnitOut As Short
        Dim iUnitIn As Short
        Dim fps As Double ' Tsat * ( dP/dT )f
        Dim fpv As Double ' Tsat * ( dP/dT )g
        Dim hfgout As Double ' si,hgout-hfout
        Dim sfgout As Double ' si,sgout-sfout
        Dim CPf As Double, CPg As Double
        Dim Ouf As Double, Toutg As Double
        Dim Douf As Double, Dtoutg As Double

        iUnitIn = 2
        iUnitOut = 2

        Pin = Pin / 1000000.0#

        ' Ouf, Toutg, Douf, Dtoutg, fps, fpv, CPf, CPg, hfgout and sfgout are never read
        ' afterwards; they exist because the call's parameter list requires them.
        ASME97.STMPROP1X(iUnitIn, iUnitOut, Pin, Tout, Ouf, Toutg, Sfout, Sgout, Vfout, Vgout, Douf, Dtoutg, fps, fpv, Cpfout, Cpgout, CPf, CPg, Viscfout, Viscgout, Vfout, Vgout, hfgout, sfgout, iErrCode)

        CalcSteam1X = iErrCode

    End Function

    ''' <summary>
    ''' This is the temperature-input counterpart of CalcSteam1. Tin goes to STMPROP2 unscaled, and
    ''' only the pressure it returns is multiplied by 1,000,000; for example, 0.101 comes back as
    ''' 101000.
    ''' </summary>
    Public Function CalcSteam2(ByVal Tin As Double, ByRef Pout As Double, ByRef Hfout As Double, ByRef Hgout As Double, ByRef Vfout As Double, ByRef Vgout As Double, ByRef Sfout As Double, ByRef Sgout As Double) As Integer
        Dim iErrCode As Short
        Dim iUnitOut As Short
        Dim iUnitIn As Short
        iUnitIn = 2
        iUnitOut = 2

        ASME97.STMPROP2(iUnitIn, iUnitOut, Tin, Pout, Hfout, Hgout, Sfout, Sgout, Vfout, Vgout, iErrCode)
        ' The scaling runs even when iErrCode reports a failure, so a nonzero return leaves Pout
        ' at 1,000,000 times whatever STMPROP2 wrote.
        Pout = Pout * 1000000.0#

        CalcSteam2 = iErrCode

    End Function

    ''' <summary>
    ''' This is the temperature-input counterpart of CalcSteam1X, with the same unused locals. The
    ''' only rescaling is Pout, multiplied by 1,000,000 after the call.
    ''' </summary>
    Public Function CalcSteam2X(ByVal Tin As Double, ByRef Pout As Double, ByRef Vfout As Double, ByRef Vgout As Double, ByRef Viscfout As Double, ByRef Viscgout As Double, ByRef Cpfout As Double, ByRef Cpgout As Double, ByRef Sfout As Double, ByRef Sgout As Double) As Integer
        Dim iErrCode As Short
        Dim iUnitOut As Short
        Dim iUnitIn As Short
        Dim fps As Double ' Tsat * ( dP/dT )f
        Dim fpv As Double ' Tsat * ( dP/dT )g
        Dim hfgout As Double ' si,hgout-hfout
        Dim sfgout As Double ' si,sgout-sfout
        Dim CPf As Double, CPg As Double
        Dim Ouf As Double, Toutg As Double
        Dim Douf As Double, Dtoutg As Double

        iUnitIn = 2
        iUnitOut = 2

        ASME97.STMPROP2X(iUnitIn, iUnitOut, Tin, Pout, Ouf, Toutg, Sfout, Sgout, Vfout, Vgout, Douf, Dtoutg, fps, fpv, Cpfout, Cpgout, CPf, CPg, Viscfout, Viscgout, Vfout, Vgout, hfgout, sfgout, iErrCode)
        ' As in CalcSteam2, the scaling is applied whether or not iErrCode is zero.
        Pout = Pout * 1000000.0#

        CalcSteam2X = iErrCode

    End Function

    ''' <summary>
    ''' Takes pressure and temperature and returns the state from STMPROP3. It also returns
    ''' STMPROP3's region number, copied from Short into the Integer intReg; RegionASME97, HPTxN and
    ''' SPTxN depend on that value.
    ''' </summary>
    Public Function CalcSteam3(ByVal Pin As Double, ByVal Tin As Double, ByRef Hout As Double, ByRef Vout As Double, ByRef Xout As Double, ByRef intReg As Integer, ByRef Sout As Double) As Integer
        Dim iErrCode As Short
        Dim iReg As Short
        Dim Douf As Double
        Dim iUnitOut As Short
        Dim iUnitIn As Short

        iUnitIn = 2
        iUnitOut = 2

        Pin = Pin / 1000000.0#

        ' Douf receives one STMPROP3 output that is not passed back to the caller.
        ASME97.STMPROP3(iUnitIn, iUnitOut, Pin, Tin, Hout, Sout, Vout, Xout, Douf, iReg, iErrCode)
        intReg = iReg

        CalcSteam3 = iErrCode
    End Function

    ''' <summary>
    ''' Extended variant of CalcSteam3 that calls STMPROP3X. Enthalpy, internal energy and several
    ''' other outputs stay in locals, so only volume, Xout, viscosity, Cp, entropy and the region
    ''' reach the caller.
    ''' </summary>
    Public Function CalcSteam3X(ByVal Pin As Double, ByVal Tin As Double, ByRef Vout As Double, ByRef Xout As Double, ByRef Viscout As Double, ByRef CPout As Double, ByRef intReg As Integer, ByRef Sout As Double) As Integer
        Dim iErrCode As Short
        Dim iReg As Short
        Dim Douf As Double
        Dim iUnitOut As Short
        Dim iUnitIn As Short
        Dim Houf As Double
        Dim Uout As Double
        Dim Suf As Double
        Dim Duf As Double
        Dim Zuf As Double
        Dim Vspout As Double
        Dim CVspout As Double
        Dim Coef As Double

        iUnitIn = 2
        iUnitOut = 2

        Pin = Pin / 1000000.0#

        ' Pressure is scaled here exactly as in CalcSteam3; Tin is passed as given.
        ASME97.STMPROP3X(iUnitIn, iUnitOut, Pin, Tin, Douf, Sout, Vout, Xout, Houf, iReg, Uout, Vspout, Suf, Duf, CPout, Zuf, Viscout, Coef, CVspout, iErrCode)
        intReg = iReg

        CalcSteam3X = iErrCode
    End Function

    ''' <summary>
    ''' The parameter order is (Tin, Pin), the reverse of CalcSteam3, which is called with the two
    ''' swapped back. Returns the region number from STMPROP3, or -1 when CalcSteam3 reports any
    ''' nonzero error code; Xout is passed through unchanged.
    ''' </summary>
    Public Function RegionASME97(ByVal Tin As Double, ByVal Pin As Double, ByRef Xout As Double) As Integer
        Dim iErrCode As Integer
        Dim V As Double
        Dim H As Double
        Dim S As Double
        Dim reg As Integer

        ' H, V and S are filled only as a side effect of getting reg, and they are discarded.
        iErrCode = CalcSteam3(Pin, Tin, H, V, Xout, reg, S)
        ' Relies on implicit Integer-to-Boolean conversion: any nonzero code counts as True. For
        ' example, an error code of 3 replaces whatever region STMPROP3 wrote with -1.
        If (iErrCode) Then reg = -1

        RegionASME97 = reg

    End Function
    'Region23Boundary
    Public Function Boundary23T(ByVal P As Double) As Double
        'line2-3 P=348.05185628969 - 1.1671859879975*T + 0.00101929700393*T*T 
        Dim t As Double
        Dim pTemp As Double
        pTemp = P / 1000000.0#
        ' Inverts the quadratic in Boundary23P on its rising branch. 572.54459862746 is the
        ' vertex, 1.1671859879975 / (2 · 0.00101929700393), and 13.91883977887 is the minimum
        ' value, so t = vertex + sqrt((p − minimum) / 0.00101929700393). Example: 1.6529E7 scales
        ' to 16.529; (16.529 − 13.919) / 0.0010193 ≈ 2561, whose square root is about 50.6, so t ≈
        ' 623.15. A scaled input below the minimum makes the radicand negative, and Math.Sqrt then
        ' returns NaN.
        t = 572.54459862746 + Math.Sqrt((pTemp - 13.91883977887) / 0.00101929700393)

        Boundary23T = t
    End Function
    Public Function Boundary23P(ByVal T As Double) As Double
        'line2-3 P=348.05185628969 - 1.1671859879975*T + 0.00101929700393*T*T 
        Dim p As Double
        Dim pTemp As Double
        ' Evaluates the quadratic directly. Example: T = 623.15 gives 348.0519 − 727.332 + 395.809
        ' ≈ 16.529, returned as about 1.6529E7. Any T is accepted, including values below the
        ' vertex, where the parabola rises again.
        pTemp = 348.05185628969 - 1.1671859879975 * T + 0.00101929700393 * T * T

        p = pTemp * 1000000.0#

        Boundary23P = p
    End Function

    ''' <summary>
    ''' Computes temperature from pressure and entropy with one closed polynomial in P and SH = 2 +
    ''' s, where s is the entropy divided by 1,000. Non-positive P or S exits before anything is
    ''' assigned, so the function returns the Double default of 0. HPS1N repeats this exact
    ''' expression, so any coefficient change must be made in both.
    ''' </summary>
    Function TPS1N(ByVal P As Double, ByVal S As Double) As Double
        Dim T As Double
        Dim SH As Double
        Dim SD1, SD2, SD3, SD4 As Double

        If IsLEZero(P) Then Exit Function
        If IsLEZero(S) Then Exit Function
        ' P and S are ByVal, so the rescaling stays local. For example, 1.0E6 and 1500 become 1
        ' and 1.5, which gives SH = 3.5.
        P = P / 1000000.0#
        S = S / 1000.0#

        SH = 2.0# + S
        ' SD1 through SD4 are SH², SH⁴, SH⁸ and SH¹² (SD3 · SD2), computed once for the high
        ' powers in the polynomial.
        SD1 = SH * SH
        SD2 = SD1 * SD1
        SD3 = SD2 * SD2
        SD4 = SD3 * SD2

        T = ((((2.6400441360689E-13 * P * SH - 5.1322156908507E-10) * SD3 + 4.4778286690632E-05 * SH - 0.00032635483139717) * SH + 0.00056608900654837) * P + ((0.0078876289270526 * SH - 0.064256463395226) * SH + 0.22592965981586) * SH + 3.5672110607366E-10 * SD4 - 0.26107636489332) * P + ((((((((-3.0732199903668E-31 * P + 7.8124600459723E-29) * P * SH - 4.2522657042207E-26) * P + 1.7332496994895E-24) * P - 2.4909197244573E-23) * SD4 * SD3 - 1.9281382923196E-07) * SD3 + 0.33039981775489) * SH + 6.5292584978455) * SH + 34.806930892873) * SH + 174.78268058307
        TPS1N = T

    End Function


    ''' <summary>
    ''' Chooses one of three fitted temperature expressions. A scaled pressure of 4 or less uses a
    ''' series in P^(1/4) and powers of 1/SH; above 4, scaled entropy 5.85 splits between two other
    ''' expressions. HPS2N repeats this temperature step.
    ''' </summary>
    Function TPS2N(ByVal P As Double, ByVal S As Double) As Double
        Dim T As Double
        Dim SH As Double
        Dim SN As Double
        Dim SD1, SD2, SD3, SD4, SD5, SD6, SD7, SD8 As Double
        Dim SD9, SD10, SD11 As Double
        Dim SI, SR, Q As Double
        If IsLEZero(P) Then Exit Function
        If IsLEZero(S) Then Exit Function
        P = P / 1000000.0#
        S = S / 1000.0#
        ' The test uses the scaled pressure, so 4.0 here corresponds to a caller value of 4.0E6.
        If (P <= 4.0) Then
            SH = S * 0.5 - 2.0
            ' SN is the fourth root of P, taken as two square roots, and Q is its reciprocal. SI =
            ' 1/SH is also used, so a scaled entropy of exactly 4 (SH = 0) divides by zero; Double
            ' arithmetic then yields Infinity or NaN rather than raising an exception.
            SN = Math.Sqrt(Math.Sqrt(P))
            Q = 1.0 / SN
            SD1 = SH * SH
            SD2 = SD1 * SH
            SD3 = SD2 * SH
            SD4 = SD3 * SD3
            SD5 = SD4 * SD2
            SI = 1.0 / SH
            SD6 = SI * SI
            SD7 = SD6 * SD6
            SD8 = SD7 * SI
            SD9 = SD8 * SI
            SD10 = SD9 * SI
            SD11 = SD10 * SD10
            T = ((((((((((SI * -392359.83861984 + 515265.7382727) * SD7 + 40482.443161048) * SD9 - 321.93790923902) * SD6 + 96.961424218694) * SI - 22.867846371773) * Q * SD7 + (SD7 * -449429.14124357 - 5011.8336020166) * SD7 * SD8 + 0.35684463560015) * Q + (((((SD8 * 44235.33584819 - 13673.388811708) * SD7 + 421632.60207864) * SI + 22516.925837475) * SD10 + 474.42144865646) * SI - 149.31130797647) * SD6) * Q + (SI * -197811.26320452 - 23554.39947076) * SD7 * SD7) * Q + (((SH * SD11 * -19070.616302076 + 55375.669883164) * SD7 + 3829.3691437363) * SD6 - 603.91860580567) * SI) * Q + ((SD6 * 1936.3102620331 + 4266.064369861) * SD11 - 5978.0638872718) * SD8 - 704.01463926862) * Q * SD9 + ((((((SD5 * SD1 * -8.2198102652018E-06 - 0.012799002933781) * SN * SD1 + SH * SD5 * 0.00025681239729999 + 0.21037527893619) * SN + (SD5 * 2.9036272348696E-07 - 0.018340657911379) * SD3) * SN * SD2 + ((SD4 * 2.074988708112E-07 - 0.072193155260427) * SH * SD3 + 2.0718925496502) * SD3 - 10.538463566194) * SN + (((((SD1 * 2.3227096733871E-07 - 1.2141358953904E-05) * SD3 - 0.0059754839398283) * SD3 + 0.072132411753872) * SH - 0.78849547999872) * SD3 - 139.86292055898) * SH + 166.53791356412) * SN + ((SD2 * -4.3124428414893E-05 + 0.033834172656196) * SD3 + 20.862786635187) * SD3 + SH * 338.36784107553) * SN
        Else
            ' Example for the branch below 5.85: S = 5.0 gives SH = 2 − 5.0 · 0.34186865406311 ≈
            ' 0.2907, and Q = 1/P enters through the trailing terms.
            If S < 5.85 Then
                SH = 2.0 - S * 0.34186865406311
                SD1 = SH * SH
                Q = 1.0 / P
                T = ((((((((((SH * -1.6429828281347E-10 + 1.0162166825089E-10) * SH - 2.0874278181886E-11) * SD1 - 2.0677870105164E-11) * SH + 5.9925719692351E-12) * P + SH * 1.0136618529763E-08 - 2.9759897789215E-09) * P + (SH * 3.6405370390082E-08 - 2.0541989675375E-06) * SH + 6.3323132660934E-07) * P + (SH * SD1 * -1.2561095013413E-05 + 0.00022440342919332) * SH - 7.6155864584577E-05) * P + (SD1 * SD1 * 0.0056631175631027 - 0.014597008284753) * SH + 0.0058185597255259) * P + (SH * -0.042764839702509 + 0.60334840894623) * SH - 0.3114733441376) * P + ((SH * -21.252975375934 + 5.3299167111971) * SD1 - 19.104204230429) * SH + 14.399274604723) * P + ((SH * -469.66772959435 + 979.76525097926) * SH - 270.98308411192) * SH + 541.45404128074 + ((SH * 2404.566708842 + 909.68501005365) * Q - 591.6232638713) * Q
            Else
                ' For S at or above 5.85 the shift is SH = 10 − 1.2733987011333 · S, so S = 6.5
                ' gives about 1.723. SR = SH/P feeds the higher inverse-pressure terms.
                SH = 10.0 - S * 1.2733987011333
                Q = 1.0 / P
                SR = Q * SH
                SD1 = SH * SH
                SD2 = SD1 * SH
                SD3 = SD2 * SH
                T = ((((((SH * 1.6409393674725E-09 - 2.0684671118824E-08) * SH + 4.1286150074605E-08) * P + SH * 5.6420857267269E-06 - 1.4566393631492E-05) * P + (SD1 * -3.5017712292608E-05 - 0.00038556050844504) * SH + 0.0017296691702411) * P + (SD3 * 0.00037534702741167 + 0.029072288239902) * SH - 0.1533480985745) * P + ((((SH * 0.00023320922576723 - 0.0032632037778459) * SD3 - 0.099962954584931) * SH + 0.56912683664855) * SH - 2.8642437219381) * SH + 12.838916450705) * P + (((((SD2 * 0.0052511453726066 + 0.35882943516703) * SH - 1.0320050009077) * SH + 2.1932549434532) * SD1 + 41.72734715961) * SH - 406.63326195838) * SH + (((((((((Q * 20.864175881858 - 21.816058518877) * Q + 9.920743607148) * Q + SH * 0.38815564249115 - 3.4406878548526) * SR + 0.89971619308495) * SR - 0.33465378172097) * SH + 0.41078580492196) * SD2 - 1.9188241993679) * SD3 + 471.62885818355) * SH - 3375.9740098958 + ((((Q * 316876.65083497 - 398593.99803599) * Q + SH * -2784.1703445817 + 223697.85194242) * Q + SH * 2970.8605951158 - 75197.512299157) * Q + (SH * SD3 * 1.0943803364167 - 1423.7112854449) * SH + 17511.29508575) * Q) * Q + 1387.0034777505
            End If
        End If

        TPS2N = T

    End Function

    ''' <summary>
    ''' Computes temperature from pressure and entropy across phases. It returns -1 with CError True
    ''' unless dblP is below the PCrit value from CritWater and GetST succeeds. Otherwise it
    ''' compares dblS with two GetEntroWater results at the same pressure (fourth argument 0.0, then
    ''' 1.0) and chooses TPS2N, the saturation temperature with an interpolated fraction, or TPS1N.
    ''' The fraction is copied to dblX only at the end.
    ''' </summary>
    Function TPSxN(ByVal dblP As Double, ByVal dblS As Double, Optional ByRef dblX As Double = 0.0#, Optional ByRef CError As Boolean = False) As Double

        Dim CompEntLiq As Double, CompEntVap As Double
        Dim XX As Double
        Dim STD As Double ' Saturation Temperature
        Dim PCrit As Double, TCrit As Double, VCrit As Double ' Critical Point Values
        Dim AFCrit As Double, ZCrit As Double ' Critical Point Values

        ' Assigned before any test, so the value is in place on every exit path, including the -1
        ' ones.
        CE.Quantity = "Temperature"
        ' The failure values are set first so that every early path returns -1 with CError True.
        ' dblX is later overwritten by XX, which starts at the Double default of 0, so on those
        ' paths the caller receives 0 in dblX.
        TPSxN = -1.0#
        dblX = -1.0#
        CError = True

        ' Only PCrit is read afterwards; the other four values are filled because CritWater's
        ' parameter list takes them.
        Call CritWater(TCrit, PCrit, VCrit, ZCrit, AFCrit) ' Set Critical Values
        ' When IsLTZero rejects the difference, nothing below runs and the -1 defaults stand.
        If IsLTZero(dblP - PCrit) Then
            ' STD is fetched before the entropy tests because the middle branch returns it. GetST
            ' also sets CError, and only a False result lets the comparisons run.
            STD = GetST(0, -1, dblP, CError, False, 0)
            If CError = False Then
                CompEntLiq = GetEntroWater(-1, 0.0#, dblP, 0.0#, CError)
                ' The first comparison wins: dblS at or above the first lookup goes to TPS2N with
                ' fraction 0, and the second lookup is never made.
                If IsGEZero(dblS - CompEntLiq) Then
                    TPSxN = TPS2N(dblP, dblS)
                    XX = 0.0#
                Else
                    CompEntVap = GetEntroWater(-1, 0.0#, dblP, 1.0#, CError)
                    If IsGEZero(dblS - CompEntVap) Then
                        ' The middle branch needs dblS below the first lookup and at or above the
                        ' second. Example: lookups of 6000 and 2000 with dblS = 5000 give XX =
                        ' (5000 − 6000) / (2000 − 6000) = 0.25, and the result is STD.
                        XX = (dblS - CompEntLiq) / (CompEntVap - CompEntLiq)
                        TPSxN = STD
                    Else
                        ' The remaining case, dblS below both lookups, uses TPS1N with fraction 1.
                        TPSxN = TPS1N(dblP, dblS)
                        XX = 1.0#
                    End If

                End If

            End If
        End If

        dblX = XX

    End Function
    ''' <summary>
    ''' Computes enthalpy from pressure and entropy in two steps: TPS1N's temperature polynomial,
    ''' then HPT1N's enthalpy series at that temperature. HPS1N(P, S) therefore equals HPT1N(P,
    ''' TPS1N(P, S)), and all three must change together. Non-positive P or S returns 0 explicitly.
    ''' </summary>
    Function HPS1N(ByVal P As Double, ByVal S As Double) As Double
        Dim T As Double
        Dim SH As Double
        Dim D1, D2, D3, D4 As Double
        Dim G, V, VC, VD, VE, R, H As Double
        Dim GA, GB, GC, GD, GE, GF, GG, GH As Double
        If IsLEZero(P) Then Return 0
        If IsLEZero(S) Then Return 0
        P = P / 1000000.0#
        S = S / 1000.0#
        SH = 2.0# + S
        D1 = SH * SH
        D2 = D1 * D1
        D3 = D2 * D2
        D4 = D3 * D2
        T = ((((2.6400441360689E-13 * P * SH - 5.1322156908507E-10) * D3 + 4.4778286690632E-05 * SH - 0.00032635483139717) * SH + 0.00056608900654837) * P + ((0.0078876289270526 * SH - 0.064256463395226) * SH + 0.22592965981586) * SH + 3.5672110607366E-10 * D4 - 0.26107636489332) * P + ((((((((-3.0732199903668E-31 * P + 7.8124600459723E-29) * P * SH - 4.2522657042207E-26) * P + 1.7332496994895E-24) * P - 2.4909197244573E-23) * D4 * D3 - 1.9281382923196E-07) * D3 + 0.33039981775489) * SH + 6.5292584978455) * SH + 34.806930892873) * SH + 174.78268058307

        ' From here the code copies HPT1N's body, with G = 1386/T − 1.222 and V = 7.1 −
        ' 0.060496067755596 · P. GD = 1/G, so a temperature that makes G zero (T ≈ 1134.2) makes
        ' every inverse power infinite.
        G = 1386.0 / T - 1.222
        GA = G * G
        GB = GA * GA
        GC = GB * GB
        GD = 1.0 / G
        GE = GD * GD
        GF = GE * GE
        GG = GF * GF
        GH = GG * GD
        V = 7.1 - P * 0.060496067755596
        VC = V * V
        VD = VC * VC
        VE = VD * VD
        R = V * GD
        H = ((((((((((((R * 2.4531669269267E-21 - 4.6640228230284E-20) * R + 2.9806124175367E-19) * R - 6.4016099916299E-19) * VD * VC * GH + GE * -2.8710377452428E-16) * VC + 1.2755771455453E-14) * VE * VD * V * GG * GG * GG + GD * 6.6877530790508E-07) * GE + GG * 8.9603964175208E-06) * VC * V * GF + GH * 0.0020734169140086) * V + GE * (GD * 0.00083376808703816 + GF * 0.0071724465059049) + GC * G * -9.1740466143441E-10) * V + GB * G * -3.2702156038568E-06 + GF * GD * 0.08105871182691) * V + GC * GC * -7.9051996435264E-12 + GA * -0.0084709309503347 + GF * 0.90547896843533 + 0.030487803863262) * V + GG * (GE * -1.6303507737913 + 2.7182613947704) + GA * -0.10139813560979 + GE * 12.147472571259 - 13.971601220485) * V + (GA * 2.5975485679232 + G * -42.516429081128 + 302.66937911228) * GA + GE * (GD * -187.20692775139 + 540.83364671138) + G * -1225.514552573 + 2165.6306556572

        ' Multiplied by 1,000 on return, mirroring the division of S by 1,000 on entry.
        HPS1N = H * 1000.0#

    End Function

    ''' <summary>
    ''' Uses the same two-step pattern for the other correlation set: temperature from P and S using
    ''' TPS2N's expressions, then enthalpy from that temperature using HPT2N's series. Non-positive
    ''' P or S returns the Double default of 0.
    ''' </summary>
    Function HPS2N(ByVal P As Double, ByVal S As Double) As Double
        Dim T As Double
        Dim SH As Double
        Dim SN As Double
        Dim SD1, SD2, SD3, SD4, SD5, SD6, SD7, SD8 As Double
        Dim SD9, SD10, SD11 As Double
        Dim SI, SR, Q As Double
        Dim Tau, Tn, G, G2, G3, G4, G6, G7, G9, G10, G13, G14, G15, G19, G20, G29 As Double
        Dim PR, P2, P4, H As Double
        If IsLEZero(P) Then Exit Function
        If IsLEZero(S) Then Exit Function
        P = P / 1000000.0#
        S = S / 1000.0#
        ' For a scaled pressure of 4 or less this is TPS2N's fourth-root series. Above 4, the
        ' temperature comes from the SH = 10 − 1.2733987011333 · S expression in either entropy
        ' sub-branch.
        If (P <= 4.0) Then
            SH = S * 0.5 - 2.0
            SN = Math.Sqrt(Math.Sqrt(P))
            Q = 1.0 / SN
            SD1 = SH * SH
            SD2 = SD1 * SH
            SD3 = SD2 * SH
            SD4 = SD3 * SD3
            SD5 = SD4 * SD2
            SI = 1.0 / SH
            SD6 = SI * SI
            SD7 = SD6 * SD6
            SD8 = SD7 * SI
            SD9 = SD8 * SI
            SD10 = SD9 * SI
            SD11 = SD10 * SD10
            T = ((((((((((SI * -392359.83861984 + 515265.7382727) * SD7 + 40482.443161048) * SD9 - 321.93790923902) * SD6 + 96.961424218694) * SI - 22.867846371773) * Q * SD7 + (SD7 * -449429.14124357 - 5011.8336020166) * SD7 * SD8 + 0.35684463560015) * Q + (((((SD8 * 44235.33584819 - 13673.388811708) * SD7 + 421632.60207864) * SI + 22516.925837475) * SD10 + 474.42144865646) * SI - 149.31130797647) * SD6) * Q + (SI * -197811.26320452 - 23554.39947076) * SD7 * SD7) * Q + (((SH * SD11 * -19070.616302076 + 55375.669883164) * SD7 + 3829.3691437363) * SD6 - 603.91860580567) * SI) * Q + ((SD6 * 1936.3102620331 + 4266.064369861) * SD11 - 5978.0638872718) * SD8 - 704.01463926862) * Q * SD9 + ((((((SD5 * SD1 * -8.2198102652018E-06 - 0.012799002933781) * SN * SD1 + SH * SD5 * 0.00025681239729999 + 0.21037527893619) * SN + (SD5 * 2.9036272348696E-07 - 0.018340657911379) * SD3) * SN * SD2 + ((SD4 * 2.074988708112E-07 - 0.072193155260427) * SH * SD3 + 2.0718925496502) * SD3 - 10.538463566194) * SN + (((((SD1 * 2.3227096733871E-07 - 1.2141358953904E-05) * SD3 - 0.0059754839398283) * SD3 + 0.072132411753872) * SH - 0.78849547999872) * SD3 - 139.86292055898) * SH + 166.53791356412) * SN + ((SD2 * -4.3124428414893E-05 + 0.033834172656196) * SD3 + 20.862786635187) * SD3 + SH * 338.36784107553) * SN
        Else
            If S < 5.85 Then
                SH = 10.0 - S * 1.2733987011333
                Q = 1.0 / P
                SR = Q * SH
                SD1 = SH * SH
                SD2 = SD1 * SH
                SD3 = SD2 * SH
                T = ((((((SH * 1.6409393674725E-09 - 2.0684671118824E-08) * SH + 4.1286150074605E-08) * P + SH * 5.6420857267269E-06 - 1.4566393631492E-05) * P + (SD1 * -3.5017712292608E-05 - 0.00038556050844504) * SH + 0.0017296691702411) * P + (SD3 * 0.00037534702741167 + 0.029072288239902) * SH - 0.1533480985745) * P + ((((SH * 0.00023320922576723 - 0.0032632037778459) * SD3 - 0.099962954584931) * SH + 0.56912683664855) * SH - 2.8642437219381) * SH + 12.838916450705) * P + (((((SD2 * 0.0052511453726066 + 0.35882943516703) * SH - 1.0320050009077) * SH + 2.1932549434532) * SD1 + 41.72734715961) * SH - 406.63326195838) * SH + (((((((((Q * 20.864175881858 - 21.816058518877) * Q + 9.920743607148) * Q + SH * 0.38815564249115 - 3.4406878548526) * SR + 0.89971619308495) * SR - 0.33465378172097) * SH + 0.41078580492196) * SD2 - 1.9188241993679) * SD3 + 471.62885818355) * SH - 3375.9740098958 + ((((Q * 316876.65083497 - 398593.99803599) * Q + SH * -2784.1703445817 + 223697.85194242) * Q + SH * 2970.8605951158 - 75197.512299157) * Q + (SH * SD3 * 1.0943803364167 - 1423.7112854449) * SH + 17511.29508575) * Q) * Q + 1387.0034777505
            Else
                SH = 10.0 - S * 1.2733987011333
                Q = 1.0 / P
                SR = Q * SH
                SD1 = SH * SH
                SD2 = SD1 * SH
                SD3 = SD2 * SH
                T = ((((((SH * 1.6409393674725E-09 - 2.0684671118824E-08) * SH + 4.1286150074605E-08) * P + SH * 5.6420857267269E-06 - 1.4566393631492E-05) * P + (SD1 * -3.5017712292608E-05 - 0.00038556050844504) * SH + 0.0017296691702411) * P + (SD3 * 0.00037534702741167 + 0.029072288239902) * SH - 0.1533480985745) * P + ((((SH * 0.00023320922576723 - 0.0032632037778459) * SD3 - 0.099962954584931) * SH + 0.56912683664855) * SH - 2.8642437219381) * SH + 12.838916450705) * P + (((((SD2 * 0.0052511453726066 + 0.35882943516703) * SH - 1.0320050009077) * SH + 2.1932549434532) * SD1 + 41.72734715961) * SH - 406.63326195838) * SH + (((((((((Q * 20.864175881858 - 21.816058518877) * Q + 9.920743607148) * Q + SH * 0.38815564249115 - 3.4406878548526) * SR + 0.89971619308495) * SR - 0.33465378172097) * SH + 0.41078580492196) * SD2 - 1.9188241993679) * SD3 + 471.62885818355) * SH - 3375.9740098958 + ((((Q * 316876.65083497 - 398593.99803599) * Q + SH * -2784.1703445817 + 223697.85194242) * Q + SH * 2970.8605951158 - 75197.512299157) * Q + (SH * SD3 * 1.0943803364167 - 1423.7112854449) * SH + 17511.29508575) * Q) * Q + 1387.0034777505
            End If
        End If

        ' From here the code is identical to HPT2N: Tau = 540/T, Tn = T/540 (0.0018518518518518 is
        ' 1/540), and G = Tau − 0.5. G2 through G29 are the powers of G that the series uses.
        Tau = 540.0 / T
        Tn = T * 0.0018518518518518
        G = Tau - 0.5
        G2 = G * G
        G3 = G2 * G
        G4 = G3 * G
        G6 = G4 * G2
        G7 = G6 * G
        G9 = G7 * G2
        G10 = G9 * G
        G13 = G10 * G3
        G14 = G13 * G
        G15 = G14 * G
        G19 = G15 * G4
        G20 = G19 * G
        G29 = G20 * G9
        PR = P
        P2 = PR * PR
        P4 = P2 * P2
        ' The terms not multiplied by PR depend on temperature alone. Everything else is nested in
        ' powers of PR, so as PR approaches 0 the result approaches that temperature-only part.
        H = ((((((((((((((((G14 * G4 * -0.013641135821518 + 5.5242716940682E-13) * G14 + 4.7359492924764E-25) * P2 * G6 + (PR * -1.2410752785137E-11 + G14 * 0.049965138936998) * G19) * PR + G * -3.0908182839692E-22) * PR + (G13 * -0.050246518510642 + 2.6717467330171E-09) * G15 + 4.4454513380586E-21) * P4 + (G7 * P2 * -4781.9819876448 + 1332.4803024175) * G20 * G10 + G9 * -5.8458099253864E-07) * P4 * P2 * G19 + G13 * -3.4954795937691E-06 + G9 * -2.5507450196258E-10 + G3 * 1.0374663655276E-16) * PR + G10 * G2 * 6.4181736525088E-05) * PR + (G14 * G14 * -73850.2736991 + 2.244254776278E-08) * G7) * PR + (G14 * -242.66223542696 - 0.0034602240265361) * G10) * PR + (G19 * -208438.76702652 - 8.4423037834823) * G15 + G2 * -1.249716486777E-08) * PR + G6 * 0.0039989127290421) * PR + G2 * 0.00036056766658235 + G * 6.3755087552931E-06 - 1.9650645031516E-07) * PR + ((G29 * -354.74272584198 - 2.2480892468696) * G3 - 0.024133119369638) * G2 + 0.00010933624938123) * PR + (((G29 * -0.23932578946761 - 76.407372741773) * G3 - 3.9270508365637) * G2 - 0.094450864454513) * G - 0.0082325284089205) * PR + (G3 * -75.253615672206 - 43.05190205118) * G2 + G * -22.926624714607 - 4.4448764333452) * PR + ((((6.9892279225579 * Tn - 71.230960214888) * Tn + 304.3810451334) * Tn - 709.83089736335) * Tn + 1092.5860122659) * Tn * Tn + 2513.8371504395 + (15.901837383578 * Tau - 141.60228305498) * Tau

        HPS2N = H * 1000.0#

    End Function

    ''' <summary>
    ''' Computes enthalpy from pressure and entropy using TPSxN's comparison order, without the
    ''' PCrit test or GetST. At or above the first GetEntroWater lookup it uses HPS2N; between the
    ''' two lookups, GetEnthWater at the interpolated fraction; below both, HPS1N.
    ''' </summary>
    Function HPSxN(ByVal dblP As Double, ByVal dblS As Double, Optional ByRef CError As Boolean = False) As Double

        Dim LCE, VCE, XX, HH As Double

        CE.Quantity = "Enthalpy"
        ' These values remain the result when the first lookup sets CError, because no branch runs
        ' in that case.
        HPSxN = -1.0#
        CError = True

        LCE = GetEntroWater(-1, 0.0#, dblP, 0.0#, CError)
        If CError = False Then
            If IsGEZero(dblS - LCE) Then
                HPSxN = HPS2N(dblP, dblS)
                XX = 0.0#
            Else
                VCE = GetEntroWater(-1, 0.0#, dblP, 1.0#, CError)
                If IsGEZero(dblS - VCE) Then
                    XX = (dblS - LCE) / (VCE - LCE)
                    ' The interpolated fraction is passed as GetEnthWater's fourth argument, the
                    ' same slot TPHxN fills with 1.0 and 0.0.
                    HPSxN = GetEnthWater(-1, 0.0#, dblP, XX, HH, CError, 0)
                Else
                    HPSxN = HPS1N(dblP, dblS)
                    XX = 1.0#
                End If

            End If

        End If

    End Function


    ''' <summary>
    ''' Returns the fraction that TPSxN writes into its dblX argument and passes TPSxN's temperature
    ''' back through dblT. CError is passed straight through, and on TPSxN's -1 paths the fraction
    ''' returned is 0.
    ''' </summary>
    Function XPSxN(ByVal dblP As Double, ByVal dblS As Double, Optional ByRef dblT As Double = 0.0#, Optional ByRef CError As Boolean = False) As Double

        Dim XX As Double
        dblT = TPSxN(dblP, dblS, XX, CError)
        ' Assigned after TPSxN returns, so it overrides the "Temperature" value TPSxN stored;
        ' moving it above the call would leave "Temperature" in place.
        CE.Quantity = "Wetness"
        XPSxN = XX

    End Function

    ''' <summary>
    ''' Computes entropy from pressure and enthalpy. It first gets a temperature from the same
    ''' three-way P/h selection as TPH2N, then evaluates SPT2N's S0 − SR series at that temperature.
    ''' There is no input guard, so a non-positive P reaches Math.Log(PR), which returns -Infinity
    ''' for 0 and NaN for negative values.
    ''' </summary>
    Function SPH2N(ByVal P As Double, ByVal H As Double) As Double
        Dim T, PLim As Double
        Dim D1, D2, D3, D7, D8, D9, D10, D11, SI As Double
        Dim Tau, Tn, G, G2, G3, G4, G6, G7, G9, G10, G13, G14, G15, G18, G19, G20, G28, G29, G30 As Double
        Dim PR, P2, P4, P6, PG6, PG7 As Double
        Dim S0, SR, S As Double

        P = P / 1000000.0#
        H = H / 1000.0#

        ' A scaled pressure of 4 or less uses the fit with D7 = 0.0005 · h − 2.1. Above 4, the
        ' quadratic PLim in scaled h divides the remaining cases.
        If (P <= 4.0) Then
            D1 = P
            D2 = D1 * D1
            D3 = D2 * D1
            D7 = 0.0005 * H - 2.1
            D8 = D7 * D7
            D9 = D8 * D8
            D10 = D9 * D8
            D11 = D10 * D10
            T = ((((((((((((((((((((-415351.64835634 * D2 - 1.3105236545054E+07) * D1 + 1.284873466465E+07) * D1 + 1.7227349913197E+09) * D8 + 3.7154085996233E+06 * D3 - 3.5948971410703E+09) * D8 + 2.8224546973002E+09) * D8 - 9.8554909623276E+08) * D8 - 551966.9703006 * D3 + 1.2812798404046E+08) * D8 + 19127.72923966 * D2 * D2) * D1 * D8 + 252266.40357872 * D11 + (7399.9835474766 * D1 + 235988.32556514) * D3) * D9 - 62.459855192507 * D3 * D3) * D9 - 13551.334240775 * D2) * D10 + 3091.9688604755) * D10 + 1.3865724283226 * D3) * D7 - 455.11318285818) * D8 + 271.96065473796) * D8 + 11.670873077107 * D1 - 200.58176862096) * D9 - 17.344563108114) * D7 - 0.31078046629583 * D1 + 6.2478196935812) * D7 - 4.1792700549624) * D7 - 0.0061707422868339 * D1 + 1.844574935579) * D1 + ((((11.765048724356 * D7 * D11 - 7.4232016790248) * D9 + 33.153654801263) * D7 - 107.81748091826) * D7 + 849.51654495535) * D7 + 1089.8952318288
        Else
            ' PLim example: h = 2800 gives (0.35865 − 0.67956) · 2800 + 905.843 ≈ 7.31, so P = 7
            ' takes the D1 = P − 2 fit and P = 8 takes the D1 = P + 25 fit. At h = 3500, PLim ≈
            ' 96.5.
            PLim = (0.00012809002730136 * H - 0.67955786399241) * H + 905.84278514723
            If (P <= PLim) Then
                D1 = P - 2.0
                D2 = D1 * D1
                D3 = D2 * D1
                D7 = 0.0005 * H - 2.6
                D8 = D7 * D7
                D9 = D8 * D8
                D10 = D9 * D8
                T = ((((((((((((8.6934156344163E-15 * D3 * D1 + 7.3803353468292E-08) * D1 - 1.0302738212103E-06) * D2 + 7.1280351959551E-05) * D1 - 0.002176411421975) * D1 + 0.0085208123431544) * D10 * D10 + (((-2.5180545682962E-11 * D1 - 1.1030139238909E-08) * D2 - 3.1083814331434E-05) * D3 + 0.15020273139707) * D1 - 0.47811863648625) * D9 + (((1.2704902271945E-06 * D1 + 1.4052392818316E-05) * D1 + 0.0013555504554949) * D2 - 0.47128737436186) * D1 + 1.1385952129658) * D10 + (((2.821728163504E-07 * D1 - 7.6462712454814E-05) * D2 - 0.046333324635812) * D1 + 0.73875745236695) * D1 - 0.63281320016026) * D10 + ((-1.0779857357512E-05 * D1 + 0.0030891541160537) * D2 + 0.16844539671904) * D1 + 2.4742464705674) * D10 + (-0.10829784403677 * D1 * D8 + 3.3809355601454) * D1) * D9 + ((((-8.1456365207833E-14 * D3 + 2.8640237477456E-07) * D1 + 0.00018955248387902) * D1 - 0.021810755324761) * D1 + 3.3593118604916) * D1 - 97.708318797837) * D7 + (-1.7565233969407E-18 * D3 * D3 + 0.00011032831789999) * D3 + 743.07798314034) * D7 + 0.93747147377932 * D1 + 1489.5041079516
            Else
                ' With D1 = P + 25, SI = 1/D1 stays finite for any pressure above −25.
                D1 = P + 25.0
                D2 = D1 * D1
                D7 = 0.0005 * H - 1.8
                D8 = D7 * D7
                D9 = D8 * D8
                SI = 1.0 / D1
                T = SI * (-25745.72360417 + D8 * 31081.088422714 + SI * (610747.83564516 + D7 * 859777.2253558 + SI * SI * SI * (-1.078306821747E+10 + D8 * 2.0825544563171E+10 + SI * (3.5825089945447E+11 + D8 * -5.834013185159E+11 + SI * (-3.2368398555242E+12 + D9 * 7.3263350902181E+12))))) + 1208.2315865936 + D7 * 482.19755109255 + D1 * (D9 * (3.7966001272486 + D9 * -10.842984880077) + D1 * (D9 * -0.04536417267666 + D2 * D2 * (1.4559115658698E-13 + D7 * (1.126159740723E-12 + D8 * D7 * (-1.7804982240686E-11 + D9 * D8 * (1.2324579690832E-07 + D8 * (-1.1606921130984E-06 + D9 * (2.7846367088554E-05 + D9 * (-0.00059270038474176 + D8 * 0.0012918582991878)))))))))
            End If
        End If

        ' From here the evaluation is the same as SPT2N. G18, G28 and G30 are extra powers that
        ' the entropy series needs and the enthalpy series does not.
        Tau = 540.0 / T
        Tn = T * 0.0018518518518518
        G = Tau - 0.5
        G2 = G * G
        G3 = G2 * G
        G4 = G3 * G
        G6 = G4 * G2
        G7 = G6 * G
        G9 = G7 * G2
        G10 = G9 * G
        G13 = G10 * G3
        G14 = G13 * G
        G15 = G14 * G
        G18 = G15 * G3
        G19 = G18 * G
        G20 = G19 * G
        G28 = G19 * G9
        G29 = G28 * G
        G30 = G29 * G
        PR = P
        P2 = PR * PR
        P4 = P2 * P2
        P6 = P4 * P2
        PG6 = P2 * G6
        PG7 = PG6 * G
        ' S0 takes the pressure series divided by T, then adds temperature-only terms and
        ' −0.461526 · ln(PR). SR is a second series in the same G and P powers, subtracted on the
        ' next lines.
        S0 = ((((((((((((((((G18 * -0.013641135821518 + 5.5242716940682E-13) * G14 + 4.7359492924764E-25) * PG6 + (PR * -1.2410752785137E-11 + G14 * 0.049965138936998) * G19) * PR + G * -3.0908182839692E-22) * PR + (G13 * -0.050246518510642 + 2.6717467330171E-09) * G15 + 4.4454513380586E-21) * P4 + (PG7 * -4781.9819876448 + 1332.4803024175) * G30 + G9 * -5.8458099253864E-07) * P6 * G19 + G13 * -3.4954795937691E-06 + G9 * -2.5507450196258E-10 + G3 * 1.0374663655276E-16) * PR + G10 * G2 * 6.4181736525088E-05) * PR + (G28 * -73850.2736991 + 2.244254776278E-08) * G7) * PR + (G14 * -242.66223542696 - 0.0034602240265361) * G10) * PR + (G19 * -208438.76702652 - 8.4423037834823) * G15 + G2 * -1.249716486777E-08) * PR + G6 * 0.0039989127290421) * PR + G2 * 0.00036056766658235 + G * 6.3755087552931E-06 - 1.9650645031516E-07) * PR + ((G29 * -354.74272584198 - 2.2480892468696) * G3 - 0.024133119369638) * G2 + 0.00010933624938123) * PR + (((G29 * -0.23932578946761 - 76.407372741773) * G3 - 3.9270508365637) * G2 - 0.094450864454513) * G - 0.0082325284089205) * PR + (G3 * -75.253615672206 - 43.05190205118) * G2 + G * -22.926624714607 - 4.4448764333452) * PR / T + ((((0.015531617605684 * Tn - 0.16488648197891) * Tn + 0.75155813613186) * Tn - 1.971752492676) * Tn + 4.0466148602441) * Tn + (0.019631898004417 * Tau - 0.1311132250509) * Tau * Tau - 0.461526 * Math.Log(PR) + 4.4734647439699
        SR = ((((((((((((((((G18 * -4.3554073504207E-07 + 2.5575331916983E-17) * G14 + 3.3731832567496E-29) * PG6 + (PR * -5.8930450071876E-16 + G14 * 1.7458119824248E-06) * G19) * PR + G * -2.7255893156695E-26) * PR + (G13 * -1.9385230906884E-06 + 1.413622610062E-13) * G15 + 4.1161586463506E-25) * P4 + (PG7 * -0.15536003858495 + 0.049351122311761) * G30 + G9 * -3.7329565296209E-11) * P6 * G20 + G14 * -4.6236502563082E-10 + G10 * -4.7236018881958E-14 + G4 * 4.8030850255907E-20) * PR + G13 * 9.1426975106963E-09) * PR + (G29 * -3.7988823919289 + G * 5.1950342043472E-12) * G7) * PR + (G14 * -0.017974980401997 - 5.8252929739665E-07) * G10 * G - 2.7257524484323E-18) * PR + (G19 * -11.028506191879 - 0.00097711849345858) * G14 * G2 + G3 * -7.7142993010924E-12) * PR + G7 * 1.0579134203815E-06) * PR + G3 * 2.2257263369282E-07 + G2 * 5.9032488474936E-09 + G * -3.6390083391697E-10) * PR + ((G29 * -0.018769456393755 - 0.00069385470582394) * G3 - 1.4896987265208E-05) * G3 + G * 2.0247453589116E-07 + 9.4528544701805E-09) * PR + (((G29 * -1.2310997400597E-05 - 0.020213590672427) * G3 - 0.0018180790910017) * G2 - 8.7454504124548E-05) * G2 + G * -1.5245422979482E-05) * PR + (G3 * -0.023226424590187 - 0.02657524817974) * G3 + G2 * -0.021228356217229 + G * -0.008231252654343 - 0.00081836601766922) * PR
        S = S0 - SR

        ' Multiplied by 1,000 to match the division of H by 1,000 on entry.
        SPH2N = S * 1000.0#

    End Function

    ''' <summary>
    ''' Computes enthalpy from pressure and temperature with one nested series in G = 1386/T − 1.222
    ''' and V = 7.1 − 0.060496067755596 · P. T is used as given and only P is scaled. Non-positive P
    ''' or T returns 0.
    ''' </summary>
    Function HPT1N(ByVal P As Double, ByVal T As Double) As Double
        Dim G, V, VC, VD, VE, R, H As Double
        Dim GA, GB, GC, GD, GE, GF, GG, GH As Double

        If IsLEZero(P) Then Exit Function
        If IsLEZero(T) Then Exit Function

        P = P / 1000000.0#
        G = 1386.0 / T - 1.222
        GA = G * G
        GB = GA * GA
        GC = GB * GB
        GD = 1.0 / G
        GE = GD * GD
        GF = GE * GE
        GG = GF * GF
        GH = GG * GD
        ' V falls as pressure rises: a scaled P of 1 gives V ≈ 7.0395, and a scaled P of 100 gives
        ' V ≈ 1.0504.
        V = 7.1 - P * 0.060496067755596
        VC = V * V
        VD = VC * VC
        VE = VD * VD
        R = V * GD
        H = ((((((((((((R * 2.4531669269267E-21 - 4.6640228230284E-20) * R + 2.9806124175367E-19) * R - 6.4016099916299E-19) * VD * VC * GH + GE * -2.8710377452428E-16) * VC + 1.2755771455453E-14) * VE * VD * V * GG * GG * GG + GD * 6.6877530790508E-07) * GE + GG * 8.9603964175208E-06) * VC * V * GF + GH * 0.0020734169140086) * V + GE * (GD * 0.00083376808703816 + GF * 0.0071724465059049) + GC * G * -9.1740466143441E-10) * V + GB * G * -3.2702156038568E-06 + GF * GD * 0.08105871182691) * V + GC * GC * -7.9051996435264E-12 + GA * -0.0084709309503347 + GF * 0.90547896843533 + 0.030487803863262) * V + GG * (GE * -1.6303507737913 + 2.7182613947704) + GA * -0.10139813560979 + GE * 12.147472571259 - 13.971601220485) * V + (GA * 2.5975485679232 + G * -42.516429081128 + 302.66937911228) * GA + GE * (GD * -187.20692775139 + 540.83364671138) + G * -1225.514552573 + 2165.6306556572

        HPT1N = H * 1000.0#

    End Function

    ''' <summary>
    ''' Computes enthalpy from pressure and temperature with Tau = 540/T, Tn = T/540 and G = Tau −
    ''' 0.5; HPS2N contains an identical copy of this series. Non-positive P or T returns 0.
    ''' </summary>
    Function HPT2N(ByVal P As Double, ByVal T As Double) As Double
        Dim Tau, Tn, G, G2, G3, G4, G6, G7, G9, G10, G13, G14, G15, G19, G20, G29 As Double
        Dim PR, P2, P4, H As Double

        If IsLEZero(P) Then Exit Function
        If IsLEZero(T) Then Exit Function

        P = P / 1000000.0#
        Tau = 540.0 / T
        Tn = T * 0.0018518518518518
        G = Tau - 0.5
        G2 = G * G
        G3 = G2 * G
        G4 = G3 * G
        G6 = G4 * G2
        G7 = G6 * G
        G9 = G7 * G2
        G10 = G9 * G
        G13 = G10 * G3
        G14 = G13 * G
        G15 = G14 * G
        G19 = G15 * G4
        G20 = G19 * G
        G29 = G20 * G9
        PR = P
        P2 = PR * PR
        P4 = P2 * P2
        ' Worked tail at T = 540, where Tau = Tn = 1: the temperature-only terms are 622.894 +
        ' 2513.837 − 125.700 ≈ 3011.03. The pressure terms are added to this before the ×1,000
        ' scaling.
        H = ((((((((((((((((G14 * G4 * -0.013641135821518 + 5.5242716940682E-13) * G14 + 4.7359492924764E-25) * P2 * G6 + (PR * -1.2410752785137E-11 + G14 * 0.049965138936998) * G19) * PR + G * -3.0908182839692E-22) * PR + (G13 * -0.050246518510642 + 2.6717467330171E-09) * G15 + 4.4454513380586E-21) * P4 + (G7 * P2 * -4781.9819876448 + 1332.4803024175) * G20 * G10 + G9 * -5.8458099253864E-07) * P4 * P2 * G19 + G13 * -3.4954795937691E-06 + G9 * -2.5507450196258E-10 + G3 * 1.0374663655276E-16) * PR + G10 * G2 * 6.4181736525088E-05) * PR + (G14 * G14 * -73850.2736991 + 2.244254776278E-08) * G7) * PR + (G14 * -242.66223542696 - 0.0034602240265361) * G10) * PR + (G19 * -208438.76702652 - 8.4423037834823) * G15 + G2 * -1.249716486777E-08) * PR + G6 * 0.0039989127290421) * PR + G2 * 0.00036056766658235 + G * 6.3755087552931E-06 - 1.9650645031516E-07) * PR + ((G29 * -354.74272584198 - 2.2480892468696) * G3 - 0.024133119369638) * G2 + 0.00010933624938123) * PR + (((G29 * -0.23932578946761 - 76.407372741773) * G3 - 3.9270508365637) * G2 - 0.094450864454513) * G - 0.0082325284089205) * PR + (G3 * -75.253615672206 - 43.05190205118) * G2 + G * -22.926624714607 - 4.4448764333452) * PR + ((((6.9892279225579 * Tn - 71.230960214888) * Tn + 304.3810451334) * Tn - 709.83089736335) * Tn + 1092.5860122659) * Tn * Tn + 2513.8371504395 + (15.901837383578 * Tau - 141.60228305498) * Tau

        HPT2N = H * 1000.0#

    End Function

    ''' <summary>
    ''' Computes enthalpy with a much shorter series than HPT2N; HPTxN uses it when RegionASME97
    ''' reports region 3. H0 depends only on temperature, and HR is P times a nested series, so the
    ''' pressure contribution vanishes as P approaches 0.
    ''' </summary>
    Function HPT2MS(ByVal P As Double, ByVal T As Double) As Double
        Dim Tau, Tn, G, G2, G3, G6 As Double
        Dim H0, HR, C1, C2, C3, H As Double

        If IsLEZero(P) Then Exit Function
        If IsLEZero(T) Then Exit Function

        P = P / 1000000.0#
        ' 0.00185185185185185 is 1/540, so Tau = 1/Tn = 540/T, the same quantities as in HPT2N but
        ' written with more digits.
        Tn = T * 0.00185185185185185
        Tau = 1.0 / Tn
        G = Tau - 0.5
        G2 = G * G
        G3 = G2 * G
        G6 = G3 * G3
        H0 = 2513.9916698398147 + ((((6.989227922557914 * Tn - 71.23096021488826) * Tn + 304.3810451334048) * Tn - 709.8308973633452) * Tn + 1092.586012265906) * Tn * Tn + (-141.60228305497478 + 15.9018373835782 * Tau) * Tau
        C1 = -0.5133851907636696 * G2 - 6.5935961838119 * G3
        C2 = G6 * (13.140364192405864 - 19.748108051723566 * G3 + P * C1)
        ' C1 feeds C2, which feeds C3, which feeds HR, each adding a further power of P, so these
        ' assignments must stay in this order.
        C3 = G3 * (-6.330094990811072 - 343.10411613888857 * G6 * G6) + P * C2
        HR = P * (G * (-43.97499964230379 + G3 * (-90.13755040923989 - 11.18878776355797 * G6)) + P * (0.5008855753540844 + G6 * (-92.5422327277282 - 30.3815704990518 * G6 * G3) + P * C3))
        H = H0 + HR

        HPT2MS = H * 1000.0#

    End Function

    ''' <summary>
    ''' Computes enthalpy from pressure and temperature with TR = T/1000 and RG = 1/TR. H1 holds the
    ''' terms in P and inverse TR, and H2 holds a polynomial in TR plus a linear P term.
    ''' Non-positive P or T returns 0.
    ''' </summary>
    Function HPT5N(ByVal P As Double, ByVal T As Double) As Double
        Dim TR, RG, R, H1, H2, H As Double

        If IsLEZero(P) Then Exit Function
        If IsLEZero(T) Then Exit Function

        P = P / 1000000.0#
        TR = T * 0.001
        RG = 1.0 / TR
        R = RG * RG
        ' This is Horner form in P. The innermost coefficient carries R³ = TR^−6, and the RG
        ' factors outside it raise that term to TR^−8.
        H1 = (((-0.016500637020131 * R * R * R + 0.00017887679267013 * P) * P - 6.3611419075956) * P * RG - 304.252953) * RG
        H2 = ((34.3446635 * TR - 340.62035666667) * TR + 1438.175855) * TR * TR + 1.0049580368421 * P + 3163.3380476174
        H = (H1 + H2) * 1000.0#

        HPT5N = H

    End Function

    ''' <summary>
    ''' Dispatches on RegionASME97: regions 1, 2, 3 and 5 go to HPT1N, HPT2N, HPT2MS and HPT5N, and
    ''' region 4 takes the enthalpy from CalcSteam3. Any other value, including -1 for an error,
    ''' leaves H at 0.
    ''' </summary>
    Function HPTxN(ByVal P As Double, ByVal T As Double) As Double
        Dim H As Double
        Dim V As Double, X As Double, S As Double
        Dim reg As Integer
        Dim iErrCode As Integer

        H = 0.0#
        ' RegionASME97 takes (T, P), the reverse of the correlation functions, which all take (P,
        ' T).
        Select Case RegionASME97(T, P, X)
            Case 1
                H = HPT1N(P, T)
            Case 2
                H = HPT2N(P, T)
            Case 3
                H = HPT2MS(P, T)
            Case 4
                V = 0.0#
                ' For region 4 the enthalpy comes from a second CalcSteam3 call, after the one
                ' inside RegionASME97. It is multiplied by 1,000 on the next line to match the
                ' correlation outputs.
                iErrCode = CalcSteam3(P, T, H, V, X, reg, S)
                H = H * 1000.0#
            Case 5
                H = HPT5N(P, T)
        End Select

        HPTxN = H

    End Function

    ''' <summary>
    ''' Computes temperature from pressure and enthalpy with one nested polynomial in HR = 1 +
    ''' 0.0004 · h, where h has been divided by 1,000, and in P. There is no input guard, so zero or
    ''' negative inputs are evaluated as given.
    ''' </summary>
    Function TPH1N(ByVal P As Double, ByVal h As Double) As Double
        Dim HR, HR2, HR4, HR6, HR10 As Double
        Dim C1, C2, C3, C4, C5, T As Double

        P = P / 1000000.0#
        h = h / 1000.0#

        ' Example: h = 400000 scales to 400, giving HR = 1.16. The products in C5 build powers of
        ' HR up to the 30th before the outer HR · HR in T.
        HR = 1.0 + h * 0.0004
        HR2 = HR * HR
        HR4 = HR2 * HR2
        HR6 = HR4 * HR2
        HR10 = HR6 * HR4
        C1 = -6.5964749423638 + HR6 * (0.0093965400878363 + P * (-2.5858641282073E-05 + P * 6.6456186191635E-08))
        C2 = 43.211039183559 + HR * (-54.010067170506 + HR * (30.535892203916 + HR * C1))
        C3 = 8.0670734103027E-11 + P * (-9.3477771213947E-13 + P * (5.8265442020601E-15 + P * -1.5020185953503E-17))
        C4 = -1.0866707695377E-06 + P * (1.157364750534E-07 + P * (-4.0644363084799E-09 + P * C3))
        C5 = 113.49746881718 + HR4 * (-5.8457616048039 + HR10 * HR6 * (-0.0001528548241314 + HR10 * C4))
        ' C3 feeds C4, which feeds C5, and C1 feeds C2, so the assignments above must keep their
        ' order.
        T = -238.72489924521 + HR * (404.21188637945 + HR * C5) + P * (-13.391744872602 + HR * C2)

        TPH1N = T

    End Function

    ''' <summary>
    ''' Computes temperature from pressure and enthalpy with three fits chosen by scaled P and the
    ''' PLim quadratic in scaled h. SPH2N repeats this same selection and these expressions before
    ''' its entropy step.
    ''' </summary>
    Function TPH2N(ByVal P As Double, ByVal h As Double) As Double
        Dim PLim As Double
        Dim D1, D2, D3, D7, D8, D9, D10, D11, SI As Double
        Dim T As Double

        P = P / 1000000.0#
        h = h / 1000.0#

        ' The tests are written in the opposite sense to SPH2N but select the same branch. P > 4
        ' and P > PLim uses D1 = P + 25; P > 4 alone uses D1 = P − 2; otherwise D1 = P.
        If (P > 4.0) Then
            PLim = (0.00012809002730136 * h - 0.67955786399241) * h + 905.84278514723
            If (P > PLim) Then
                D1 = P + 25.0
                D2 = D1 * D1
                D7 = 0.0005 * h - 1.8
                D8 = D7 * D7
                D9 = D8 * D8
                SI = 1.0 / D1
                T = SI * (-25745.72360417 + D8 * 31081.088422714 + SI * (610747.83564516 + D7 * 859777.2253558 + SI * SI * SI * (-1.078306821747E+10 + D8 * 2.0825544563171E+10 + SI * (3.5825089945447E+11 + D8 * -5.834013185159E+11 + SI * (-3.2368398555242E+12 + D9 * 7.3263350902181E+12))))) + 1208.2315865936 + D7 * 482.19755109255 + D1 * (D9 * (3.7966001272486 + D9 * -10.842984880077) + D1 * (D9 * -0.04536417267666 + D2 * D2 * (1.4559115658698E-13 + D7 * (1.126159740723E-12 + D8 * D7 * (-1.7804982240686E-11 + D9 * D8 * (1.2324579690832E-07 + D8 * (-1.1606921130984E-06 + D9 * (2.7846367088554E-05 + D9 * (-0.00059270038474176 + D8 * 0.0012918582991878)))))))))
            Else
                D1 = P - 2.0
                D2 = D1 * D1
                D3 = D2 * D1
                D7 = 0.0005 * h - 2.6
                D8 = D7 * D7
                D9 = D8 * D8
                D10 = D9 * D8
                T = ((((((((((((8.6934156344163E-15 * D3 * D1 + 7.3803353468292E-08) * D1 - 1.0302738212103E-06) * D2 + 7.1280351959551E-05) * D1 - 0.002176411421975) * D1 + 0.0085208123431544) * D10 * D10 + (((-2.5180545682962E-11 * D1 - 1.1030139238909E-08) * D2 - 3.1083814331434E-05) * D3 + 0.15020273139707) * D1 - 0.47811863648625) * D9 + (((1.2704902271945E-06 * D1 + 1.4052392818316E-05) * D1 + 0.0013555504554949) * D2 - 0.47128737436186) * D1 + 1.1385952129658) * D10 + (((2.821728163504E-07 * D1 - 7.6462712454814E-05) * D2 - 0.046333324635812) * D1 + 0.73875745236695) * D1 - 0.63281320016026) * D10 + ((-1.0779857357512E-05 * D1 + 0.0030891541160537) * D2 + 0.16844539671904) * D1 + 2.4742464705674) * D10 + (-0.10829784403677 * D1 * D8 + 3.3809355601454) * D1) * D9 + ((((-8.1456365207833E-14 * D3 + 2.8640237477456E-07) * D1 + 0.00018955248387902) * D1 - 0.021810755324761) * D1 + 3.3593118604916) * D1 - 97.708318797837) * D7 + (-1.7565233969407E-18 * D3 * D3 + 0.00011032831789999) * D3 + 743.07798314034) * D7 + 0.93747147377932 * D1 + 1489.5041079516
            End If
        Else
            D1 = P
            D2 = D1 * D1
            D3 = D2 * D1
            D7 = 0.0005 * h - 2.1
            D8 = D7 * D7
            D9 = D8 * D8
            D10 = D9 * D8
            D11 = D10 * D10
            T = ((((((((((((((((((((-415351.64835634 * D2 - 1.3105236545054E+07) * D1 + 1.284873466465E+07) * D1 + 1.7227349913197E+09) * D8 + 3.7154085996233E+06 * D3 - 3.5948971410703E+09) * D8 + 2.8224546973002E+09) * D8 - 9.8554909623276E+08) * D8 - 551966.9703006 * D3 + 1.2812798404046E+08) * D8 + 19127.72923966 * D2 * D2) * D1 * D8 + 252266.40357872 * D11 + (7399.9835474766 * D1 + 235988.32556514) * D3) * D9 - 62.459855192507 * D3 * D3) * D9 - 13551.334240775 * D2) * D10 + 3091.9688604755) * D10 + 1.3865724283226 * D3) * D7 - 455.11318285818) * D8 + 271.96065473796) * D8 + 11.670873077107 * D1 - 200.58176862096) * D9 - 17.344563108114) * D7 - 0.31078046629583 * D1 + 6.2478196935812) * D7 - 4.1792700549624) * D7 - 0.0061707422868339 * D1 + 1.844574935579) * D1 + ((((11.765048724356 * D7 * D11 - 7.4232016790248) * D9 + 33.153654801263) * D7 - 107.81748091826) * D7 + 849.51654495535) * D7 + 1089.8952318288
        End If

        TPH2N = T

    End Function

    ''' <summary>
    ''' Chooses among TPH1N, TPH2N and the GetST temperature by comparing h with two GetEnthWater
    ''' values at P, taken with fourth argument 1.0 (HX1) and 0.0 (HX0). The HX1 test runs first, so
    ''' a value that meets both conditions goes to TPH1N.
    ''' </summary>
    Function TPHxN(ByVal P As Double, ByVal h As Double) As Double
        Dim CError As Boolean
        Dim T, HX1, HX0 As Double

        ' CError starts at the Boolean default of False and is passed ByRef to every call here;
        ' the caller never sees it.
        HX1 = GetEnthWater(-1, 0.0#, P, 1.0#, 0.0#, CError, 0)
        HX0 = GetEnthWater(-1, 0.0#, P, 0.0#, 0.0#, CError, 0)
        If h <= HX1 Then
            T = TPH1N(P, h)
        ElseIf h >= HX0 Then
            T = TPH2N(P, h)
        Else
            ' Reached only when h is above HX1 and below HX0; the result then depends on P alone.
            T = GetST(0, -1, P, CError, False, 0)
        End If

        TPHxN = T

    End Function

    ''' <summary>
    ''' Computes entropy from pressure and temperature through GAM and GAMT. Both are built in SIG =
    ''' 1386/T − 1.222, its reciprocal SI, and PI = 7.1 − 0.060496067755595885 · P. Non-positive P
    ''' or T returns 0.
    ''' </summary>
    Function SPT1N(ByVal P As Double, ByVal T As Double) As Double
        Dim s As Double
        Dim TR, SIG, SIG2, SIG3, SIG6, SIG12 As Double
        Dim SI, SI2, SI3, SI7 As Double
        Dim PI, PI2, PI3, PI6 As Double
        Dim A1, A2, A3, A4, A5, A6, A7, A8, A9, A10, A11 As Double
        Dim B1, B2, B3, B4, B5, B6, B7, B8, B9, B10 As Double
        Dim GAM, GAMT As Double

        If IsLEZero(P) Then Exit Function
        If IsLEZero(T) Then Exit Function

        P = P / 1000000.0#
        ' TR is kept because the final formula multiplies it by GAMT. A temperature that makes SIG
        ' zero (T ≈ 1134.2) makes SI infinite.
        TR = 1386.0 / T
        SIG = TR - 1.222
        SIG2 = SIG * SIG
        SIG3 = SIG2 * SIG
        SIG6 = SIG3 * SIG3
        SIG12 = SIG6 * SIG6
        SI = 1.0 / SIG
        SI2 = SI * SI
        SI3 = SI2 * SI
        SI7 = SI3 * SI3 * SI
        PI = 7.1 - P * 0.060496067755595885
        PI2 = PI * PI
        PI3 = PI2 * PI
        PI6 = PI3 * PI3

        ' A1 through A6 form one chain, each built on the previous one, innermost first. A8 feeds
        ' A9 and A10 feeds A11, and GAM combines A6, A7, A9 and A11.
        A1 = SI * (-1.1947622640071E-23 + PI * SI * (1.8228094581404E-24 + PI * SI * -9.3537087292458E-26))
        A2 = SI2 * (1.4478307828521E-20 + PI6 * SI7 * (2.6335781662795E-23 + PI * A1))
        A3 = SI7 * SI7 * SI7 * (-6.8762131295531E-19 + PI2 * A2)
        A4 = SI3 * (-1.2734301741641E-09 + SIG3 * SIG2 * -1.7424871230634E-10) + PI6 * PI6 * PI * A3
        A5 = -2.2425281908E-06 + SIG3 * (-6.5171222895601E-07 + SIG12 * -1.4341729937924E-13) + PI * SI3 * (-4.0516996860117E-07 + PI3 * A4)
        A6 = -3.1679644845054E-05 + SIG3 * SIG * (-2.8270797985312E-06 + SIG6 * -8.5205128120103E-10) + PI * SI * A5
        A7 = -0.00030001780793026 + SIG * (4.7661393906987E-05 + SIG2 * (-4.4141845330846E-06 + SIG12 * SIG2 * -7.2694996297594E-16))
        A8 = -0.018990068218419 + SIG * (-0.032529748770505 + SIG * (-0.021841717175414 + SIG2 * -5.283835796993E-05))
        A9 = SI7 * (0.00028319080123804 + SIG2 * (-0.00060706301565874 + SIG6 * A8))
        A10 = -0.95791963387872 + SIG * (0.15772038513228 + SIG * (-0.016616417199501 + SIG * 0.00081214629983568))
        A11 = -0.84548187169114 + SIG * (-3.756360367204 + SIG * (3.3855169168385 + SIG * A10))
        GAM = SI2 * (0.14632971213167 + SIG * A11 + PI * A9) + PI2 * SI3 * (-0.00047184321073267 + SIG3 * A7 + PI * SI * A6)

        ' derivatives of the free energy
        B1 = 4.65957282962769E-22 + PI * SI * (-7.2912378325616E-23 + PI * SI * 3.835020578990778E-24)
        ' B1 through B6 chain in the same way, B7 feeds B8 and B9 feeds B10, and GAMT combines B6,
        ' B8 and B10.
        B2 = -4.48827542684151E-19 + PI6 * SI7 * (-1.00075970318621E-21 + PI * SI * B1)
        B3 = SI3 * (1.40077319158051E-08 + SIG3 * SIG2 * 1.0454922738380401E-09) + PI6 * PI6 * PI * SI7 * SI7 * SI7 * (1.9941018075703988E-17 + PI2 * SI2 * B2)
        B4 = 1.1212640954E-05 + SIG3 * (1.30342445791202E-06 + SIG12 * -1.4341729937924E-12) + PI * SI3 * (3.24135974880936E-06 + PI3 * B3)
        B5 = 0.000126718579380216 + SIG6 * SIG3 * SIG * -5.1123076872061805E-09 + PI * SI * B4
        B6 = 0.0014155296321980099 + SIG3 * SIG * (4.7661393906987E-05 + SIG2 * (-1.32425535992538E-05 + SIG12 * SIG2 * -1.235814937059098E-14)) + PI * SI * B5
        B7 = SIG6 * (0.018990068218419 + SIG2 * (-0.021841717175414 + SIG2 * -0.00015851507390979001))
        B8 = -0.00254871721114236 + SIG2 * (0.00424944110961118 + B7)
        B9 = 0.47316115539684 + SIG * (-0.066465668798004 + SIG * 0.0040607314991784)
        B10 = 3.3855169168385 + SIG * (-1.91583926775744 + SIG * B9)
        GAMT = SI3 * (-0.29265942426334 + SIG * (0.84548187169114 + SIG2 * B10) + PI * (SI7 * B8 + PI * SI * B6))

        ' TR here is 1386/T, not T itself; the product is scaled by 1,000 on the next line.
        s = (TR * GAMT - GAM) * 0.461526
        SPT1N = s * 1000.0#

    End Function

    ''' <summary>
    ''' Computes entropy from pressure and temperature as S0 − SR, using HPT2N's Tau, Tn and G
    ''' powers plus G18, G28 and G30. P6, PG6 = P² · G⁶ and PG7 = PG6 · G are shared by both series.
    ''' Non-positive inputs return 0, which also keeps Math.Log(PR) defined.
    ''' </summary>
    Function SPT2N(ByVal P As Double, ByVal T As Double) As Double
        Dim Tau, Tn, G, G2, G3, G4, G6, G7, G9, G10, G13, G14, G15, G18, G19, G20, G28, G29, G30 As Double
        Dim PR, P2, P4, P6, PG6, PG7 As Double
        Dim S0, SR, S As Double

        If IsLEZero(P) Then Exit Function
        If IsLEZero(T) Then Exit Function

        P = P / 1000000.0#
        Tau = 540.0 / T
        Tn = T * 0.0018518518518518
        G = Tau - 0.5
        G2 = G * G
        G3 = G2 * G
        G4 = G3 * G
        G6 = G4 * G2
        G7 = G6 * G
        G9 = G7 * G2
        G10 = G9 * G
        G13 = G10 * G3
        G14 = G13 * G
        G15 = G14 * G
        G18 = G15 * G3
        G19 = G18 * G
        G20 = G19 * G
        G28 = G19 * G9
        G29 = G28 * G
        G30 = G29 * G
        PR = P
        P2 = PR * PR
        P4 = P2 * P2
        P6 = P4 * P2
        PG6 = P2 * G6
        PG7 = PG6 * G
        ' SPH2N carries an identical copy of this series and of SR, so all four must change
        ' together.
        S0 = ((((((((((((((((G18 * -0.013641135821518 + 5.5242716940682E-13) * G14 + 4.7359492924764E-25) * PG6 + (PR * -1.2410752785137E-11 + G14 * 0.049965138936998) * G19) * PR + G * -3.0908182839692E-22) * PR + (G13 * -0.050246518510642 + 2.6717467330171E-09) * G15 + 4.4454513380586E-21) * P4 + (PG7 * -4781.9819876448 + 1332.4803024175) * G30 + G9 * -5.8458099253864E-07) * P6 * G19 + G13 * -3.4954795937691E-06 + G9 * -2.5507450196258E-10 + G3 * 1.0374663655276E-16) * PR + G10 * G2 * 6.4181736525088E-05) * PR + (G28 * -73850.2736991 + 2.244254776278E-08) * G7) * PR + (G14 * -242.66223542696 - 0.0034602240265361) * G10) * PR + (G19 * -208438.76702652 - 8.4423037834823) * G15 + G2 * -1.249716486777E-08) * PR + G6 * 0.0039989127290421) * PR + G2 * 0.00036056766658235 + G * 6.3755087552931E-06 - 1.9650645031516E-07) * PR + ((G29 * -354.74272584198 - 2.2480892468696) * G3 - 0.024133119369638) * G2 + 0.00010933624938123) * PR + (((G29 * -0.23932578946761 - 76.407372741773) * G3 - 3.9270508365637) * G2 - 0.094450864454513) * G - 0.0082325284089205) * PR + (G3 * -75.253615672206 - 43.05190205118) * G2 + G * -22.926624714607 - 4.4448764333452) * PR / T + ((((0.015531617605684 * Tn - 0.16488648197891) * Tn + 0.75155813613186) * Tn - 1.971752492676) * Tn + 4.0466148602441) * Tn + (0.019631898004417 * Tau - 0.1311132250509) * Tau * Tau - 0.461526 * Math.Log(PR) + 4.4734647439699
        SR = ((((((((((((((((G18 * -4.3554073504207E-07 + 2.5575331916983E-17) * G14 + 3.3731832567496E-29) * PG6 + (PR * -5.8930450071876E-16 + G14 * 1.7458119824248E-06) * G19) * PR + G * -2.7255893156695E-26) * PR + (G13 * -1.9385230906884E-06 + 1.413622610062E-13) * G15 + 4.1161586463506E-25) * P4 + (PG7 * -0.15536003858495 + 0.049351122311761) * G30 + G9 * -3.7329565296209E-11) * P6 * G20 + G14 * -4.6236502563082E-10 + G10 * -4.7236018881958E-14 + G4 * 4.8030850255907E-20) * PR + G13 * 9.1426975106963E-09) * PR + (G29 * -3.7988823919289 + G * 5.1950342043472E-12) * G7) * PR + (G14 * -0.017974980401997 - 5.8252929739665E-07) * G10 * G - 2.7257524484323E-18) * PR + (G19 * -11.028506191879 - 0.00097711849345858) * G14 * G2 + G3 * -7.7142993010924E-12) * PR + G7 * 1.0579134203815E-06) * PR + G3 * 2.2257263369282E-07 + G2 * 5.9032488474936E-09 + G * -3.6390083391697E-10) * PR + ((G29 * -0.018769456393755 - 0.00069385470582394) * G3 - 1.4896987265208E-05) * G3 + G * 2.0247453589116E-07 + 9.4528544701805E-09) * PR + (((G29 * -1.2310997400597E-05 - 0.020213590672427) * G3 - 0.0018180790910017) * G2 - 8.7454504124548E-05) * G2 + G * -1.5245422979482E-05) * PR + (G3 * -0.023226424590187 - 0.02657524817974) * G3 + G2 * -0.021228356217229 + G * -0.008231252654343 - 0.00081836601766922) * PR
        S = S0 - SR

        SPT2N = S * 1000.0#

    End Function

    ''' <summary>
    ''' Shorter entropy formula used for region 3 in SPTxN. gam0 and gamt0 depend on T, and gam0
    ''' also on ln P; gamr and gamtr are P times nested series. The result is s = ((gamt0 + gamtr) ·
    ''' tau − (gam0 + gamr)) · 0.461526.
    ''' </summary>
    Function SPT2MS(ByVal P As Double, ByVal T As Double) As Double
        Dim s As Double, tau As Double, tn As Double
        Dim g, g2, g3, g6 As Double
        Dim gam0, gamr, gamt0, gamtr, c1, c2 As Double

        If IsLEZero(P) Then Exit Function
        If IsLEZero(T) Then Exit Function

        P = P / 1000000.0#

        tn = T * 0.00185185185185185
        tau = 1.0 / tn
        g = tau - 0.5
        g2 = g * g
        g3 = g2 * g
        g6 = g3 * g3

        ' Math.Log here receives the scaled pressure; the guard above keeps P positive.
        gam0 = Math.Log(P) - 9.6937268393049 + tau * (10.087275970006 + tau * (-0.28408632460772 + tau * 0.021268463753307)) + ((((-0.005608791128302 * tn + 0.071452738081455) * tn - 0.40710498223928) * tn + 1.4240819171444) * tn - 4.383951131945) * tn
        c1 = 0.007532158152277 - 0.0079238375446139 * g3 + P * (-0.00022888160778447 * g2 - 0.002645650148281 * g3)
        c2 = g3 * (-0.0063498037657313 - 0.086043093028588 * g6 * g6) + P * g6 * c1
        gamr = P * (-0.0073362260186506 + g2 * (-0.088223831943146 + g3 * (-0.072334555213245 - 0.0040813178534455 * g6)) + P * g * (0.0020097803380207 + g6 * (-0.053045921898642 - 0.007619040908697 * g6 * g3) + P * c2))

        gamt0 = 10.087275970006 + ((((0.02804395564151 * tn - 0.28581095232582) * tn + 1.22131494671784) * tn - 2.8481638342888) * tn + 4.383951131945) * tn * tn + (-0.56817264921544 + 0.063805391259921 * tau) * tau
        ' c1 and c2 are reused: they are recomputed with new coefficients for gamtr after gamr has
        ' used their first values, so gamr must be computed before this line.
        c1 = 0.052725107065939 - 0.079238375446139 * g3 + P * (-0.00205993447006023 * g2 - 0.02645650148281 * g3)
        c2 = g3 * (-0.0253992150629252 - 1.376689488457408 * g6 * g6) + P * g6 * c1
        gamtr = P * (g * (-0.176447663886292 + g3 * (-0.361672776066225 - 0.0448944963879005 * g6)) + P * (0.0020097803380207 + g6 * (-0.371321453290494 - 0.121904654539152 * g6 * g3) + P * c2))

        s = ((gamt0 + gamtr) * tau - (gam0 + gamr)) * 0.461526

        SPT2MS = s * 1000.0#

    End Function

    ''' <summary>
    ''' Computes entropy with TR = T/1000, RG = 1/TR, R = RG², R3 = RG³ and R6 = RG⁶. The polynomial
    ''' uses the scaled P, while the logarithm is taken of P · 1,000,000, the value the caller
    ''' passed.
    ''' </summary>
    Function SPT5N(ByVal P As Double, ByVal T As Double) As Double
        Dim TR, RG, R, R3, R6, S As Double

        If IsLEZero(P) Then Exit Function
        If IsLEZero(T) Then Exit Function

        P = P / 1000000.0#
        TR = 0.001 * T
        RG = 1.0 / TR
        R = RG * RG
        R3 = R * RG
        R6 = R3 * R3

        ' The whole bracketed polynomial is negated before the logarithm term is subtracted.
        S = -(((-1.1925119511342E-07 * P + 1.4667232906783E-05 * R6) * P + 0.0042407612717304) * P * R3 - 5.79823586937E-05 * P + ((-0.045792884666667 * TR + 0.510930535) * TR - 2.87635171) * TR - 12.459122470994 + 0.1521264765 * R) - 0.461526 * Math.Log(P * 1000000.0#)

        SPT5N = S * 1000

    End Function

    ''' <summary>
    ''' Computes entropy from P and T, dispatched like HPTxN: region 1 uses SPT1N, 2 uses SPT2N, 3
    ''' uses SPT2MS and 5 uses SPT5N, while region 4 reads Sout from CalcSteam3. Returns 0 for
    ''' non-positive P or T and for any region outside 1 to 5.
    ''' </summary>
    Function SPTxN(ByVal P As Double, ByVal T As Double) As Double
        Dim s As Double
        Dim H As Double
        Dim V As Double, X As Double
        Dim reg As Integer
        If IsLEZero(P) Then Exit Function
        If IsLEZero(T) Then Exit Function

        ' X receives RegionASME97's Xout and is passed into CalcSteam3 again only in the region-4
        ' branch.
        reg = RegionASME97(T, P, X)

        If reg = 1 Then
            s = SPT1N(P, T)
        ElseIf reg = 2 Then
            s = SPT2N(P, T)
        ElseIf (reg = 3) Then
            s = SPT2MS(P, T)
        ElseIf (reg = 4) Then
            V = 0.0#
            ' reg is passed ByRef, so CalcSteam3 overwrites it. s is CalcSteam3's Sout output
            ' exactly as returned.
            CalcSteam3(P, T, H, V, X, reg, s)
        ElseIf (reg = 5) Then
            s = SPT5N(P, T)
        End If

        SPTxN = (s)


    End Function


    ''' <summary>
    ''' Computes enthalpy from P, T and an optional X. Without X it defers to HPTxN. X = 1 or X = 0
    ''' averages two GetEnthWater lookups, one keyed by T (first argument -2) and one by P (first
    ''' argument -1). X above 1 or below 0 goes to a single lookup with first argument -3, and
    ''' values in between blend each lookup by X before averaging.
    ''' </summary>
    Function HPTX(ByVal P As Double, ByVal T As Double, Optional ByVal X As Double = 8.0E+29) As Double
        Dim QF, QG As Double
        Dim err As Boolean
        HPTX = 0.0#
        ' 8.0E+29 is the value X holds when the caller omits it; IsValMissing decides whether that
        ' counts as missing.
        If IsValMissing(X) Then
            HPTX = HPTxN(P, T)
            Exit Function
        End If

        ' Equality with 1 and 0 is tested through IsEQZero on the difference, so how close counts
        ' as equal is up to that helper.
        If IsEQZero(X - 1.0#) Then
            ' Saturated Vapor
            QF = GetEnthWater(-2, T, 0.0#, 1.0#, 0.0#, err, 0)
            QG = GetEnthWater(-1, 0.0#, P, 1.0#, 0.0#, err, 0)
            ' Takes the plain mean of the temperature-keyed and pressure-keyed values; for
            ' example, 2700000 and 2780000 give 2740000.
            HPTX = (QF + QG) / 2.0#

        ElseIf IsEQZero(X - 0.0#) Then
            ' Saturated Liquid
            QF = GetEnthWater(-2, T, 0.0#, 0.0#, 0.0#, err, 0)
            QG = GetEnthWater(-1, 0.0#, P, 0.0#, 0.0#, err, 0)
            HPTX = (QF + QG) / 2.0#

        ElseIf IsGTZero(X - 1.0#) Then
            ' Superheated Vapor
            HPTX = GetEnthWater(-3, T, P, X, 0.0#, err, 0)

        ElseIf IsLTZero(X - 0.0#) Then
            ' Compressed Fluid
            HPTX = GetEnthWater(-3, T, P, X, 0.0#, err, 0)

        Else
            ' Example: X = 0.25 weights the 1.0 lookup by 0.25 and the 0.0 lookup by 0.75,
            ' separately for T and for P, and the next lines average the two blends.
            QF = GetEnthWater(-2, T, 0.0#, 1.0#, 0.0#, err, 0) * X + GetEnthWater(-2, T, 0.0#, 0.0#, 0.0#, err, 0) * (1 - X)
            QG = GetEnthWater(-1, 0.0#, P, 1.0#, 0.0#, err, 0) * X + GetEnthWater(-1, 0.0#, P, 0.0#, 0.0#, err, 0) * (1 - X)
            HPTX = (QF + QG) / 2.0#

        End If

    End Function


    ''' <summary>
    ''' Entropy counterpart of HPTX with the same X cases. It returns -1 unless a branch assigns a
    ''' value. In the saturated cases both T and P are passed to each lookup, unlike HPTX.
    ''' </summary>
    Function SPTX(ByVal P As Double, ByVal T As Double, Optional ByVal X As Double = 8.0E+29) As Double
        Dim QF, QG As Double
        Dim ST As Double
        Dim err As Boolean
        SPTX = -1.0#
        If IsValMissing(X) Then
            SPTX = SPTxN(P, T)
            Exit Function
        End If

        If IsEQZero(X - 1.0#) Then
            ' Saturated Vapor
            QF = GetEntroWater(-2, T, P, 1.0#, err)
            ' X = 1 averages GetEntroWater with first argument -2 and with first argument -1.
            QG = GetEntroWater(-1, T, P, 1.0#, err)
            SPTX = (QF + QG) / 2.0#

        ElseIf IsEQZero(X - 0.0#) Then
            ' X = 0 uses the same pair of lookups with fourth argument 0.0, averaged the same way.
            QF = GetEntroWater(-2, T, P, 0.0#, err)
            QG = GetEntroWater(-1, T, P, 0.0#, err)
            SPTX = (QF + QG) / 2.0#

        ElseIf IsGTZero(X - 1.0#) Then
            ' Any X above 1, and likewise any X below 0, goes to one lookup with first argument -3
            ' carrying T, P and X.
            SPTX = GetEntroWater(-3, T, P, X, err)

        ElseIf IsLTZero(X - 0.0#) Then
            SPTX = GetEntroWater(-3, T, P, X, err)

        Else
            QF = GetEntroWater(-2, T, 0.0#, 1.0#, err)
            QG = GetEntroWater(-2, T, 0.0#, 0.0#, err)
            ST = QF * X + QG * (1 - X)
            ' The returned value blends the two pressure-keyed lookups by X; for example, X = 0.25
            ' gives 0.25 × the 1.0 lookup plus 0.75 × the 0.0 lookup.
            QF = GetEntroWater(-1, 0.0#, P, 1.0#, err)
            QG = GetEntroWater(-1, 0.0#, P, 0.0#, err)
            SPTX = QF * X + QG * (1 - X)

        End If


    End Function

End Module
End Namespace
