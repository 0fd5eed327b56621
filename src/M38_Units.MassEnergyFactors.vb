' Unit conversion helpers turn a value given in a named unit into a base unit (kilograms,
' kilomoles, cubic metres, joules, per cent or a plain count) and hand back the factor used
' through the optional ByRef MultFact. Each converter trims and upper-cases the unit, picks a
' factor with Select Case, and returns the value times that factor; an unknown unit leaves the
' factor at zero, except in GetOne. GetKg uses that zero as a no-match marker and tries GetKmol,
' GetM3 and GetCount in turn. The rate converters split "mass/time" or "energy/time" and divide by
' GetTimeMult. Description functions and index lookups map unit codes to labels and back.
Namespace Torlafen.Net
Partial Module M38_Units

#Region "Mass units"
    ' Mass units
    Function GetKg(ByVal TheUnit As String, ByVal MassVal As Double, _
                   Optional ByRef MultFact As Double = Nothing) As Double
        ' --------------------------------
        ' Had better not type unity value
        ' --------------------------------
        Dim RetVal As Double

        ' Zero is the no-match marker that the fallback checks below test; a caller who omits the
        ' argument also starts from zero, the Double default.
        MultFact = 0.0#

        ' Normalising here lets " lb " match "LB", and the fallbacks receive the already
        ' normalised string.
        TheUnit = UCase(Trim(TheUnit))
        Select Case TheUnit
            ' Mass units ------------
            Case "MG" ' milligram
                MultFact = 1.0# / 1000000.0#

            Case "G" ' gram
                MultFact = 1.0# / 1000.0#

            Case "KG" ' kilogram
                MultFact = 1.0#

            Case "Q" ' metric cent
                MultFact = 100.0#

            Case "T" ' metric tonne
                MultFact = 1000.0#
            Case "KT" ' metric kilo tonne
                MultFact = 1000.0# * 1000.0#
            Case "OZ" ' ounce (avoirdupois)
                ' Imperial factors are kilograms per unit; for example, 10 LB gives 10 *
                ' 0.45359237 = 4.5359237 kg.
                MultFact = 28.3495 / 1000.0#

            Case "LB" ' pound
                MultFact = 453.59237 / 1000.0#

            Case "CWT" ' Hundred weight (long), centweight (long), quintal (long)
                MultFact = 50.8023

            ' 453.59237 is 1000 times the pound factor, so 2 MLB gives 907.18474 kg.
            Case "MLB" ' Thousand pounds
                MultFact = 453.59237

            Case "TON" ' short ton
                MultFact = 907.185

            Case "TONL" ' long ton
                MultFact = 1016.05

        End Select

        ' Each fallback runs only while IsEQZero still holds for MultFact, so the first table that
        ' recognises the unit wins and sets the factor. The result is then in kmol, cubic metres
        ' or a plain count rather than kilograms.
        If IsEQZero(MultFact) Then RetVal = GetKmol(TheUnit, MassVal, MultFact)
        If IsEQZero(MultFact) Then RetVal = GetM3(TheUnit, MassVal, MultFact)

        If IsEQZero(MultFact) Then RetVal = GetCount(TheUnit, MassVal, MultFact)

        ' Each fallback returns MassVal * MultFact, so multiplying here gives the same figure as
        ' RetVal; an unit found in no table yields zero.
        Return MassVal * MultFact

    End Function

    ''' <summary>
    ''' Converts to kilomoles; MOL and GMOLE share one factor, as do KMOL and KGMOLE.
    ''' </summary>
    Function GetKmol(ByVal TheUnit As String, ByVal MassVal As Double, _
                     Optional ByRef MultFact As Double = Nothing) As Double
        ' ----------------------------
        ' Used In mole flow rate also
        ' ----------------------------
        MultFact = 0.0#
        TheUnit = UCase(Trim(TheUnit))
        Select Case TheUnit
            Case "MOL"
                MultFact = 1.0# / 1000.0#
            Case "GMOLE" ' gram mole
                MultFact = 1.0# / 1000.0#
            Case "KMOL"
                MultFact = 1.0#
            Case "KGMOLE"
                MultFact = 1.0#
            Case "LBMOLE"   ' pound mole
                ' 2 LBMOLE gives 2 * 0.45359237 = 0.90718474 kmol.
                MultFact = 453.59237 / 1000.0#
        End Select
        ' Unknown units leave MultFact at zero, which is what lets GetKg move on to its next
        ' fallback.
        Return MassVal * MultFact
    End Function
#End Region 'Mass units

#Region "Volume"
    ''' <summary>
    ''' Unlike GetKg, this does not reassign TheUnit; the normalised text is used only inside the
    ''' Select.
    ''' </summary>
    Function GetM3(ByVal TheUnit As String, ByVal VolumeVal As Double, _
                    Optional ByRef MultFact As Double = Nothing) As Double

        MultFact = 0.0#
        Select Case UCase(Trim(TheUnit))

            Case "M3", "M^3"
                MultFact = 1.0#

            Case "MM^3", "CMM"
                ' Exponentiation binds tighter than division, so this is 1 / (1000 ^ 3) = 1E-09
                ' cubic metres per cubic millimetre.
                MultFact = 1.0# / 1000.0# ^ 3 ' m^3

            Case "CM^3", "CCM"
                MultFact = 1.0# / 100.0# ^ 3

            Case "DM^3", "CDM"
                MultFact = 1.0# / 10.0# ^ 3

            Case "FT^3", "CFT"  ' Imperial unit
                MultFact = 0.02831702

            Case "IN^3", "CIN"  ' Imperial unit
                MultFact = 1.638716E-05

            Case "YD^3", "CYD"  ' Imperial unit
                MultFact = 0.764555

            Case "GAL"  ' US gallon
                MultFact = 0.003785412

            Case "BBL"  ' US oil barrel
                MultFact = 0.158987304

            ' 3 units of 1000M3 give 3000 cubic metres.
            Case "1000M3", "1000M^3"
                MultFact = 1000.0#

        End Select
        Return VolumeVal * MultFact
    End Function

    ''' <summary>
    ''' No Trim or UCase here, so only the exact upper-case codes get a label; "m3" returns an empty
    ''' string.
    ''' </summary>
    Function GetVoluDesc(ByVal TheUnit As String) As String
        Dim RetVal As String = ""
        Select Case TheUnit
            ' Volume ----------------------------------
            Case "M3", "M^3" ' cubic meter
                RetVal = "cubic meter"
            Case "MM^3", "CMM" ' cubic milimeter
                RetVal = "cubic milimeter"
            Case "CM^3", "CCM" ' cubic centimeter
                RetVal = "cubic centimeter"
            Case "DM^3", "CDM" ' cubic decimeter
                RetVal = "cubic decimeter"
            Case "FT^3", "CFT" ' cubic foot
                RetVal = "AM cubic foot"
            Case "IN^3", "CIN" ' cubic inch
                RetVal = "AM cubic inch"

            Case "YD^3", "CYD" ' cubic yard
                RetVal = "AM cubic yard"
            Case "GAL" ' gallon
                RetVal = "AM wet gallon"

            Case "BBL" ' 42 gallons
                RetVal = "AM oil barrel"

            Case "1000M3", "1000M^3"
                RetVal = "thousand cubic meter"
        End Select
        Return RetVal
    End Function
#End Region 'Volume

#Region "Count"
    ' Count ------------------------------------------------------
    ' 26 September 2016
    Function GetCount(ByVal TheUnit As String, ByVal MassVal As Double, _
                      Optional ByRef MultFact As Double = Nothing) As Double
        ' --------------------------------
        ' Had better not type unity value
        ' --------------------------------
        MultFact = 0.0#
        TheUnit = UCase(Trim(TheUnit))
        ' An unknown unit gives a factor of zero, so as the last fallback in GetKg an unmatched
        ' unit converts to zero.
        Select Case TheUnit
            Case "1" ' just a number
                MultFact = 1.0#
            Case "1000"
                MultFact = 1000.0#

        End Select

        Return MassVal * MultFact

    End Function

    ''' <summary>
    ''' Only "1" has a label; "1000", though GetCount accepts it, returns an empty string.
    ''' </summary>
    Function GetCountDesc(ByVal TheUnit As String) As String
        Dim RetVal As String = ""
        Select Case TheUnit
            Case "1"
                RetVal = "count/just number"
        End Select
        Return RetVal
    End Function
#End Region 'Count

#Region "Flow rate"
    ' Mass rate 
    Function GetKgPerSec(ByVal TheUnit As String, ByVal RateVal As Double, _
                         Optional ByRef MultFact As Double = Nothing) As Double
        Dim MU As String = ""
        Dim TU As String = ""

        ' MU and TU receive the parts of TheUnit around "/" and are used as the mass and time
        ' units below.
        LineSplitting(TheUnit, "/", MU, TU)

        ' ----------------------------------------------------------------------------
        Dim RetVal As Double = GetKg(MU, RateVal, MultFact) ' Mass Value unit
        Dim TimeMult As Double = GetTimeMult(TU)
        ' Dividing the factor by the time multiplier keeps RateVal * MultFact equal to the
        ' returned rate, so callers can reuse MultFact for later values.
        MultFact = MultFact / TimeMult
        ' This is Double division, so a zero TimeMult gives infinity or NaN rather than raising an
        ' error.
        Return RetVal / TimeMult  ' kg/s


    End Function
#End Region 'Flow rate

#Region "Energy"
    ' Energies --------------------------------------------------------------------------
    Function GetJoule(ByVal TheUnit As String, ByVal HeatVal As Double, _
                       Optional ByRef MultFact As Double = Nothing) As Double

        ' ----------------------
        ' 1 kcal = 4186.8 joule
        ' ------------------------------

        MultFact = 0.0#

        ' Factors are joules per unit; an unknown unit returns zero.
        Select Case UCase(Trim(TheUnit))
            ' Energy --------------------------
            Case "J" ' joule
                MultFact = 1.0#

            Case "KJ" ' kilo joule
                MultFact = 1000.0#
            Case "MJ" ' mega joule
                MultFact = 1000000.0#

            Case "GJ" ' giga joule
                MultFact = 1000000000.0#


            Case "CAL" ' gram calorie
                MultFact = 4.1868 * 1.0#
            Case "KCAL" ' kilo gram calorie
                ' 2 KCAL gives 2 * 4186.8 = 8373.6 J.
                MultFact = 4.1868 * 1000.0#

            Case "MCAL" ' mega gram calorie
                MultFact = 4.1868 * 1000000.0#

            Case "GCAL" ' giga gram calorie
                MultFact = 4.1868 * 1000000000.0#


            Case "KWH" ' kilo-watt hour
                ' One kilowatt-hour is 1000 W for 3600 s, so 1 KWH gives 3 600 000 J.
                MultFact = 1000.0# * 3600.0#

            Case "MWH" ' mega-watt hour
                MultFact = 1000000.0# * 3600.0#

            Case "GWH" ' giga-watt hour
                MultFact = 1000000000.0# * 3600.0#

            Case "LATM"
                MultFact = 101.3278#

            Case "GCM" ' gram . cm                   ' do not remove this
                MultFact = 0.0000980665 ' do not remove this


            Case "KPM", "KGM" ' kilogramme - meter                    ' do not remove this
                MultFact = 9.80665                                    ' do not remove this



            Case "FTLB" ' foot . pound
                MultFact = 1.3558 ' do not remove this

            Case "BTU" ' British Thermal Unit
                MultFact = 1055.1 ' do not remove this
        End Select
        Return HeatVal * MultFact
    End Function

    ' Energies --------------------------------------------------------------------------
    Function GetJoulePerSec(ByVal TheUnit As String, ByVal HeatVal As Double, _
                            Optional ByRef MultFact As Double = Nothing) As Double

        Dim MU As String = ""
        Dim TU As String = ""

        LineSplitting(TheUnit, "/", MU, TU)
        ' MultFact comes back from GetJoule as joules per energy unit and is then scaled by the
        ' time multiplier, just as GetKgPerSec does.
        Dim E As Double = GetJoule(MU, HeatVal, MultFact)
        Dim T As Double = GetTimeMult(TU)

        MultFact = MultFact / T
        Return E / T
    End Function
#End Region 'Energy

#Region "Concentration"
    ' Concentration -------------------------------------------------------------

    'mass/mass or mole/mole 
    Function GetFraction(ByVal TheUnit As String, ByVal ConcVal As Double, _
                          Optional ByRef MultFact As Double = 1.0#) As Double
        ' The value is first taken to per cent, then both result and factor are divided by 100.
        ' For example, 0.3 with "%/100" becomes 30 per cent and then 0.3, and 250 PPM becomes
        ' 0.025 per cent and then 0.00025.
        Dim RetVal As Double = GetPerCent(TheUnit, ConcVal, MultFact) / 100.0#
        MultFact = MultFact / 100.0#
        Return RetVal
    End Function

    Function GetPerCent(ByVal TheUnit As String, ByVal ConcVal As Double, _
                        Optional ByRef MultFact As Double = 1.0#) As Double
        ' Here the ByRef default of 1 is overwritten at once, so an unknown unit still yields
        ' zero.
        MultFact = 0.0#
        TheUnit = UCase(Trim(TheUnit))
        Select Case TheUnit
            ' Concentration
            Case "%" ' per cent
                MultFact = 1.0#
            Case "%/100" ' fraction
                MultFact = 100.0#
            Case "PPT" ' thousand parts
                ' One part per thousand is a tenth of a per cent, so 5 PPT gives 0.5 per cent.
                MultFact = 1.0# * 0.1
            Case "PPM" ' million parts
                ' One part per million is 1/10000 per cent, so 250 PPM gives 0.025 per cent.
                MultFact = 1.0# / 10000.0#


        End Select
        Return ConcVal * MultFact
    End Function

    Function GetConcDesc(ByVal CUnit As String) As String
        GetConcDesc = ""
        ' Exact, case-sensitive match, as in the other description functions.
        Select Case CUnit
            ' Concentration
            Case "%" ' per cent
                GetConcDesc = "per cent"
            Case "%/100" ' fraction
                GetConcDesc = "fraction"
            Case "PPT" ' thousand parts
                GetConcDesc = "parts per thousand, g/kg"
            Case "PPM" ' million parts
                GetConcDesc = "parts per million, mg/kg"
        End Select
    End Function

    Function GetWetnDesc(ByVal CUnit As String) As String
        ' Moisture units share the concentration labels.
        Return GetConcDesc(CUnit)
    End Function
#End Region 'Concentration

#Region " One "
    Function GetOne(ByVal TheUnit As String, ByVal CountVal As Double, _
                    Optional ByRef MultFact As Double = 1.0#) As Double

        ' Unlike GetCount, an unknown unit keeps the factor at 1, so the value comes back
        ' unchanged rather than zero.
        MultFact = 1.0#
        TheUnit = UCase(Trim(TheUnit))
        Select Case TheUnit
            ' Count
            Case "1" ' just number
                MultFact = 1.0#
            Case "1000" ' just ppart count
                MultFact = 1000.0#

        End Select
        Return CountVal * MultFact
    End Function
#End Region 'One

#Region "Mass Moment and unit number"
    ''' <summary>
    ''' Indices 1 to 12 map to mass codes that GetKg accepts; any other index gives an empty string.
    ''' </summary>
    Function MassUnits(ByVal i As Integer) As String
        MassUnits = ""
        Select Case i
            Case 1 : MassUnits = "KG"
            Case 2 : MassUnits = "T"
            Case 3 : MassUnits = "KT"
            Case 4 : MassUnits = "MG"
            Case 5 : MassUnits = "G"
            Case 6 : MassUnits = "Q"
            Case 7 : MassUnits = "LB"
            Case 8 : MassUnits = "CWT"
            Case 9 : MassUnits = "MLB"
            Case 10 : MassUnits = "TON"
            Case 11 : MassUnits = "TONL"
            Case 12 : MassUnits = "OZ"
        End Select
    End Function

    ''' <summary>
    ''' Exact upper-case match only; the codes are the same set as in MassUnits, so any index from
    ''' it has a label here.
    ''' </summary>
    Function GetMassDesc(ByVal TheUnit As String) As String
        Dim RetVal As String = ""
        Select Case TheUnit
            ' Mass units ------------
            Case "MG" ' milligram
                RetVal = "milligram"
            Case "G" ' gram
                RetVal = "gram"
            Case "KG" ' kilogram
                RetVal = "kilogram"
            Case "Q" ' metric cent
                RetVal = "metric cent"
            Case "T" ' metric tonne
                RetVal = "metric tonne"
            Case "KT" ' metric kilo tonne
                RetVal = "metric kilotonne"
            Case "OZ" ' ounce (avoirdupois)
                RetVal = "ounce"
            Case "LB" ' pound
                RetVal = "pound"
            Case "CWT" ' Hundred weight (long), centweight (long), quintal (long)
                RetVal = "long centweight"
            Case "MLB" ' Thousand pounds
                RetVal = "thousand pounds"
            Case "TON" ' short ton
                RetVal = "short ton"
            Case "TONL" ' long ton
                RetVal = "long ton"
        End Select
        Return RetVal
    End Function

    Function MoleUnits(ByVal i As Integer, Optional ByRef MoleBal As Boolean = False) As String
        MoleUnits = ""
        Select Case i
            Case 1 : MoleUnits = "KMOL"
            Case 2 : MoleUnits = "KGMOLE"
            Case 3 : MoleUnits = "MOL"
            Case 4 : MoleUnits = "GMOLE"
            Case 5 : MoleUnits = "LBMOLE"
        End Select
        ' MoleBal is set to True whatever the index, including indices that return an empty
        ' string.
        MoleBal = True
    End Function
#End Region 'Mass Moment and unit number

End Module
End Namespace
