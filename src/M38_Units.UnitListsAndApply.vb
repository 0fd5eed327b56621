' Maps integer indexes to unit codes for each physical quantity, maps unit codes to readable
' descriptions, and classifies a rate unit as mass, molar, volume or count based. BasicUnitFactors
' fills the module-level factors (uFact*, uRefT, uRefP) that every conversion routine here reads.
' UnitsBDT uses them to move the shared BDT data set between user units and basic SI, handing each
' item to an ApplyUnits_* routine. ApplyMonteCarlo builds on that: it converts BDT to basic SI,
' perturbs measured inputs, converts back, and then restores saved values from OldBDT.
Namespace Torlafen.Net
Partial Module M38_Units

    ''' <summary>
    ''' Returns a description for a mole unit code, or an empty string for any code it does not
    ''' list. Two spellings share each description, so "MOL" and "GMOLE" both give "mole".
    ''' </summary>
    Public Function GetMoleDesc(ByVal TheUnit As String) As String
        Dim desc As String
        desc = ""

        Select Case TheUnit
            Case "MOL" : desc = "mole"
            Case "GMOLE" : desc = "mole"
            Case "KMOL" : desc = "kilomole"
            Case "KGMOLE" : desc = "kilomole"
            Case "LBMOLE" : desc = "pound mole"
        End Select

        Return desc

    End Function

    ''' <summary>
    ''' Returns the volume unit code at index i. Any index outside 1 to 9 gives an empty string,
    ''' which marks the end of the list.
    ''' </summary>
    Public Function VoluUnits(ByVal i As Integer) As String
        Dim Sm As String
        Sm = ""
        Select Case i
            Case 1 : Sm = "M^3"
            Case 2 : Sm = "MM^3"
            Case 3 : Sm = "CM^3"
            Case 4 : Sm = "DM^3"
            Case 5 : Sm = "FT^3"
            Case 6 : Sm = "CFT"
            Case 7 : Sm = "GAL"
            Case 8 : Sm = "BBL"
            Case 9 : Sm = "1000M^3"
        End Select
        Return Sm
    End Function

    ''' <summary>
    ''' Only index 1 gives a code ("1"). Every other index returns an empty string, so the count
    ''' list has a single entry.
    ''' </summary>
    Public Function CountUnits(ByVal i As Integer) As String
        Dim Sm As String
        Sm = ""
        Select Case i
            Case 1 : Sm = "1"
        End Select
        Return Sm
    End Function


    ''' <summary>
    ''' The time list holds 15 codes, several of them alternate spellings of the same period, such
    ''' as "S" and "SEC" or "H" and "HR". Indexes outside 1 to 15 return an empty string.
    ''' </summary>
    Public Function TimeUnits(ByVal i As Integer) As String
        Dim Sm As String
        Sm = ""
        Select Case i
            Case 1 : Sm = "S"
            Case 2 : Sm = "SEC"
            Case 3 : Sm = "MIN"
            Case 4 : Sm = "H"
            Case 5 : Sm = "HR"
            Case 6 : Sm = "D"
            Case 7 : Sm = "DAY"
            Case 8 : Sm = "WK"
            Case 9 : Sm = "TYDEN"
            Case 10 : Sm = "MON"
            Case 11 : Sm = "MESIC"
            Case 12 : Sm = "Q"
            Case 13 : Sm = "KV"
            Case 14 : Sm = "YR"
            Case 15 : Sm = "ROK"
        End Select
        Return Sm
    End Function

    Public Function ConcUnits(ByVal i As Integer) As String
        Dim Sm As String
        Sm = ""
        Select Case i
            Case 1 : Sm = "%"
            Case 2 : Sm = "%/100"
            Case 3 : Sm = "PPT"
            Case 4 : Sm = "PPM"
        End Select
        Return Sm
    End Function

    ''' <summary>
    ''' Reuses the concentration list, so wetness offers the same four codes at the same indexes.
    ''' </summary>
    Public Function WetnUnits(ByVal i As Integer) As String
        Return ConcUnits(i)
    End Function

    ''' <summary>
    ''' Index order is C, K, F, R. Index 5 or above, and anything below 1, returns an empty string.
    ''' </summary>
    Public Function TempUnits(ByVal i As Integer) As String
        Dim Sm As String
        Sm = ""
        Select Case i
            Case 1 : Sm = "C"
            Case 2 : Sm = "K"
            Case 3 : Sm = "F"
            Case 4 : Sm = "R"
        End Select
        Return Sm
    End Function

    ''' <summary>
    ''' Holds 27 pressure codes, with gauge forms such as "KPAG" and "BARG" listed separately from
    ''' their absolute forms. Out-of-range indexes give an empty string.
    ''' </summary>
    Public Function PresUnits(ByVal i As Integer) As String
        Dim Sm As String
        Sm = ""
        Select Case i
            Case 1 : Sm = "KPA"
            Case 2 : Sm = "KPAG"
            Case 3 : Sm = "MPA"
            Case 4 : Sm = "MPAG"
            Case 5 : Sm = "MBAR"
            Case 6 : Sm = "PA"
            Case 7 : Sm = "PAG"
            Case 8 : Sm = "HPA"
            Case 9 : Sm = "BAR"
            Case 10 : Sm = "BARG"
            Case 11 : Sm = "ATM"
            Case 12 : Sm = "ATA"
            Case 13 : Sm = "KG/CM2"
            Case 14 : Sm = "KG/CM2G"
            Case 15 : Sm = "BA"
            Case 16 : Sm = "D/CM2"
            Case 17 : Sm = "PSIA"
            Case 18 : Sm = "PSI"
            Case 19 : Sm = "PSIG"
            Case 20 : Sm = "PSF"
            Case 21 : Sm = "TORR"
            Case 22 : Sm = "MMHG"
            Case 23 : Sm = "INHG"
            Case 24 : Sm = "MMH2O"
            Case 25 : Sm = "MH2O"
            Case 26 : Sm = "INH2O"
            Case 27 : Sm = "FTH2O"
        End Select
        Return Sm
    End Function

    ''' <summary>
    ''' Index 1 is "KJ", not the base "J", so list position does not follow unit size.
    ''' </summary>
    Public Function HeatUnits(ByVal i As Integer) As String
        Dim Sm As String
        Sm = ""
        Select Case i
            Case 1 : Sm = "KJ"
            Case 2 : Sm = "J"
            Case 3 : Sm = "MJ"
            Case 4 : Sm = "GJ"
            Case 5 : Sm = "KWH"
            Case 6 : Sm = "MWH"
            Case 7 : Sm = "GWH"
            Case 8 : Sm = "CAL"
            Case 9 : Sm = "KCAL"
            Case 10 : Sm = "MCAL"
            Case 11 : Sm = "GCAL"
            Case 12 : Sm = "KPM"
            Case 13 : Sm = "KGM"
            Case 14 : Sm = "BTU"
            Case 15 : Sm = "FTLB"
        End Select
        Return Sm
    End Function

    ''' <summary>
    ''' Recognizes some codes, such as "LATM" and "GCM", that HeatUnits never returns. "KPM" and
    ''' "KGM" share one description.
    ''' </summary>
    Public Function GetHeatDesc(ByVal TheUnit As String) As String
        Dim desc As String
        desc = ""

        Select Case TheUnit
            Case "J" : desc = "joule"
            Case "KJ" : desc = "kilojoule"
            Case "MJ" : desc = "megajoule"
            Case "GJ" : desc = "gigajoule"
            Case "CAL" : desc = "calorie"
            Case "KCAL" : desc = "kilocalorie"
            Case "MCAL" : desc = "megacalorie"
            Case "GCAL" : desc = "gigacalorie"
            Case "KWH" : desc = "kilowatt-hour"
            Case "MWH" : desc = "megawatt-hour"
            Case "GWH" : desc = "gigawatt-hour"
            Case "LATM" : desc = "liter-atmosphera"
            Case "GCM" : desc = "gram-centimeter"
            Case "KPM" : desc = "kilopond-meter"
            Case "KGM" : desc = "kilopond-meter"
            Case "FTLB" : desc = "foot-pound"
            Case "BTU" : desc = "british thermal unit"
        End Select

        Return desc

    End Function

    ''' <summary>
    ''' Energy uses the heat list and heat descriptions unchanged, so the two quantities always
    ''' offer identical codes.
    ''' </summary>
    Public Function EnerUnits(ByVal i As Integer) As String
        Return HeatUnits(i)
    End Function

    Public Function GetEnerDesc(ByVal TheUnit As String) As String
        Return GetHeatDesc(TheUnit)
    End Function

    Public Function SpenUnits(ByVal i As Integer) As String
        Dim Sm As String
        Sm = ""
        Select Case i
            Case 1 : Sm = "J/KG"
            Case 2 : Sm = "KJ/KG"
            Case 3 : Sm = "J/G"
            Case 4 : Sm = "CAL/G"
            Case 5 : Sm = "KCAL/KG"
            Case 6 : Sm = "BTU/LB"
        End Select
        Return Sm
    End Function

    ''' <summary>
    ''' Returns an empty string for any code not among the six listed in SpenUnits.
    ''' </summary>
    Public Function GetSpenDesc(ByVal TheUnit As String) As String
        Dim desc As String
        desc = ""

        Select Case TheUnit
            Case "J/KG" : desc = "joule / kilogram"
            Case "KJ/KG" : desc = "kilojoule / kilogram"
            Case "J/G" : desc = "joule / gram"
            Case "CAL/G" : desc = "calorie / gram"
            Case "KCAL/KG" : desc = "kilocalorie / kilogram"
            Case "BTU/LB" : desc = "british thermal unit / pound"
        End Select

        Return desc
    End Function

    Public Function LengUnits(ByVal i As Integer) As String
        Dim Sm As String
        Sm = ""
        Select Case i
            Case 1 : Sm = "M"
            Case 2 : Sm = "MM"
            Case 3 : Sm = "CM"
            Case 4 : Sm = "DM"
            Case 5 : Sm = "IN"
            Case 6 : Sm = "FT"
            Case 7 : Sm = "YD"
        End Select
        Return Sm
    End Function

    ''' <summary>
    ''' Roughness uses the length codes at the same indexes, so index 2 gives "MM" for both.
    ''' </summary>
    Public Function RoughUnits(ByVal i As Integer) As String
        Return LengUnits(i)
    End Function

    Public Function DensUnits(ByVal i As Integer) As String
        Dim Sm As String
        Sm = ""
        Select Case i
            Case 1 : Sm = "KG/M^3"
            Case 2 : Sm = "G/CM^3"
            Case 3 : Sm = "G/CCM"
            Case 4 : Sm = "T/M^3"
            Case 5 : Sm = "LB/GAL"
            Case 6 : Sm = "LB/FT^3"
            Case 7 : Sm = "LB/CFT"
            Case 8 : Sm = "LB/BBL"
            Case 9 : Sm = "KG/BBL"
            Case 10 : Sm = "T/BBL"
        End Select
        Return Sm
    End Function

    ''' <summary>
    ''' Indexes 3 and 4 are two spellings of one unit, differing only in "S" versus "SEC".
    ''' </summary>
    Public Function ViscUnits(ByVal i As Integer) As String
        Dim Sm As String
        Sm = ""
        Select Case i
            Case 1 : Sm = "PAS"
            Case 2 : Sm = "KG/M/S"
            Case 3 : Sm = "LB/FT/S"
            Case 4 : Sm = "LB/FT/SEC"
        End Select
        Return Sm
    End Function

    Public Function HTCUnits(ByVal i As Integer) As String
        Dim Sm As String
        Sm = ""
        Select Case i
            ' Index 1 comes from BaseUnit("HTC") rather than a literal, so it follows whatever
            ' that function returns. Index 2 is fixed.
            Case 1 : Sm = BaseUnit("HTC")
            Case 2 : Sm = "KJ/S/M^2/K"
        End Select
        Return Sm
    End Function

    ''' <summary>
    ''' Describes more codes than HTCUnits can return. Any code not listed gives an empty string.
    ''' </summary>
    Public Function GetHTCDesc(ByVal TheUnit As String) As String
        Dim desc As String
        desc = ""

        Select Case TheUnit
            Case "J/S/M^2/K" : desc = "Watt per sq-meter Kelvin"
            Case "J/S/CM^2/K" : desc = "Watt per sq-centimeter Kelvin"
            Case "KJ/S/M^2/K" : desc = "Kilowatt per sq-meter Kelvin"
            Case "CAL/S/CM^2/K" : desc = "Calorie per per second sq-centimeter Kelvin"
            Case "KCAL/HR/M^2/K" : desc = "Kiloalorie per per hour sq-meter Kelvin"
            Case "KCAL/HR/FT^2/K" : desc = "Kiloalorie per per hour sq-foot Kelvin"
            Case "BTU/S/FT^2/R" : desc = "BTU per per second sq-foot Rankine"
            Case "BTU/HR/FT^2/R" : desc = "BTU per per hour sq-foot Rankine"
        End Select

        Return desc

    End Function

    ''' <summary>
    ''' Passes RateUnit to GetMassUnit and checks the returned unit against type "M". The three
    ''' functions that follow repeat this pattern with types "ML", "VL" and "CT".
    ''' </summary>
    Public Function IsMassBalance(ByVal RateUnit As String) As Boolean
        Dim SI As String
        Dim TimeU As String
        TimeU = ""
        SI = GetMassUnit(RateUnit, TimeU)
        If IsThisUnitType(SI, "M") Then
            IsMassBalance = True : Exit Function
        End If
        IsMassBalance = False
    End Function

    Public Function IsMolarBalance(ByVal RateUnit As String) As Boolean
        Dim SI As String
        Dim TimeU As String
        TimeU = ""
        SI = GetMassUnit(RateUnit, TimeU)
        If IsThisUnitType(SI, "ML") Then
            IsMolarBalance = True : Exit Function
        End If
        IsMolarBalance = False
    End Function

    Public Function IsVoluBalance(ByVal RateUnit As String) As Boolean
        Dim SI As String
        Dim TimeU As String
        TimeU = ""
        SI = GetMassUnit(RateUnit, TimeU)
        ' Both ReplaceCode calls are applied before the type check so that a rate written with
        ' "M3" or "FT3" is tested the same way as one with "M^3" or "FT^3".
        SI = ReplaceCode(SI, "M3", "M^3")
        SI = ReplaceCode(SI, "FT3", "FT^3")
        If IsThisUnitType(SI, "VL") Then
            IsVoluBalance = True : Exit Function
        End If
        IsVoluBalance = False
    End Function

    Public Function IsCountBalance(ByVal RateUnit As String) As Boolean
        Dim SI As String
        Dim TimeU As String
        TimeU = ""
        SI = GetMassUnit(RateUnit, TimeU)
        If IsThisUnitType(SI, "CT") Then
            IsCountBalance = True : Exit Function
        End If
        IsCountBalance = False
    End Function

    ''' <summary>
    ''' Takes one unit code per quantity and writes the matching conversion factors into
    ''' module-level variables. Temperature and pressure also get reference offsets (uRefT, uRefP),
    ''' because their scales do not share a zero with SI.
    ''' </summary>
    Public Sub BasicUnitFactors(ByVal RU As String, ByVal CU As String, ByVal TU As String, ByVal PU As String, ByVal XU As String, ByVal HU As String, ByVal LU As String, ByVal DU As String, ByVal DVU As String, ByVal VU As String, ByVal SEU As String)
        Dim SI As String
        Dim TimeU As String
        SI = ""
        TimeU = ""

        'rate
        SI = GetMassUnit(RU, TimeU)
        ' Each getter is called with 0 as its value argument and handed the module factor variable
        ' for its quantity.
        Call GetKgPerSec(RU, 0, uFactMF)
        'concentration
        Call GetFraction(CU, 0, uFactC)
        'heat
        Call GetJoule(HU, 0, uFactH)
        'volume
        Call GetM3(VU, 0, uFactV)
        'temperature
        Call GetKelvin(TU, 0, uRefT, uFactT)
        'pressure
        Call GetPascal(PU, 0, uRefP, uFactP)
        'fraction
        Call GetFraction(XU, 0, uFactX)
        'length
        Call GetMeter(LU, 0, uFactL)
        'density
        Call GetKgPerM3(DU, 0, uFactD)
        'viscosity
        Call GetPascalSec(DVU, 0, uFactDV)
        'spec energy
        Call GetJoulePerKg(SEU, 0, uFactSE)

        'Rate solver
        uFactTM = GetTimeMult(TimeU)
        ' Combines the mass factor with the time multiplier. With uFactMF = 2 and uFactTM = 3,
        ' uFactM becomes 6 and uFactHF becomes uFactH / 3. TimeU is handed to GetMassUnit before
        ' GetTimeMult reads it, so that call must stay ahead of this step.
        uFactM = uFactMF * uFactTM
        uFactHF = uFactH / uFactTM

    End Sub

    ''' <summary>
    ''' Does nothing unless G_MonteCarlo is set. Perturbation runs with BDT in basic SI and absolute
    ''' errors, so each MErr is on the same scale as its InV when GetMonteCarlo uses them.
    ''' </summary>
    Public Sub ApplyMonteCarlo(ByRef OldBDT As TypeBDT)
        If Not G_MonteCarlo Then Exit Sub
        If UnitsBDT(True, True) = False Then Call ErrBeep() : Exit Sub

        BDT.BasicSI = True
        Dim StrmPos As Integer, CompPos As Integer

        ' Every stream's InV is passed to GetMonteCarlo whatever its type, with the type supplied
        ' as an argument. Concentrations are perturbed only where they are needed and marked
        ' ValTP.M.
        For StrmPos = 1 To BDT.Strm.n
            BDT.Strm.InV(StrmPos) = GetMonteCarlo(BDT.Strm.MErr(StrmPos), BDT.Strm.Tp(StrmPos), BDT.Strm.InV(StrmPos))
            If AreConcsNeeded(StrmPos) Then
                For CompPos = 1 To BDT.C.n
                    If BDT.C.Tp(StrmPos, CompPos) = ValTP.M Then
                        BDT.C.InV(StrmPos, CompPos) = GetMonteCarlo(BDT.C.MErr(StrmPos, CompPos), BDT.C.Tp(StrmPos, CompPos), BDT.C.InV(StrmPos, CompPos))
                    End If
                Next
            End If
        Next

        For StrmPos = 1 To BDT.T.n
            If BDT.T.Tp(StrmPos) = ValTP.M Then
                BDT.T.InV(StrmPos) = GetMonteCarlo(BDT.T.MErr(StrmPos), BDT.T.Tp(StrmPos), BDT.T.InV(StrmPos))
            End If
        Next

        For StrmPos = 1 To BDT.P.n
            If BDT.P.Tp(StrmPos) = ValTP.M Then
                BDT.P.InV(StrmPos) = GetMonteCarlo(BDT.P.MErr(StrmPos), BDT.P.Tp(StrmPos), BDT.P.InV(StrmPos))
            End If
        Next

        ' Runs up to n + nViX, so the extra entries counted by nViX are perturbed too. The
        ' auxiliary loop below does the same with nViA.
        For StrmPos = 1 To BDT.X.n + BDT.nViX
            If BDT.X.Tp(StrmPos) = ValTP.M Then
                BDT.X.InV(StrmPos) = GetMonteCarlo(BDT.X.MErr(StrmPos), BDT.X.Tp(StrmPos), BDT.X.InV(StrmPos))
            End If
        Next

        For StrmPos = 1 To BDT.Eps.n
            If BDT.Eps.Tp(StrmPos) = ValTP.M Then
                BDT.Eps.InV(StrmPos) = GetMonteCarlo(BDT.Eps.MErr(StrmPos), BDT.Eps.Tp(StrmPos), BDT.Eps.InV(StrmPos))
            End If
        Next

        For StrmPos = 1 To BDT.A.n + BDT.nViA
            If BDT.A.Tp(StrmPos) = ValTP.M Then
                BDT.A.InV(StrmPos) = GetMonteCarlo(BDT.A.MErr(StrmPos), BDT.A.Tp(StrmPos), BDT.A.InV(StrmPos))
            End If
        Next

        'restore old values
        If UnitsBDT(False, False) = False Then Call ErrBeep() : Exit Sub
        ' Runs only after BDT is back in user units, so values taken from OldBDT are restored on
        ' the same basis.
        Call RestoreValues(OldBDT, True)
        Call RestorePostprocVals(OldBDT)
        BDT.BasicSI = False

    End Sub

    ''' <summary>
    ''' Converts all of BDT in one direction, to basic SI when ToBasicSI is True and back otherwise.
    ''' Returns True only if every loop finishes. Any runtime error jumps to Err_Renamed and the
    ''' function returns the default False.
    ''' </summary>
    Public Function UnitsBDT(ByVal ToBasicSI As Boolean, ByVal ToAbsError As Boolean) As Boolean
        Dim StrmPos As Integer, UnitPos As Integer, NamePos As Integer
        On Error GoTo Err_Renamed
        For StrmPos = 1 To BDT.Strm.n
            Call ApplyUnits_Strm(StrmPos, ToBasicSI, ToAbsError)
        Next

        ' Starts at index 0, but the guard below leaves the loop at once when there are no nodes.
        ' Only nodes with HyN = 1 have their HyH scaled by the length factor.
        For NamePos = 0 To BDT.Node.n
            If BDT.Node.n = 0 Then Exit For
            If BDT.Node.HyN(NamePos) = 1 Then
                BDT.Node.HyH(NamePos) = RecalcVAL(BDT.Node.HyH(NamePos), uFactL, 0, ToBasicSI)
            End If
        Next

        For StrmPos = 1 To BDT.Reac.n
            ' Reaction heat is scaled by heat per mass unit. With uFactH = 1000 and uFactM = 2,
            ' the factor used is 500.
            BDT.Reac.Heat(StrmPos) = RecalcVAL(BDT.Reac.Heat(StrmPos), uFactH / uFactM, 0, ToBasicSI)
        Next
        For StrmPos = 1 To BDT.RNode.n
            Call ApplyUnits_RExtent(StrmPos, ToBasicSI)
        Next

        For StrmPos = 1 To BDT.T.n
            Call ApplyUnits_Temp(StrmPos, ToBasicSI, ToAbsError)
        Next

        For StrmPos = 1 To BDT.P.n
            Call ApplyUnits_Pres(StrmPos, ToBasicSI, ToAbsError)
        Next

        ' Bound comes from UBound of the ID array rather than X.n, so every allocated slot is
        ' converted. The auxiliary loop below does the same.
        For StrmPos = 1 To UBound(BDT.X.ID)
            Call ApplyUnits_Wetn(StrmPos, ToBasicSI, ToAbsError)
        Next

        For StrmPos = 1 To BDT.Eps.n
            Call ApplyUnits_Eps(StrmPos, ToBasicSI, ToAbsError)
        Next

        For StrmPos = 1 To UBound(BDT.A.ID)
            Call ApplyUnits_Aux(StrmPos, ToBasicSI, ToAbsError)
        Next

        For UnitPos = 1 To BDT.F.n
            ' Int truncates the filter type code, so 2.7 is treated as 2 (lead lag). Types 2 and 3
            ' have coefficients 3 and 4 cleared on every call, whichever direction the conversion
            ' runs. Type 1 is left as is.
            If Int(BDT.F.Coef(UnitPos, 0)) = 1 Then 'FIRST ORDER
            ElseIf Int(BDT.F.Coef(UnitPos, 0)) = 2 Then 'LEAD LAG
                BDT.F.Coef(UnitPos, 3) = 0 : BDT.F.Coef(UnitPos, 4) = 0 'CONST TIMES
            ElseIf Int(BDT.F.Coef(UnitPos, 0)) = 3 Then 'SEC ORDER
                BDT.F.Coef(UnitPos, 3) = 0 : BDT.F.Coef(UnitPos, 4) = 0 'CONST TIMES
            End If
        Next

        For StrmPos = 1 To BDT.Exch.n
            Call ApplyUnits_Exch(StrmPos, ToBasicSI)
        Next

        ' Records the current basis only after every item has been converted. An error skips this
        ' line, so the flag keeps its earlier value.
        BDT.BasicSI = ToBasicSI
        UnitsBDT = True : Exit Function

Err_Renamed:
        If Err.Number <> 0 Then Call ErrBeep()

    End Function

    ''' <summary>
    ''' Picks one factor for the stream and applies it to the value, error and result fields. Energy
    ''' streams take precedence, then stock-by-mass streams. Every other stream uses the mass-flow
    ''' factor multiplied by BDT.StockFact.
    ''' </summary>
    Public Sub ApplyUnits_Strm(ByVal StrmPos As Integer, ByVal ToBasicSI As Boolean, ByVal ToAbsError As Boolean)
        Dim FactorFromSI As Double, TU As String
        FactorFromSI = 1 : TU = ""
        If BDT.EnS(StrmPos) = 1 Then 'energy stream
            FactorFromSI = uFactHF
        ElseIf BDT.StS(StrmPos) = 1 Then 'stock by mass
            FactorFromSI = GetStreamFact("M", StrmPos, TU)
        Else 'mass
            FactorFromSI = GetStreamFact("MF", StrmPos, TU)
            FactorFromSI = FactorFromSI * BDT.StockFact
        End If


        'mass
        BDT.Strm.MErr(StrmPos) = RecalcERR(BDT.Strm.MErr(StrmPos), BDT.Strm.Tp(StrmPos), BDT.Strm.InV(StrmPos), FactorFromSI, ToBasicSI, ToAbsError)
        BDT.Strm.InV(StrmPos) = RecalcVAL(BDT.Strm.InV(StrmPos), FactorFromSI, 0, ToBasicSI)
        BDT.Strm.OutV(StrmPos) = RecalcVAL(BDT.Strm.OutV(StrmPos), FactorFromSI, 0, ToBasicSI)
        BDT.Strm.AbsErr(StrmPos) = RecalcAbsErr(BDT.Strm.AbsErr(StrmPos), FactorFromSI, ToBasicSI)

        'diameter
        If IsGTZero(BDT.SDiam(StrmPos).Val) Then
            BDT.SDiam(StrmPos).Val = RecalcVAL(BDT.SDiam(StrmPos).Val, uFactL, 0, ToBasicSI)
        End If

        'length diameter
        If BDT.HyS(StrmPos) = 1 Then
            BDT.LPipe(StrmPos) = RecalcVAL(BDT.LPipe(StrmPos), uFactL, 0, ToBasicSI)
            BDT.DPipe(StrmPos) = RecalcVAL(BDT.DPipe(StrmPos), uFactL, 0, ToBasicSI)
        End If

        'concentrations
        If AreConcsNeeded(StrmPos) Then
            ' Converts every component with the single concentration factor uFactC. The same order
            ' as above applies: the error first, while InV is still unconverted.
            For CompPos As Integer = 1 To BDT.C.n
                BDT.C.MErr(StrmPos, CompPos) = RecalcERR(BDT.C.MErr(StrmPos, CompPos), BDT.C.Tp(StrmPos, CompPos), BDT.C.InV(StrmPos, CompPos), uFactC, ToBasicSI, ToAbsError)
                BDT.C.InV(StrmPos, CompPos) = RecalcVAL(BDT.C.InV(StrmPos, CompPos), uFactC, 0, ToBasicSI)
                BDT.C.OutV(StrmPos, CompPos) = RecalcVAL(BDT.C.OutV(StrmPos, CompPos), uFactC, 0, ToBasicSI)
                BDT.C.AbsErr(StrmPos, CompPos) = RecalcAbsErr(BDT.C.AbsErr(StrmPos, CompPos), uFactC, ToBasicSI)
            Next
        End If

    End Sub


    ''' <summary>
    ''' Values are passed uRefT as their reference offset. The error and absolute error get only the
    ''' scale factor uFactT, so a temperature tolerance is scaled but never shifted.
    ''' </summary>
    Public Sub ApplyUnits_Temp(ByVal TempPos As Integer, ByVal ToBasicSI As Boolean, ByVal ToAbsError As Boolean)
        BDT.T.MErr(TempPos) = RecalcERR(BDT.T.MErr(TempPos), BDT.T.Tp(TempPos), BDT.T.InV(TempPos), uFactT, ToBasicSI, ToAbsError)
        BDT.T.InV(TempPos) = RecalcVAL(BDT.T.InV(TempPos), uFactT, uRefT, ToBasicSI)
        BDT.T.OutV(TempPos) = RecalcVAL(BDT.T.OutV(TempPos), uFactT, uRefT, ToBasicSI)
        BDT.T.AbsErr(TempPos) = RecalcAbsErr(BDT.T.AbsErr(TempPos), uFactT, ToBasicSI)
    End Sub

End Module
End Namespace
