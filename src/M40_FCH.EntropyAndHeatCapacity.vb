' Computes specific entropy and isobaric heat capacity for water in its ice, liquid and steam
' states, and entropy for the stream models handled here. Water requests are routed by a negative
' FuncPos code. IAPWS-IF97 routines (CalcSteam1/2/3 and their X forms) are used from one kelvin
' above the triple point upward. Below that they give way to the ice correlations and the
' ideal-gas steam correlation, with interpolation across the one-kelvin band between them. Inside
' a calculation, 8.0E+29 marks a missing or failed value, and errors are carried in ErrNum or
' CError. GetStrmEntro and GetHCapacWater also fill the shared CE record, which gives the error
' log its context.
Namespace Torlafen.Net
Partial Module M40_FCH
    ''' <summary>
    ''' For FuncPos -3, the result starts as the value GetEntroWater returns with X forced to 0.
    ''' Only a subcritical state (T below CritT and P below CritP) with X strictly between 0 and 1
    ''' replaces it with the mean of a pressure-based result (-1) and a temperature-based result
    ''' (-2). Every other FuncPos goes straight to GetEntroWater. Each later call writes the same
    ''' CError, so the flag that counts is the one left by the last call made.
    ''' </summary>
    Function GetEntroWaterX(ByVal FuncPos As Integer, ByVal T As Double,
                            ByVal P As Double, ByVal X As Double,
                            ByRef CError As Boolean) As Double
        Dim Entro1 As Double, Entro2 As Double, EntroV As Double
        Dim CritT As Double, CritP As Double
        Dim Entro As Double = 0
        Select Case FuncPos

            Case Is = -3  ' Two-phase liquid-vapor mixture
                Dim Dummy5 As Double = 0, Dummy6 As Double = 0, Dummy7 As Double = 0
                ' Only the critical temperature and pressure are needed here. The three other
                ' outputs land in throwaway locals.
                CritWater(CritT, CritP, Dummy5, Dummy6, Dummy7)
                ' This baseline is what remains when the state is supercritical or X sits at 0 or
                ' 1.
                Entro1 = GetEntroWater(FuncPos, T, P, 0, CError)
                If Not CError Then Entro = Entro1
                ' Both limits are strict. T exactly at CritT, or X exactly 0 or 1, keeps the
                ' baseline from the line above.
                If IsLTZero(T - CritT) And IsLTZero(P - CritP) Then
                    If Not IsLEZero(X) Then
                        If Not IsLEZero(1 - X) Then
                            ' The pressure-based path is given T as 0, and the temperature-based
                            ' call below is given P as 0. Each path relies only on its own
                            ' saturation variable.
                            Entro2 = GetEntroWater(-1, 0, P, X, CError)
                            If Not CError Then
                                Entro = Entro2
                                EntroV = GetEntroWater(-2, T, 0, X, CError)
                            End If
                            ' The result is a plain arithmetic mean. For example, 6.0 from the
                            ' isobar and 6.2 from the isotherm give 6.1.
                            If Not CError Then Entro = (Entro2 + EntroV) / 2
                        End If
                    End If
                End If

            Case Else
                Entro = GetEntroWater(FuncPos, T, P, X, CError)
        End Select

        ' On failure the error is appended to the log and 0 is returned, not the 8.0E+29 marker
        ' used inside the helpers.
        If CError Then
            AppendError(RF.LOG, CError)
            GetEntroWaterX = 0
        Else
            GetEntroWaterX = Entro
        End If

    End Function

    ''' <summary>
    ''' Returns the condensed-phase entropy on the saturation line at pressure P and passes the
    ''' vapour entropy out through EntroG, both in kJ/kg-K. There are three pressure bands. At or
    ''' above PC, IF97 region 1 is used directly. Between PTripleSI and PC, the value is
    ''' interpolated in pressure between IF97 at PC and ice or ideal-gas steam at the triple-point
    ''' saturation temperature. At or below PTripleSI, ice and ideal-gas steam are evaluated at the
    ''' saturation temperature for P.
    ''' </summary>
    Function GetEntroWater1(ByVal P As Double, ByRef EntroG As Double, ByRef CError As Boolean) As Double
        '-----------------------------------------------------------------------------
        ' ErrNum = Error variable: 0 = no errors
        '                          1 = procedure error.
        '-----------------------------------------------------------------------------
        Dim Entro As Double = 8.0E+29
        EntroG = 8.0E+29
        Dim ST As Double, ErrNum As Integer = 0
        Dim Entro1 As Double, Entro2 As Double
        Dim EntroI As Double, EntroS As Double
        '-----------------------------------------------------------------------------
        ' Start on Ice side, with one step width K increments towards the IAPWS-IF97 section
        Dim TTripleSI As Double = GetWaterMinT() : Dim ST1 As Double = TTripleSI + 1
        ' PC is the GetSP value for ST1, one kelvin above the minimum water temperature. It is the
        ' upper edge of the interpolation band.
        Dim PTripleSI As Double = GetWaterMinP() : Dim PC As Double = GetSP(0, -2, ST1, False, False, 0)
        '-----------------------------------------------------------------------------
        On Error GoTo ErrHand

        If P >= PC Then
            ' In this band CalcSteam1 returns the saturation temperature ST and both phase
            ' entropies in a single call.
            ErrNum = CalcSteam1(P, ST, 0, 0, 0, 0, Entro, EntroG)
            ' Any nonzero ErrNum turns into True when it is assigned to the Boolean.
            CError = ErrNum

        ElseIf P > PTripleSI Then       ' Interpolate between PC and PTripleSI
            ' IAPWS-IF97 region 1 at PC
            ErrNum = CalcSteam1(PC, 0, 0, 0, 0, 0, Entro1, Entro2)
            If ErrNum = 0 Then  ' ice entropy (or saturated liquid)
                ' This saturation temperature is found once and shared by the ice endpoint and the
                ' steam endpoint, so both sides of the interpolation refer to the same point.
                ST = GetST(0, -1, PTripleSI, CError, False, 0)
                EntroI = GetEntroIce(ST, ErrNum)
                If ErrNum = 0 Then
                    If Not IsValMissing(EntroI) Then
                        ' The liquid value at PC is blended with the ice value at PTripleSI,
                        ' positioned by P. If the ice value is missing, Entro keeps its 8.0E+29
                        ' start.
                        Entro = GetInterpol(Entro1, EntroI, PC, PTripleSI, P)
                    End If
                End If
                ' Below IAPWS-IF97 region 1
                EntroS = GetEntroISteam(ST, ErrNum) ' steam entropy (or saturated steam)
                If ErrNum = 0 Then
                    If Not IsValMissing(EntroS) Then
                        ' The vapour side is interpolated between the same two pressures, using
                        ' the IF97 vapour value at PC and ideal-gas steam at PTripleSI.
                        EntroG = GetInterpol(Entro2, EntroS, PC, PTripleSI, P)
                    End If
                End If
            Else : ErrNum = 1
            End If
        Else ' P <= PTripleSI
            ST = GetST(0, -1, P, CError, False, 0)
            ' Below the triple pressure no IF97 value is involved. Both phases come from the
            ' low-temperature correlations at the saturation temperature for P.
            Entro = GetEntroIce(ST, ErrNum)
            EntroG = GetEntroISteam(ST, ErrNum)  'Tab7A1_2 (from API-7A1 or API-2005)
        End If
        ' A nonzero ErrNum resets both outputs to the marker, so a caller never receives one good
        ' value and one failed value.
        If ErrNum Then Entro = 8.0E+29 : EntroG = 8.0E+29 : CError = ErrNum
' A runtime error jumps here and returns whatever Entro held at that moment, which may still be
' the 8.0E+29 start.
ErrHand:
        GetEntroWater1 = Entro
    End Function

    ''' <summary>
    ''' Temperature counterpart of GetEntroWater1, with the same output roles and units. At or above
    ''' ST1 it uses IF97 region 2 through CalcSteam2. Between TTripleSI and ST1 it interpolates in
    ''' temperature between IF97 at ST1 and ice or ideal-gas steam at TTripleSI. At or below
    ''' TTripleSI it uses ice and ideal-gas steam at T itself.
    ''' </summary>
    Function GetEntroWater2(ByVal T As Double, ByRef EntroG As Double, ByRef ErrNum As Integer) As Double
        '--------------------------------------------------------
        Dim Entro As Double = 8.0E+29
        EntroG = 8.0E+29
        ErrNum = 0
        Dim Entro1 As Double, Entro2 As Double
        Dim EntroI As Double, EntroS As Double
        '--------------------------------------------------------
        ' Start on Ice side, with one step width K increments towards the IAPWS-IF97 minimum isobar
        Dim TTripleSI As Double = GetWaterMinT() : Dim ST1 As Double = TTripleSI + 1
        On Error GoTo ErrHand
        '--------------------------------------------------------
        If T >= ST1 Then  ' Check input temp
            ErrNum = CalcSteam2(T, 0, 0, 0, 0, 0, Entro, EntroG)
        ElseIf T > TTripleSI Then  '  Interpolate between TTripleSI and ST1
            ' IAPWS-IF97 region 2 at ST1
            ErrNum = CalcSteam2(ST1, 0, 0, 0, 0, 0, Entro1, Entro2)
            If ErrNum = 0 Then  ' ice (or saturated liquid)
                ' Both low-side endpoints are taken at TTripleSI, not at T, so the band is bridged
                ' by interpolation alone.
                EntroI = GetEntroIce(TTripleSI, ErrNum)
                If ErrNum = 0 Then
                    If Not IsValMissing(EntroI) Then
                        Entro = GetInterpol(Entro1, EntroI, ST1, TTripleSI, T)
                    End If
                End If
                ' Below IAPWS-IF97 region 1
                EntroS = GetEntroISteam(TTripleSI, ErrNum) ' steam entropy (or saturated steam)
                If ErrNum = 0 Then
                    If Not IsValMissing(EntroS) Then
                        EntroG = GetInterpol(Entro2, EntroS, ST1, TTripleSI, T)
                    End If
                End If
            Else : ErrNum = 1
            End If
        Else ' T <= TTripleSI
            ' Ice is valid only up to 273.15 K and needs T above 0. A T outside that range sets
            ' ErrNum, and the line below then resets both values to the marker.
            Entro = GetEntroIce(T, ErrNum)
            EntroG = GetEntroISteam(T, ErrNum)
        End If
        If ErrNum Then Entro = 8.0E+29 : EntroG = 8.0E+29
ErrHand:
        GetEntroWater2 = Entro
    End Function

    ''' <summary>
    ''' Single-phase entropy at a given T and P. X is returned as the phase indicator: 0 means
    ''' steam, and values toward 1 mean condensed. At or above ST1, IF97 region 3 is used when P is
    ''' above the triple pressure, and ideal-gas steam otherwise. In the one-kelvin band the IF97
    ''' value at ST1 is interpolated toward the triple-point value of whichever phase IF97 reported.
    ''' Below the band, the phase comes from the nearest equilibrium point.
    ''' </summary>
    Function GetEntroWater3(ByVal T As Double, ByVal P As Double,
                            ByRef X As Double, ByRef ErrNum As Integer) As Double
        '--------------------------------------------------------------------------------
        ' Between the triple point temperature and one kelvin above it, the entropy is
        ' interpolated along the given isobar between ST1 and the triple point temperature.
        ' Below the triple point temperature the phase is fixed by the nearest
        ' equilibrium point.
        '--------------------------------------------------------------------------------
        Dim Entro As Double = 8.0E+29
        Dim Entro1 As Double, Entro2 As Double
        Dim TTripleSI As Double = GetWaterMinT() : Dim ST1 As Double = TTripleSI + 1
        Dim DT As Double, DP As Double
        Dim PTripleSI As Double = GetWaterMinP()
        Dim PC As Double, LQ As Double
        ErrNum = 0
        '--------------------------------------------------------------------------------
        ' Start on Ice side, with one step width K increments towards the IAPWS-IF97 minimum isobar
        PC = GetSP(0, -2, 273.15, False, False, 0)
        '---------------------------------------------------------------------------------
        On Error GoTo ErrHand
        If T >= ST1 Then ' Check input temp
            If P > PTripleSI Then  ' Check input pressure
                ErrNum = CalcSteam3(P, T, 0, 0, X, 0, Entro)
            Else
                Entro = GetEntroISteam(T, ErrNum) ' steam entropy (or saturated steam)
                ' At or below the triple pressure the state is treated as vapour, so the indicator
                ' is 0.
                X = 0
            End If
        ElseIf T > TTripleSI Then '   Interpolate between TTripleSI and ST1
            ' along the given isobar
            If P > PC Then
                ErrNum = CalcSteam3(P, ST1, 0, 0, LQ, 0, Entro1)
            Else
                Entro1 = GetEntroISteam(ST1, ErrNum)
                LQ = 0
            End If
            If ErrNum = 0 Then
                ' LQ splits the cases at 0.5. Below it, the low endpoint is steam at TTripleSI. At
                ' or above it, the low endpoint is ice.
                If LQ < 0.5 Then '  steam
                    Entro2 = GetEntroISteam(TTripleSI, ErrNum) ' steam entropy (or saturated steam)
                Else '      ice (or saturated liquid)
                    Entro2 = GetEntroIce(TTripleSI, ErrNum)
                End If
                If ErrNum = 0 Then
                    If Not IsValMissing(Entro2) Then
                        Entro = GetInterpol(Entro1, Entro2, ST1, TTripleSI, T)
                    End If
                End If
                ' X reports the IF97 phase indicator at ST1, which is not recomputed for T.
                X = LQ
            End If
        Else  '    T <= TTriplePoint (including 0 Kelvin and 0 Pascal)
            '   For a PTVT State, it finds the nearest equilibrium point to fix the Phase
            DT = T : DP = P
            ' DT and DP are copies, so FindNearestEquiPoint can move them to the equilibrium point
            ' while T and P stay as given.
            FindNearestEquiPoint(2, DT, DP, ErrNum)
            ' A pressure below the equilibrium pressure means vapour. For example, an equilibrium
            ' DP of 500 Pa with P of 300 Pa selects steam and X = 0. Anything at or above DP is
            ' ice with X = 1.
            If IsLTZero(P - DP) Then
                Entro = GetEntroISteam(T, ErrNum) ' steam entropy or saturated steam
                X = 0
            Else
                Entro = GetEntroIce(T, ErrNum)
                X = 1
            End If
        End If
        If ErrNum Then Entro = 8.0E+29

ErrHand:
        GetEntroWater3 = Entro
    End Function

    ''' <summary>
    ''' Ice entropy in kJ/kg-K for 0 &lt; T &lt;= 273.15 K. The liquid entropy at 273.15 K and
    ''' 101325 Pa is reduced by two terms: the fusion entropy EnthIce/273.15, and the integral of
    ''' cp/T from T to 273.15 for cp = 0.2505 + 0.0067·T, the same linear cp as GetHCapacIce.
    ''' Out-of-range T returns 8.0E+29 with ErrNum 4 or 31.
    ''' </summary>
    Function GetEntroIce(ByVal T As Double, ByRef ErrNum As Integer) As Double
        Dim EnthIce As Double : GetEntroIce = 8.0E+29 : ErrNum = 0
        On Error GoTo ErrHand
        If T <= 0.0 Then
            ErrNum = 4 ' Unable to complete function evaluation.
        ElseIf T > 273.15 Then
            ErrNum = 31 ' Temperature is out of range, 0 < T <= 273.15 K.
        Else
            ' Get ice enthalpy at 273.15 K and 101325 Pa
            EnthIce = GetEnthIce(273.15, ErrNum)
            If ErrNum = 0 Then
                Dim Ssl As Double, c As Boolean
                Dim dSFus As Double, dSIce As Double
                '  Get liquid entropy at 273.15 K, 101325 Pa
                Ssl = GetEntroWater(-2, 273.15, 101325, 1, c)
                dSFus = EnthIce / 273.15
                ' At T = 273.15 this term is 0. At T = 263.15 it is 0.2505·ln(1.038) + 0.0067·10,
                ' about 0.0093 + 0.067 = 0.076 kJ/kg-K.
                dSIce = 0.2505 * Math.Log(273.15 / T) + 0.0067 * (273.15 - T)
                GetEntroIce = Ssl / 1000 - (dSFus + dSIce)
            End If  ' Ice entropy in kJ/kg-K
        End If
ErrHand:
    End Function

    ''' <summary>
    ''' Ideal-gas steam entropy in kJ/kg-K. The J/kg-K result is divided by 1000 only on success, so
    ''' a failed lookup still returns the undivided 8.0E+29.
    ''' </summary>
    Function GetEntroISteam(ByVal T As Double, ByRef ErrNum As Integer) As Double
        GetEntroISteam = 8.0E+29
        On Error GoTo ErrHand
        GetEntroISteam = GetApiEntroIGas("Steam", T, ErrNum)
        If ErrNum = 0 Then GetEntroISteam = GetEntroISteam / 1000
ErrHand:
    End Function

    ''' <summary>
    ''' Entry point for stream entropy. CE is filled first so that a logged error carries the
    ''' quantity, temperature, pressure and stream ID. The Case order sets the ranges. Positive
    ''' codes leave with 0 and no error. Code 0 is an error. Codes -1 to -5 are water, -6 to -10 are
    ''' the other models, and anything lower is an error.
    ''' </summary>
    Function GetStrmEntro(ByVal StrmPos As Integer, ByVal FuncPos As Integer, ByVal T As Double,
                          ByVal P As Double, ByVal X As Double, ByRef CError As Boolean,
                          Optional ByVal InputVals As Boolean = False,
                          Optional ByVal ToBasicSI As Boolean = False) As Double
        CError = False
        CE.ErrNum = 0 : CE.Quantity = "Entropy"
        CE.Temp = T : CE.Pres = P
        CE.StrmID = BDT.Strm.ID(StrmPos)
        Dim Entro As Double = 0
        Select Case FuncPos
            ' Exit Function here returns the default 0 with CError still False.
            Case Is > 0
                Exit Function
            Case 0
                ErrBeep() : CError = True
            Case Is >= -5  ' Water
                Entro = GetEntroWater(FuncPos, T, P, X, CError)
            Case Is >= -10 ' Other models
                ' ToBasicSI is not forwarded; the call always passes False.
                Entro = GetEntroNonWater(StrmPos, FuncPos, T, P, CError, InputVals, False)
            Case Else
                ErrBeep() : CError = True
        End Select
        ' Unlike GetEntroWaterX, a failure here returns 8.0E+29 after logging.
        If CError Then
            AppendError(RF.LOG, CError)
            Entro = 8.0E+29
        End If
        GetStrmEntro = Entro
    End Function

    ''' <summary>
    ''' Entropy for models -6 to -10. Only -8 (ideal gas) and -10 (brine) are computed. Every other
    ''' code leaves with CError True and a return of 0. For -6 to -10, a non-positive T or P is
    ''' rejected before any model runs.
    ''' </summary>
    Function GetEntroNonWater(ByVal StrmPos As Integer, ByVal ModelPos As Integer, ByVal T As Double,
                              ByVal P As Double, ByRef CError As Boolean,
                              Optional ByVal InputVals As Boolean = False,
                              Optional ByVal ToBasicSI As Boolean = False) As Double
        CError = True
        If ModelPos < -5 Then
            If ModelPos >= -10 Then
                If IsLEZero(T) Or IsLEZero(P) Then ErrBeep() : Exit Function
            End If
        End If
        CError = False
        Dim Entro As Double = 0
        ' CError is raised again before the Select, so each Exit Function path below reports
        ' failure.
        CError = True
        Select Case ModelPos
            Case Is >= 0
                Exit Function
            Case Is >= -5
                ErrBeep() : Exit Function
            Case -6
                Exit Function
            Case -7
                Exit Function
            Case -8  ' Ideal gas
                Entro = GetEntroIGas(StrmPos, T, P, CError, InputVals, ToBasicSI)
            Case -9
                Exit Function
            Case -10 ' Brine
                Entro = GetEntroBrine(StrmPos, T, P, CError, InputVals)
            Case Else
                Exit Function
        End Select
        ' A zero or negative entropy from either model is treated as a failure, and the result is
        ' then 0.
        CError = CError Or IsLEZero(Entro)
        If CError Then Entro = 0
        GetEntroNonWater = Entro
    End Function

    ''' <summary>
    ''' Ideal-gas mixture entropy in J/kg-K. The shared component matrix BDT.C.OutV is copied on
    ''' entry, because DissolveMixtureC replaces it with the stream's components. It is restored on
    ''' every exit. For each component with a positive mole fraction, the entropy change from 273.15
    ''' K to T is mole-weighted and normalised. Then the pressure term R·ln(P/101325)/MW is
    ''' subtracted, and EntroRef is added as the reference value.
    ''' </summary>
    Function GetEntroIGas(ByVal StrmPos As Integer, ByVal T As Double, ByVal P As Double,
                          ByRef CError As Boolean,
                          Optional ByVal InputVals As Boolean = False,
                          Optional ByVal ToBasicSI As Boolean = False) As Double
        '-----------------------------------------------------------------------
        CError = True
        Dim OK As Boolean
        Dim DelMCp As Double
        Dim Entro As Double, EntroRef As Double
        Dim MW As Double, CE4 As Integer, Cp4 As Double
        '-----------------------------------------------------------------------
        '  Save components on the way in and restore them on return.
        Dim C0V(,) As Double : ReDim C0V(-1, -1) : CopyMatr(BDT.C.OutV, C0V)
        Dim CEntro As Double = 8.0E+29
        Try
            DissolveMixtureC(StrmPos, False, OK)
            ' A failed dissolve restores the matrix at once, but the calculation still continues
            ' to the mole-fraction check.
            If OK = False Then CopyMatr(C0V, BDT.C.OutV) 'restore components
            '----
            Dim Xmol() As Double : ReDim Xmol(-1)
            If Not IsMoleFractOK(StrmPos, InputVals, ToBasicSI, T, P, 0.0, Xmol, CError) Then
                CopyMatr(C0V, BDT.C.OutV) 'restore components
                ' Returning from inside Try still runs the Finally block, so the matrix is
                ' restored again there.
                Return CEntro
            End If
            '--------------------------------------------------------------------------------------
            '   Iterate through each component to sum up the entropy change from TRefK to T
            Dim TK As Double = T, PPa As Double = P
            Dim TRefK As Double = 273.15, PRefPa As Double = 101325  ' Reference state
            Dim Sum As Double = 0.0, SumX As Double = 0.0
            For i As Integer = 1 To BDT.C.n
                If IsGTZero(Xmol(i)) Then
                    If BDT.C.DtbID(i) <> "Argon" Then
                        ' GetApiEntroIGas rejects "Argon" outright, which is why argon takes the
                        ' Shomate branch.
                        Entro = GetApiEntroIGas(BDT.C.DtbID(i), TK, CE4)
                        If CE4 = 0 Then
                            EntroRef = GetApiEntroIGas(BDT.C.DtbID(i), TRefK, CE4)
                            DelMCp = Entro - EntroRef
                        End If
                    Else ' Argon only
                        CE4 = GetArgonThermos(BDT.C.DtbID(i), TK, Cp4, 0, Entro, 0, 0, 0)
                        If CE4 = 0 Then
                            CE4 = GetArgonThermos(BDT.C.DtbID(i), TRefK, 0, 0, EntroRef, 0, 0, 0)
                            DelMCp = Entro - EntroRef
                        End If
                        ' For argon this assignment replaces the difference computed above. The
                        ' contribution becomes Cp4·ln(T/273.15), where Cp4 is the mean of Cp at T
                        ' and at 273.15 K. At T = 546.3 K that is Cp4·0.693.
                        DelMCp = Cp4 * System.Math.Log(TK / TRefK)
                    End If
                    If CE4 = 0 Then
                        Sum += DelMCp * Xmol(i) : SumX += Xmol(i)
                    Else
                        ' Any failed component sets Sum to the 8.0E+29 marker and stops the loop,
                        ' so the result block below is skipped and CEntro stays at the marker.
                        Sum = 8 * 10 ^ +29 : Exit For
                    End If
                End If
            Next i
            If Not IsValMissing(Sum) Then
                Const R As Double = 8314.5  ' Universal gas constant (J/kgmol-K)
                Dim MWErr As Boolean = False
                MW = GetStrmMW(StrmPos, T, P, MWErr, InputVals, ToBasicSI)
                If IsNonZero(SumX) Then
                    ' Dividing by SumX rescales the weights when the positive fractions do not add
                    ' to 1. If SumX is zero, Sum is left as it is.
                    Sum /= SumX  ' Normalize the sum
                End If
                ' At P = 101325 Pa the logarithm is 0 and there is no pressure correction. At
                ' twice that pressure the term is 8314.5·0.693/MW.
                Dim dSP As Double = R * System.Math.Log(P / PRefPa) / MW
                ' EntroRef holds the reference value from the last component the loop evaluated.
                Dim S0 As Double = EntroRef
                CError = MWErr : If Not CError Then CEntro = S0 + Sum - dSP
            End If
        Catch ex As Exception
            ErrBeep()
        Finally ' To guarantee method termination even with error
            ' Finally runs on the normal path, the early Return and the caught exception alike, so
            ' the caller always gets its original component matrix back.
            CopyMatr(C0V, BDT.C.OutV)  'restore components
        End Try
        Return CEntro
    End Function

    ''' <summary>
    ''' Ideal-gas entropy for a database component, in J/kg-K. Constants come from ReadTab7A1_2
    ''' using table selector 2, and the result comes from GetApiEq7A1_1_3. Argon returns 8.0E+29
    ''' without touching ErrOut, so the caller's previous value remains. A T of 0 or below gives
    ''' code 101.
    ''' </summary>
    Function GetApiEntroIGas(ByVal strDtbName As String, ByVal T As Double, ByRef ErrOut As Integer) As Double
        GetApiEntroIGas = 8.0E+29 : If strDtbName = "Argon" Then Exit Function
        Dim MW As Double, TC As Double, PC As Double, VC As Double
        Dim AWT As Double, APW As Double, ARW As Double
        Dim ApiName As String, Tmin As Double, Tmax As Double
        '-----------------------------------------------------------------------
        If IsLEZero(T) Then ErrOut = 101 : Exit Function

        ApiName = GetApiName(strDtbName)
        ErrOut = ReadTab7A1_2(2, ApiName, MW, TC, PC, VC, AWT, APW, ARW, Tmin, Tmax)
        If ErrOut Then Exit Function

        GetApiEntroIGas = GetApiEq7A1_1_3(TC, PC, VC, AWT, APW, ARW, T)
        ' The range checks run only when the table supplies a nonzero limit. With a nonzero Tmin,
        ' a non-positive result is code 101. With a nonzero Tmax, a T above it is code 115. Both
        ' checks reset the value to the marker.
        If IsNonZero(Tmin) Then
            If IsLEZero(GetApiEntroIGas) Then ErrOut = 101 : GetApiEntroIGas = 8.0E+29
        End If
        If IsNonZero(Tmax) Then
            If IsGTZero(T - Tmax) Then ErrOut = 115 : GetApiEntroIGas = 8.0E+29
        End If
    End Function

    ''' <summary>
    ''' Shomate properties for argon, converted to a mass basis with a molar mass of 39.948. Any
    ''' other name beeps and returns the default 0, leaving the outputs unchanged. Cp is averaged
    ''' between Tgas and 273.15 K, which is the form GetEntroIGas multiplies by ln(T/273.15). Only
    ''' Tgas above Tmax is flagged, as code 115. Tmin is returned, but Tgas is not checked against
    ''' it.
    ''' </summary>
    Function GetArgonThermos(ByVal strDtbName As String, ByVal Tgas As Double,
                          ByRef Cp As Double,
                          ByRef dH As Double,
                          ByRef S As Double,
                          ByRef Tmin As Double,
                          ByRef Tmax As Double,
                          Optional ByRef MW As Double = 0) As Integer
        If strDtbName <> "Argon" Then ErrBeep() : Exit Function
        Dim ErrOut As Integer = 0
        '
        Dim A As Double, B As Double, CC As Double, D As Double, E As Double, F As Double, G As Double, H As Double
        ShomateCoef(A, B, CC, D, E, F, G, H, Tmin, Tmax)
        '------------------------------------
        Cp = (GetArgonCP(Tgas, A, B, CC, D, E) + GetArgonCP(273.15, A, B, CC, D, E)) / 2
        '---------------------------------
        dH = GetArgonEnth(Tgas, A, B, CC, D, E, F, G, H)
        S = GetArgonEntro(Tgas, A, B, CC, D, E, F, G)
        ' Convert molar values to mass-based values using MW
        MW = 39.948
        ' The Shomate helpers return J/mol-K scaled by 1000, which is J/kmol-K. Dividing by
        ' kg/kmol gives J/kg-K. For example, a Cp of 20786 becomes about 520.3.
        Cp = Cp / MW
        dH = dH / MW
        S = S / MW
        If Tgas > Tmax Then ErrOut = 115
        Return ErrOut
    End Function

    ''' <summary>
    ''' Fills the argon Shomate coefficients and their 298 to 6000 K validity range. The caller
    ''' passes its own CC for the C slot.
    ''' </summary>
    Sub ShomateCoef(ByRef A As Double, ByRef B As Double, ByRef C As Double,
                    ByRef D As Double, ByRef E As Double, ByRef F As Double,
                    ByRef G As Double, ByRef H As Double,
                    ByRef Tmin As Double, ByRef Tmax As Double)
        '-----------------------------------------------------------------------------
        Tmin = 298 : Tmax = 6000
        ' Coefficients of the Shomate equation for Argon
        ' The limiting temperature range 298 K --  6000 K
        '-----------------------------------------------------------------------------
        A = 20.786
        B = 0.0000002825911
        C = -0.0000001464191
        D = 0.00000001092131
        E = -0.00000003661371
        '-----------------------------------------------------------------------
        F = -6.19735 : G = 179.999
        H = 0.0
    End Sub

    ''' <summary>
    ''' Heat capacity of water in J/kg-K, routed by FuncPos. Codes -1 and -2 weight the saturated
    ''' condensed phase by X and the vapour by 1 - X. Code -3 is single-phase at T and P. Code -4
    ''' keeps only a condensed single-phase result, and code -5 only a vapour result. Otherwise both
    ''' fall back to the saturation value at the nearest equilibrium point. Helpers work in kJ/kg-K,
    ''' and the result is scaled by 1000 at the end.
    ''' </summary>
    Function GetHCapacWater(ByVal FuncPos As Integer, ByVal T As Double, ByVal P As Double,
                            ByVal X As Double, ByRef CError As Boolean) As Double
        '-----------------------------------------------------------------------------------
        On Error GoTo ErrHand
        CE.ErrNum = 0 : CE.Quantity = "Heat capacity"
        CE.Temp = T : CE.Pres = P
        Dim HCapac As Double = 0, ErrNum As Integer
        '--------------------------------------------------------------------------
        Dim CPg As Double, LQ As Double
        ' Ts and Ps are copies that FindNearestEquiPoint may move. T and P stay intact for CE and
        ' the phase test.
        Dim Ts As Double = T, Ps As Double = P ' saturation reference temperature and pressure
        Select Case FuncPos
            Case -1
                HCapac = GetHCapacWater1(P, CPg, ErrNum)
                CError = IsValMissing(HCapac) Or ErrNum <> 0
                If Not CError Then
                    ' With X = 0.25, this gives 0.25·HCapac + 0.75·CPg. X = 1 gives the condensed
                    ' value alone, and X = 0 gives the vapour value alone.
                    HCapac = X * HCapac + (1 - X) * CPg
                Else : HCapac = 0
                End If

            Case -2
                HCapac = GetHCapacWater2(T, CPg, ErrNum)
                CError = IsValMissing(HCapac) Or ErrNum <> 0
                If Not CError Then
                    HCapac = X * HCapac + (1 - X) * CPg
                Else : HCapac = 0
                End If

            Case -3
                HCapac = GetHCapacWater3(T, P, LQ, ErrNum)
                CError = IsValMissing(HCapac) Or ErrNum <> 0

            Case -4
                HCapac = GetHCapacWater3(T, P, LQ, ErrNum)
                CError = IsValMissing(HCapac) Or ErrNum <> 0
                ' LQ above 0.5 marks a condensed result from GetHCapacWater3. Anything else,
                ' including an error, goes to the equilibrium fallback.
                If Not CError And LQ > 0.5 Then
                    HCapac = HCapac
                Else
                    HCapac = 0
                    FindNearestEquiPoint(1, Ts, Ps, ErrNum) : CError = ErrNum > 0
                    If Not CError Then
                        ' The fallback uses the condensed output of GetHCapacWater2 at the
                        ' equilibrium temperature Ts.
                        HCapac = GetHCapacWater2(Ts, CPg, ErrNum) : CError = IsValMissing(HCapac) Or ErrNum <> 0
                        If Not CError Then HCapac = HCapac : ErrNum = 0 Else HCapac = 0
                    End If
                End If

            Case -5
                HCapac = GetHCapacWater3(T, P, LQ, ErrNum)
                CError = IsValMissing(HCapac) Or ErrNum <> 0
                '-----------------------
                If Not CError And LQ < 0.5 Then
                    HCapac = HCapac
                Else
                    HCapac = 0
                    FindNearestEquiPoint(2, Ts, Ps, ErrNum) : CError = ErrNum > 0
                    If Not CError Then
                        ' Here the vapour output CPg is the value checked, and it is the one
                        ' returned on the line below.
                        HCapac = GetHCapacWater2(Ts, CPg, ErrNum) : CError = IsValMissing(CPg) Or ErrNum <> 0
                        If Not CError Then HCapac = CPg : ErrNum = 0 Else HCapac = 0
                    End If
                End If

            Case Else
                ErrBeep() : CError = True : Exit Function
        End Select

        ' On a reported error this exits with the default return of 0, skipping the unit scaling.
        ' CE.ErrNum keeps the helper's code.
        If CError Then CE.ErrNum = ErrNum : Exit Function
ErrHand:
        ' Normal flow also passes through this label. Err.Number tells the two apart, and a
        ' runtime error is stored as the negated error number.
        If Err.Number <> 0 Then
            ErrNum = -Err.Number : HCapac = 0
            CError = True
        End If
        ' For example, 2.08 kJ/kg-K becomes 2080 J/kg-K.
        HCapac *= 1000.0  'this is to convert units of kJ/kg-K to basic SI units J/kg-K
        CE.ErrNum = ErrNum
        Return HCapac
    End Function

    ''' <summary>
    ''' Saturation heat capacities at pressure P in kJ/kg-K, following the same three pressure bands
    ''' as GetEntroWater1. The return value is the condensed phase, and CPg is the vapour.
    ''' CalcSteam1X handles P at or above PC, CalcSteam1 supplies the IF97 endpoint at PC for
    ''' interpolation, and ice and ideal-gas steam cover the low side.
    ''' </summary>
    Function GetHCapacWater1(ByVal P As Double, ByRef CPg As Double,
                             ByRef ErrNum As Integer) As Double
        '--------------------------------------------------------------------------------
        '  ErrNum = Error variable: 0 = No errors
        '  CPg = Heat capacity of water vapor at the isobar P.
        '  GetHCapacWater1 = missing value if out of range.
        '--------------------------------------------------------------------------------
        Dim CpW As Double = 8.0E+29
        CPg = 8.0E+29
        ErrNum = 0

        Dim ST As Double, CErr As Boolean
        Dim CpL As Double, CpV As Double
        Dim CpS As Double, CpSg As Double
        Dim TTripleSI As Double = GetWaterMinT() : Dim ST1 As Double = TTripleSI + 1
        Dim PTripleSI As Double = GetWaterMinP()
        Dim PC As Double : PC = GetSP(0, -2, ST1, False, False, 0)
        ' Start on Ice side, with one step width K increments towards the IAPWS-IF97 section
        On Error GoTo ErrHand

        If P >= PC Then
            ErrNum = CalcSteam1X(P, ST, 0, 0, 0, 0, CpW, CPg, 0, 0)
        ElseIf P > PTripleSI Then       ' Interpolate between PC and PTripleSI
            ' IAPWS-IF97 region 1 at PC
            ErrNum = CalcSteam1(PC, 0, CpL, CpV, 0, 0, 0, 0)
            ' A failed CalcSteam1 skips the band. Its ErrNum stays nonzero, so the reset below
            ' sets both outputs to the marker.
            If ErrNum = 0 Then  ' ice (or saturated liquid)
                ST = GetST(0, -1, PTripleSI, CErr, False, 0)
                CpS = GetHCapacIce(ST, ErrNum)
                If ErrNum = 0 Then
                    If Not IsValMissing(CpS) Then
                        CpW = GetInterpol(CpL, CpS, PC, PTripleSI, P)
                    End If
                End If
                ' Below IAPWS-IF97 region 1
                CpSg = GetHCapacISteam(ST, ErrNum)
                If ErrNum = 0 Then
                    If Not IsValMissing(CpSg) Then
                        CPg = GetInterpol(CpV, CpSg, PC, PTripleSI, P)
                    End If
                End If
            End If
        Else ' P <= PTripleSI
            ST = GetST(0, -1, P, CErr, False, 0)
            CpW = GetHCapacIce(ST, ErrNum)
            CPg = GetHCapacISteam(ST, ErrNum)
        End If
        ' A nonzero ErrNum sets both outputs to 8.0E+29, matching the missing-value contract
        ' described in the header.
        If ErrNum Then CpW = 8.0E+29 : CPg = 8.0E+29
ErrHand:
        GetHCapacWater1 = CpW
    End Function

    ''' <summary>
    ''' Temperature counterpart of GetHCapacWater1, with the same bands as GetEntroWater2.
    ''' CalcSteam2X is used at or above ST1, interpolation runs against TTripleSI inside the
    ''' one-kelvin band, and ice and ideal-gas steam at T are used below it.
    ''' </summary>
    Function GetHCapacWater2(ByVal T As Double, ByRef CPg As Double,
                             ByRef ErrNum As Integer) As Double
        '-----------------------------------------------------------------------------------
        Dim CpW As Double = 8.0E+29 : CPg = 8.0E+29 : ErrNum = 0
        '--------------------------------------------------------------------------
        ' Start on Ice side, with one step width K increments towards the IAPWS-IF97 minimum isobar
        Dim TTripleSI As Double = GetWaterMinT() : Dim ST1 As Double = TTripleSI + 1
        Dim CpL As Double, CpV As Double
        Dim CpS As Double, CpSg As Double
        On Error GoTo ErrHand
        If T >= ST1 Then  ' Check input temp
            ErrNum = CalcSteam2X(T, 0, 0, 0, 0, 0, CpW, CPg, 0, 0)
        ElseIf T > TTripleSI Then  '   Interpolate between TTripleSI and ST1
            ' IAPWS-IF97 region 2 at ST1
            ErrNum = CalcSteam2X(ST1, 0, 0, 0, 0, 0, CpL, CpV, 0, 0)
            If ErrNum = 0 Then  ' ice (or saturated liquid)
                CpS = GetHCapacIce(TTripleSI, ErrNum)
                If ErrNum = 0 Then
                    If Not IsValMissing(CpS) Then
                        CpW = GetInterpol(CpL, CpS, ST1, TTripleSI, T)
                    End If
                End If
                ' Below IAPWS-IF97 region 1
                CpSg = GetHCapacISteam(TTripleSI, ErrNum) ' steam (or saturated steam)
                If ErrNum = 0 Then
                    If Not IsValMissing(CpSg) Then
                        CPg = GetInterpol(CpV, CpSg, ST1, TTripleSI, T)
                    End If
                End If
            Else : ErrNum = 1
            End If
        Else ' T <= TTripleSI
            CpW = GetHCapacIce(T, ErrNum)
            CPg = GetHCapacISteam(T, ErrNum)
        End If
        If ErrNum Then CpW = 8.0E+29 : CPg = 8.0E+29
ErrHand:
        GetHCapacWater2 = CpW
    End Function

    ''' <summary>
    ''' Single-phase heat capacity at T and P, following the logic of GetEntroWater3 and returning X
    ''' as its phase indicator. Unlike that function, PC here is evaluated at ST1, not at 273.15 K.
    ''' </summary>
    Function GetHCapacWater3(ByVal T As Double, ByVal P As Double,
                             ByRef X As Double, ByRef ErrNum As Integer) As Double
        '-----------------------------------------------------------------------------------
        Dim CpW As Double = 8.0E+29 : Dim CpS As Double : ErrNum = 0
        '--------------------------------------------------------------------------
        ' Start on Ice side, with one step width K increments towards the IAPWS-IF97 minimum isobar
        Dim TTripleSI As Double = GetWaterMinT() : Dim ST1 As Double = TTripleSI + 1
        Dim PTripleSI As Double = GetWaterMinP() : Dim PC As Double : Dim LQ As Double
        PC = GetSP(0, -2, ST1, False, False, 0)
        Dim CpT As Double
        On Error GoTo ErrHand
        If T >= ST1 Then ' Check input temp
            If P > PTripleSI Then  ' Check input pressure
                ErrNum = CalcSteam3X(P, T, 0, X, 0, CpW, 0, 0)
            Else
                CpW = GetHCapacISteam(T, ErrNum) ' steam Cp or saturated steam
                X = 0
            End If
        ElseIf T > TTripleSI Then '   Interpolate between TTripleSI and ST1
            ' along the given isobar
            If P > PC Then
                ErrNum = CalcSteam3X(P, ST1, 0, LQ, 0, CpS, 0, 0)
            Else
                CpS = GetHCapacISteam(ST1, ErrNum)
                LQ = 0
            End If
            If ErrNum = 0 Then
                If LQ < 0.5 Then '  steam
                    CpT = GetHCapacISteam(TTripleSI, ErrNum)
                Else '      ice (or saturated liquid)
                    CpT = GetHCapacIce(TTripleSI, ErrNum)
                End If
                ' Only the missing-value test guards this interpolation. An ErrNum set by the
                ' endpoint call is still caught by the reset after the If block.
                If Not IsValMissing(CpT) Then
                    CpW = GetInterpol(CpS, CpT, ST1, TTripleSI, T)
                End If
                X = LQ
            End If
        Else  '    T <= TTriplePoint (including 0 Kelvin and 0 Pascal)
            ' For a PTVT State, it finds the nearest equilibrium point to fix the Phase
            Dim DT As Double = T, DP As Double = P
            FindNearestEquiPoint(2, DT, DP, ErrNum)
            ' The rule matches GetEntroWater3: below the equilibrium pressure is vapour with X =
            ' 0, and otherwise ice with X = 1.
            If IsLTZero(P - DP) Then
                CpW = GetHCapacISteam(T, ErrNum) ' saturated steam
                X = 0
            Else
                CpW = GetHCapacIce(T, ErrNum) ' ice
                X = 1
            End If
        End If
        If ErrNum Then CpW = 8.0E+29
ErrHand:
        GetHCapacWater3 = CpW
    End Function

    ''' <summary>
    ''' Ice heat capacity in kJ/kg-K as the linear fit 0.0067·T + 0.2505. At 273.15 K this gives
    ''' 1.830 + 0.2505 = 2.081. T outside 0 &lt; T &lt;= 273.15 returns the marker with code 4 or
    ''' 31.
    ''' </summary>
    Function GetHCapacIce(ByVal T As Double, ByRef ErrNum As Integer) As Double
        GetHCapacIce = 8.0E+29 : ErrNum = 0
        On Error GoTo ErrHand
        If T <= 0.0 Then
            ErrNum = 4 ' Unable to complete function evaluation.
        ElseIf T > 273.15 Then
            ErrNum = 31 ' Temperature is out of range, 0 < T <= 273.15 K.
        End If

        If ErrNum = 0 Then GetHCapacIce = 0.0067 * T + 0.2505
ErrHand:
    End Function

    ''' <summary>
    ''' Starts from 0, not the marker. On failure it returns whatever GetApiHCapacIGas left, without
    ''' dividing by 1000.
    ''' </summary>
    Function GetHCapacISteam(ByVal T As Double, ByRef ErrNum As Integer) As Double
        GetHCapacISteam = 0
        On Error GoTo ErrHand
        GetHCapacISteam = GetApiHCapacIGas("Steam", T, ErrNum) 'it has units of J/kg-K
        If ErrNum = 0 Then GetHCapacISteam = GetHCapacISteam / 1000
ErrHand:
    End Function

    ''' <summary>
    ''' Ideal-gas heat capacity in J/kg-K from ReadTab7A1_2 constants and GetApiEq7A1_1_2. Outside a
    ''' nonzero table range, the value is clamped by evaluating at Tmin or Tmax in place of T. Only
    ''' the Tmax case also changes ErrOut.
    ''' </summary>
    Function GetApiHCapacIGas(ByVal strDtbName As String, ByVal T As Double, ByRef ErrOut As Integer) As Double
        GetApiHCapacIGas = 0
        Dim MW As Double, TC As Double, PC As Double, VC As Double
        Dim AWT As Double, APW As Double, ARW As Double
        Dim Tmin As Double, Tmax As Double
        Dim ApiName As String
        Dim PLim As Double, LQ As Double, CpX As Double
        '-----------------------------------------------------------------------
        If IsLEZero(T) Then ErrOut = 101 : Exit Function

        ApiName = GetApiName(strDtbName)
        ErrOut = ReadTab7A1_2(2, ApiName, MW, TC, PC, VC, AWT, APW, ARW, Tmin, Tmax)
        If ErrOut Then Exit Function

        GetApiHCapacIGas = GetApiEq7A1_1_2(TC, PC, VC, AWT, APW, T)
        If IsNonZero(Tmin) Then
            If IsLTZero(T - Tmin) Then GetApiHCapacIGas = GetApiEq7A1_1_2(TC, PC, VC, AWT, APW, Tmin)
        End If
        If IsNonZero(Tmax) Then
            If IsGTZero(T - Tmax) Then
                GetApiHCapacIGas = GetApiEq7A1_1_2(TC, PC, VC, AWT, APW, Tmax)
                PLim = 1228.1818181818182
                ' Above Tmax, ErrOut becomes the status of CalcSteam3X at the fixed pressure PLim.
                ' Its LQ and CpX outputs are discarded.
                ErrOut = CalcSteam3X(PLim, T, 0, LQ, 0, CpX, 0, 0)
            End If
        End If
    End Function

    ''' <summary>
    ''' Shomate Cp with T in kilokelvin. At Tgas = 1000 K, T = 1 and Cp is about 20.7861, so 20786.1
    ''' is returned. Tgas = 0 divides by zero in the E term.
    ''' </summary>
    Function GetArgonCP(ByVal Tgas As Double, ByVal A As Double, ByVal B As Double, ByVal C As Double, ByVal D As Double, ByVal E As Double) As Double
        '-----------------------------------------------------------------------------------------------
        Dim Cp As Double, T As Double = Tgas / 1000
        'CP (J/mol*K) = A + B*T + C*T^2 + D*T^3 + E/T^2  (Shomate equation)
        Cp = A + B * T + C * T ^ 2 + D * T ^ 3 + E / T ^ 2
        Return Cp * 1000
    End Function

    ''' <summary>
    ''' Shomate enthalpy with T in kilokelvin. H is subtracted as the reference offset, and with
    ''' this coefficient set it is 0.
    ''' </summary>
    Function GetArgonEnth(ByVal Tgas As Double, ByVal A As Double, ByVal B As Double, ByVal C As Double, ByVal D As Double, ByVal E As Double, ByVal F As Double, ByVal G As Double, ByVal H As Double) As Double
        Dim Enth As Double, T As Double = Tgas / 1000
        ' delH(T) (kJ/mol) = AT + BT2/2 + CT3/3 + DT4/4 - E/T + F - H
        Enth = A * T + B * T ^ 2 / 2 + C * T ^ 3 / 3 + D * T ^ 4 / 4 - E / T + F - H
        Return Enth * 1000
    End Function

    ''' <summary>
    ''' Shomate entropy with T in kilokelvin. At Tgas = 1000 K the logarithm is 0 and the result is
    ''' about G, so about 179999 after scaling. Tgas must be positive for Math.Log.
    ''' </summary>
    Function GetArgonEntro(ByVal Tgas As Double, ByVal A As Double, ByVal B As Double, ByVal C As Double, ByVal D As Double, ByVal E As Double, ByVal F As Double, ByVal G As Double) As Double
        Dim T As Double = Tgas / 1000, Entro As Double
        'Entropy / (J/mol*K) =  A*log(T) + B*T + C*T**2/2 + D*T**3/3
        ' - E / (2*T**2) + G
        Entro = A * System.Math.Log(T) + B * T + C * T ^ 2 / 2 + D * T ^ 3 / 3 - E / (2 * T ^ 2) + G
        Return Entro * 1000
    End Function

End Module
End Namespace
