Namespace Torlafen.Net
Partial Module M40_FCH

#Region "Capacity"
    ''' <summary>
    ''' GetStrmHCapacX calculates stream's specific heat of vaporization (H).
    ''' </summary>
    ''' <param name="StrmPos">Position of stream in structure L.</param>
    ''' <param name="FuncPos">Type of physical state.</param>
    ''' <param name="T">Temperature.</param>
    ''' <param name="P">Pressure.</param>
    ''' <param name="X">Degree of vaporization or Quality.</param>
    ''' <param name="CError">Error indication.</param>
    ''' <param name="InputVals">If valued True then values of T and P are according to units system, else units are basic SI.</param>
    ''' <param name="ToBasicSI">If true then result is returned according to basic SI.</param>
    ''' <returns>Returns value of stream's specific heat of vaporization if no error occurs, otherwise returns value zero. See variable CError.</returns>
    Function GetStrmHCapacX(StrmPos As Integer, FuncPos As Integer, T As Double, P As Double,
                            X As Double, ByRef CError As Boolean,
                            Optional InputVals As Boolean = False, Optional ToBasicSI As Boolean = False) As Double

        Dim H1 As Double
        Dim H2 As Double

        GetStrmHCapacX = 0
        Select Case FuncPos
            Case -3
                ' X at or beyond 0 or 1 counts as a single phase. The stream is evaluated for
                ' state -3 with X forced to zero.
                If IsLEZero(X) Or IsGEZero(X - 1) Then
                    GetStrmHCapacX = GetStrmHCapac(StrmPos, FuncPos, T, P, 0.0#, CError, InputVals, ToBasicSI)
                Else
                    ' Inside the two-phase range the result is the mean of the value on the
                    ' saturation line at P (state -1, T unused) and at T (state -2, P unused).
                    ' Example: H1 = 2000 and H2 = 2100 give 2050.
                    H1 = GetStrmHCapac(StrmPos, -1, 0.0#, P, X, CError, InputVals, ToBasicSI)
                    If Not CError Then
                        GetStrmHCapacX = H1
                        H2 = GetStrmHCapac(StrmPos, -2, T, 0.0#, X, CError, InputVals, ToBasicSI)
                    End If
                    If Not CError Then GetStrmHCapacX = (H1 + H2) / 2
                End If
            Case Else
                GetStrmHCapacX = GetStrmHCapac(StrmPos, FuncPos, T, P, X, CError, InputVals, ToBasicSI)
        End Select

        ' A failure in either branch returns zero and is logged. The partial H1 stored above never
        ' survives an error.
        If CError Then
            AppendError(RF.LOG, CError)
            GetStrmHCapacX = 0
        End If

    End Function
#End Region

#Region "Molecular Weight"
    ''' <summary>
    ''' GetStrmMW gets molecular weight of stream.
    ''' </summary>
    ''' <param name="StrmPos">Position of stream in structure L.</param>
    ''' <param name="T">Temperature.</param>
    ''' <param name="P">Pressure.</param>
    ''' <param name="CError">Error indication.</param>
    ''' <param name="InputVals">If valued True then values of T and P are according to units system, else units are basic SI.</param>
    ''' <param name="ToBasicSI">If true then result is returned according to basic SI.</param>
    ''' <returns>Returns value of stream's molecular weight if no error occurs, otherwise returns value zero. See variable CError.</returns>
    Function GetStrmMW(StrmPos As Integer, T As Double, P As Double, ByRef CError As Boolean,
                       Optional InputVals As Boolean = False, Optional ToBasicSI As Boolean = False) As Double

        Dim ErrNum As Integer
        Dim MW, sxMole() As Double

        ReDim sxMole(-1)
        CError = False
        CE.ErrNum = 0
        CE.Quantity = "Molecular weight"
        CE.Temp = T
        CE.Pres = P
        CE.StrmID = BDT.Strm.ID(StrmPos)

        ' A stream with EnS = 1 returns zero with CError left False.
        If BDT.EnS(StrmPos) = 1 Then
            GetStrmMW = 0
            Exit Function
        End If

        ErrNum = 0
        ProvideELM(ErrNum)
        ' ProvideMW is called only when ProvideELM leaves ELM empty.
        If ELM.n = 0 Then ProvideMW(ErrNum)
        CError = (ErrNum <> 0)
        If CError Then
            GetStrmMW = 0
            Exit Function
        End If

        ' sxMole starts empty. WettingStream acts on the fractions after the mixtures are broken
        ' down, and the average uses what both steps leave.
        DissolveMixtures(StrmPos, InputVals, sxMole)
        WettingStream(StrmPos, InputVals, ToBasicSI, 0, 0.0#, CError, sxMole)
        If CError Then
            GetStrmMW = 0
            Exit Function
        End If
        CalcStreamMW(sxMole, MW, CError)
        GetStrmMW = MW

    End Function


    ''' <summary>
    ''' CalcStreamMW calculates molecular weight of stream.
    ''' </summary>
    ''' <param name="xMole">Component mole fraction.</param>
    ''' <param name="MW">Molecular weight.</param>
    ''' <param name="CError">Error indication.</param>
    Sub CalcStreamMW(xMole() As Double, ByRef MW As Double, ByRef CError As Boolean)

        Dim ErrNum, i As Integer
        Dim SumMoleFract As Double

        CError = False
        MW = 0.0#
        SumMoleFract = 0.0#
        ' A zero first entry is taken as a sign that molecular weights have not been provided yet.
        If IsEQZero(BDT.C.MW(1)) Then ProvideMW(ErrNum)
        For i = 1 To BDT.C.n
            ' A component present in the stream but lacking a molecular weight stops the sum with
            ' MW at zero, which is then flagged as an error.
            If IsNonZero(xMole(i)) And IsEQZero(BDT.C.MW(i)) Then
                MW = 0.0#
                Exit For
            End If
            MW += xMole(i) * BDT.C.MW(i)
            SumMoleFract += xMole(i)
        Next i

        CError = IsLEZero(MW)
        If CError Then AppendError(RF.LOG, CError)

        ' The weighted sum is normalized, so fractions need not add up to one. Example: fractions
        ' 0.5 and 0.3 with MW 18 and 44 give 22.2 / 0.8 = 27.75.
        If Not CError Then MW = MW / SumMoleFract

    End Sub
#End Region

#Region "Density"
    ''' <summary>
    ''' GetDensWater computes the density of water in [kg/m^3].
    ''' </summary>
    ''' <param name="ModelPos">This variable defines the type of model that will be used to compute the density.</param>
    ''' <param name="T">Temperature in [K].</param>
    ''' <param name="P">Pressure in [Pa].</param>
    ''' <param name="X">Quality of mixture.</param>
    ''' <param name="XE">XE = vapor fraction of mixture at the equilibrium phase state or value "one" or value "zero" where one = vapor or zero = liquid.</param>
    ''' <param name="CError">True: error, False: no error.</param>
    ''' <returns>Density in [kg/m^3].</returns>
    Function GetDensWater(ModelPos As Integer, T As Double, P As Double, X As Double,
                          ByRef XE As Double, ByRef CError As Boolean) As Double

        Dim qv As Double
        Dim q As Double
        Dim ErrNum As Integer
        Dim Dens As Double
        Dim xT, xP As Double

        CError = True
        CE.Quantity = "Density"
        CE.Temp = T
        CE.Pres = P
        ErrNum = 0
        Dens = 0.0#
        q = 0.0#
        XE = 0.0#
        xT = T
        xP = P

        Select Case ModelPos
            Case -1
                Dens = GetDensWater1(P, qv, ErrNum)
                CError = IsValMissing(Dens) Or (ErrNum <> 0)
                If Not CError Then
                    ' q is a mass-weighted specific volume: X times 1/Dens plus (1 - X) times
                    ' 1/qv. Example: Dens 1000, qv 0.5, X 0.5 gives q = 0.0005 + 1.0 = 1.0005.
                    q = X * (1.0# / Dens) + (1.0# - X) * (1.0# / qv)
                    XE = X
                Else
                    Dens = 0.0#
                    q = 0.0#
                End If

            Case -2
                Dens = GetDensWater2(T, qv, ErrNum)
                CError = IsValMissing(Dens) Or (ErrNum <> 0)
                If Not CError Then
                    q = X * (1.0# / Dens) + (1.0# - X) * (1.0# / qv)
                    XE = X
                Else
                    Dens = 0.0#
                    q = 0.0#
                End If

            Case -3
                Dens = GetDensWater3(T, P, XE, ErrNum)
                CError = IsValMissing(Dens) Or (ErrNum <> 0)
                If Not CError Then
                    q = 1.0# / Dens
                Else
                    q = 0.0#
                    Dens = 0.0#
                End If

            Case -4
                Dens = GetDensWater3(T, P, XE, ErrNum)
                CError = IsValMissing(Dens) Or (ErrNum <> 0)
                ' Model -4 keeps the GetDensWater3 result only when it comes back vapor-like (XE >
                ' 0.5). Otherwise it moves to the nearest equilibrium point and uses that
                ' temperature's saturation density, with XE forced to 1.
                If Not CError And XE > 0.5 Then
                    q = 1.0# / Dens
                Else
                    Dens = 0.0#
                    ' xT and xP are passed instead of T and P, so the temperature and pressure
                    ' already written to CE stay as given.
                    FindNearestEquiPoint(1, xT, xP, ErrNum)
                    CError = (ErrNum > 0)
                    If CError = False Then
                        Dens = GetDensWater2(xT, qv, ErrNum)
                        CError = IsValMissing(Dens) Or (ErrNum <> 0)
                        If Not CError Then
                            q = 1.0# / Dens
                            XE = 1.0#
                            ' ErrNum may still hold the code from the first GetDensWater3 attempt,
                            ' so it is cleared here. Otherwise CE.ErrNum would report a failure
                            ' after a successful fallback.
                            ErrNum = 0
                        Else
                            q = 0.0#
                            Dens = 0.0#
                        End If
                    End If
                End If

            Case -5
                Dens = GetDensWater3(T, P, XE, ErrNum)
                CError = IsValMissing(Dens) Or (ErrNum <> 0)
                ' Model -5 is the mirror of -4. It keeps the result only when XE < 0.5, and
                ' otherwise takes qv at the nearest equilibrium point with XE forced to 0.
                If Not CError And XE < 0.5 Then
                    q = 1.0# / Dens
                Else
                    Dens = 0.0#
                    FindNearestEquiPoint(2, xT, xP, ErrNum)
                    CError = (ErrNum > 0)
                    If CError = False Then
                        Dens = GetDensWater2(xT, qv, ErrNum)
                        CError = IsValMissing(qv) Or (ErrNum <> 0)
                        If Not CError Then
                            q = 1.0# / qv
                            XE = 0.0#
                            ErrNum = 0
                        Else
                            q = 0.0#
                            Dens = 0.0#
                        End If
                    End If
                End If

        End Select

        ' Any positive q replaces Dens with its reciprocal. For models -1 and -2 this turns the
        ' mixed specific volume into the mixture density. For -3 and -4 it gives back the same
        ' density. For the -5 fallback it yields qv.
        If IsGTZero(q) Then Dens = 1.0# / q

        ' CError is recomputed from Dens alone, so flags set inside the branches are overwritten
        ' here. An unknown ModelPos leaves Dens at zero and reports an error.
        CError = IsLEZero(Dens)
        CE.ErrNum = ErrNum
        GetDensWater = Dens

    End Function


    ''' <summary>
    ''' GetDensWaterX computes the specific mass fractionswater density.
    ''' </summary>
    ''' <param name="FuncPos">Type of physical state.</param>
    ''' <param name="t">Temperature.</param>
    ''' <param name="P">Pressure.</param>
    ''' <param name="x">Quality or degree of vaporization.</param>
    ''' <param name="XE">XE = vapor fraction of mixture at the equilibrium phase state or value "one" or value "zero" where one = vapor or zero = liquid.</param>
    ''' <param name="CError">Error indication.</param>
    ''' <returns>Returns value of density if no error occurs, otherwise returns value zero. See variable CError.</returns>
    Function GetDensWaterX(FuncPos As Integer, t As Double, P As Double, x As Double,
                           ByRef XE As Double, ByRef CError As Boolean) As Double

        Dim qv As Double
        Dim ql, vl As Double
        Dim Tc, Pc As Double

        GetDensWaterX = 0.0#
        Select Case FuncPos
            Case -3
                Call CritWater(Tc, Pc, 0, 0, 0)

                Dim xE1, xE2 As Double

                qv = GetDensWater(FuncPos, t, P, 0.0#, XE, CError)
                If Not CError Then GetDensWaterX = qv

                ' The two-phase average applies only below the critical temperature and pressure
                ' and with x strictly between 0 and 1. Otherwise the single-phase value from above
                ' is returned.
                If IsLTZero(t - Tc) And IsLTZero(P - Pc) Then
                    If Not (IsLEZero(x) Or IsLEZero(1 - x)) Then
                        vl = GetDensWater(-1, 0.0#, P, x, xE1, CError)
                        If Not CError Then
                            GetDensWaterX = vl
                            XE = xE1
                            ql = GetDensWater(-2, t, 0.0#, x, xE2, CError)
                        End If
                        If Not CError Then
                            XE = (xE1 + xE2) / 2
                            Dim q1, q2 As Double
                            q1 = 1.0# / vl
                            q2 = 1.0# / ql
                            ' Specific volumes are averaged, not densities, so the result is a
                            ' harmonic mean. Example: 1000 and 800 kg/m^3 give q = (0.001 +
                            ' 0.00125) / 2 = 0.001125 and a result of 888.9.
                            Dim q As Double = (q1 + q2) / 2
                            GetDensWaterX = 1.0# / q
                        End If
                    End If
                End If

            Case Else
                GetDensWaterX = GetDensWater(FuncPos, t, P, x, XE, CError)
        End Select

        If CError Then
            AppendError(RF.LOG, CError)
            Return 0.0#
        End If

        Return GetDensWaterX

    End Function


    ''' <summary>
    ''' GetDensWater1 computes the density of water along the saturation line for a given pressure using the steam tables of ASME97.
    ''' </summary>
    ''' <param name="P">Pressure in [Pa].</param>
    ''' <param name="DensG">Density of saturated steam (vapor) in [kg/m^3].</param>
    ''' <param name="ErrNum">ErrNum = 0: Returns the density in kg/m^3 if no error occurred. Otherwise, it returns the value 8E+29 according to function's name and ErrNum = 1, 2 or 3 where 1 = convergence error, 2 = bad coefficient(s), 3 = bad argument(s).</param>
    ''' <returns>Density in [kg/m^3].</returns>
    Function GetDensWater1(P As Double, ByRef DensG As Double, ByRef ErrNum As Integer) As Double

        Dim vi, vv As Double
        Dim viSat, vvSat As Double
        Dim Tp As Double
        Dim CError As Boolean

        GetDensWater1 = 8.0E+29
        DensG = 8.0E+29
        ErrNum = 0
        Dim DensI, DensV As Double
        Dim TCE As Double = GetWaterMinT()
        Dim TCE1 As Double = TCE + 1.0#
        Dim PCE As Double = GetWaterMinP()
        Dim Psp As Double = GetSP(0, -2, TCE1, False, False)
        CError = False
        ' A runtime error jumps to L0 and leaves the 8E+29 values set at entry.
        On Error GoTo L0
        Dim uic, uiv, sic, siv, Vret As Double
        ' There are three pressure regions. At or above the saturation pressure at TCE + 1 the
        ' steam tables are used directly. Between PCE and that pressure, specific volumes are
        ' interpolated between the table value and the ice or ice-vapor value at PCE. At or below
        ' PCE, ice and ice-vapor correlations are used.
        If P >= Psp Then
            ErrNum = CalcSteam1(P, Tp, uic, uiv, vi, vv, sic, siv)
            CError = (IsLEZero(vi) Or IsLEZero(vv) Or (ErrNum > 0))
        ElseIf P > PCE Then
            ErrNum = CalcSteam1(Psp, uic, uiv, siv, viSat, vvSat, sic, Vret)
            If ErrNum = 0 Then
                Tp = GetST(0, -1, PCE, CError)
                DensI = GetDensIce(Tp, ErrNum)
                If ErrNum = 0 Then
                    If Not IsValMissing(DensI) Then
                        vi = GetInterpol(viSat, 1.0# / DensI, Psp, PCE, P)
                    End If
                End If
                DensV = GetDensISteam(Tp, PCE, ErrNum)
                If ErrNum = 0 Then
                    If Not IsValMissing(DensV) Then
                        vv = GetInterpol(vvSat, 1.0# / DensV, Psp, PCE, P)
                    End If
                End If
            End If
        Else
            Tp = GetST(0, -1, P, CError)
            vi = GetDensIce(Tp, ErrNum)
            If ErrNum = 0 Then
                If Not IsValMissing(vi) Then vi = 1.0# / vi
            End If
            vv = GetDensISteam(Tp, P, ErrNum)
            If ErrNum = 0 Then
                If Not IsValMissing(vv) Then vv = 1.0# / vv
            End If
        End If
        ' A failed temperature lookup or non-positive specific volume is reported as ErrNum 1.
        If CError Then ErrNum = 1

        ' vi and vv hold specific volumes at this point, so the densities are their reciprocals.
        If ErrNum = 0 Then
            GetDensWater1 = 1.0# / vi
            DensG = 1.0# / vv
        Else
            GetDensWater1 = 8.0E+29
            DensG = 8.0E+29
        End If
L0:

    End Function


    ''' <summary>
    ''' GetDensWater2 computes the density of water along the liquid water saturation line or the liquid water constant pressure line of 
    ''' 1 atm according to steam tables of the 1997 version of ASME.
    ''' </summary>
    ''' <param name="T">Temperature in [K].</param>
    ''' <param name="DensG">Density of vapor water in [kg/m^3].</param>
    ''' <param name="ErrNum">ErrNum = 0: returns the density in [kg/m^3] if no error occurred, otherwise  it returns the value 8E+29 
    ''' according to function's name and ErrNum = 1, 2 or 3 where 1 = convergence error, 2 = bad coefficient(s), 3 = bad argument(s).</param>
    ''' <returns>Density in [kg/m^3].</returns>
    Function GetDensWater2(T As Double, ByRef DensG As Double, ByRef ErrNum As Integer) As Double

        Dim vi, vv As Double
        Dim viSat, vvSat As Double
        Dim Psat As Double
        Dim CError As Boolean

        GetDensWater2 = 8.0E+29
        DensG = 8.0E+29
        ErrNum = 0
        Dim DensI, DensV As Double
        Dim TCE As Double = GetWaterMinT()
        Dim Tsp1 As Double = TCE + 1.0#
        CError = False
        On Error GoTo L0
        Dim uic, uiv, sic, siv, Vret As Double
        ' Same three regions as GetDensWater1, split on temperature. Steam tables apply from TCE +
        ' 1 upward, interpolation is used between TCE and TCE + 1, and ice and ice-vapor
        ' correlations apply at or below TCE.
        If T >= Tsp1 Then
            ErrNum = CalcSteam2(T, Psat, uic, uiv, vi, vv, sic, siv)
            CError = (IsLEZero(vi) Or IsLEZero(vv) Or (ErrNum > 0))
        ElseIf T > TCE Then
            ErrNum = CalcSteam2(Tsp1, uic, uiv, siv, viSat, vvSat, sic, Vret)
            If ErrNum = 0 Then
                Psat = GetSP(0, -2, TCE, CError)
                DensI = GetDensIce(TCE, ErrNum)
                If ErrNum = 0 Then
                    If Not IsValMissing(DensI) Then
                        vi = GetInterpol(viSat, 1.0# / DensI, Tsp1, TCE, T)
                    End If
                End If
                DensV = GetDensISteam(TCE, Psat, ErrNum)
                If ErrNum = 0 Then
                    If Not IsValMissing(DensV) Then
                        vv = GetInterpol(vvSat, 1.0# / DensV, Tsp1, TCE, T)
                    End If
                End If
            End If
        Else
            vi = GetDensIce(T, ErrNum)
            If ErrNum = 0 Then
                If Not IsValMissing(vi) Then vi = 1.0# / vi
            End If
            Psat = GetSP(0, -2, T, CError)
            vv = GetDensISteam(T, Psat, ErrNum)
            If ErrNum = 0 Then
                If Not IsValMissing(vv) Then vv = 1.0# / vv
            End If
        End If
        If CError Then ErrNum = 1

        If ErrNum = 0 Then
            GetDensWater2 = 1.0# / vi
            DensG = 1.0# / vv
        Else
            GetDensWater2 = 8.0E+29
            DensG = 8.0E+29
        End If
L0:

    End Function


    ''' <summary>
    ''' GetDensWater3 computes the water density when the water is in a subcooled-liquid, superheated-steam or saturated phase state,
    ''' according to the steam tables of ASME 1997.
    ''' </summary>
    ''' <param name="T">Temperature in [K].</param>
    ''' <param name="P">Pressure in [Pa].</param>
    ''' <param name="X">Vapor mass fraction where 0 = water in the liquid phase state and 1 = water in the ice phase state.</param>
    ''' <param name="ErrNum">ErrNum = 0: returns the density in [kg/m^3] if no error occurred, otherwise it returns the value 8E+29 
    ''' according to function's name and ErrNum = 1, 2 or 3 where 1 = convergence error, 2 = bad coefficient(s), 3 = bad argument(s).</param>
    ''' <returns>Density in [kg/m^3].</returns>
    Function GetDensWater3(T As Double, P As Double, ByRef X As Double, ByRef ErrNum As Integer) As Double

        Dim Dens As Double = 8.0E+29
        Dim v, vi, vv, xq, c As Double
        Dim xT, xP As Double
        Dim Entro As Double
        ErrNum = 0
        Dim Tc As Double = GetWaterMinT()
        Dim Tc1 As Double = Tc + 1.0#
        Dim PCE As Double = GetWaterMinP()
        Dim Psat As Double = GetSP(0, -2, Tc1, False, False)
        On Error GoTo L0
        ' Regions by temperature. From Tc + 1 upward the steam tables give the density and X,
        ' except at or below PCE where the ice-vapor model is used. Between Tc and Tc + 1 the
        ' value is interpolated. At or below Tc, ice or ice vapor is chosen by comparing P with
        ' the nearest equilibrium pressure.
        If T >= Tc1 Then
            If P > PCE Then
                ErrNum = CalcSteam3(P, T, v, vi, X, 0, c)
                If ErrNum = 0 Then Dens = 1.0# / vi
            Else
                Dens = GetDensISteam(T, P, ErrNum)
                X = 0.0#
            End If
        ElseIf T > Tc Then
            If P > Psat Then
                ErrNum = CalcSteam3(P, Tc1, c, vv, xq, 0, Entro)
            Else
                vv = GetDensISteam(Tc1, P, ErrNum)
                xq = 0.0#
                If ErrNum = 0 Then vv = 1.0# / vv
            End If
            If ErrNum = 0 Then
                ' The phase found at Tc + 1 decides which correlation supplies the value at Tc:
                ' ice vapor when xq < 0.5, ice otherwise.
                If xq < 0.5 Then
                    v = GetDensISteam(Tc, P, ErrNum)
                Else
                    v = GetDensIce(Tc, ErrNum)
                End If
                If ErrNum = 0 Then
                    v = 1.0# / v
                    vi = GetInterpol(vv, v, Tc1, Tc, T)
                    Dens = 1.0# / vi
                End If
                X = xq
            End If
        Else
            xT = T
            xP = P
            FindNearestEquiPoint(2, xT, xP, ErrNum)
            ' Below the equilibrium pressure the result is ice vapor with X = 0; otherwise it is
            ' ice with X = 1.
            If IsLTZero(P - xP) Then
                Dens = GetDensISteam(T, P, ErrNum)
                X = 0.0#
            Else
                Dens = GetDensIce(T, ErrNum)
                X = 1.0#
            End If
        End If
        ' Any non-zero ErrNum discards the density in favor of the 8E+29 sentinel.
        If ErrNum Then Dens = 8.0E+29
L0:
        GetDensWater3 = Dens

    End Function


    ''' <summary>
    ''' GetDensIce computes ice density in [kg/m^3].
    ''' </summary>
    ''' <param name="T">Temperature in [K].</param>
    ''' <param name="ErrNum">ErrNum = 0: Returns density ice in [kg/m^3] if no error occurred, otherwise returns 8E+29 
    ''' according to function's name and ErrNum = 1, 2 or 3 where 1 = convergence error, 2 = bad coefficient(s),
    ''' 3 = bad argument(s), 4 = negative temperature in [K].</param>
    ''' <returns>Mass density in kg/m^3.</returns>
    Function GetDensIce(T As Double, ByRef ErrNum As Integer) As Double

        Dim pho As Double = 8.0E+29

        ' Temperatures below 41.17 K are evaluated at 41.17 K.
        If T < 41.17 Then T = 41.17
        ErrNum = 0
        If T <= 0.0# Then
            ErrNum = 4
        ElseIf T > 273.15 Then
            ErrNum = 31
        End If

        On Error GoTo L0
        ' Quadratic in T. Example: T = 273.15 gives 934.68 - 22.383 + 6.747 = 919.04 kg/m^3.
        If ErrNum = 0 Then pho = -0.0003 * T ^ 2 + 0.0247 * T + 934.68

L0:
        GetDensIce = pho

    End Function


    ''' <summary>
    ''' GetDensISteam computes the density of water vapor along the ice-vapor saturation line for a given
    ''' temperature below the triple point temperature.
    ''' </summary>
    ''' <param name="T">Temperature in [K].</param>
    ''' <param name="P">Pressure in [Pa].</param>
    ''' <param name="ErrNum">ErrNum = 0: Returns the density in [kg/m^3] if no error occurred, otherwise it returns the value 8E+29 
    ''' according to function's name and ErrNum = 1, 2 or 3 where 1 = convergence error, 2 = bad coefficient(s),
    ''' 3 = bad argument(s), 4 = negative temperature in [K].</param>
    ''' <returns>Density in [kg/m^3].</returns>
    Function GetDensISteam(T As Double, P As Double, ByRef ErrNum As Integer) As Double

        Dim Psat, vs As Double
        On Error GoTo L0
        Dim pis As Double = 8.0E+29
        Dim vi, A As Double
        Dim TCE As Double = GetWaterMinT()
        ErrNum = 0
        Dim ul, uv, vl, sl, sv As Double
        ErrNum = CalcSteam2(TCE, Psat, ul, uv, vl, vs, sl, sv)
        If ErrNum = 0 Then
            vi = 1.0# / vs
            pis = GetIGasDens(Psat, TCE, ErrNum)
            If ErrNum = 0 Then
                ' A is the ratio of the steam-table vapor density to the ideal-gas density, both
                ' taken at the minimum water temperature. Every result is the ideal-gas density at
                ' (P, T) scaled by this one factor. Example: a vapor density 2% above ideal gives
                ' A = 1.02.
                A = vi / pis
                pis = GetIGasDens(P, T, ErrNum) * A
            End If
        End If
        If ErrNum <> 0 Then pis = 8.0E+29
L0:
        GetDensISteam = pis

    End Function


    ''' <summary>
    ''' GetDensNonWater computes the density of a given HC or NG stream.
    ''' </summary>
    ''' <param name="StrmPos">Position of stream in structure L.</param>
    ''' <param name="ModelPos">Model to use in the calculation.</param>
    ''' <param name="T">Temperature.</param>
    ''' <param name="P">Pressure.</param>
    ''' <param name="CError">Error indication.</param>
    ''' <param name="InputVals">If valued True then values of T and P are according to units system, else units are basic SI.</param>
    ''' <param name="ToBasicSI">If true then result value is returned according to basic SI.</param>
    ''' <returns>Density of stream in [kg/m^3).</returns>
    ''' <remarks>      Return value = 0.</remarks>
    Function GetDensNonWater(StrmPos As Integer, ModelPos As Integer, T As Double, P As Double,
                             ByRef CError As Boolean,
                             Optional InputVals As Boolean = False, Optional ToBasicSI As Boolean = False) As Double

        Dim ErrNum As Integer
        Dim Dens, DensL As Double
        Dim sXMolefr() As Double

        ReDim sXMolefr(-1)
        CError = True
        ' T must be positive for every model. P must be positive for every model except brine
        ' (-16).
        If IsLEZero(T) Then Return 0.0#
        If ModelPos <> -16 Then
            If IsLEZero(P) Then Return 0.0#
        End If
        CError = False
        ErrNum = 0
        Dens = 0.0#

        If Not IsMoleFractOK(StrmPos, InputVals, ToBasicSI, T, P, 0.0#, sXMolefr, CError) Then Return 0.0#

        CError = True
        ' Case Is tests run in order and the first match wins. 0 and above are rejected, -1 to -5
        ' (water models) are rejected with a beep, -6 and -7 are petroleum, -8 to -12 are
        ' hydrocarbon, and -13 to -16 are handled singly.
        Select Case ModelPos

            Case Is >= 0
                Return 0.0#

            Case Is >= -5
                ErrBeep()
                Return 0.0#

            Case Is >= -7
                Dens = GetDensPetro(StrmPos, ModelPos, sXMolefr, T, P, CError)

            Case Is >= -12
                Dens = GetDensHC(StrmPos, ModelPos, sXMolefr, T, P, CError, InputVals, False)

            Case -13
                ' Only the value returned by GetDensSRK is used. DensL is filled but discarded
                ' here.
                Dens = GetDensSRK(StrmPos, sXMolefr, T, P, DensL, CError, InputVals, False)

            Case -14
                Dens = GetDensNG(StrmPos, sXMolefr, T, P, CError)

            Case -15
                Dens = GetDensIGas(StrmPos, sXMolefr, T, P, CError)

            Case -16
                Dens = GetDensBrine(StrmPos, T, P, CError, InputVals)

            Case Else
                Return 0.0#
        End Select

        CError = IsLEZero(Dens)
        If CError Then Dens = 0.0#
        Return Dens

    End Function


    ''' <summary>
    ''' GetDensHC computes the density of hydrocarbon (pure or mixture) or ethylene or ethane or propane or pure CO2 in [kg/m^3].
    ''' </summary>
    ''' <param name="StrmPos">Position of stream in structure L.</param>
    ''' <param name="ModelPos">Model to use in the calculation.</param>
    ''' <param name="xMole">Component's molar fraction.</param>
    ''' <param name="T">Temperature.</param>
    ''' <param name="P">Pressure.</param>
    ''' <param name="CError">Error indication.</param>
    ''' <param name="InputVals">If valued True then values of T and P are according to units system, else units are basic SI.</param>
    ''' <param name="ToBasicSI">If true then result value is returned according to basic SI.</param>
    ''' <returns>Value of density if no error occurs, otherwise returns value zero. See variable CError.</returns>
    Function GetDensHC(StrmPos As Integer, ModelPos As Integer, ByRef xMole() As Double,
                       T As Double, P As Double,
                       ByRef CError As Boolean,
                       Optional InputVals As Boolean = False, Optional ToBasicSI As Boolean = False) As Double

        Dim aDens, MW As Double
        Dim ErrNum, mType, mPos As Integer

        CError = True
        aDens = 0.0#
        ProvideCRT(ErrNum)
        If ErrNum Then Return 0.0#
        ProvideApi(ErrNum)
        If ErrNum Then Return 0.0#

        mType = GetMixTypeNum(StrmPos, xMole, mPos)
        ' mPos = 0 means no usable compound or mixture was found for the stream.
        If mPos = 0 Then Return 0.0#
        Select Case mType
            Case 1
                MW = BDT.C.MW(mPos)
                If Not IsMDensPureHC(StrmPos, mPos, ModelPos, T, P, CRT, Api, aDens) Then
                    Return 0.0#
                End If

            Case 3
                MW = BDT.C.MW(mPos)
                If Not IsMDensMixHC(StrmPos, ModelPos, CRTmix(mPos).xMole, T, P, CRTmix(mPos), APImix(mPos), aDens) Then
                    Return 0.0#
                End If

            Case 5
                ' The error flag from GetStrmMW is not kept. A zero MW is caught by the check
                ' after the Select.
                MW = GetStrmMW(StrmPos, T, P, False, InputVals, ToBasicSI)
                If Not IsMDensMixHC(StrmPos, ModelPos, xMole, T, P, CRT, Api, aDens) Then
                    Return 0.0#
                End If

            Case 6
                MW = GetStrmMW(StrmPos, T, P, False, InputVals, ToBasicSI)
                If Not IsMDensMixHC(StrmPos, ModelPos, xMole, T, P, CRT, Api, aDens) Then
                    Return 0.0#
                End If

            Case Else
                Return 0.0#
        End Select

        If IsLEZero(MW) Then Return 0.0#
        ' aDens comes back per mole, so multiplying by MW gives mass density. Example: 10 × 44 =
        ' 440 kg/m^3.
        aDens = aDens * MW
        CError = IsLEZero(aDens)
        Return aDens

    End Function


    ''' <summary>
    ''' GetDensPetro computes the density of petroleum stream in [kg/m^3].
    ''' </summary>
    ''' <param name="StrmPos">Position of stream in structure L.</param>
    ''' <param name="ModelPos">Model to use in the calculation.</param>
    ''' <param name="xMole">Component's molar fraction.</param>
    ''' <param name="T">Temperature.</param>
    ''' <param name="P">Pressure.</param>
    ''' <param name="CError">Error indication.</param>
    ''' <returns>Value of density if no error occurs, otherwise returns value zero. See variable CError.</returns>
    Function GetDensPetro(StrmPos As Integer, ModelPos As Integer, ByRef xMole() As Double,
                          T As Double, P As Double, ByRef CError As Boolean) As Double

        Dim mType, mPos, ErrNum As Integer
        Dim Dens, Dens0, Tabp, SpGr As Double

        CError = True
        ProvideApi(ErrNum)
        If ErrNum <> 0 Then Return 0.0#

        mType = GetMixTypeNum(StrmPos, xMole, mPos)
        If mPos = 0 Then Return 0.0#
        ' Only mixture type 2 is accepted. It is the only type whose MeABP and SpGr are read here.
        Select Case mType
            Case 2

            Case Else
                Return 0.0#
        End Select

        Tabp = Api.MeABP(mPos)
        If IsLEZero(Tabp) Then Return 0.0#
        SpGr = Api.SpGr(mPos)
        If IsLEZero(SpGr) Then Return 0.0#

        Select Case ModelPos
            Case -7
                ErrNum = CalcDensPetroAtmP(2, 2, T, Tabp, SpGr, Dens0)
                ' The pressure is compared with 101325 Pa, so P must be in basic SI here. At or
                ' below that pressure the atmospheric density is used unchanged.
                If P <= 101325.0# Then
                    Dens = Dens0
                Else
                    ' The high-pressure correction runs only if the atmospheric step succeeded,
                    ' because it starts from Dens0.
                    If ErrNum = 0 Then ErrNum = CalcDensPetroHighP(2, 2, T, P, Dens0, Tabp, SpGr, Dens)
                End If
            Case -6
                ErrNum = CalcDensPetroLowP(2, 2, T, Tabp, SpGr, Dens)
            Case Else
                ErrBeep()
                Return 0.0#
        End Select

        CError = IsLEZero(Dens)
        CE.ErrNum = ErrNum
        Return Dens

    End Function


    ''' <summary>
    ''' GetDensNG computes the density of Natural Gas stream in [kg/m^3].
    ''' </summary>
    ''' <param name="StrmPos">Position of stream in structure L.</param>
    ''' <param name="xMole">Component's molar fraction.</param>
    ''' <param name="T">Temperature.</param>
    ''' <param name="P">Pressure.</param>
    ''' <param name="CError">Error indication.</param>
    ''' <returns>Value of density if no error occurs, otherwise returns value zero. See variable CError.</returns>
    Function GetDensNG(StrmPos As Integer, ByRef xMole() As Double, T As Double, P As Double, ByRef CError As Boolean) As Double

        Dim Trr, Prr, DensR, MW, Tc, Pc, Vc, Zc, RetVal As Double
        Dim ErrNum As Integer

        CError = True
        ProvideCRT(ErrNum)
        If ErrNum Then Return 0.0#
        Call CalcMixtureCrit(xMole, BDT.C.MW, CRT, MW, Tc, Pc, Vc, 0.0#, Zc, ErrNum)
        If ErrNum Then Return 0.0#
        ' Reduced temperature and pressure come from the mixture critical constants. They are
        ' computed as ratios, so T and P must share the units of Tc and Pc.
        Trr = T / Tc
        Prr = P / Pc
        RetVal = GetRedDensforNG(Trr, Prr, DensR, CError)
        If CError Then Return 0.0#

        If IsGTZero(DensR) Then
            ' DensR divides the ideal-gas value, so it acts as a compressibility-type factor.
            ' Example: MW 18, ideal-gas molar density 0.05 and DensR 0.9 give 1.0.
            GetDensNG = MW * GetIGasDens(P, T, ErrNum) / DensR
            If ErrNum Then GetDensNG = 0.0#
        End If

        CError = IsLEZero(GetDensNG)
        Return GetDensNG

    End Function


    ''' <summary>
    ''' GetDensIGas computes the ideal gas density of stream in [kg/m^3].
    ''' </summary>
    ''' <param name="StrmPos">Position of stream in structure L.</param>
    ''' <param name="xMole">Component's molar fraction.</param>
    ''' <param name="T">Temperature.</param>
    ''' <param name="P">Pressure.</param>
    ''' <param name="CError">Error indication.</param>
    ''' <returns>Density in [kg/m^3].</returns>
    Function GetDensIGas(StrmPos As Integer, ByRef xMole() As Double, T As Double, P As Double, ByRef CError As Boolean) As Double

        Dim i, ErrNum As Integer
        Dim N As Integer
        Dim SumMole, MW As Double

        GetDensIGas = 0.0#
        ErrNum = 0
        ProvideMW(ErrNum)
        If ErrNum Then
            CError = True
            Return GetDensIGas
        End If
        ' The loop runs over the bounds of xMole, not BDT.C.n. Index 0 is skipped.
        N = UBound(xMole)
        SumMole = 0.0#
        MW = 0.0#
        For i = 1 To N
            SumMole = SumMole + xMole(i)
            MW = MW + xMole(i) * BDT.C.MW(i)
        Next i

        If IsGTZero(SumMole) Then
            ' Dividing by SumMole lets unnormalized fractions give the same mean MW. Example:
            ' fractions 1 and 1 with MW 16 and 30 give 23.
            GetDensIGas = MW * GetIGasDens(P, T, ErrNum) / SumMole
            If ErrNum Then GetDensIGas = 0.0#
        End If

        CError = IsLEZero(GetDensIGas)
        Return GetDensIGas

    End Function


    ''' <summary>
    ''' GetDensSRK calculates the density of vapor phase & liquid phase using the SRK equation.
    ''' </summary>
    ''' <param name="StrmPos">Position of stream in structure L.</param>
    ''' <param name="xMole">Component's molar fraction.</param>
    ''' <param name="T">Temperature.</param>
    ''' <param name="P">Pressure.</param>
    ''' <param name="DensL">Density of liquid phase.</param>
    ''' <param name="CError">Error indication.</param>
    ''' <param name="InputVals">If valued True then values of T and P are according to units system, else units are basic SI.</param>
    ''' <param name="ToBasicSI">If true then result is returned according to basic SI.</param>
    ''' <returns>Vapor phase density if everything goes well, otherwise returns value zero. See variable CError.</returns>
    Function GetDensSRK(StrmPos As Integer,
                        ByRef xMole() As Double, T As Double, P As Double, ByRef DensL As Double,
                        ByRef CError As Boolean,
                        Optional InputVals As Boolean = False, Optional ToBasicSI As Boolean = False) As Double

        Dim bType, bPos, ErrNum As Integer
        Dim bP, bL As Double
        Dim bCRT As TypeCRT
        Dim MW As Double

        bCRT = New TypeCRT
        CError = True
        ErrNum = 0
        GetDensSRK = 0.0#
        DensL = 0.0#
        ProvideCRT(ErrNum)
        CError = (ErrNum <> 0)
        If CError Then Return 0.0#
        ProvideMW(ErrNum)
        CError = (ErrNum <> 0)
        If CError Then Return 0.0#
        ' The stream molecular weight is computed for every mixture type, including a single
        ' compound. Both phase densities are multiplied by it.
        MW = GetStrmMW(StrmPos, T, P, CError, InputVals, ToBasicSI)
        If CError Then Return 0.0#
        bType = GetMixTypeNum(StrmPos, xMole, bPos)
        If bPos = 0 Then Return 0.0#
        Select Case bType
            Case 1
                TakeCompoundCRT(StrmPos, bPos, bCRT)
                ErrNum = CalcMDensSRK(2, 2, bCRT.CName, bCRT.xMole, bCRT, T, P, bP, bL)

            Case 2
                ProvideApi(ErrNum)
                CError = (ErrNum <> 0)
                If CError Then Return 0.0#
                ErrNum = CalcMDensSRK2(2, 2, Api.MeABP(bPos), Api.SpGr(bPos), 273.15, T, P, bP, bL)

            Case 3
                ErrNum = CalcMDensSRK(2, 2, CRTmix(bPos).CName, CRTmix(bPos).xMole, CRTmix(bPos), T, P, bP, bL)

            Case 5
                ErrNum = CalcMDensSRK(2, 2, BDT.C.DtbID, xMole, CRT, T, P, bP, bL)

            Case 6
                Call DissolveMixtureCRT(StrmPos, bCRT)
                ErrNum = CalcMDensSRK(2, 2, bCRT.CName, bCRT.xMole, bCRT, T, P, bP, bL)

            Case Else
                Return 0.0#
        End Select

        If ErrNum Then Return 0.0#
        ' DensL comes from bP and the returned value comes from bL, each times the stream MW.
        DensL = bP * MW
        GetDensSRK = bL * MW
        CError = IsLEZero(GetDensSRK)
        Return GetDensSRK

    End Function


    ''' <summary>
    ''' Returns True only if a component with a negative DtbTp exists and every part read for it is
    ''' also a stream component. ErrNum 1 means that component has an empty ID, 2 that none exists,
    ''' and 3 that a part is missing.
    ''' </summary>
    Function CanDissolveMix(Optional ByRef ErrNum As Integer = 0) As Boolean

        ErrNum = 0
        Dim i As Integer
        For i = 1 To BDT.C.n
            ' Components not yet resolved (DtbPos = 0) get their position and type filled in
            ' place, so the arrays of BDT.C are changed.
            If BDT.C.DtbPos(i) = 0 Then
                BDT.C.DtbPos(i) = LookForCompCounter(BDT.C.DtbID(i), BDT.C.DtbTp(i))
                BDT.C.DtbTp(i) = LookForCompType(BDT.C.DtbID(i))
            End If
        Next i
        Dim ID(,) As String
        ' ID starts empty, so if ReadMixComps adds no rows the check below passes with nothing to
        ' test.
        ReDim ID(-1, -1)
        Dim Counter(BDT.C.n) As Double
        Dim Flag As Boolean = True
        Dim SFlag As Boolean = False
        For i = 1 To BDT.C.n
            ' Only the first component with a negative DtbTp is checked, because the loop exits
            ' after reading its parts.
            If BDT.C.DtbTp(i) < 0 Then
                Flag = False : SFlag = True
                If BDT.C.DtbID(i) = "" Then ErrNum = 1 : Return False
                Call ReadMixComps(BDT.C.DtbID(i), -1, ID)
                Exit For
            End If
        Next i

        If SFlag = False Then ErrNum = 2 : Return False

        Dim TPos As Integer
        For TPos = 0 To UBound(ID, 1)
            i = GetVectorIdx(1, ID(TPos, 0), BDT.C.DtbID)
            ' A part missing from BDT.C.DtbID gives an index below 1 and fails the whole check.
            If i < 1 Then ErrNum = 3 : Return False
        Next

        Return True

    End Function
#End Region

End Module
End Namespace
