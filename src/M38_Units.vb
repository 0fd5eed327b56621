Namespace Torlafen.Net
Partial Module M38_Units

  Public Function GetAbsTemp(TheUnit As String, TempVal As Double,
                              ByRef RefTemp As Double) As Double
    '>>> Get absolute temperature in K or R from the given value of
    'temperature in a given unit. All temperature units should be
    'available here. The absolute temperature is returned. The
    'corresponding absolute reference temperature is obtained in terms
    'of K or R, depending on the given unit, and it is returned through
    'the parameter RefTemp
    RefTemp = 0

    ' This is an exact, case-sensitive match. K, R and any other unit get RefTemp 0, so TempVal is
    ' returned unchanged.
    Select Case TheUnit
      Case "F" 'Temperature (fahrenheit degree)
        RefTemp = 459.67 'Absolute reference temperature expressed in R

      Case "C" 'Temperature (celsius degree)
        RefTemp = 273.15 'Absolute reference temperature expressed in K
    End Select

    GetAbsTemp = RefTemp + TempVal 'Absolute temperature
  End Function

  Public Function GetAbsPresUt(TheUnit As String) As String
    '>>> Get the absolute pressure unit that corresponds to a given
    'gauge pressure unit. Other units are returned trimmed and in
    'upper case.
    Select Case UCase(Trim(TheUnit))
      Case "PAG"
        Return "PA"
      Case "KPAG"
        Return "KPA"
      Case "MPAG"
        Return "MPA"
      Case "BARG"
        Return "BAR"
      Case "KG/CM2G"
        Return "KG/CM2"
      Case "PSIG"
        Return "PSI"
      Case Else
        ' Every result is trimmed and upper-case, so it can be passed straight to GetPresMult.
        Return UCase(Trim(TheUnit))
    End Select
  End Function

  Public Function GetTimeMult(TimeUnit As String) As Double
    '>>> Get time conversion multiplication factor from the given
    'time unit to seconds.
    Dim TimeMult As Double = 1.0

    ' An unknown unit keeps the factor 1, as seconds.
    TimeUnit = UCase(Trim(TimeUnit))
    Select Case TimeUnit
      Case "SEC", "S"
        TimeMult = 1
      Case "MIN" 'Time (min)
        TimeMult = 60
      Case "HR", "H" 'Time (h)
        TimeMult = 3600
      Case "DAY", "D" 'Time (day)
        TimeMult = 24 * 3600
      Case "WK", "TYDEN" 'Time (week)
        TimeMult = 24 * 3600 * 7
      Case "MON", "MESIC" 'Time (month)
        ' Month and quarter are fractions of a 365-day year, 2628000 s and 7884000 s, with no leap
        ' days counted.
        TimeMult = 24 * 3600 * 365 / 12
      Case "Q", "KV" 'Time (quarter of year)
        TimeMult = 24 * 3600 * 365 / 4
      Case "YR", "ROK" 'Time (year)
        TimeMult = 24 * 3600 * 365
    End Select

    GetTimeMult = TimeMult 'Time conversion multiplication factor
  End Function

  Public Function GetTimeDesc(TheUnit As String) As String
    '>>> Get a word description of a given time unit. All time
    'units should be available here.
    Dim TimeDesc As String = ""

    ' Unlike GetTimeMult, this matches exactly without trimming or upper-casing, and an unknown
    ' unit gives an empty string.
    Select Case TheUnit
      Case "SEC", "S"
        TimeDesc = "second"
      Case "MIN"
        TimeDesc = "minute"
      Case "HR", "H"
        TimeDesc = "hour"
      Case "DAY", "D"
        TimeDesc = "day"
      Case "WK", "TYDEN"
        TimeDesc = "week"
      Case "MON", "MESIC"
        TimeDesc = "month"
      Case "Q", "KV"
        TimeDesc = "quarter of year"
      Case "YR", "ROK"
        TimeDesc = "year"
    End Select

    GetTimeDesc = TimeDesc
  End Function

  Public Function GetMeter(TheUnit As String,
                    LengVal As Double,
                    Optional ByRef MultFact As Double = 0.0) As Double
    '>>> Get a distance in meter from the given value of length in a
    'given unit. All length units should be available here. The length
    'in meter is returnerd.
    MultFact = 0.0

    Select Case UCase(Trim(TheUnit))
      Case "M" 'Length (m)
        MultFact = 1.0
      Case "MM" 'Length (mm)
        MultFact = 1.0E-3
      Case "CM" 'Length (cm)
        MultFact = 1.0E-2
      Case "DM" 'Length (dm)
        MultFact = 1.0E-1
      Case "IN" 'Length (inch)
        MultFact = 0.0254
      Case "FT" 'Length (foot)
        MultFact = 0.3048
      Case "YD" 'Length (yard)
        MultFact = 0.9144
    End Select

    ' An unknown unit leaves MultFact 0, so the result is 0. For example, 12 IN gives 12 * 0.0254
    ' = 0.3048 m.
    GetMeter = LengVal * MultFact
  End Function

  Public Function GetLengDesc(TheUnit As String) As String
    '>>> Get a word description of a given length unit. All length
    'units should be available here.
    Dim LengDesc As String = ""

    ' The match is exact without trimming, and an unknown unit gives an empty string.
    Select Case TheUnit
      Case "M"
        LengDesc = "meter"
      Case "MM"
        LengDesc = "millimeter"
      Case "CM"
        LengDesc = "centimeter"
      Case "DM"
        LengDesc = "decimeter"
      Case "IN"
        LengDesc = "inch"
      Case "FT"
        LengDesc = "foot"
      Case "YD"
        LengDesc = "yard"
    End Select

    GetLengDesc = LengDesc
  End Function

  Public Function GetKelvin(TheUnit As String,
                            TempVal As Double,
                            Optional ByRef RefTemp As Double = 0.0,
                            Optional ByRef MultFact As Double = 1.0) As Double
    '>>> Get absolute temperature in K from the given value of
    'temperature in a given unit. All temperature units should be
    'available here. The absolute temperature is returned. The
    'corresponding absolute reference temperature is obtained in terms
    'of K or R, depending on the given unit, and it is returned through
    'the parameter RefTemp. The multiplication factor from K or R to K
    'is returned through the parameter MultFact.
    MultFact = 1

    Select Case UCase(Trim(TheUnit))
      Case "F", "R" 'Temperature (fahrenheit degree) or (Rankine degree)
        MultFact = 5 / 9 'Multiplication factor
      Case "C", "K" 'Temperature (celsius degree) or (kelvin degree)
        MultFact = 1
    End Select

    ' GetAbsTemp compares TheUnit exactly, so the unit is passed trimmed and upper-cased. For
    ' example, 32 F gives (459.67 + 32) * 5 / 9 = 273.15 K.
    Return GetAbsTemp(UCase(Trim(TheUnit)), TempVal, RefTemp) * MultFact
  End Function

  Public Function GetTempDesc(TUnit As String) As String
    '>>> Get a word description of a given temperature unit. All
    'temperature units should be available here.
    Dim TempDesc As String = ""

    Select Case TUnit
      Case "F"
        TempDesc = "degrees Fahrenheit"
      Case "R"
        TempDesc = "Rankine scale"
      Case "C"
        TempDesc = "degrees Celsius"
      Case "K"
        TempDesc = "Kelvin scale"
    End Select

    GetTempDesc = TempDesc
  End Function

  Public Function GetPascal(PUnit As String,
                            PresVal As Double,
                            Optional ByRef RefPres As Double = 0.0,
                            Optional ByRef MultFact As Double = 1.0) As Double
    '>>> Get a pressure in Pa from the given value of pressure in a
    'given unit. All pressure units should be available here. The
    'pressure in Pa is returned. The multiplication factor is
    'obtained in terms of Pa, and it is returned through the parameter
    'MultFact. The reference pressure is obtained in the given unit,
    'and it is returned through the parameter 'RefPres'.

    PUnit = UCase(Trim(PUnit))

    ' PUnit is trimmed and upper-cased first because GetPresMult compares the text exactly.
    MultFact = GetPresMult(PUnit)
    ' When BDT.AtmPres is not above zero, this call overwrites that shared value with 101325 Pa
    ' expressed in BDT.U.Pres. RefPres then stays as GetRefPres returned it.
    RefPres = GetRefPres(PUnit)

    'Corrections
    If IsGTZero(BDT.AtmPres) Then
      ' A nonzero reference from GetRefPres is replaced by the atmospheric pressure restated in
      ' PUnit, so gauge values follow BDT.AtmPres. A zero reference is kept and adds nothing.
      If IsNonZero(RefPres) Then
        'Repair for a normalized atmospheric pressure in the case of
        'a reference pressure different from zero
        RefPres = BDT.AtmPres * GetPresMult(BDT.U.Pres) / MultFact
      End If
    Else
      'Repair when the atmospheric pressure is not defined
      BDT.AtmPres = 1.01325E+05 / GetPresMult(BDT.U.Pres)
    End If

    ' The reference is added in the given unit before scaling to Pa. With BDT.AtmPres = 101325 in
    ' a Pa unit and a nonzero reference, 2 BARG gives RefPres 1.01325 and (1.01325 + 2) * 1E+5 =
    ' 301325 Pa.
    Return (RefPres + PresVal) * MultFact 'Pressure (Pa)
  End Function

  Public Function GetPresMult(MUnit As String) As Double
    '>>> Get a multiplication factor for conversion from a given
    'pressure unit to Pa. All pressure units should be available here.
    'The multiplication factor is returned.
    Dim PresMult As Double = 1.0

    ' This is an exact, case-sensitive match, and an unknown unit keeps factor 1, as Pa. Gauge and
    ' absolute names share a factor, so only the reference pressure tells them apart.
    Select Case MUnit
      Case "ATM" 'Pressure (atm)
        PresMult = 1.01325E+05
      Case "D/CM2" 'Pressure (din/cm2)
        PresMult = 1.0E-01
      Case "PA", "PAG" 'Pressure (Pa)
        PresMult = 1.0
      Case "KPA", "KPAG" 'Pressure (kPa)
        PresMult = 1.0E+3
      Case "BAR", "BARG" 'Pressure (bar)
        PresMult = 1.0E+5
      Case "MPA", "MPAG" 'Pressure (MPa)
        PresMult = 1.0E+6
      Case "KG/CM2", "ATA" 'Pressure (kgf/cm2 absolute)
        PresMult = 9.80665E+4
      Case "KG/CM2G" 'Pressure (kgf/cm2 gauge)
        PresMult = 9.80665E+4 'Pressure difference (kgf/cm2)
      Case "PSIA" 'Pressure (lbf/in2 absolute)
        PresMult = 6.8947E+3
      Case "PSIG", "PSI" 'Pressure (lbf/in2 gauge)
        PresMult = 6.8947E+3 'Pressure difference (lbf/in2)
      Case "PSF" 'Pressure (lbf/ft2)
        PresMult = 6.8947E+3 / 144
      Case "MBAR", "HPA" 'Pressure (10^2 * Pa)
        PresMult = 1.0E+2
      Case "MMHG", "TORR" 'Pressure (mmHg at 0°C)
        PresMult = 133.322
      Case "INHG" 'Pressure (inchHg at 0°C)
        PresMult = 3386.3788
      Case "MMH2O" 'Pressure (mmH2O at 4°C)
        PresMult = 9.80665
      Case "MH2O" 'Pressure (mH2O at 4°C)
        PresMult = 9.80665E+3
      Case "INH2O" 'Pressure (inchH2O at 4°C)
        PresMult = 249.08890999999997
      Case "FTH2O" 'Pressure (ftH2O at 4°C)
        PresMult = 2989.0669199999998
    End Select

    GetPresMult = PresMult 'Multiplication factor
  End Function

End Module
End Namespace
