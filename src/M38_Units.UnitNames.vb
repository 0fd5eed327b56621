' Works out unit conversion factors and unit label strings, and rewrites unit spellings between
' short forms (KW, M3) and long forms (KJ/S, M^3). GetVarFact turns a variable type code into a
' factor, a base unit and an optional reference offset. GetStreamFlow briefly switches the shared
' balance basis BDT.BalBas so that CalcFlowCor uses the basis implied by the caller's unit. It
' then puts the basis back and converts the value through the stream's basic unit into task units.
' Concentration units are read from Msg text lookups and BasTP codes into a fixed 11x2 array,
' which is then trimmed to the rows filled.
Namespace Torlafen.Net
Partial Module M38_Units

    ''' <summary>
    ''' Only "T" and "P" set uRef, from uRefT and uRefP; every other type code returns uRef as 0.
    ''' </summary>
    Public Function GetVarFact(VarTP As String, VarIdx As Integer, ByRef MBUnit As String, Optional ByRef uRef As Double = 0) As Double
        '
        Dim uFact As Double
        '
        uFact = 1          'Extremely important !
        uRef = 0           'to speedup the callls
        ' With these resets, a type code that matches no case returns factor 1, an empty unit and
        ' uRef 0.
        MBUnit = ""
        '
        Select Case VarTP
            Case "S", "HF", "MF", "M"
                ' For stream codes GetStreamFact fills MBUnit through its ByRef argument, so no
                ' base unit is looked up here.
                uFact = GetStreamFact(VarTP, VarIdx, MBUnit)
            Case "C"
                uFact = uFactC
                MBUnit = BaseUnit(VarTP)
            Case "T"
                uFact = uFactT
                uRef = uRefT
                MBUnit = BaseUnit(VarTP)
            Case "P"
                uFact = uFactP
                uRef = uRefP
                MBUnit = BaseUnit(VarTP)
            Case "X"
                uFact = uFactX
                MBUnit = BaseUnit(VarTP)
            Case "EPS", "L"
                uFact = uFactL
                MBUnit = BaseUnit(VarTP)
            Case "Q"
                ' Heat duty "Q" uses the heat-flow factor uFactHF and not a factor of its own.
                uFact = uFactHF
                MBUnit = BaseUnit(VarTP)
            Case "HTC"
                ' The HTC factor is not stored; it is the result of running the value 1.0 through
                ' RecalcHTC with the current HTC unit and the base unit.
                uFact = RecalcHTC(BDT.U.HTC, BaseUnit(VarTP), 1.0)
                MBUnit = BaseUnit(VarTP)
            Case "V"
                uFact = 1
                MBUnit = "1"
            Case "NR", "RE"
                ' "NR" and "RE" borrow the mass-flow factor and report the "MF" base unit, not a
                ' unit of their own.
                uFact = uFactMF
                MBUnit = BaseUnit("MF")
        End Select
        '
        Return uFact
        '
    End Function

    ''' <summary>
    ''' Codes 10 to 12 add the dry-basis text in parentheses to the plain description. Code 4 and
    ''' any code not listed return an empty string.
    ''' </summary>
    Public Function GetConcUnitsDesc(SConcBas As Integer) As String
        Dim ConDesc As String
        ConDesc = ""
        '
        Select Case SConcBas
            Case 0
                ConDesc = Msg(2111, -1)       '"Mass fraction"
            Case 1
                ConDesc = Msg(2112, -1)       '"Mole fraction"
            Case 2
                ConDesc = Msg(2113, -1) & "(" & Msg(1323, -1) & ")" '"Volume fraction (STP)"
            Case 4
                ConDesc = ""
            Case 10
                ConDesc = Msg(2111, -1) & "(" & Msg(2109, -1) & ")"    '"Mass/Mass dry basis"
            Case 11
                ConDesc = Msg(2112, -1) & "(" & Msg(2109, -1) & ")"    '"Mole/Mole dry basis"
            Case 12
                ErrBeep()
                ConDesc = Msg(2113, -1) & "(" & Msg(2109, -1) & ")" '"Volume fraction(STP/Dry basis)" Invalid combination, no definition or converson factor is available
        End Select
        Return ConDesc
    End Function

    ''' <summary>
    ''' Column 0 holds the code as text from Str, which puts a leading space before non-negative
    ''' numbers. Column 1 holds the display text. Rows are filled from index 0 up, and iR ends on
    ''' the last row used.
    ''' </summary>
    Public Sub ConcUnitList(ByRef Conc2D As String(,))
        'Return a 2D array of available concentration units, Conc2D(10, 1)
        'Note: Even if not used, sizes and positions must be kept for compatibility with flash
        Dim iR As Integer
        Conc2D = New String(10, 1) {}
        iR = -1
        ' With the discrete basis there is just one "Number" row.
        If BDT.BalBas = 4 Then      'Discreet
            iR = iR + 1
            Conc2D(iR, 1) = Msg(2089, -1)       '"Number"
            Conc2D(iR, 0) = Str(BasTP.Cnt)
        Else
            '
            '#####BEGIN Compositional units ##################
            '
            'order mass, mole, volume*, mas/mas(dry), mole/mole(dry)*****
            '
            If Not IsEachDtbNameOK(0) Then
                '
                iR = iR + 1
                ' In this branch only the current balance basis is offered, as a single row.
                Select Case BDT.BalBas
                    Case 0      'Mass
                        Conc2D(iR, 1) = Msg(2111, -1)   '"Mass fraction"
                    Case 1      'Mole
                        Conc2D(iR, 1) = Msg(2112, -1)   '"Mole fraction"
                    Case 2      'Volume
                        Conc2D(iR, 1) = Msg(2113, -1) & "(" & Msg(1323, -1) & ")"   '"Volume fraction (STP)"
                End Select
                Conc2D(iR, 0) = Str(BDT.BalBas)
                '
            Else
                '
                iR = iR + 1
                Conc2D(iR, 1) = GetConcUnitsDesc(0)     '"Mass fraction"
                Conc2D(iR, 0) = Str(BasTP.Mass)
                iR = iR + 1
                Conc2D(iR, 1) = GetConcUnitsDesc(1)     '"Mole fraction"
                Conc2D(iR, 0) = Str(BasTP.Mole)
                iR = iR + 1
                Conc2D(iR, 1) = GetConcUnitsDesc(2)     '"Volume fraction (STP)" 
                Conc2D(iR, 0) = Str(BasTP.Vol)
                '
                If BDT.C.n > 1 And GetAnyWaterPos() > 0 Then
                    '
                    iR = iR + 1
                    Conc2D(iR, 1) = GetConcUnitsDesc(10)        '"Mass/Mass dry basis"
                    Conc2D(iR, 0) = Str(BasTP.MasD)
                    iR = iR + 1
                    Conc2D(iR, 1) = GetConcUnitsDesc(11)        '"Mole/Mole dry basis"
                    Conc2D(iR, 0) = Str(BasTP.MolD)
                    '
                End If
                '
            End If
            '
            '#####END Compositional units ##################
            '
        End If
        'Redimension
        If iR > -1 Then RedimPreserveStr2(Conc2D, iR, 1)
        '
    End Sub

    ''' <summary>
    ''' A missing value is returned unchanged, before the shared balance basis is touched.
    ''' </summary>
    Public Function GetStreamFlow(StrmPos As Integer, OldUnit As String, oldVal As Double,
                                   Optional InputVals As Boolean = False, Optional ToBasicSI As Boolean = False) As Double
        'In this function, OldUnit is an abbreviated flow unit "M" or "MF" like KG, M3 etc
        'No need for conversion if Unit is the same as the standard basic unit, but we need to take mputations out of the factor
        Dim CError As Boolean = False
        Dim OldBas As Integer
        Dim Xres_Basic As String
        Dim Xas As Double = 0
        Dim FlowCorFact As Double

        If IsValMissing(oldVal) Then Return oldVal
        '
        OldBas = BDT.BalBas
        ' BDT.BalBas is changed here and restored two steps later, so CalcFlowCor works in the
        ' basis of OldUnit while the rest of the program sees the old basis.
        BDT.BalBas = GetBalanceBasis(OldUnit)
        '
        CalcFlowCor(StrmPos, FlowCorFact, CError, InputVals, ToBasicSI)
        ' A zero correction is treated as 1, because both stream branches below divide by
        ' FlowCorFact.
        If IsEQZero(FlowCorFact) Then FlowCorFact = 1
        '
        BDT.BalBas = OldBas
        '

        If BDT.EnS(StrmPos) = 1 Then                'Enthalce stream
            ' Enthalpy streams are converted directly as heat flow, and the flow correction is not
            ' applied.
            Xas = RecalcToTaskUnits("HF", OldUnit, oldVal, StrmPos)
        Else
            If BDT.StS(StrmPos) = 1 Then            'Material stream
                ' Material stream: the value goes to kilograms, is divided by the correction, then
                ' goes to the stream's basic "M" unit and on to task units.
                Xas = GetKg(OldUnit, oldVal, 0) / FlowCorFact
                Xres_Basic = GetStreamBasic("M", BDT.FlowBas(StrmPos), False)
                Xas = RecalcToTaskUnits("M", Xres_Basic, Xas, StrmPos)
            Else                                   'VLEStream
                ' The VLE stream takes the same path as a per-second flow, using kg/s and the "MF"
                ' basic unit.
                Xas = GetKgPerSec(OldUnit, oldVal, 0) / FlowCorFact
                Xres_Basic = GetStreamBasic("MF", BDT.FlowBas(StrmPos), False)
                Xas = RecalcToTaskUnits("MF", Xres_Basic, Xas, StrmPos)
            End If
        End If
        '
        Return Xas
        '
    End Function

    ''' <summary>
    ''' Uppercases the unit, then shortens power and exponent forms. For example, "kWh/hr" becomes
    ''' "KWH/HR" and then "KW", and "m^3/h" becomes "M3/H".
    ''' </summary>
    Public Function GetViewUnit(OldUnit As String) As String
        'Stream units probably should be: GJ/hr, LK/hr and not KW and 1000 KW
        Return GetShortUnitM(GetShortUnitJ(OldUnit.ToUpper))
    End Function

    Public Function GetShortUnitJ(OldUnit As String) As String
        Dim UnitTmp As String
        UnitTmp = GetShortUnitW(OldUnit)
        UnitTmp = ReplaceCode(UnitTmp, "J/S", "W")      ' Replace J/S if it is not covered by a longer code
        UnitTmp = ReplaceCode(UnitTmp, "KJ/S", "KW")
        UnitTmp = ReplaceCode(UnitTmp, "MJ/S", "MW")
        UnitTmp = ReplaceCode(UnitTmp, "GJ/S", "GW")
        Return UnitTmp
    End Function

    Public Function GetShortUnitW(OldUnit As String) As String
        Dim UnitTmp As String
        UnitTmp = UCase(OldUnit)
        ' The "/HR" spelling of each prefix is tried before the "/H" spelling.
        UnitTmp = ReplaceCode(UnitTmp, "KWH/HR", "KW")
        UnitTmp = ReplaceCode(UnitTmp, "KWH/H", "KW")
        UnitTmp = ReplaceCode(UnitTmp, "MWH/HR", "MW")
        UnitTmp = ReplaceCode(UnitTmp, "MWH/H", "MW")
        UnitTmp = ReplaceCode(UnitTmp, "GWH/HR", "GW")
        UnitTmp = ReplaceCode(UnitTmp, "GWH/H", "GW")
        Return UnitTmp
    End Function

    Public Function GetShortUnitM(OldUnit As String) As String
        Dim UnitTmp As String
        UnitTmp = ReplaceCode(OldUnit, "M^2", "M2")
        UnitTmp = ReplaceCode(UnitTmp, "M^3", "M3")
        Return UnitTmp
    End Function

    ''' <summary>
    ''' Works the opposite way to GetViewUnit. For example, "kW/m2" becomes "KW/M2", then "KW/M^2",
    ''' then "KJ/S/M^2".
    ''' </summary>
    Public Function GetStandUnit(OldUnit As String) As String
        Return GetLongUnitM(GetLongUnit(OldUnit.ToUpper))
    End Function

    Public Function GetLongUnit(OldUnit As String) As String
        Dim UnitTmp As String
        '
        UnitTmp = GetLongUnitM(OldUnit)
        UnitTmp = ReplaceCode(UnitTmp, "GW", "GJ/S")
        UnitTmp = ReplaceCode(UnitTmp, "MW", "MJ/S")
        UnitTmp = ReplaceCode(UnitTmp, "KW", "KJ/S")
        UnitTmp = ReplaceCode(UnitTmp, "W", "J/S")      ' Replace W if it is not covered by a longer code
        Return UnitTmp
    End Function

    Public Function GetLongUnitM(OldUnit As String) As String
        Dim UnitTmp As String
        UnitTmp = ReplaceCode(OldUnit, "M2", "M^2")
        UnitTmp = ReplaceCode(UnitTmp, "M3", "M^3")
        Return UnitTmp
    End Function

    ''' <summary>
    ''' The unit is trimmed and uppercased, then compared exactly against FromUnit. Degree and
    ''' percent spellings collapse to "C" and "%".
    ''' </summary>
    Public Function GetStandardUnit(OldUnit As String) As String
        Dim FromUnit() As String = {"°C", "DEG C", "%WT.", "%HM.", "%VOL.", "%OBJ.", "% WT.", "% HM.", "% VOL.", "% OBJ.",
                                    "%WT", "%HM", "%VOL", "%OBJ", "% WT", "% HM", "% VOL", "% OBJ"}
        Dim ToUnit() As String = {"C", "C", "%", "%", "%", "%", "%", "%", "%", "%",
                                    "%", "%", "%", "%", "%", "%", "%", "%"}
        OldUnit = UCase(Trim(OldUnit))
        '
        GetStandardUnit = OldUnit
        ' FromUnit and ToUnit are parallel arrays and must keep the same length and order.
        For i As Integer = 0 To UBound(FromUnit)
            If OldUnit = FromUnit(i) Then
                GetStandardUnit = ToUnit(i)
                Return GetStandardUnit         'Exit Function is slower
            End If
        Next i
        'General handling of watts (will handle non-standad units as well)
        If InStr(OldUnit, "W") > 0 Then
            'OldUnit = {KW/H, KW/HR, KWH/HR, KWH/H, KJ/S, Kilowatt/hr, Joule/h ....}
            Dim UnitTmp1 As String = GetShortUnitW(OldUnit)
            Dim UnitTmp2 As String = GetLongUnit(UnitTmp1)
            ' A unit containing W is returned in its long form, for example "KWH/HR" becomes "KW"
            ' and then "KJ/S". If the rewrite changes nothing, the uppercased input set earlier is
            ' returned.
            If UnitTmp2 <> OldUnit Then
                Return UnitTmp2
            End If
        End If


    End Function

    ''' <summary>
    ''' Flow bases 2 and 3 both give the volume unit. Any other value gives an empty string.
    ''' </summary>
    Public Function GetMBUnit(FlowBas As Integer) As String
        Dim MBU As String
        MBU = ""
        Select Case FlowBas
            Case 0 : MBU = MassUnits(1)
            Case 1 : MBU = MoleUnits(1, False)
            Case 2 : MBU = VoluUnits(1)
            Case 3 : MBU = VoluUnits(1)
            Case 4 : MBU = CountUnits(1)
        End Select
        Return MBU
    End Function

    Public Function IsInPreproc(VarType As String, VarPos As Integer) As Boolean
        ' Returns False unless G_MonteCarlo is set. Otherwise the result comes from GetVarUsed,
        ' which is passed the function's own return variable.
        If G_MonteCarlo Then GetVarUsed(VarType, VarPos, 0, IsInPreproc, False)
    End Function

    ''' <summary>
    ''' The match is case-sensitive, so only uppercase "C" and "F" are mapped, to Kelvin and
    ''' Rankine. Any other string, including lowercase, is returned unchanged.
    ''' </summary>
    Function GetAbsTempUnit(TempUnit As String) As String
        Select Case TempUnit
            Case "C"
                Return "K"
            Case "F"
                Return "R"
            Case Else
                Return TempUnit
        End Select
    End Function

End Module
End Namespace
