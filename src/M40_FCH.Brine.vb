' Provides brine and seawater support routines for a process model. One routine rescales stream
' fraction strings, and two split a mole-fraction vector into its non-water and its water
' components. Small helpers convert between salinity-type measures and between the T90, T68 and
' T48 temperature scales. The rest are property correlations for density, enthalpy, heat capacity,
' entropy and vapour pressure. Nearly every correlation first sets CError True, so any failed
' range check returns 0 with the flag still raised. Many convert T90 through T68FromT90 first, and
' that returns 0 outside its fitted range, which then fails their own temperature checks.
Option Strict Off
Option Explicit On

Namespace Torlafen.Net
Partial Module M40_FCH
    ''' <summary>
    ''' Rewrites column 1 of each Comp2D row as that row's column-1 value times its column-2 value,
    ''' divided by the sum of those products over all rows. The numbers are stored as strings in
    ''' both directions. CError is raised when the denominator cannot be formed, or when the basis
    ''' is neither 0 nor 1.
    ''' </summary>
    Public Sub RecalcMixFractions(ByRef Comp2D(,) As String, ByRef CError As Boolean)
        'Recalculate mix streams mass fractions
        'Now supports both MassFlow and Mass stream basis
        Dim CMax As Integer, CP As Integer
        Dim ZNum As Double, ZDen As Double
        Dim FMass(), Fmole(), FMix() As Double

        ' Rows run from 0 to CMax. Column 1 is read with Val and column 2 through PutDot before
        ' Val.
        CMax = UBound(Comp2D, 1)
        ReDim FMass(CMax), Fmole(CMax), FMix(CMax)
        CError = False
        ' An upper bound of exactly 1, meaning two rows, returns at once with Comp2D untouched and
        ' CError False.
        If CMax = 1 Then Exit Sub
        Select Case BDT.BalBas
            ' Basis 1 falls through with Comp2D unchanged and CError left False.
            Case 1 'MassFlow streams
            Case 0
                ZDen = 0
                For CP = 0 To CMax
                    Fmole(CP) = Val(PutDot(Comp2D(CP, 2)))
                    FMass(CP) = Val(Comp2D(CP, 1))
                    ' Only rows with a nonzero column-2 factor add to the denominator. A row with
                    ' a zero factor and zero column-1 value is skipped.
                    If IsNonZero(Fmole(CP)) Then
                        ZDen = ZDen + FMass(CP) * Fmole(CP)
                    ElseIf IsNonZero(FMass(CP)) Then
                        ZDen = 0
                        Exit For
                    End If
                Next
                ' If the denominator is zero or negative, the routine returns before any row is
                ' written. This also avoids a division by zero.
                CError = IsLEZero(ZDen)
                If CError Then Exit Sub
                ' Example: column-1 values 2 and 3 with factors 0.5 and 1 give ZDen = 1 + 3 = 4.
                ' The rows become 0.25 and 0.75, which always sum to 1.
                For CP = 0 To CMax
                    FMix(CP) = FMass(CP) * Fmole(CP) / ZDen
                    ' Str formats with a period as the decimal separator and puts a leading space
                    ' before positive numbers. Trim removes that space before the value is stored.
                    Comp2D(CP, 1) = Trim(Str(FMix(CP)))
                Next

            ' Any basis other than 0 or 1 is reported as an error, and Comp2D is left unchanged.
            Case Else
                CError = True
        End Select
    End Sub

    ''' <summary>
    ''' Packs the non-water components of xMole into 1-based arrays, together with their critical
    ''' data and molar masses. DryPos records each packed entry's original index, so results can be
    ''' mapped back. The routine renormalises the packed fractions and returns their
    ''' fraction-weighted molar mass.
    ''' </summary>
    Public Sub CreateDryStream(ByRef utpCRT As TypeCRT, ByRef xMole() As Double,
                               ByRef X() As Double, ByRef TC() As Double,
                               ByRef PC() As Double, ByRef AF() As Double,
                               ByRef MW() As Double, ByRef MWdry As Double, ByRef DryPos() As Integer)

        'Returns composition arrays of a dry stream
        Dim CI As Integer, CT As Integer, CP As Integer
        Dim Xsum As Double, dry As Boolean

        ' Index 0 of xMole is never read; components run from 1 to its upper bound. The outputs
        ' are first sized to that full bound, then trimmed below.
        CT = UBound(xMole)
        ReDim X(CT), TC(CT), PC(CT), AF(CT), MW(CT), DryPos(CT)
        MWdry = 0 'Dummy initialization

        CI = 0 'Index of dry stream components
        ' Example: CO2 0.3 (MW 44), N2 0.5 (MW 28) and Water 0.2. Xsum is 0.8, MWdry is (13.2 +
        ' 14) / 0.8 = 34, and X becomes 0.375 and 0.625.
        For CP = 1 To CT
            If IsGTZero(xMole(CP)) Then
                ' Water is recognised only by an exact match on the names "Water" or "Steam".
                ' Components with a fraction of zero or less are dropped whatever their name.
                dry = (utpCRT.CName(CP) = "Water") Or (utpCRT.CName(CP) = "Steam")
                If Not dry Then
                    'Dry component
                    CI = CI + 1
                    X(CI) = xMole(CP)
                    TC(CI) = utpCRT.TC(CP)
                    PC(CI) = utpCRT.PC(CP)
                    AF(CI) = utpCRT.AF(CP)
                    MW(CI) = utpCRT.MW(CP)
                    ' DryPos(CI) keeps the original xMole index of the packed entry CI.
                    DryPos(CI) = CP
                    Xsum = Xsum + X(CI)
                    MWdry = MWdry + X(CI) * MW(CI)
                End If
            End If
        Next

        ' Trims every output to CI, the count of packed entries. When nothing qualifies, each
        ' array keeps only the unused element 0.
        ReDim Preserve X(CI), TC(CI), PC(CI), AF(CI), MW(CI), DryPos(CI)
        ' With no positive dry fraction, the routine returns with MWdry 0 and X not normalised.
        ' Returning here avoids dividing by zero.
        If IsLEZero(Xsum) Then Exit Sub
        ' Converts the fraction-weighted MW sum into a mean over the dry part only.
        MWdry = MWdry / Xsum
        For CP = 1 To CI
            X(CP) = X(CP) / Xsum
        Next
    End Sub

    ''' <summary>
    ''' Mirror of CreateDryStream that keeps only the components named "Water" or "Steam". WetPos
    ''' maps each packed entry back to its xMole index, and MWwet is the fraction-weighted molar
    ''' mass of the water part.
    ''' </summary>
    Public Sub CreateWetStream(ByRef utpCRT As TypeCRT, ByRef xMole() As Double,
                               ByRef X() As Double, ByRef TC() As Double,
                               ByRef PC() As Double, ByRef AF() As Double,
                               ByRef MW() As Double, ByRef MWwet As Double, ByRef WetPos() As Integer)

        'Returns composition arrays of a wet stream
        Dim CI As Integer, CT As Integer, CP As Integer
        Dim Xsum As Double, wet As Boolean

        CT = UBound(xMole)
        ReDim X(CT), TC(CT), PC(CT), AF(CT), MW(CT), WetPos(CT)
        MWwet = 0 'Dummy initialization

        CI = 0 'Index of wet stream components
        For CP = 1 To CT
            If IsGTZero(xMole(CP)) Then
                ' Uses the same exact-name test as CreateDryStream. The two routines therefore
                ' split every positive component between them with no overlap.
                wet = (utpCRT.CName(CP) = "Water") Or (utpCRT.CName(CP) = "Steam")
                If wet Then
                    'Wet component
                    CI = CI + 1
                    X(CI) = xMole(CP)
                    TC(CI) = utpCRT.TC(CP)
                    PC(CI) = utpCRT.PC(CP)
                    AF(CI) = utpCRT.AF(CP)
                    MW(CI) = utpCRT.MW(CP)
                    WetPos(CI) = CP
                    Xsum = Xsum + X(CI)
                    MWwet = MWwet + X(CI) * MW(CI)
                End If
            End If
        Next

        ' Trims the outputs to the number of water entries found. With none, MWwet stays 0 and the
        ' normalisation below is skipped.
        ReDim Preserve X(CI), TC(CI), PC(CI), AF(CI), MW(CI), WetPos(CI)
        If IsLEZero(Xsum) Then Exit Sub
        MWwet = MWwet / Xsum
        For CP = 1 To CI
            X(CP) = X(CP) / Xsum
        Next
    End Sub
    ''' <summary>
    ''' Linear conversion from Sk to Sr; SkFromSp applies the inverse of this line.
    ''' </summary>
    Public Function SrFromSk(ByVal Sk As Double) As Double
        SrFromSk = 1.00557 * Sk - 0.03016
    End Function
    Public Function SrFromCl(ByVal Cl As Double) As Double
        SrFromCl = 1.815068 * Cl
    End Function
    Public Function SrFromSp(ByVal SP As Double) As Double
        SrFromSp = 1.00472 * SP
    End Function
    ''' <summary>
    ''' Converts Sp to Sr with the SrFromSp factor, then inverts the SrFromSk line. SkFromSp(x)
    ''' therefore satisfies SrFromSk(SkFromSp(x)) = SrFromSp(x).
    ''' </summary>
    Public Function SkFromSp(ByVal Sp As Double) As Double
        Dim Sr As Double
        Sr = 1.00472 * Sp
        SkFromSp = (Sr + 0.03016) / 1.00557
    End Function
    ''' <summary>
    ''' Routes through SrFromSp and divides by the SrFromCl factor, so ClFromSp is SrFromCl inverted
    ''' after SrFromSp.
    ''' </summary>
    Public Function ClFromSp(ByVal SP As Double) As Double
        Dim Sr As Double
        Sr = SrFromSp(SP)
        ClFromSp = Sr / 1.815068
    End Function
    ''' <summary>
    ''' Scales SP by the GetDensBrine2 density at T90 and P, divided by 1806.55. That call's status
    ''' flag is discarded, so any value it returns is used as is.
    ''' </summary>
    Function VolClFromSp(SP As Double,
                         T90 As Double,
                         P As Double) As Double
        Dim D As Double, Blnk As Boolean
        D = GetDensBrine2(SP, T90, P, Blnk)
        VolClFromSp = D * SP / 1806.55
    End Function

    ''' <summary>
    ''' Example: T68 = 373.15 K gives 373.15 - 0.00025 * 100 = 373.125 K.
    ''' </summary>
    Function T90FromT68(ByVal T68 As Double) As Double
        Dim T48 As Double
        T90FromT68 = T68 - 0.00025 * (T68 - 273.15)
    End Function
    ''' <summary>
    ''' Outside the fitted range of T90MinusT68, this returns 0 rather than an approximate T68.
    ''' Callers then see -273.15 °C and fail their own temperature checks.
    ''' </summary>
    Function T68FromT90(ByVal T90 As Double) As Double
        Dim Blnk As Boolean
        T68FromT90 = T90 - T90MinusT68(T90, Blnk)
        If Not Blnk Then T68FromT90 = 0
    End Function
    ''' <summary>
    ''' Chains T90 to T68, then T68 to T48. The -273.15 and +273.15 cancel, so the result stays in
    ''' kelvin.
    ''' </summary>
    Function T48FromT90(ByVal T90 As Double) As Double
        Dim Blnk As Boolean, T68 As Double
        T68 = T68FromT90(T90)
        ' The range flag is ignored. Outside -180 to 4000 °C the correction is 0, so T48 equals
        ' T68; a failed T68 conversion of 0 K passes through as 0.
        T48FromT90 = T68 - T68MinusT48(T68, Blnk) - 273.15
        T48FromT90 = T48FromT90 + 273.15
    End Function
    ''' <summary>
    ''' Returns the T90 minus T68 correction at a T90 given in kelvin. blnSuccess is False, and the
    ''' correction 0, when the temperature lies outside -200 to 1064.18 °C.
    ''' </summary>
    Function T90MinusT68(ByVal T90 As Double, ByRef blnSuccess As Boolean) As Double

        Dim T68 As Double, x As Double, dblTemp As Double
        blnSuccess = True

        ' Despite its name, T68 here holds T90 expressed in °C. Both fit branches below use that
        ' Celsius value.
        T68 = T90 - 273.15
        If ((T68 >= -200) And (T68 <= 1064.18)) Then

            ' At or below 630.147 °C, an eighth-degree polynomial in t/630 with no constant term
            ' is evaluated in nested Horner form. The correction is therefore exactly 0 at 0 °C.
            If (T68 <= 630.147) Then
                x = T68 / 630.0
                dblTemp = (((((((-3.536296 * x + 7.438081) * x - 1.871251) * x - 4.089591) * x + 1.269056) * x + 1.08076) * x - 0.267408) * x - 0.148759) * x
            Else
                ' Above 630.147 °C, a fifth-degree Horner polynomial in the Celsius value itself
                ' is used instead.
                dblTemp = ((((-1.4458081E-13 * T68 + 0.00000000067736583) * T68 - 0.0000012357884) * T68 + 0.0010954715) * T68 - 0.47135991) * T68 + 78.687209
            End If
        Else
            blnSuccess = False
            dblTemp = 0.0

        End If

        Return dblTemp
    End Function
    ''' <summary>
    ''' Returns the T68 minus T48 correction for a T68 given in kelvin. blnSuccess is False, and the
    ''' correction 0, outside -180 to 4000 °C.
    ''' </summary>
    Function T68MinusT48(ByVal T68 As Double, ByRef blnSuccess As Boolean) As Double

        Dim x As Double
        Dim dblTemp As Double
        Dim alp(8) As Double

        blnSuccess = True
        dblTemp = T68 - 273.15
        ' dblTemp is reused: it first holds the Celsius input, then the correction returned.
        If (dblTemp >= -180 And dblTemp <= 4000) Then

            ' Three coefficient sets cover below 0 °C, 0 to below 470 °C, and 470 °C upward. Each
            ' band uses the same degree-7 form.
            If (dblTemp < 0) Then
                alp(0) = 0.008188411
                alp(1) = 0.0009722129
                alp(2) = 0.0001009974
                alp(3) = 0.000002952294
                alp(4) = 4.520372E-08
                alp(5) = 3.863623E-10
                alp(6) = 1.684889E-12
                alp(7) = 2.879618E-15
            ElseIf (dblTemp < 470) Then
                alp(0) = 0.000283469
                alp(1) = -0.000485523
                alp(2) = 0.00000605956
                alp(3) = -8.17404E-09
                alp(4) = -6.63454E-11
                alp(5) = 3.11292E-13
                alp(6) = -5.65993E-16
                alp(7) = 3.98137E-19
            Else
                alp(0) = 6.0317242
                alp(1) = -0.032703041
                alp(2) = 0.000065078688
                alp(3) = -6.0234949E-08
                alp(4) = 3.0420643E-11
                alp(5) = -8.5348347E-15
                alp(6) = 1.2509557E-18
                alp(7) = -7.4707543E-23
            End If
            ' alp(8) is fixed at zero, so the nine-slot Horner chain below evaluates a
            ' seventh-degree polynomial.
            alp(8) = 0

            dblTemp = (((((((alp(8) * dblTemp + alp(7)) * dblTemp + alp(6)) * dblTemp + alp(5)) * dblTemp + alp(4)) * dblTemp + alp(3)) * dblTemp + alp(2)) * dblTemp + alp(1)) * dblTemp + alp(0)

        Else
            blnSuccess = False
            dblTemp = 0.0

        End If

        Return dblTemp

    End Function

    ''' <summary>
    ''' Density in kg/m3 from a double Chebyshev-type series in SP and temperature. For 20 °C &lt;
    ''' T68 &lt; 180 °C and SP from just above 10 to below 160, the series is used directly. For SP
    ''' up to 10, the result comes from GetInterpol applied to a GetStrmDens value and this
    ''' function's own value at SP just above 10.
    ''' </summary>
    Public Function GetDensBrine5(ByVal SP As Double,
        ByVal T90 As Double,
        Optional P As Double = 0,
        Optional ByRef CError As Boolean = False) As Double
        'Water - ethylene glycol solution (1985)
        'Density in kg/cub m
        'Possible T90 range restriction (not tested)
        'TestValue: T=90C, xA=xW=0.5, p=10mPas, TestV=1.036

        Dim SE As Double, TE As Double, T68 As Double
        Dim Ta As Double, Tb As Double, Tc As Double, Td As Double
        Dim At As Double, Bt As Double, Ct As Double, Dt As Double
        Dim SEa As Double, SEb As Double, SEc As Double
        Dim Da As Double, Db As Double, Dc As Double, Dd As Double
        Dim D As Double

        ' Every early Exit Function below returns 0 with CError still True.
        CError = True
        If SP >= 160 Then Exit Function
        T68 = T68FromT90(T90)
        TE = T68 - 273.15
        ' The range checks use T68 in °C. A T90 outside the T68 conversion range yields -273.15
        ' and is rejected at the next check.
        If TE >= 180 Then Exit Function
        ' At or below 20 °C both branches exit, so no density is returned there for any SP.
        If TE <= 20 Then
            If SP <= 10 Then Exit Function
            'True for xGly < 0.5
            Exit Function
        Else 'Legitimate range
            ' Low-SP branch: RID1 comes from GetStrmDens with xGly set to 1 and P1 set to 0. It is
            ' paired with abscissa 0.
            If SP <= 10 Then
                Dim P1 As Double = 0, SPModel As Integer = -2
                Dim T1 As Double = T90, Method As Integer = 0
                Dim F As Double = 0, xGly As Double = 1
                Dim RID1 As Double, RID2 As Double, DID As Double = 0
                RID1 = GetStrmDens(Method, SPModel, T1, P1, xGly, DID, CError, False)
                If CError Then Exit Function
                ' The recursion uses 10.00000001 so that it passes the SP <= 10 test and reaches
                ' the series. This keeps it from recursing forever.
                RID2 = GetDensBrine5(10.00000001, T90, P, CError)
                If CError Then Exit Function
                ' GetInterpol receives the two densities with abscissas 0 and 10.00000001 and the
                ' requested SP. Its result is returned, and CError is left as set by the recursive
                ' call.
                D = GetInterpol(RID1, RID2, 0, 10.00000001, SP)
                GetDensBrine5 = D
                Exit Function
            End If

        End If
        ' SE maps SP from 0..150 onto -1..1, so SP = 75 gives SE = 0. SEa, SEb and SEc are the
        ' Chebyshev terms with the constant halved.
        SE = (2 * SP - 150) / 150
        SEa = 0.5
        SEb = SE
        SEc = 2 * SE ^ 2 - 1

        ' At maps TE from 20..180 °C onto -1..1. Ta..Td are the Chebyshev terms of order 0
        ' (halved) through 3.
        At = (2 * TE - 200) / 160
        Ta = 0.5
        Tb = At
        Tc = 2 * At ^ 2 - 1
        Td = 4 * At ^ 3 - 3 * At

        'Calculation:
        Da = 4.032 * SEa + 0.115 * SEb + 0.000326 * SEc
        Db = -0.108 * SEa + 0.001571 * SEb - 0.000423 * SEc
        Dc = -0.012 * SEa + 0.00174 * SEb - 0.000009 * SEc
        Dd = 0.000692 * SEa - 0.000087 * SEb - 0.000053 * SEc

        ' Example: SP = 75 and TE = 100 give SE = At = 0. Then Da = 2.015674 and Dc = -0.005991,
        ' so D = 1.007837 + 0.005991 = 1.013828, which becomes 1013.828 kg/m3 after the scaling
        ' below.
        D = Da * Ta + Db * Tb + Dc * Tc + Dd * Td
        D = D * 1000 '(kg/m3)
        CError = D <= 0

        GetDensBrine5 = D

    End Function
    ''' <summary>
    ''' Adds salinity terms in SP, SP^1.5 and SP^2 to a pure-water density taken at the same T90. It
    ''' accepts 0 &lt; SP &lt; 42 and -2 °C &lt; T68 &lt; 40 °C, both limits exclusive.
    ''' </summary>
    Public Function GetDensBrine6(ByVal SP As Double,
                                  ByVal T90 As Double,
                                  Optional P As Double = 0,
                                  Optional ByRef CError As Boolean = False) As Double

        ' Density calculation from M.E.,1998,Pitzer,G.,1992 or Culberson,C.,1970
        'Valid range: 0-42psu(0-35°C)
        'Testvalue: T=10°C,S=35psu,rho=1026.9151kg/cub m
        ' Density in [kg/cub m]

        Dim D As Double, Tc As Double, D0 As Double, T68 As Double
        Dim A As Double, B As Double, B0 As Double

        CError = True
        If SP <= 0 Then Exit Function
        If SP >= 42 Then Exit Function
        ' A failed T68 conversion gives -273.15 °C, which the lower temperature bound then
        ' rejects.
        T68 = T68FromT90(T90)
        Tc = T68 - 273.15
        If Tc <= -2 Then Exit Function
        If Tc >= 40 Then Exit Function

        'Polynomic coefficients:
        A = 0.824493 - 0.0040899 * Tc + 0.000076438 * Tc ^ 2 - 0.00000082467 * Tc ^ 3 + 0.0000000053875 * Tc ^ 4
        B = -0.00572466 + 0.00010227 * Tc - 0.0000016546 * Tc ^ 2
        B0 = 0.00048314

        ' A pure-water failure is passed straight back, with CError still True from that call.
        D0 = GetDensPureWater(T90, CError)
        If CError Then Exit Function
        ' The SP^1.5 term relies on SP being positive, which the range check above guarantees.
        D = D0 + A * SP + B * SP ^ 1.5 + B0 * SP ^ 2
        CError = D <= 0
        GetDensBrine6 = D

    End Function

    ''' <summary>
    ''' Density from a pressure-dependent pure-water polynomial minus a salinity term. It requires 0
    ''' &lt; SP &lt; 80, 0 °C &lt; T90 &lt; 180 °C and 0.1 MPa &lt; P &lt; 100 MPa. Unlike most
    ''' routines here, it uses T90 in °C with no conversion to T68.
    ''' </summary>
    Public Function GetDensBrine7(ByVal SP As Double,
                                  ByVal T90 As Double,
                                  ByVal P As Double,
                                  Optional ByRef CError As Boolean = False) As Double
        ' Density calculation by Millero et al. 1980
        'Valid range: 0-180°C & 0-1000bar & 0-80.13psu
        'Testvalue: T=20°C, S=35psu, p=10mpa, rho=1024.4315kg/cub m
        'Vectorized version without dummy variable Dummy[0]

        Dim tc As Double, D1 As Double
        Dim D() As Double
        Dim Dissolv() As Double
        Dim d5 As Double, D5c As Double
        Dim d5Pres As Double, d5Temp As Double
        ReDim D(18), Dissolv(6)

        CError = True
        tc = T90 - 273.15
        D1 = SP
        If D1 <= 0 Then Exit Function
        If D1 >= 80 Then Exit Function
        If tc <= 0 Then Exit Function
        If tc >= 180 Then Exit Function
        ' P arrives in Pa and is passed ByVal, so this conversion to MPa does not change the
        ' caller's variable. A P of 0 fails the check below.
        P = P / 1000000 'Pa->MPa
        If P <= 0.1 Then Exit Function
        If P >= 100 Then Exit Function

        'Polynomic Coefficients
        D(1) = 999.2
        D(2) = 0.09539
        D(3) = -0.007619
        D(4) = 0.00003131
        D(5) = -0.00000006174
        D(6) = 0.4337
        D(7) = 0.00002549
        D(8) = -0.0000002899
        D(9) = 0.0000000009578
        D(10) = 0.001763
        D(11) = -0.0001231
        D(12) = 0.000001366
        D(13) = 0.000000004045
        D(14) = -0.00001467
        D(15) = 0.0000008839
        D(16) = -0.000000001102
        D(17) = 0.00000000004247
        D(18) = -0.00000000000003959

        'Pressure-independent values d5temp(S,T)
        Dissolv(1) = -0.7999
        Dissolv(2) = 0.002409
        Dissolv(3) = -0.00002581
        Dissolv(4) = 0.00000006856
        Dissolv(5) = 0.0006298
        Dissolv(6) = -0.0000009363

        ' Every term is proportional to SP, so at SP = 0 this term would vanish. It carries
        ' temperature dependence up to tc^3 and pressure dependence up to P^2.
        d5Temp = Dissolv(1) * D1 + Dissolv(2) * D1 * tc + Dissolv(3) * D1 * tc ^ 2 + Dissolv(4) * D1 * tc ^ 3 + Dissolv(5) * D1 * P + Dissolv(6) * D1 * P ^ 2

        'Calculation pure water density d5 (P,S)
        d5Pres = D(1) + D(2) * tc + D(3) * tc ^ 2 + D(4) * tc ^ 3 + D(5) * tc ^ 4 + D(6) * P '1-6
        d5Pres = d5Pres + D(7) * P * tc ^ 2 + D(8) * P * tc ^ 3 + D(9) * P * tc ^ 4 + D(10) * P ^ 2  '7-10
        d5Pres = d5Pres + D(11) * P ^ 2 * tc + D(12) * P ^ 2 * tc ^ 2 + D(13) * P ^ 2 * tc ^ 3 + D(14) * P ^ 3  '11-14
        d5Pres = d5Pres + D(15) * P ^ 3 * tc + D(16) * P ^ 3 * tc ^ 2 + D(17) * P ^ 3 * tc ^ 3 + D(18) * P ^ 3 * tc ^ 4 '15-18
        ' The result is the pressure polynomial (up to tc^4 and P^3) minus the salinity term
        ' above.
        d5 = d5Pres - d5Temp
        CError = d5 <= 0
        GetDensBrine7 = d5

    End Function
    ''' <summary>
    ''' Density as a quartic in T90-based °C plus salt terms in SP/1000, for 0 &lt; SP &lt; 160 and
    ''' 0 °C &lt; TC &lt; 180 °C, both limits exclusive.
    ''' </summary>
    Public Function GetDensBrine8(ByVal SP As Double,
                                  ByVal T90 As Double,
                                  Optional P As Double = 0,
                                  Optional ByRef CError As Boolean = False) As Double

        ' Density calculation of S.Trudnowski and J.G(1947)
        'Valid range: 0-160psu
        Dim TC As Double, D1 As Double
        Dim D() As Double
        Dim Dissolv() As Double
        Dim d3 As Double
        ReDim D(5), Dissolv(5)

        CError = True
        If SP <= 0 Then Exit Function
        If SP >= 160 Then Exit Function
        TC = T90 - 273.15
        ' The salt terms use SP scaled down by 1000, so SP = 35 enters as 0.035.
        D1 = SP / 1000

        If TC <= 0 Then Exit Function
        If TC >= 180 Then Exit Function

        'Polynomic Coefficients
        D(1) = 999.9
        D(2) = 0.02034
        D(3) = -0.006162
        D(4) = 0.00002261
        D(5) = -0.00000004657

        'Calculation d5
        Dissolv(1) = 802
        Dissolv(2) = -2.001
        Dissolv(3) = 0.01677
        Dissolv(4) = -0.0000306
        Dissolv(5) = -0.00001613

        ' Example: SP = 35 and TC = 20 give a pure part of about 998.015 and a salt part of about
        ' 26.896. The density is then about 1024.91.
        d3 = D(1) + D(2) * TC + D(3) * TC ^ 2 + D(4) * TC ^ 3 + D(5) * TC ^ 4
        d3 += Dissolv(1) * D1 + Dissolv(2) * D1 * TC + Dissolv(3) * D1 * TC ^ 2 + Dissolv(4) * D1 * TC ^ 3 + Dissolv(5) * D1 ^ 2 * TC ^ 2
        CError = d3 <= 0
        GetDensBrine8 = d3
    End Function
    ''' <summary>
    ''' Enthalpy from a closed form in T68 °C and SP/1000, accepting 10 &lt;= SP &lt;= 40 and 0 °C
    ''' &lt;= T68 &lt;= 30 °C inclusive. The result is scaled by 1000 at the end.
    ''' </summary>
    Public Function GetEnthBrine41(ByVal SP As Double,
                                   ByVal T90 As Double,
                                   Optional ByRef CError As Boolean = False) As Double
        'STATEMENT OF PURPOSE:
        'These functions compute specific enthalpy of sea water using
        ' the 1985 check values for a temperature that is expressed in
        ' terms of the ITS-68.

        Dim D As Double, XTC As Double, XSK As Double, T68 As Double
        Dim XT1 As Double, XT2 As Double, XSK1 As Double
        Dim XSK2 As Double

        CError = True
        If SP < 10 Then Exit Function
        If SP > 40 Then Exit Function
        T68 = T68FromT90(T90)
        XTC = T68 - 273.15
        If XTC < 0 Then Exit Function
        If XTC > 30 Then Exit Function


        ' Example: SP = 35 and XTC = 20 give XT1 = 83.86, XSK1 = 79.4472 and XT2 = 192. That
        ' yields D = 79.212, returned as 79212.
        XSK = SP / 1000
        XT1 = 4.2044 * XTC - 0.00057 * XTC ^ 2
        XSK1 = XT1 - XSK * (6.99 * XTC - 0.0343 * XTC ^ 2)
        XT2 = 464 - 19.6 * XTC + 0.3 * XTC ^ 2
        D = XSK1 - XSK ^ 2 * XT2
        D = D * 1000
        CError = D <= 0
        GetEnthBrine41 = D

    End Function
    ''' <summary>
    ''' Adds an excess term in SP, SP^1.5 and SP^2 to the pure-water enthalpy at T90. It accepts 0
    ''' &lt;= SP &lt;= 40 and 0 °C &lt;= T68 &lt;= 40 °C.
    ''' </summary>
    Public Function GetEnthBrine42(ByVal SP As Double,
                                   ByVal T90 As Double,
                                   Optional ByRef CError As Boolean = False) As Double

        'Enthalpy of pure water + excess enthalpy component
        'Xsk in kg / kg
        'Temperature T90 in K
        'Salinity (Xsk) range (0, 40)
        'Temperature (T68) range (0, 40)

        Dim D As Double, H1 As Double, DelH As Double
        Dim D1 As Double, D2 As Double, D3 As Double
        Dim Xsk As Double, Tc As Double, T68 As Double

        CError = True
        If SP < 0 Then Exit Function
        If SP > 40 Then Exit Function
        T68 = T68FromT90(T90)
        Tc = T68 - 273.15
        If Tc < 0 Then Exit Function
        If Tc > 40 Then Exit Function

        ' If GetEnthPureWater fails, GetStrmEnth is tried with fixed method arguments before the
        ' routine gives up. Only a failure of both returns 0.
        H1 = GetEnthPureWater(T90, CError)
        If CError Then H1 = GetStrmEnth(0, -2, T90, 0, 1, CError, False, False)
        If CError Then Exit Function

        'Polynomic coefficients
        D1 = 0.0034086 - 0.000063798 * Tc + 0.0000013877 * Tc ^ 2 - 0.000000010512 * Tc ^ 3
        D2 = 0.0007935 + 0.0001076 * Tc - 0.00000063923 * Tc ^ 2 + 0.0000000086 * Tc ^ 3
        D3 = -0.00047989 + 0.0000063787 * Tc - 0.00000011647 * Tc ^ 2 + 0.0000000005717 * Tc ^ 3

        ' Unlike GetEnthBrine41, SP is used unscaled here; only the excess sum is multiplied by
        ' 1000.
        Xsk = SP
        DelH = D1 * Xsk ^ 1 + D2 * Xsk ^ 1.5 + D3 * Xsk ^ 2
        DelH = DelH * 1000
        D = H1 + DelH
        CError = D <= 0
        GetEnthBrine42 = D

    End Function
    ''' <summary>
    ''' Subtracts a salinity-weighted excess polynomial from the pure-water enthalpy at T90. It
    ''' accepts 0 &lt;= SP &lt;= 120 and 10 °C &lt;= T90 &lt;= 120 °C, using °C taken directly from
    ''' T90.
    ''' </summary>
    Public Function GetEnthBrine43(ByVal SP As Double,
                                   ByVal T90 As Double,
                                   Optional ByRef CError As Boolean = False) As Double

        'STATEMENT OF PURPOSE:
        'This function computes specific enthalpy of seawater.
        ' The EOS is due to Feistel and Hagen
        ' The method used for obtaining the EOS is cuve fitting using
        ' the data free from experiment bias, regarding salinity and temperature
        ' range, that is Sk=[-sk^3,sk^3] and T=[-T68,T68].
        ' For Unit Consistency, refer to the readme.txt
        Dim Tc As Double, T As Double, H1 As Double
        Dim D As Double  'Enthalpy of seawater kJ/kg at T90
        Dim DelH As Double 'Excess enthalpy of seawater kJ/kg at Temp T90
        'Pure water numerical values
        Dim C01 As Double, C02 As Double, C03 As Double
        Dim C04 As Double, C05 As Double, C06 As Double
        Dim C07 As Double, C08 As Double, C09 As Double
        Dim c10 As Double
        Dim Sig(10) As Double, Xsk As Double

        CError = True
        Xsk = SP
        If Xsk < 0 Then Exit Function
        If Xsk > 120 Then Exit Function
        ' The range check uses T90 in °C. The same pure-water fallback as in GetEnthBrine42
        ' follows.
        Tc = T90 - 273.15
        If Tc < 10 Then Exit Function
        If Tc > 120 Then Exit Function

        H1 = GetEnthPureWater(T90, CError)
        If CError Then H1 = GetStrmEnth(0, -2, T90, 0, 1, CError, False, False)
        If CError Then Exit Function

        'Numerical values of the polynomial coefficients.
        C01 = -23480
        C02 = 315200
        C03 = 2803000
        C04 = -14460000

        C05 = 7826
        C06 = -44.17
        C07 = 0.2139

        C08 = -19910
        C09 = 27780
        c10 = 97.28

        ' SP is scaled by 1000 only after its range check, so the check applies to the unscaled
        ' value.
        Xsk = Xsk / 1000

        Sig(1) = C01
        Sig(2) = C02
        Sig(3) = C03
        Sig(4) = C04

        Sig(5) = C05
        Sig(6) = C06
        Sig(7) = C07

        Sig(8) = C08
        Sig(9) = C09
        Sig(10) = c10
        DelH = 0

        DelH = DelH + Sig(1) + Sig(2) * Xsk + Sig(3) * Xsk ^ 2 + Sig(4) * Xsk ^ 3
        DelH = DelH + Sig(5) * Tc + Sig(6) * Tc ^ 2 + Sig(7) * Tc ^ 3
        DelH = DelH + Sig(8) * Xsk * Tc + Sig(9) * Xsk ^ 2 * Tc + Sig(10) * Xsk * Tc ^ 2

        ' Multiplying by the scaled salinity makes the excess vanish at SP = 0. Example: SP = 35
        ' and Tc = 20 give a bracket of about 119034, so DelH is about 4166.2. DelH is not
        ' rescaled before being subtracted.
        DelH = DelH * Xsk

        D = H1 - DelH
        CError = D <= 0
        GetEnthBrine43 = D

    End Function
    ''' <summary>
    ''' Heat capacity from a cubic whose coefficients are quadratics in Sp. It accepts 0 &lt; Sp
    ''' &lt; 180 and 0 °C &lt; T68 &lt; 200 °C, and the result is multiplied by 1000.
    ''' </summary>
    Public Function GetHCapacityBrine9(ByVal Sp As Double,
                                       ByVal T90 As Double,
                                       Optional ByRef CError As Boolean = False) As Double
        'Explanation: Equation of state for SW
        'Conditions: IAPWS-08 Release in Plzen,Repbulic(June16-21,2008).
        'Refer to Equation (12).
        'T=50degree Celcius, S=200g/Kg, Units SI[J/(kg*K)]
        ' Reference: LS-Release, ch-1200-h-sea-water-equations.
        'Check value given.

        Dim D As Double, XTC As Double, T68 As Double
        Dim C01 As Double, C02 As Double, C03 As Double, C04 As Double

        CError = True
        If Sp <= 0 Then Exit Function
        If Sp >= 180 Then Exit Function
        T68 = T68FromT90(T90)
        ' XTC is used only for the range check; the polynomial below is evaluated in T68 kelvin.
        XTC = T68 - 273.15
        If XTC <= 0 Then Exit Function
        If XTC >= 200 Then Exit Function

        C01 = 5.328 - 0.0976 * Sp + 0.000404 * Sp ^ 2
        C02 = -0.006913 + 0.0007351 * Sp - 0.00000315 * Sp ^ 2
        C03 = 0.0000096 - 0.000001927 * Sp + 0.00000000823 * Sp ^ 2
        C04 = 0.0000000025 + 0.000000001666 * Sp - 7.125E-12 * Sp ^ 2

        ' Example: Sp = 35 and T68 = 293.15 K give about 2.4069 + 4.3846 - 4.1046 + 1.3121. That
        ' is 3.9989, so the result is about 3999.
        D = C01 + C02 * T68 + C03 * T68 ^ 2 + C04 * T68 ^ 3
        D = D * 1000
        CError = D <= 0
        GetHCapacityBrine9 = D

    End Function
    ''' <summary>
    ''' Heat capacity from a quadratic in temperature and scaled Sk, for 0 &lt; Sp &lt; 120 and 0 °C
    ''' &lt; T48 &lt; 180 °C. The result is then passed through the unit conversion routine.
    ''' </summary>
    Public Function GetHCapacityBrine10(ByVal Sp As Double,
                                        ByVal T90 As Double,
                                        Optional ByRef CError As Boolean = False) As Double

        Dim D As Double, XTC As Double, XSK As Double, T48 As Double

        CError = True
        If Sp <= 0 Then Exit Function
        If Sp >= 120 Then Exit Function
        ' This is the only routine here that converts T90 to T48, through T68. An out-of-range T90
        ' arrives as 0 K and fails the check below.
        T48 = T48FromT90(T90)
        XTC = T48 - 273.15
        If XTC <= 0 Then Exit Function
        If XTC >= 180 Then Exit Function

        ' Sp is converted to Sk with SkFromSp, and the result is divided by 10 before use.
        XSK = SkFromSp(Sp)
        XSK = XSK / 10

        D = 0
        D = D + 1.0049 - 0.0162 * XSK + 0.00035261 * XSK ^ 2
        D = D - (3.2506 - 1.4795 * XSK + 0.0777 * XSK ^ 2) * 0.0001 * XTC
        D = D + (3.8013 - 1.2084 * XSK + 0.0612 * XSK ^ 2) * 0.000001 * XTC ^ 2
        ' The raw value is treated as kJ/(kg K) and converted by RecalcCP into the base unit
        ' registered for "CP". The sign check is applied after that conversion.
        D = M38_Units.RecalcCP(M38_Units.GetSHeatUnit(M38_Units.SpenUnits(eSpUnit.kJkgK), M38_Units.TempUnits(eTempUnit.Kelvin)), M38_Units.BaseUnit("CP"), D)
        CError = D <= 0
        GetHCapacityBrine10 = D

    End Function
    ''' <summary>
    ''' Pure-water entropy plus a negated excess term in SP, SP^1.5 and SP^2. It accepts 10 &lt; SP
    ''' &lt; 160 and 20 °C &lt; T68 &lt; 180 °C.
    ''' </summary>
    Public Function GetEntroBrine44(ByVal SP As Double,
                                    ByVal T90 As Double,
                                    Optional P As Double = 0,
                                    Optional ByRef CError As Boolean = False) As Double

        'Entropy of pure water + Excess entropy component
        'Entropy of pure water source
        'STATEMENT OF PURPOSE:
        'Calculates excess entropy of seawater in J/kg K
        ' The EOS is due to McDougall et al in J Atm Oc Tech 20(2003)p 730
        'And the paper by Feistel in 2003.
        Dim S1 As Double, S2 As Double, S3 As Double
        Dim A1 As Double, A2 As Double, A3 As Double
        Dim Xsk As Double, Tc As Double, T68 As Double

        CError = True
        Xsk = SP
        If Xsk <= 10 Then Exit Function
        If Xsk >= 160 Then Exit Function
        T68 = T68FromT90(T90)
        Tc = T68 - 273.15
        If Tc <= 20 Then Exit Function
        If Tc >= 180 Then Exit Function

        S1 = GetEntroPureWater(T90, CError)
        ' This fallback is the only place P is used. It goes to GetStrmEntro, while
        ' GetEntroPureWater receives T90 alone.
        If CError Then S1 = GetStrmEntro(0, -2, T90, P, 1, CError, False, False)
        If CError Then Exit Function

        'Numerical Values of coefficient
        A1 = 0.0014218 - 0.00000031137 * Tc + 0.0000000042446 * Tc ^ 2
        A2 = -0.00021762 + 0.00000041426 * Tc - 0.0000000016285 * Tc ^ 2
        A3 = 0.000010201 + 0.000000015903 * Tc - 0.00000000023525 * Tc ^ 2

        S2 = A1 * Xsk + A2 * Xsk ^ 1.5 + A3 * Xsk ^ 2
        ' The excess is scaled by 1000 and negated, so adding it below lowers the pure-water
        ' entropy.
        S2 = S2 * 1000 * -1

        S3 = S1 + S2 'J/kg K

        CError = S3 <= 0
        GetEntroBrine44 = S3

    End Function
    ''' <summary>
    ''' Entropy computed entirely in place as a pure-water polynomial in T90 °C and P, minus an
    ''' excess polynomial in SP. It accepts 0 &lt;= SP &lt;= 120, 0 °C &lt;= Tc &lt;= 375 °C and 0.1
    ''' MPa &lt;= P &lt;= 100 MPa, all limits inclusive.
    ''' </summary>
    Public Function GetEntroBrine45(ByVal SP As Double,
                                    ByVal T90 As Double,
                                    ByVal P As Double,
                                    Optional ByRef CError As Boolean = False) As Double
        'Entropy of pure water + Excess entropy component
        'Entropy of pure water source measured in J/kgK
        'Excess Entropy of seawater source measured in J/kgK
        'STATEMENT OF PURPOSE:
        ' This function computes specific entropy of seawater
        ' The EOS is due to Feistel and Hagen
        ' The method used for obtaining the EOS is curve fitting using
        ' the data free from experimental bias, regarding salinity and temperature
        ' range i.e. Sk [0,120] kg/kg and T68 [273.15,473.15] K.

        Dim D As Double, S1 As Double, S2 As Double
        Dim S12 As Double, sig1(24) As Double, sig2(10) As Double
        Dim Xsk As Double, Tc As Double

        CError = True
        Xsk = SP
        If Xsk < 0 Then Exit Function
        If Xsk > 120 Then Exit Function
        Tc = T90 - 273.15
        If Tc < 0 Then Exit Function
        If Tc > 375 Then Exit Function

        'Convert pressure from Pa to Mpa
        P = P / 1000000
        ' P is ByVal and has just been converted from Pa to MPa, so the caller's value is
        ' unchanged. A default-like P of 0 is rejected here.
        If P < 0.1 Then Exit Function
        If P > 100 Then Exit Function

        'Numerical values of coefficients for pure water
        sig1(1) = 0.007712
        sig1(2) = 0.01501
        sig1(3) = -0.00002374
        sig1(4) = 0.00000003754
        sig1(5) = -1.522E-11
        sig1(6) = 6.072E-15
        sig1(7) = -0.0001439
        sig1(8) = -0.000005019
        sig1(9) = 0.00000000254
        sig1(10) = -8.249E-11
        sig1(11) = -5.017E-15
        sig1(12) = -0.000001219
        sig1(13) = 0.00000001071
        sig1(14) = 7.972E-11
        sig1(15) = 1.335E-13
        sig1(16) = 0.000000004384
        sig1(17) = 4.709E-11
        sig1(18) = -1.685E-13
        sig1(19) = -6.161E-17
        sig1(20) = -6.281E-12
        sig1(21) = 8.182E-14
        sig1(22) = 8.89E-17
        sig1(23) = 2.941E-15
        sig1(24) = -4.201E-17
        S1 = 0
        S2 = 0
        S12 = 0

        ' The pure-water part has 24 terms, with temperature powers up to 5 and pressure powers up
        ' to 5. SP does not enter it.
        S1 += sig1(1) + sig1(2) * Tc + sig1(3) * Tc ^ 2 + sig1(4) * Tc ^ 3 + sig1(5) * Tc ^ 4 + sig1(6) * Tc ^ 5 + sig1(7) * P + sig1(8) * P * Tc + sig1(9) * P * Tc ^ 2 + sig1(10) * P * Tc ^ 3
        S1 += sig1(11) * P * Tc ^ 4 + sig1(12) * P ^ 2 + sig1(13) * P ^ 2 * Tc + sig1(14) * P ^ 2 * Tc ^ 2 + sig1(15) * P ^ 2 * Tc ^ 3 + sig1(16) * P ^ 3 + sig1(17) * P ^ 3 * Tc
        S1 += sig1(18) * P ^ 3 * Tc ^ 2 + sig1(19) * P ^ 3 * Tc ^ 3 + sig1(20) * P ^ 4 + sig1(21) * P ^ 4 * Tc ^ 2 + sig1(22) * P ^ 4 * Tc ^ 3 + sig1(23) * P ^ 5 + sig1(24) * P ^ 5 * Tc
        S1 = S1 * 1000

        'Numerical values of coeffiecnts for excess term
        sig2(1) = -0.0004679
        sig2(2) = 0.00002846
        sig2(3) = -0.0000003505
        sig2(4) = 0.000000001355
        sig2(5) = 0.00001839
        sig2(6) = -0.00000008138
        sig2(7) = 0.0000000002547
        sig2(8) = -0.00000003649
        sig2(9) = 0.0000000002496
        sig2(10) = 0.000000004346

        S2 += sig2(1) * Xsk + sig2(2) * Xsk ^ 2 + sig2(3) * Xsk ^ 3 + sig2(4) * Xsk ^ 4 + sig2(5) * Xsk * Tc + sig2(6) * Xsk * Tc ^ 2
        S2 += sig2(7) * Xsk * Tc ^ 3 + sig2(8) * Xsk ^ 2 * Tc + sig2(9) * Xsk ^ 3 * Tc + sig2(10) * Xsk * Tc * P
        S2 = S2 * 1000

        ' Both parts were scaled by 1000. The excess includes one SP*Tc*P term, which is its only
        ' pressure dependence.
        S12 = S1 - S2
        CError = S12 <= 0
        GetEntroBrine45 = S12

    End Function
    ''' <summary>
    ''' Pure-water entropy minus a salinity-weighted excess polynomial. It accepts 10 &lt; SP &lt;
    ''' 160 and 20 °C &lt; T90 &lt; 180 °C, using °C taken directly from T90.
    ''' </summary>
    Public Function GetEntroBrine46(ByVal SP As Double,
                                    ByVal T90 As Double,
                                    Optional P As Double = 0,
                                    Optional ByRef CError As Boolean = False) As Double
        'Entropy of pure water source measured in J/kgK
        'Excess Entropy of seawater source measured in J/kgK
        'STATEMETN OF PURPOSE:
        'This function computes specific entropy of seawater.
        ' Eos is computed based on the base function g
        ' The EOS is due to Feistel and Hagen
        ' The method used for obtaining the EOS is cuve fitting using
        ' the data free from experimental bias, regarding salinity and temperature
        ' range i.e. Sk [0,160] kg/kg and T68 [273.15, 473.15] K
        ' In papar Seawater-Equations.pdf: sk = [0.12, 1.2]
        ' Source Paper: entropy-of-seawater-Gibbs-function.pdf Entropy of Seawater-Gibbs Function.pdf

        Dim D As Double, S1 As Double, S2 As Double
        Dim S3 As Double, Sig(10) As Double, Xsk As Double, Tc As Double

        CError = True
        Xsk = SP
        If Xsk <= 10 Then Exit Function
        If Xsk >= 160 Then Exit Function
        Tc = T90 - 273.15
        If Tc <= 20 Then Exit Function
        If Tc >= 180 Then Exit Function

        S1 = GetEntroPureWater(T90, CError)
        If CError Then S1 = GetStrmEntro(0, -2, T90, P, 1, CError, False, False)
        If CError Then Exit Function

        ' SP is scaled by 1000 after its range check, as in GetEnthBrine43.
        Xsk = Xsk / 1000

        'Numerical Values of coefficient
        Sig(1) = -423.1
        Sig(2) = 14630
        Sig(3) = -98800
        Sig(4) = 309500
        Sig(5) = 25.62
        Sig(6) = -0.1443
        Sig(7) = 0.0005879
        Sig(8) = -61.11
        Sig(9) = 80.41
        Sig(10) = 0.3035

        S2 = 0
        S2 += Sig(1) + Sig(2) * Xsk + Sig(3) * Xsk ^ 2 + Sig(4) * Xsk ^ 3 + Sig(5) * Tc + Sig(6) * Tc ^ 2
        S2 += Sig(7) * Tc ^ 3 + Sig(8) * Xsk * Tc + Sig(9) * Xsk ^ 2 * Tc + Sig(10) * Xsk * Tc ^ 2

        ' Multiplying by the scaled salinity makes the excess proportional to it. No further
        ' factor of 1000 is applied before the subtraction.
        S2 = S2 * Xsk
        S3 = S1 - S2

        CError = S3 <= 0
        GetEntroBrine46 = S3

    End Function
    ''' <summary>
    ''' Divides the pure-solvent value from GetSP by 1 + 0.57357*SP/(1000 - SP). The routine accepts
    ''' 0 &lt;= SP &lt;= 1000.
    ''' </summary>
    Public Function GetVPresBrine29(ByVal SP As Double,
                                    ByVal T90 As Double,
                                    Optional P As Double = 0,
                                    Optional ByRef CError As Boolean = False) As Double
        'Valid range:
        '   0 < S < 1000 g/kg

        'Variables
        Dim VPresSp As Double, VPresSp1 As Double, D As Double
        Dim SPA As Double
        Dim Flag As Integer = 0

        CError = True
        If SP < 0 Then Exit Function
        If SP > 1000 Then Exit Function

        ' The pure value is requested with fixed arguments; only T90 varies, and the P argument is
        ' not used.
        VPresSp1 = GetSP(0, -2, T90, CError, False, Flag)
        If CError Then Exit Function

        SPA = SP 'Mass fraction of the solute
        ' Example: SP = 35 gives 1 + 0.57357 * 35/965, about 1.0208, so the result is about 0.9796
        ' of the pure value. At SP = 1000 the ratio becomes infinite, giving D = 0 and CError
        ' True.
        VPresSp = 1 + 0.57357 * (SPA / (1000 - SPA))

        D = VPresSp1 / VPresSp
        CError = D <= 0
        GetVPresBrine29 = D
    End Function
End Module
End Namespace
