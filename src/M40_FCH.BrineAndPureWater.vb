Imports System.Math

Namespace Torlafen.Net
Partial Module M40_FCH
    'constants for brine calculations 


    Public Function GetVPresBrine30( _
            SP As Double, _
            T90 As Double, _
    Optional ByRef CError As Boolean = False) _
    As Double

        'This function returns the vapor pressure of the 
        ' brine at the given temperature computed based on equations 
        ' cited in Klyepper and Fine 1990.
        ' Equation 3.1
        ' SP  -  brine salinity in [ppt]
        ' T90  -  temperature in [K]

        CError = True
        ' CError is raised first, so every early Exit Function returns 0 with failure flagged.
        ' Chlorinity must lie strictly between 10 and 22.
        Dim Cl As Double = M40_FCH.ClFromSp(SP)
        If Cl <= 10 OrElse Cl >= 22 Then Exit Function

        Dim T68 As Double = M40_FCH.T68FromT90(T90) - 273.15
        If T68 <= 20 OrElse T68 >= 180 Then Exit Function

        Dim VP = M40_FCH.GetSP(0, -2, T90, CError, False, 0)
        ' GetSP sets CError itself, so a failure there ends the function with the flag already
        ' true.
        If CError Then Exit Function

        Dim I = 0.0009206 * Cl + 0.00000236 * Cl ^ 2
        Dim DP = VP * I
        ' Result = VP * (1 - I). For example, Cl = 19 gives I ≈ 0.0183, a lowering of about 1.8 %.
        Dim Result = VP - DP
        CError = Result <= 0
        GetVPresBrine30 = Result

    End Function

    Public Function GetVPresBrine31( _
            SP As Double, _
            T90 As Double, _
    Optional ByRef CError As Boolean = False) _
            As Double


        CError = True
        If SP <= 35 OrElse SP >= 170 Then Exit Function

        Dim T48 = M40_FCH.T48FromT90(T90) - 273.15
        If T48 <= 100 OrElse T48 >= 180 Then Exit Function

        Dim VP = M40_FCH.GetSP(0, -2, T90, CError, False, 0)
        If CError Then Exit Function

        Dim Z = -0.00021609 * SP - 0.00000035012 * SP ^ 2
        ' Z is negative for any positive SP, so X < 1 and the result is below VP. For example, SP
        ' = 70 gives Z ≈ -0.01684 and X ≈ 0.962.
        Dim X = 10 ^ Z
        Dim Result = VP * X
        CError = Result <= 0
        GetVPresBrine31 = Result

    End Function

    Public Function GetVPresBrine32( _
             SP As Double, _
             T90 As Double, _
    Optional ByRef CError As Boolean = False) _
             As Double



        CError = True
        If SP <= 35 OrElse SP >= 170 Then Exit Function

        Dim T48 = M40_FCH.T48FromT90(T90)
        ' T48 stays in kelvin here, so the bounds 273 and 313 are in K.
        If T48 <= 273 OrElse T48 >= 313 Then Exit Function

        Dim VP = M40_FCH.GetSP(0, -2, T90, CError, False, 0)
        If CError Then Exit Function

        Dim Z = 24.4543 - 67.4509 * (100 / T48) - 4.8489 * Log(T48 / 100) - 0.000544 * SP
        Dim X = Exp(Z)
        ' Exp(Z) is in atmospheres; multiplying by 101325 gives Pa.
        X = X * 101325
        CError = X <= 0
        GetVPresBrine32 = X

    End Function


    Public Function GetVPresBrine33( _
             SP As Double, _
             T90 As Double, _
    Optional ByRef CError As Boolean = False) _
             As Double

        'Correction to the vapor pressure over pure water for dissolved salt
        ' Source - Millero in the CRC Handbook
        '
        ' SP - salinity in [ppt]
        ' T90 - temperature in [K]
        'Result is given in [pa]

        CError = True
        'this expression is valid for salinities less than 40 ppt
        'and range of T 20 to 180 С
        If SP <= 0 OrElse SP >= 40 Then Exit Function

        Dim T90C As Double = M40_FCH.T68FromT90(T90) - 273.15
        If T90C <= 20 OrElse T90C >= 180 Then Exit Function

        Dim VP = M40_FCH.GetSP(0, -2, T90, CError, False, 0)
        If CError Then Exit Function

        Dim b = -0.0023311 - 0.00014799 * T90C - 0.00000752 * T90C ^ 2 - 0.000000055185 * T90C ^ 3
        Dim bb = -0.00001132 - 0.0000087086 * T90C + 0.00000074936 * T90C ^ 2 - 0.000000026327 * T90C ^ 3

        ' The salt term is in mmHg; dividing by 760 and multiplying by 101325 converts it to Pa.
        Dim Result = VP + (b * SP + bb * SP ^ 1.5) / 760 * 101325
        CError = Result <= 0
        GetVPresBrine33 = Result

    End Function


    'Boiling Point elevation from NBS Tech Note 634
    'inputs SP in ppt
    'T90 in K
    'outputs T for BP in Kelvin
    Public Function GetBPEBrine34( _
            SP As Double, _
            T90 As Double, _
    Optional ByRef CError As Boolean = False) _
            As Double


        CError = True
        If SP <= 10 OrElse SP >= 120 Then Exit Function
        Dim T68 = M40_FCH.T68FromT90(T90)
        Dim T68C = T68 - 273.15
        If T68C <= 0 OrElse T68C >= 200 Then Exit Function
        Dim SalinityMultiplier = SP / 1000
        ' T68 is in kelvin in these terms. T68C is used only for the range check.
        Dim BPE = 1 + 0.00137 * T68 + 17.86 * SalinityMultiplier - 0.00272 * T68 * (SalinityMultiplier ^ 0.5) - 2.583 * SP * (1 - SalinityMultiplier) / T68
        BPE = BPE - 0.0152 * SalinityMultiplier * T68 * ((T68 - 225.9) / (T68 - 236))
        BPE = BPE * SalinityMultiplier * T68 ^ 2 / 13832
        CError = BPE <= 0
        GetBPEBrine34 = BPE

    End Function
    Public Function GetBPEBrine35( _
            SP As Double, _
            T90 As Double, _
    Optional ByRef CError As Boolean = False) _
    As Double


        'valid between 20 and 180 deg C and SP up to 160 ppt

        CError = True
        If SP <= 10 OrElse SP >= 160 Then Exit Function

        Dim T90C As Double = M40_FCH.T48FromT90(T90) - 273.15
        ' Unlike the other correlations, the bounds here are inclusive: 20 and 180 °C are
        ' accepted.
        If T90C < 20 OrElse T90C > 180 Then Exit Function

        Dim A As Double = 0.2009 + 0.002867 * T90C + 0.0000002 * T90C ^ 2
        Dim B As Double = 0.0257 + 0.000193 * T90C + 0.00000001 * T90C ^ 2

        ' For example, SP = 69 and 100 °C give a ratio of about 2.002, A = 0.4896 and B = 0.0451,
        ' so BPE ≈ 1.161 K.
        GetBPEBrine35 = A * (SP / 34.46) + B * (SP / 34.46) ^ 2

        CError = GetBPEBrine35 <= 0

    End Function
    Public Function GetBPEBrine36( _
            SP As Double, _
            T90 As Double, _
    Optional ByRef CError As Boolean = False) _
    As Double


        'Valid for SP up to 120 ppt, T90 values til to 200 * С
        CError = True
        If SP < 0 OrElse SP > 120 Then Exit Function

        ' T90 is converted to °C directly, with no temperature-scale conversion.
        Dim T90C As Double = T90 - 273.15
        If T90C < 0 OrElse T90C > 200 Then Exit Function

        Dim MResult = SP / 1000

        Dim A As Double = -0.0004584 * T90C ^ 2 + 0.2823 * T90C + 17.95
        Dim B As Double = 0.0001536 * T90C ^ 2 + 0.05267 * T90C + 6.56
        ' For example, 100 °C and SP = 70 give A = 41.596 and B = 13.363, so BPE ≈ 1.139 K.
        GetBPEBrine36 = A * MResult ^ 2 + B * MResult

        CError = GetBPEBrine36 <= 0

    End Function


    'This function returns the viscosity for brine with a 
    'given temperature, pressure, and salinity and 
    'uses the same equations as in the CRC Handbook.
    'inputs salinity in ppt, 
    'T90 in K
    'p10 in Pa
    'output viscosity in Pa*s (Pascalseconds)
    Public Function GetViscBrine16( _
            SP As Double, _
            T90 As Double, _
    Optional P As Double = 0, _
    Optional ByRef CError As Boolean = False) _
            As Double
        CError = True
        If SP <= 15 OrElse SP >= 130 Then Exit Function

        Dim T90C As Double = T90 - 273.15
        If T90C <= 20 OrElse T90C >= 150 Then Exit Function
        Dim VBW = M40_FCH.GetViscWater(-2, T90, 0, 1, 0, 0, CError)
        If CError Then Exit Function


        Dim SpFrac = SP / 1000
        ' The denominator stays positive for SP < 995, which the range check guarantees.
        Dim Mbr = 19.915 * SpFrac / (1 - 1.00487 * SpFrac)
        Dim alogA = 0.0428 * Mbr + 0.00123 * Mbr ^ 2 + 0.000131 * Mbr ^ 3
        ' VBW * 1000 expresses the water viscosity in mPa*s before taking the base-10 log.
        alogA = alogA + (-0.03724 * Mbr + 0.01859 * Mbr ^ 2 - 0.00271 * Mbr ^ 3) * Log10(VBW * 1000)
        Dim A = 10 ^ alogA

        Dim Result = VBW * A
        CError = Result <= 0
        GetViscBrine16 = Result

    End Function

    'CRC Handbook corrections to the viscosity empirical from the original work of Isdale
    ' * et al 1972
    Public Function GetViscBrine18( _
            SP As Double, _
            T90 As Double, _
            P As Double, _
    Optional ByRef CError As Boolean = False) _
            As Double


        CError = True
        If SP <= 0 OrElse SP >= 40 Then Exit Function

        Dim T68 As Double = M40_FCH.T68FromT90(T90) - 273.15
        If T68 <= 5 OrElse T68 >= 25 Then Exit Function
        Dim VBW = M40_FCH.GetViscWater(-2, T90, 0, 1, 0, 0, CError)
        If CError Then Exit Function

        Dim Clv = M40_FCH.ClFromSp(SP)
        Clv = M40_FCH.VolClFromSp(SP, T90, P)
        Dim A = 0.00005185 * T68 + 0.00010675
        Dim B = 0.000033 * T68 + 0.002591
        Dim Result = VBW * (1 + A * Clv ^ 0.5 + B * Clv)
        CError = Result <= 0
        GetViscBrine18 = Result

    End Function

    'visc_brine_IAPWS calculation from austr 0-200 C and SP up to 150 pt
    Public Function GetViscBrine20( _
            SP As Double, _
            T90 As Double, _
    Optional P As Double = 0, _
    Optional ByRef CError As Boolean = False) _
            As Double


        CError = True
        If SP <= 0 OrElse SP >= 150 Then Exit Function

        Dim T68 As Double = M40_FCH.T68FromT90(T90) - 273.15

        If T68 <= 10 OrElse T68 >= 180 Then Exit Function
        Dim VBW = M40_FCH.GetViscWater(-2, T90, 0, 1, 0, 0, CError)
        If CError Then Exit Function
        Dim A = 0.001474 + 0.000015 * T68 - 0.00000003927 * T68 ^ 2
        Dim B = 0.00001073 - 0.000000085 * T68 + 0.000000000223 * T68 ^ 2
        Dim Result = VBW * (1 + A * SP + B * SP ^ 2)
        CError = Result <= 0
        GetViscBrine20 = Result

    End Function

    'Viscosity of the brine based on Kestin et al 1981
    'Inputs SP, T90, P10
    'Output Viscosity in Pa*S
    'steady state values from temp of 0 to 200 C and SP from 0 to 150 ppt
    Public Function GetViscBrine22( _
            SP As Double, _
            T90 As Double, _
    Optional P As Double = 0, _
    Optional ByRef CError As Boolean = False) _
            As Double
        CError = True
        If SP <= 0 OrElse SP >= 150 Then Exit Function

        Dim T90C As Double = T90 - 273.15
        If T90C <= 10 OrElse T90C >= 180 Then Exit Function

        Dim VBW = M40_FCH.GetViscWater(-2, T90, 0, 1, 0, 0, CError)
        If CError Then Exit Function

        Dim m = SP / 1000

        Dim A = 1.541 + 0.01998 * T90C - 0.0000952 * T90C ^ 2
        Dim B = 7.974 - 0.07561 * T90C + 0.0004724 * T90C ^ 2

        Dim Result = VBW * (1 + A * m + B * m ^ 2)
        CError = Result <= 0
        GetViscBrine22 = Result

    End Function

    ''Density of pure water - note this is employed by both SAL's and GW's EOS's
    Public Function GetDensPureWater( _
            T90 As Double, _
    Optional ByRef CError As Boolean = False) _
    As Double

        'This function's input is the temperature in K of Water 
        'and its output is the density of the water in kg/m^3 valid 0 to 70 C
        'Adapted from Pollution Control Engineering p. 170  Walter J. Weber
        CError = True
        Dim T90C As Double = T90 - 273.15
        ' At 70 °C and above the function returns 0 with CError true. There is no lower
        ' temperature bound.
        If T90C >= 70 Then
        Else

            ' At 0 °C the polynomial gives 999.842594.
            Dim Result As Double = 999.842594 + 0.06793952 * T90C - 0.00909529 * T90C ^ 2 + 0.0001001685 * T90C ^ 3
            Result = Result - 0.000001120083 * T90C ^ 4 + 0.000000006536336 * T90C ^ 5
            CError = Result <= 0
            GetDensPureWater = Result

        End If

    End Function

    Public Function GetEnthPureWater( _
            T90 As Double, _
    Optional ByRef CError As Boolean = False) _
    As Double

        'function returns heat capacity of pure water
        'INPUTS T90 in K

        CError = True
        Dim T68 As Double = T90 - 273.15
        If T68 < 5 OrElse T68 > 200 Then Exit Function

        ' For example, at 25 °C this gives about 104921.
        Dim Result = 141.355 + 4202.07 * T68 - 0.535 * T68 ^ 2 + 0.004 * T68 ^ 3
        CError = Result <= 0
        GetEnthPureWater = Result

    End Function
    Public Function GetEntroPureWater( _
            T90 As Double, _
    Optional ByRef CError As Boolean = False) _
    As Double

        'This function returns the Entropy in kJ/mole/K of water as a
        'function of the temperature in C 
        'using an empirical relationship 
        'taken from the Pollution Control Engineering p. 170, Walter Weber Jr. 2001.
        CError = True
        Dim T68 As Double = T90 - 273.15
        If T68 < 5 OrElse T68 > 200 Then Exit Function

        Dim Result = 0.1543 + 15.383 * T68 - 0.02996 * T68 ^ 2 + 0.00008193 * T68 ^ 3 - 0.000000137 * T68 ^ 4

        CError = Result <= 0
        GetEntroPureWater = Result

    End Function
    Public Function GetVPresPureWater( _
            T90 As Double, _
    Optional ByRef CError As Boolean = False) _
    As Double


        'This function computes the pure water vapor pressure at a given temperature
        ' using the  json formula
        'see Sonntag, R. E. (1990). “Important New Values of the Physical Constants of 1986,
        'Vapor Pressure and Sublimation Pressure of Water”

        CError = True
        Dim T90C As Double = T90
        Dim VP As Double, LogVP As Double
        Dim A(6) As Double

        ' The bounds are in kelvin and inclusive, 0 to 200 °C.
        If T90C < 273.15 OrElse T90C > 473.15 Then Exit Function

        A(1) = -5800
        A(2) = 1.391
        A(3) = -0.04864
        A(4) = 0.00004176
        A(5) = -0.00000001445
        A(6) = 6.545

        ' Log is the natural logarithm, and Exp undoes it below.
        LogVP = (A(1) / T90C) + A(2) + A(3) * T90C + A(4) * T90C ^ 2 + A(5) * T90C ^ 3 + A(6) * Log(T90C)
        VP = Exp(LogVP)
        CError = VP <= 0

        GetVPresPureWater = VP

    End Function
    Public Function GetViscPureWater( _
            T90 As Double, _
    Optional ByRef CError As Boolean = False) _
    As Double


        'This function returns the absolute viscosity with a given
        'temperature for the pure water
        ' adopted from the Pollution Control Engineering p. 103, Walter Weber Jr. 1972 
        ' empirical equation approximates the relationship given by the pollution control eng
        CError = True
        Dim T68 As Double = T90 - 273.15
        If T68 <= 0 OrElse T68 >= 180 Then Exit Function

        ' ^ -1 takes the reciprocal of the bracket.
        Dim Result = 0.000042844 + (0.157 * (T68 + 64.993) ^ 2 - 91.296) ^ -1
        CError = Result <= 0
        GetViscPureWater = Result

    End Function

    Function GetViscPureWater2( _
             T90 As Double, _
    Optional ByRef CError As Boolean = False) _
             As Double


        'This function returns the absolute viscosity with a given
        'temperature for the pure water
        ' adopted from the Pollution Control Engineering p. 103, Walter Weber Jr. 1972 
        ' empirical equation approximates the relationship given by the pollution control eng
        CError = True
        Dim T68 As Double = M40_FCH.T68FromT90(T90) - 273.15
        If T68 <= 5 OrElse T68 >= 25 Then Exit Function

        ' The base viscosity is always taken at 293.15 K, whatever T90 is. The ratio 10 ^ B_H
        ' carries the temperature dependence.
        Dim Viscw As Double = M40_FCH.GetViscPureWater(293.15, CError)

        If CError Then Exit Function

        ' At T68 = 20, B_H is 0 and the result equals the 20 °C base value.
        Dim B_H = 1.1709 * (20 - T68) - 0.001827 * (T68 - 20) ^ 2
        B_H = B_H / (T68 + 89.93)
        Dim Visc_rat As Double
        Visc_rat = 10 ^ B_H

        Dim result As Double
        result = Viscw * Visc_rat
        CError = result <= 0
        GetViscPureWater2 = result
    End Function
    ''
    'Computes the Density a given state variables and position of the stream
    '******************************************************************

    Public Function GetDensBrine(StrmPos As Integer, T90 As Double, P As Double, ByRef CError As Boolean, Optional InputVals As Boolean = False) As Double
        CError = True
        Dim Sp As Double
        If Not M40_FCH.IsStrmBrine(StrmPos, Sp, InputVals) Then Exit Function
        ' GetDensBrine2's flag is replaced by one derived from the sign of its result.
        Dim Result As Double = GetDensBrine2(Sp, T90, P, CError)
        CError = Result <= 0
        GetDensBrine = Result
    End Function

    '
    'Computes the Density a given subsets of state functions
    Public Function GetDensBrine2(ByVal Sp As Double, ByVal T90 As Double, ByVal P As Double, ByRef CError As Boolean) As Double
        ' Correlations are tried in a fixed order, and each one resets CError. A later one runs
        ' only if every earlier one flagged failure. Only GetDensBrine7 receives the pressure, and
        ' only above 100000 Pa.
        CError = True
        Dim Result As Double = GetDensBrine5(Sp, T90, 0, CError)
        If CError Then Result = GetDensBrine8(Sp, T90, 0, CError)
        If CError Then Result = GetDensBrine6(Sp, T90, 0, CError)
        If CError And P > 100000 Then Result = GetDensBrine7(Sp, T90, P, CError)

        ' The returned flag depends only on the sign of the last value tried, not on which
        ' correlation produced it.
        CError = Result <= 0
        GetDensBrine2 = Result
    End Function

    'This function computes the enthalpy of the brine solution as a function 
    'of the temperature and salinity. It also considers a portion of the dissoved
    'solid (10%) in order to compute in the majority of the cases. 
    '@@@CIT: WEBER PG. 495 pollution control Eng.
    '@@@CIT: Culbertson Pg. 117 'Dissolved solids'
    Public Function GetEnthBrine(StrmPos As Integer, T90 As Double, P As Double, ByRef CError As Boolean, Optional InputVals As Boolean = False) As Double
        CError = True
        Dim Sp As Double
        If Not M40_FCH.IsStrmBrine(StrmPos, Sp, InputVals) Then Exit Function
        Dim Result As Double = GetEnthBrine43(Sp, T90, CError)
        If CError Then Result = GetEnthBrine41(Sp, T90, CError)
        If CError Then Result = GetEnthBrine42(Sp, T90, CError)
        CError = Result <= 0
        GetEnthBrine = Result

    End Function
    Public Function GetHCapacityBrine(StrmPos As Integer, T90 As Double, P As Double, ByRef CError As Boolean, Optional InputVals As Boolean = False) As Double
        CError = True
        Dim SP As Double
        If Not M40_FCH.IsStrmBrine(StrmPos, SP, InputVals) Then Exit Function
        Dim Result As Double = GetHCapacityBrine9(SP, T90, CError)
        If CError Then Result = GetHCapacityBrine10(SP, T90, CError)
        CError = Result <= 0
        GetHCapacityBrine = Result

    End Function

    ''Entropy determination for brine upon the standard pressure of 0.101325 Mpa
    Public Function GetEntroBrine(StrmPos As Integer, T90 As Double, P As Double, ByRef CError As Boolean, Optional InputVals As Boolean = False) As Double
        CError = True
        Dim Sp As Double
        If Not M40_FCH.IsStrmBrine(StrmPos, Sp, InputVals) Then Exit Function
        ' Only GetEntroBrine45 is given the stream pressure; 46 and 44 are evaluated at pressure
        ' 0.
        Dim Result As Double = GetEntroBrine46(Sp, T90, 0, CError)
        If CError Then Result = GetEntroBrine45(Sp, T90, P, CError)
        If CError Then Result = GetEntroBrine44(Sp, T90, 0, CError)
        CError = Result <= 0
        GetEntroBrine = Result
    End Function
    Public Function GetVPresBrine(StrmPos As Integer, T90 As Double, P As Double, ByRef CError As Boolean, Optional InputVals As Boolean = False) As Double
        CError = True
        Dim Sp As Double
        If Not M40_FCH.IsStrmBrine(StrmPos, Sp, InputVals) Then Exit Function
        ' Vapour pressure falls back through correlations 29 to 33 in order. The first whose range
        ' check and result succeed wins.
        Dim Result As Double = GetVPresBrine29(Sp, T90, 0, CError)
        If CError Then Result = GetVPresBrine30(Sp, T90, CError)
        If CError Then Result = GetVPresBrine31(Sp, T90, CError)
        If CError Then Result = GetVPresBrine32(Sp, T90, CError)
        If CError Then Result = GetVPresBrine33(Sp, T90, CError)
        CError = Result <= 0
        GetVPresBrine = Result
    End Function

    'GETS THE BPE
    Public Function GetBPEBrine(StrmPos As Integer, T90 As Double, P As Double, ByRef CError As Boolean, Optional InputVals As Boolean = False) As Double
        CError = True
        Dim Sp As Double
        If Not M40_FCH.IsStrmBrine(StrmPos, Sp, InputVals) Then Exit Function
        ' BPE order is 36, then 34, then 35. 36 accepts SP = 0, but gives 0 there, which is
        ' flagged as failure.
        Dim Result As Double = GetBPEBrine36(Sp, T90, CError)
        If CError Then Result = GetBPEBrine34(Sp, T90, CError)
        If CError Then Result = GetBPEBrine35(Sp, T90, CError)
        CError = Result <= 0
        GetBPEBrine = Result
    End Function

    'Gets the viscosity of the brine at the given conditions 
    Public Function GetViscBrine(StrmPos As Integer, T90 As Double, P As Double, ByRef CError As Boolean, Optional InputVals As Boolean = False) As Double
        CError = True
        Dim Sp As Double
        If Not M40_FCH.IsStrmBrine(StrmPos, Sp, InputVals) Then Exit Function
        ' Viscosity falls back in the order 22, 20, 16, each called with pressure 0.
        Dim Result As Double = GetViscBrine22(Sp, T90, 0, CError)
        If CError Then

        End If
        If CError Then Result = GetViscBrine20(Sp, T90, 0, CError)
        If CError Then Result = GetViscBrine16(Sp, T90, 0, CError)
        CError = Result <= 0
        GetViscBrine = Result
    End Function

    ''
    ''
    ''AUXILIARY FUNCTIONS USED BY PROPERTIES
    ''
    ''Returns TRUE in the function if the stream is a brine
    ''in that case calculates also a salinity value based on the composition of the stream
    ''input it is a boolean vale to indicate if the constituents are in input unit or output unit
    Public Function IsStrmBrine(StrmPos As Integer, ByRef Sp As Double, Optional InputVals As Boolean = False) As Boolean
        ' Sp stays 0 on every False return, including a caught exception, because it is set only
        ' just before success.
        Sp = 0

        ' A C structure with a single component, or a stream whose EnS flag is 1, is never treated
        ' as brine.
        If M02_Declar.BDT.C.n = 1 OrElse M02_Declar.BDT.EnS(StrmPos) = 1 Then Exit Function

        Dim SaltPos = M40_FCH.GetCompPos(M40_FCH.G_Salt)
        Dim SalinityPos = M40_FCH.GetCompPos(M40_FCH.G_Salinity)
        ' A position of 0 is taken as absent. Brine needs either the salt or the salinity
        ' component, and always needs water.
        If SaltPos = 0 AndAlso SalinityPos = 0 Then Exit Function
        Dim WaterPos = M40_FCH.GetWaterPos()
        If WaterPos = 0 Then Exit Function

        Dim SavDOut(-1, -1) As Double
        ' Snapshot C.OutV before DissolveMixtureC overwrites it with this stream's constituents.
        ' An empty (-1, -1) array is the target, so CopyMatr supplies its size.
        M82_Libra.CopyMatr(M02_Declar.BDT.C.OutV, SavDOut)
        Try
            'move all the constituents data of the Stream to the OutV of C
            Dim WasMixtureDissolved As Boolean
            DissolveMixtureC(StrmPos, False, WasMixtureDissolved)
            ' If no mixture was dissolved, OutV goes back to the snapshot before mass fractions
            ' are read from it.
            If Not WasMixtureDissolved Then M82_Libra.CopyMatr(SavDOut, M02_Declar.BDT.C.OutV)

            'get mass fractions
            Dim xMas(-1) As Double
            Dim Errore As Boolean
            CalcMassFractions(StrmPos, xMas, Errore, InputVals)
            If Errore Then
                M82_Libra.CopyMatr(SavDOut, M02_Declar.BDT.C.OutV)
                Exit Function
            End If

            'get water content, exit if 0
            Dim waterC As Double = xMas(WaterPos)
            If M82_Libra.IsEQZero(waterC) Then
                M82_Libra.CopyMatr(SavDOut, M02_Declar.BDT.C.OutV)
                Exit Function
            End If

            'Get Salinity from the salt present, exit if 0
            Dim saltc As Double = xMas(SaltPos)
            saltc += xMas(SalinityPos)
            If M82_Libra.IsEQZero(saltc) Then
                M82_Libra.CopyMatr(SavDOut, M02_Declar.BDT.C.OutV)
                Exit Function
            End If

            'sum of other components
            For i As Integer = 1 To M02_Declar.BDT.C.n
                Select Case i
                    Case SaltPos, SalinityPos
                        'done
                    Case WaterPos
                        'done
                    Case Else
                        saltc += xMas(i)
                End Select
            Next

            'now calculate salinity  in ppt
            'sodium chloride is ionized ie disolved into the
            'compenents of Sodium and Chloride

            Sp = (saltc / (saltc + waterC)) * 1000
            ' Sp is solids over solids plus water, in ppt. For example, mass fractions of 0.035
            ' solids and 0.965 water give Sp = 35.
            IsStrmBrine = True
        Catch ex As Exception
            ' An exception leaves the result False, and the Finally block still restores OutV.
            M84_Libra2.ErrBeep()

        Finally
            ' The Finally block restores C.OutV from the snapshot on every way out of the Try: the
            ' Exit Function paths, an exception, and success. Callers therefore never see the
            ' composition left by DissolveMixtureC.
            M82_Libra.CopyMatr(SavDOut, M02_Declar.BDT.C.OutV)
        End Try
    End Function


    ''' <summary>
    ''' Returns True only if some component has a negative DtbTp and at least one such component has
    ''' a nonzero value in this stream. It returns False when C has no components.
    ''' </summary>
    Public Function IsMixPresent(ByVal StrmPos As Integer, ByVal InputVals As Boolean) As Boolean
        Dim OneMinPresent = False
        Dim OneMinNonZero = False
        'If false is specified, then we look for values in the C structure itself which should have been converted to input units.
        'This could also be true for streams 1 but is false for streams > 1 and converted from output units
        With M02_Declar.BDT.C
            For i = 1 To .n
                If .DtbTp(i) < 0 Then
                    OneMinPresent = True
                    Dim VarVal As Double = M54_Import.GetVarValue("C", StrmPos, i, InputVals)
                    If M82_Libra.IsNonZero(VarVal) Then
                        OneMinNonZero = True
                    End If
                End If
            Next
        End With
        If Not OneMinPresent Then Return False
        If Not OneMinNonZero Then Return False
        Return True
    End Function

End Module
End Namespace
