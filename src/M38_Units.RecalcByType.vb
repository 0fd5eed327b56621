' Converts physical values between units, one function per kind of quantity, and builds the unit
' strings the program shows and compares. Most converters follow one pattern: if the unit names
' differ ignoring case, a Get* helper turns the old value into the basic unit, a second call on
' the new unit gives back only that unit's factor through its last argument, and the basic value
' is divided by that factor. Temperature and pressure also subtract an offset. Compound units
' (heat-transfer coefficient, specific volume, specific energy, area) are split at '/' and
' converted piece by piece. RecalcStrapValue picks a converter from the unit's type and uses
' BaseUnit for the basic unit.
Namespace Torlafen.Net
Partial Module M38_Units

    ''' <summary>
    ''' Converts a heat-transfer coefficient with a unit of the form
    ''' energy/time/length^2/temperature, the order GetHtcBaseUnit and GetHtcTaskUnit build, one
    ''' component at a time. Both unit strings are first expanded by GetLongUnit, so a short and a
    ''' long spelling of the same unit compare equal.
    ''' </summary>
    Function RecalcHTC(OldUt As String, NewUt As String, oldVal As Double) As Double
        Dim dV1 As Double, dV2 As Double, dV1Brut As Double, dV2Brut As Double, dV3 As Double, dV3Brut As Double
        Dim sV1 As String = ""
        Dim sV2 As String = ""
        Dim asV1() As String = {}
        Dim asV2() As String = {}

        OldUt = GetLongUnit(OldUt)
        NewUt = GetLongUnit(NewUt)

        ' The result starts as the input, so each early exit returns the value unconverted.
        RecalcHTC = oldVal
        dV1 = oldVal

        If OldUt = NewUt Then Exit Function                                                                             '//All basic value fields are using the same units => no more convertion is needed...

        '================================================================================================================
        LineDemount(OldUt, asV1, "/", "")                                                                               ':Extract the components of the nominator and denominator of the old units
        LineDemount(NewUt, asV2, "/", "")
        ' Units with a different number of '/' parts cannot be matched component by component, so
        ' the value comes back unchanged.
        If UBound(asV1) <> UBound(asV2) Then Exit Function                                                              '//The expected components should be identical...

        '================================================================================================================
        dV1Brut = GetJoulePerSec(asV1(1) & "/" & asV1(2), oldVal, 0)                                                    ':Retrieve the value in its most basic units (joule/sec)
        dV2Brut = GetJoulePerSec(asV2(1) & "/" & asV2(2), 0, dV2)                                                       ':Retrieve the 'correction' factor (e.g. Kilojoule -> 1000)
        If Not IsGTZero(dV2) Then Return dV1Brut                                                                        '//Should not be encountered...

        dV1 = dV1Brut / dV2                                                                                             ':Convert the original value to the new units

        asV1(3) = PrunedText(asV1(3), "^")                                                                              ':Rid of the '^' char within the last component (assumed to be a length unit),
        asV2(3) = PrunedText(asV2(3), "^")                                                                              '..and calculate the proper 'exponant' area factor....
        ' After '^' is removed, the last character, the exponent digit, is dropped to leave the
        ' length unit, so "M^2" becomes "M2" and then "M".
        sV1 = Left(asV1(3), Len(asV1(3)) - 1)
        sV2 = Left(asV2(3), Len(asV2(3)) - 1)
        dV2Brut = GetMeter(sV1, 0, dV3)
        If Not IsGTZero(dV3) Then Return dV1                                                                           '//Should not be encountered...
        ' Dividing by the old length factor squared gives the value per square metre, and
        ' multiplying by the new factor squared gives it per new area unit. From per cm^2 to per
        ' m^2 the factors are 0.01 and 1, so 1 per cm^2 becomes 10000 per m^2.
        dV1 = dV1 / dV3 ^ 2
        dV2Brut = GetMeter(sV2, 0, dV3)
        dV1 = dV1 * dV3 ^ 2
        ' In the HTC layout the fourth component is the temperature unit. RecalcTD with a value of
        ' 1 gives the size of one old degree in new degrees, for example 1.8 from K to F. Dividing
        ' by it expresses the value per new degree.
        dV3Brut = RecalcTD(asV1(4), asV2(4), 1)                                                                         ':Retrieve the time unit...
        If Not IsGTZero(dV3Brut) Then Return dV1                                                                        '//Should not be encountered...
        dV1 = dV1 / dV3Brut                                                                                             '…and readjust...

        Return dV1

    End Function
    ''' <summary>
    ''' Converts a temperature difference rather than a temperature. The converter is evaluated at 0
    ''' and at 1, and the difference is the scale factor, which cancels any zero offset. From C to F
    ''' this gives 33.8 − 32 = 1.8, so a difference of 10 °C becomes 18 °F.
    ''' </summary>
    Function RecalcTD(OldUt As String, NewUt As String, oldVal As Double) As Double                                     ':convert time units using the local calculated factor...
        Dim dV1 As Double, dV2 As Double, dV3 As Double, dV4 As Double
        Dim dV1Brut As Double, dV2Brut As Double

        RecalcTD = oldVal
        dV1 = oldVal
        If UCase(OldUt) <> UCase(NewUt) Then
            dV2 = 1
            dV3 = RecalcT(OldUt, NewUt, 0)
            dV4 = RecalcT(OldUt, NewUt, dV2) - dV3
            RecalcTD = oldVal * dV4
        End If
    End Function
    ''' <summary>
    ''' For a concentration, GetPerCent normalizes the old value, and the factor the second call
    ''' returns for the new unit in dV2 divides it.
    ''' </summary>
    Function RecalcC(OldUt As String, NewUt As String, oldVal As Double) As Double
        Dim dV1 As Double, dV2 As Double
        Dim dV1Brut As Double, dV2Brut As Double

        RecalcC = oldVal
        dV1 = oldVal

        If UCase(OldUt) <> UCase(NewUt) Then
            dV1Brut = GetPerCent(OldUt, oldVal, 1)
            dV2Brut = GetPerCent(NewUt, 0, dV2)
            RecalcC = dV1Brut / dV2
        End If
    End Function
    Function RecalcCT(OldUt As String, NewUt As String, oldVal As Double) As Double
        Dim dV1 As Double, dV2 As Double
        Dim dV1Brut As Double, dV2Brut As Double

        RecalcCT = oldVal
        ' Units are trimmed and upper-cased before the comparison, so names that differ only in
        ' case or in surrounding spaces skip conversion.
        OldUt = Trim(UCase(OldUt))
        NewUt = Trim(UCase(NewUt))

        If OldUt <> NewUt Then
            dV1Brut = GetOne(OldUt, oldVal, 1)
            dV2Brut = GetOne(NewUt, 0, dV2)
            RecalcCT = dV1Brut / dV2
        End If
    End Function
    ''' <summary>
    ''' Converts a density through kilograms per cubic metre, using the shared normalize-then-divide
    ''' pattern.
    ''' </summary>
    Function RecalcD(OldUt As String, NewUt As String, dblOldVal As Double) As Double
        Dim dV1 As Double, dV2 As Double
        Dim dV1Brut As Double, dV2Brut As Double

        RecalcD = dblOldVal
        dV1 = dblOldVal

        If UCase(OldUt) <> UCase(NewUt) Then
            dV1Brut = GetKgPerM3(OldUt, dblOldVal, 0)
            dV2Brut = GetKgPerM3(NewUt, 0, dV2)
            RecalcD = dV1Brut / dV2
        End If
    End Function
    ''' <summary>
    ''' Splits a specific volume at '/' into a volume part and a mass part. The volume converts
    ''' directly. The mass sits in the denominator, so the value is inverted, converted as a mass
    ''' and inverted back. For example, 1 m3/kg inverts to 1 kg/m3, becomes 1000 g/m3, and inverts
    ''' to 0.001 m3/g.
    ''' </summary>
    Function RecalcSV(OldUt As String, NewUt As String, oldVal As Double) As Double                                 ':Recalculate specific volume => m3/kg
        Dim sV1 As String = ""
        Dim sV2 As String = ""
        Dim sV3 As String = ""
        Dim sV4 As String = ""
        Dim dV1 As Double, dV2 As Double, dV3 As Double

        LineSplitting(OldUt, "/", sV3, sV4)
        LineSplitting(NewUt, "/", sV1, sV2)
        dV1 = RecalcV(sV3, sV1, oldVal)
        dV2 = RecalcM(sV4, sV2, 1 / dV1)
        dV3 = 1 / dV2
        Return dV3
    End Function
    ''' <summary>
    ''' Converts a dynamic viscosity through pascal-seconds, using the shared pattern.
    ''' </summary>
    Function RecalcDV(OldUt As String, NewUt As String, dblOldVal As Double) As Double   ':Pascal*second <-Newtonian*second /m2
        Dim dV1 As Double, dV2 As Double
        Dim dV1Brut As Double, dV2Brut As Double

        RecalcDV = dblOldVal
        dV1 = dblOldVal

        If UCase(OldUt) <> UCase(NewUt) Then
            dV1Brut = GetPascalSec(OldUt, dblOldVal, 0)
            dV2Brut = GetPascalSec(NewUt, 0, dV2)
            RecalcDV = dV1Brut / dV2
        End If
    End Function
    ''' <summary>
    ''' Converts a kinematic viscosity through square metres per second, using the shared pattern.
    ''' </summary>
    Function RecalcKV(OldUt As String, NewUt As String, dblOldVal As Double) As Double
        Dim dV1 As Double, dV2 As Double
        Dim dV1Brut As Double, dV2Brut As Double

        RecalcKV = dblOldVal
        dV1 = dblOldVal

        If UCase(OldUt) <> UCase(NewUt) Then
            dV1Brut = GetM2PerSec(OldUt, dblOldVal, 0)
            dV2Brut = GetM2PerSec(NewUt, 0, dV2)
            RecalcKV = dV1Brut / dV2
        End If
    End Function
    ''' <summary>
    ''' Converts an energy per mass. The old value goes to joules, and dividing by the old mass
    ''' factor gives joules per kilogram. Dividing by the new energy factor then gives new energy
    ''' units per kilogram, and the final GetKg call applies the new mass unit's factor to give the
    ''' value per new mass unit.
    ''' </summary>
    Function RecalcSE(OldUt As String, NewUt As String, oldVal As Double) As Double                                 ':=> kg/joule
        Dim dV1 As Double, dV2 As Double, dV3 As Double, dV1Brut As Double, dV2Brut As Double
        Dim sV1DEM As String = ""
        Dim sV2DEM As String = ""

        RecalcSE = oldVal
        dV1 = oldVal
        If UCase(OldUt) <> UCase(NewUt) Then
            LineSplitting(OldUt, "/", sV1DEM, sV2DEM)

            dV1Brut = GetJoule(sV1DEM, oldVal, 0)
            dV2Brut = GetKg(sV2DEM, 0, dV2)
            dV1 = dV1Brut / dV2

            ' sV1DEM and sV2DEM are reused for the new unit's parts, so the old parts are gone
            ' after this line.
            LineSplitting(NewUt, "/", sV1DEM, sV2DEM)
            dV2Brut = GetJoule(sV1DEM, 0, dV3)
            dV1 = dV1 / dV3

            RecalcSE = GetKg(sV2DEM, dV1, 0)
        End If
    End Function
    Function RecalcRE(OldUt As String, NewUt As String, oldVal As Double) As Double
        ' A reaction extent is converted exactly like a mass flow.
        RecalcRE = RecalcMF(OldUt, NewUt, oldVal)
    End Function
    Function RecalcH(OldUt As String, NewUt As String, oldVal As Double) As Double
        Dim dV1 As Double, dV2 As Double
        Dim dV1Brut As Double, dV2Brut As Double

        RecalcH = oldVal
        dV1 = oldVal

        '///specific energy
        If UCase(OldUt) <> UCase(NewUt) Then
            dV1Brut = GetJoule(OldUt, oldVal, 0)
            dV2Brut = GetJoule(NewUt, 0, dV2)
            RecalcH = dV1Brut / dV2
        End If
    End Function

    ''' <summary>
    ''' Temperatures need an offset as well as a scale. GetKelvin on the old unit gives kelvin, and
    ''' the call on the new unit hands back that scale's offset in dV2 and its factor in dV3, so the
    ''' result is kelvin/dV3 − dV2. A temperature difference must go through RecalcTD instead.
    ''' </summary>
    Function RecalcT(OldUt As String, NewUt As String, oldVal As Double) As Double
        Dim dV1 As Double, dV2 As Double, dV3 As Double, dV1Brut As Double, dV2Brut As Double

        RecalcT = oldVal
        dV1 = oldVal

        '///Temperature [K] <=> !).- * ºC/°F/R
        If UCase(OldUt) <> UCase(NewUt) Then
            dV1Brut = GetKelvin(OldUt, oldVal, 0, 1)                                                                                 ':Calculate temperature in kelvin => "C,"F,"K,"R => K
            dV2Brut = GetKelvin(NewUt, 0, dV2, dV3)                                                                                  '(e.g. convert C => F) 
            RecalcT = (dV1Brut / dV3) - dV2                                                                                          '(K/dV3)-dV2
        End If
    End Function

    ''' <summary>
    ''' Uses the same two-term formula as RecalcT with pascal as the basic unit, so a pressure unit
    ''' with an offset is handled like a temperature scale.
    ''' </summary>
    Function RecalcP(OldUt As String, NewUt As String, oldVal As Double) As Double
        Dim dV1 As Double, dV2 As Double, dV3 As Double, dV1Brut As Double, dV2Brut As Double

        RecalcP = oldVal
        dV1 = oldVal

        '///Pressure [Pa] <=> !).- * bargs/psis/Atms/mm Hg/cm Hg/Inch Hgs => Pascal
        If UCase(OldUt) <> UCase(NewUt) Then
            dV1Brut = GetPascal(OldUt, oldVal, 0, 1)                                                                                 ':Calculate pressure in Pascal => Psi, Bars, mm Hgs, cm Hgs, ... => Pa
            dV2Brut = GetPascal(NewUt, 0, dV2, dV3)                                                                                  '(e.g. convert Bar => Pascal) 
            RecalcP = (dV1Brut / dV3) - dV2                                                                                          '(Pa/dV3)-dV2
        End If
    End Function

    Function RecalcX(OldUt As String, NewUt As String, oldVal As Double) As Double                                         ':Wetness, normally in %
        ' Wetness is converted exactly like a concentration.
        RecalcX = RecalcC(OldUt, NewUt, oldVal)
    End Function
    ''' <summary>
    ''' Converts a length through metres. oldVal is declared ByRef but is only read, so the caller's
    ''' variable keeps its value.
    ''' </summary>
    Function RecalcL(OldUt As String, NewUt As String, ByRef oldVal As Double) As Double                                   ':Recalc Length
        Dim dV1 As Double, dV2 As Double, dV1Brut As Double, dV2Brut As Double

        OldUt = UCase(OldUt)
        NewUt = UCase(NewUt)

        RecalcL = oldVal
        dV1 = oldVal

        If OldUt <> NewUt Then
            dV1Brut = GetMeter(OldUt, oldVal, 0)
            dV2Brut = GetMeter(NewUt, 0, dV2)
            RecalcL = dV1Brut / dV2
        End If
    End Function
    Function RecalcEps(OldUt As String, NewUt As String, oldVal As Double) As Double                                       ':Theoretically, m
        RecalcEps = RecalcL(OldUt, NewUt, oldVal)
    End Function
    ''' <summary>
    ''' Converts an area through its square root as a length and squares the result, because
    ''' GetMeter works on lengths. "^2" is stripped from both names first. For example, 2 m2 gives a
    ''' root of 1.414 m, which becomes 141.4 cm and squares to 20000 cm2.
    ''' </summary>
    Function RecalcA(OldUt As String, NewUt As String, ByRef oldVal As Double) As Double                                   ':m2
        Dim dV1 As Double, dV2 As Double, dV1Brut As Double, dV2Brut As Double

        OldUt = PrunedText(UCase(OldUt), "^2")
        NewUt = PrunedText(UCase(NewUt), "^2")

        RecalcA = oldVal
        ' The While runs at most once and serves as an exit block. Zero or negative areas skip the
        ' conversion and come back unchanged, which also keeps negative input away from Math.Sqrt.
        While IsGTZero(oldVal)
            If OldUt <> NewUt Then
                dV1Brut = GetMeter(OldUt, Math.Sqrt(oldVal), 0)
                dV2Brut = GetMeter(NewUt, 0, dV2)
                RecalcA = dV1Brut / dV2
                RecalcA = RecalcA ^ 2
            End If
            Exit While
        End While
    End Function

    ''' <summary>
    ''' Takes the denominator of the rate unit and appends it to the heat unit, so "kg/h" with "kJ"
    ''' gives "kJ/h".
    ''' </summary>
    Function GetHFlowUnit(RateUt As String, HeatUt As String) As String
        Dim sV1 As String = ""                                                                                              ':The rateunit denominator...
        Dim sV2 As String = ""

        GetHFlowUnit = ""
        LineSplitting(RateUt, "/", sV2, sV1)
        GetHFlowUnit = HeatUt & "/" & sV1
    End Function
    ''' <summary>
    ''' Builds a stream quantity's display unit, with the time part taken from BDT.U.Flow. SFlowBas
    ''' chooses the quantity unit: 0 mass, 1 mole, 2 or 3 volume, 4 count. Any other value keeps the
    ''' mass part of the flow unit. VarTP "MF" gives quantity per time, "HF" gives heat per time,
    ''' and "M" or any other code gives the quantity alone.
    ''' </summary>
    Function GetStreamUnit(VarTP As String, SFlowBas As Integer, Optional AddBrackets As Boolean = True) As String
        Dim sV1 As String = ""
        Dim sV2 As String = ""

        GetStreamUnit = ""

        sV1 = GetMassUnit(BDT.U.Flow, sV2)
        Select Case SFlowBas
            Case 0 : sV1 = BDT.U.Mass
            Case 1 : sV1 = BDT.U.Mole
            Case 2, 3 : sV1 = BDT.U.Volu
            Case 4 : sV1 = BDT.U.Cnt
        End Select

        Select Case VarTP
            Case "MF" : sV1 = sV1 & "/" & sV2
            Case "HF" : sV1 = BDT.U.Heat & "/" & sV2
            Case "M" : sV1 = sV1
        End Select
        ' The bracketed form starts with a space so it can be appended directly to a label, and an
        ' empty unit stays empty.
        If sV1 <> "" Then
            If AddBrackets Then
                sV1 = " [" & sV1 & "]"
            Else
                sV1 = sV1
            End If
        End If

        GetStreamUnit = sV1
    End Function
    ''' <summary>
    ''' Joins the pressure unit and the stream flow unit with "; ". The bracketed form has a space
    ''' both before and after it.
    ''' </summary>
    Function GetPumpUnit(SFlowBas As Integer, Optional AddBrackets As Boolean = True) As String
        Dim sV1 As String = ""
        Dim sV2 As String = ""

        sV1 = GetStreamUnit("MF", SFlowBas, False)
        If AddBrackets Then
            GetPumpUnit = " [" & BDT.U.Pres & "; " & sV1 & "] "
        Else
            GetPumpUnit = BDT.U.Pres & "; " & sV1
        End If
    End Function
    ''' <summary>
    ''' Has the same layout as GetStreamUnit, but takes its units from the basic unit tables
    ''' (GetMBUnit, the first time unit, the second heat unit) instead of the task's units.
    ''' </summary>
    Function GetStreamBasic(VarTP As String, SFlowBas As Integer, Optional AddBrackets As Boolean = True) As String
        Dim sV1 As String = ""
        Dim sV2 As String = ""

        GetStreamBasic = ""

        sV1 = GetMBUnit(SFlowBas)
        sV2 = TimeUnits(1)

        Select Case VarTP
            Case "MF" : sV1 = sV1 & "/" & sV2
            Case "HF" : sV1 = HeatUnits(2) & "/" & sV2
            Case "M" : sV1 = sV1
        End Select
        If sV1 <> "" Then
            If AddBrackets Then
                sV1 = " [" & sV1 & "]"
            Else
                sV1 = sV1
            End If
        End If

        GetStreamBasic = sV1
    End Function
    ''' <summary>
    ''' Upper-cases the rate unit and splits it at '/'. The mass part is returned and the time part
    ''' is handed back through TimeUt, so "kg/h" gives "KG" and "H".
    ''' </summary>
    Function GetMassUnit(RateUt As String, Optional ByRef TimeUt As String = "") As String                                          ':return => massunit, TimeU => timeu
        Dim sV1 As String = ""

        LineSplitting(UCase(RateUt), "/", GetMassUnit, TimeUt)
    End Function
    Function GetSHeatUnit(SpenUt As String, TempUt As String) As String
        GetSHeatUnit = SpenUt & "/" & TempUt
    End Function

    Function GetRExtentUnit(RateUt As String) As String
        GetRExtentUnit = RateUt
    End Function

    Function GetHtcUnit(HeatUt As String, RateUt As String, LengUt As String, TempUt As String) As String
        ' The task's HTC unit (Options > Units), in which ApplyUnits_Exch leaves BDT.Exch.HTC; the basic one while unset.
        GetHtcUnit = If(BDT.U.HTC = "", GetHtcBaseUnit(), BDT.U.HTC)
    End Function
    ''' <summary>
    ''' Builds the basic HTC unit in the order RecalcHTC reads: heat/time/length^2/temperature. The
    ''' time unit is the denominator of a mass/time pair that is split apart again.
    ''' </summary>
    Function GetHtcBaseUnit() As String
        Dim sV1 As String = ""
        Dim sV2 As String = MassUnits(1) & "/" & TimeUnits(1)
        Dim sV3 As String = ""

        LineSplitting(sV2, "/", sV3, sV1)
        GetHtcBaseUnit = HeatUnits(2) & "/" & sV1 & "/" & LengUnits(1) & "^2" & "/" & TempUnits(2)
    End Function
    ''' <summary>
    ''' Has the same layout as the basic HTC unit, built from the caller's units. Only the
    ''' denominator of RateUt is used.
    ''' </summary>
    Function GetHtcTaskUnit(HeatUt As String, RateUt As String, LengUt As String, TempUt As String) As String                                   ':Everything in UI units...
        Dim sV1 As String = ""
        Dim sV2 As String = ""

        LineSplitting(RateUt, "/", sV2, sV1)
        GetHtcTaskUnit = HeatUt & "/" & sV1 & "/" & LengUt & "^2" & "/" & TempUt
    End Function
    ''' <summary>
    ''' Maps a variable-type code to its basic unit, upper-cased and trimmed so it compares directly
    ''' with upper-cased unit strings. An unknown code gives an empty string, and "NR" and "RE"
    ''' recurse into the "MF" case.
    ''' </summary>
    Function BaseUnit(UnitTp As String) As String
        Dim sV1 As String = ""
        Dim sV2 As String = ""

        BaseUnit = ""

        UnitTp = UCase(UnitTp)
        '//Common variables:
        Select Case UnitTp
            Case "M" : BaseUnit = GetMBUnit(BDT.BalBas)
            Case "MF" : BaseUnit = GetMBUnit(BDT.BalBas) & "/" & TimeUnits(1)
            Case "HF", "Q" : BaseUnit = HeatUnits(2) & "/" & TimeUnits(1)
            Case "ML" : BaseUnit = MoleUnits(1, False)
            Case "VL" : BaseUnit = VoluUnits(1)
            Case "CT" : BaseUnit = CountUnits(1)
            Case "C" : BaseUnit = ConcUnits(2)
            Case "TM" : BaseUnit = TimeUnits(1)
            Case "H" : BaseUnit = HeatUnits(2)
            Case "SE" : BaseUnit = SpenUnits(1)
            Case "NR", "RE" : BaseUnit = BaseUnit("MF")
            Case "HTC" : BaseUnit = GetHtcBaseUnit()
            Case "RH" : BaseUnit = HeatUnits(2)

            Case "CP" : BaseUnit = GetSHeatUnit(SpenUnits(1), TempUnits(2))
            Case "T" : BaseUnit = TempUnits(2)
            Case "P" : BaseUnit = PresUnits(6)
            Case "X" : BaseUnit = WetnUnits(2)
            Case "EPS" : BaseUnit = RoughUnits(1)
            Case "V" : BaseUnit = "1"
            Case "L" : BaseUnit = LengUnits(1)
            Case "A" : BaseUnit = LengUnits(1) & "^2"
            Case "D" : BaseUnit = DensUnits(1)
            Case "DV" : BaseUnit = ViscUnits(1)

        End Select
        Return UCase(Trim(BaseUnit))
    End Function
    ''' <summary>
    ''' Checks whether a value is acceptable for its type, converting it first where needed, and Tp
    ''' is reduced to its upper-cased first letter. Temperatures and pressures must be above zero in
    ''' kelvin and pascal. Fractions ("C", "X") must be non-zero for type n and within 0 to 1 for
    ''' type f. Roughness may not be negative.
    ''' </summary>
    Function IsProperValue(VarTP As String, Tp As String, VarUT As String, VarVal As Double, Optional ByRef ToFixed As Boolean = False) As Boolean     ':check if versuv temp or press...
        Dim dV1 As Double

        VarTP = UCase(VarTP)
        Tp = UCase(Left(Tp, 1))

        Select Case VarTP
            Case "S", "MF", "HF", "M"
                dV1 = VarVal
                If Tp = ValTP.n Then
                    If IsEQZero(dV1) Then
                    End If
                End If
            Case "C"
                dV1 = GetFraction(VarUT, VarVal, 1)
                If Tp = ValTP.n Then
                    If IsEQZero(dV1) Then Return False
                ElseIf Tp = ValTP.f Then
                    If IsLTZero(dV1) Then Return False
                    If IsGTZero(dV1 - 1) Then Return False
                ElseIf String.IsNullOrEmpty(Tp) Then
                End If
            Case "T" : dV1 = GetKelvin(VarUT, VarVal, 0, 1) : If IsLEZero(dV1) Then Return False
            Case "P" : dV1 = GetPascal(VarUT, VarVal, 0, 1) : If IsLEZero(dV1) Then Return False
            Case "X" : dV1 = GetFraction(VarUT, VarVal, 1)
                If Tp = ValTP.n Then
                    If IsEQZero(dV1) Then Return False
                ElseIf Tp = ValTP.f Then
                    If IsLTZero(dV1) Then Return False
                    If IsGTZero(dV1 - 1) Then Return False
                End If
            Case "EPS" : dV1 = VarVal
                If IsLTZero(dV1) Then Return False
                If Tp = ValTP.n Then If IsEQZero(dV1) Then Return False
            Case "V" : dV1 = VarVal : If Tp = ValTP.n Then If IsEQZero(dV1) Then Return False
        End Select
        ' ToFixed flags a zero value when Tp matches ValTP.M. For type codes outside the Select,
        ' dV1 keeps its default of 0, so Tp alone decides.
        ToFixed = (Tp = ValTP.M AndAlso IsEQZero(dV1))                                                                      ':Value may be shifted to prefixed '1'

        Return True
    End Function
    ''' <summary>
    ''' Converts a value between its unit and its type's basic unit. With ToTask true the conversion
    ''' runs from TheUnit to the basic unit. With ToTask false the two are swapped and it runs from
    ''' the basic unit to TheUnit.
    ''' </summary>
    Function RecalcStrapValue(TheVal As Double, TheUnit As String, ToTask As Boolean) As Double
        Dim sV1 As String
        Dim sV2 As String
        Dim sV3 As String = ""
        Dim dV1 As Double = 0

        '///Go standard...
        If IsValMissing(TheVal) Then Return TheVal

        TheUnit = UCase(Trim(TheUnit))

        ' Type "V" is handed to RecalcAuxValue with the original direction flag, before any basic
        ' unit is looked up.
        sV1 = GetVarType(TheUnit, sV3)
        Select Case sV1
            Case "V" : Return RecalcAuxValue(0, TheVal, TheUnit, ToTask)
        End Select

        sV2 = BaseUnit(sV1)

        If Not ToTask Then Swap(TheUnit, sV2)

        dV1 = TheVal
        ' Both sides are upper-case here, because TheUnit was upper-cased and BaseUnit returns
        ' upper-case, so equal units return the value unchanged.
        If TheUnit = sV2 Then Return dV1

        Select Case sV1
            Case "MF" : dV1 = RecalcMF(TheUnit, sV2, TheVal)
            Case "HF" : dV1 = RecalcHF(TheUnit, sV2, TheVal)
            Case "T" : dV1 = RecalcT(TheUnit, sV2, TheVal)
            Case "P" : dV1 = RecalcP(TheUnit, sV2, TheVal)
            Case "X" : dV1 = RecalcX(TheUnit, sV2, TheVal)
            ' Only mass flow, heat flow, temperature, pressure and wetness convert here. Any other
            ' type beeps and returns the value unchanged.
            Case Else : ErrBeep()
        End Select

        Return dV1

    End Function

End Module
End Namespace
