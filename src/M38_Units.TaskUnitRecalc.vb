' Fills in the shared task units in BDT.U and converts values between those task units and a
' caller's units. DefaultUnits fills only empty unit entries, so the conversions that read BDT.U
' have units to use. RecalcToTaskUnits and RecalcFromTaskUnits mirror each other: both pick a
' per-quantity routine by a type code, but one passes the caller's unit as source and the other
' passes it as target. RecalcMF, RecalcM, RecalcV and RecalcHF share one pattern: they scale the
' value to a base quantity, then divide by the base size of one target unit.
Namespace Torlafen.Net
Partial Module M38_Units
    ''' <summary>
    ''' Leaves units the task already set, with one exception: the unit that matches the balance
    ''' basis is always overwritten from the flow unit.
    ''' </summary>
    Public Sub DefaultUnits()
        If BDT.U.Flow = "" Then
            ' The default flow unit is the default "M" unit and the default "TM" unit joined by
            ' "/".
            BDT.U.Flow = GetOneUnit("M", 1, False) & "/" & GetOneUnit("TM", 1, False)
        End If
        ' BalBas is derived from the flow unit, so the Select below ties it to the flow, whether
        ' the flow came from the task or from the default above.
        BDT.BalBas = GetBalanceBasis(BDT.U.Flow)

        If BDT.U.Mass = "" Then BDT.U.Mass = GetOneUnit("M", 1, False)
        If BDT.U.Mole = "" Then BDT.U.Mole = GetOneUnit("ML", 1, False)
        If BDT.U.Cnt = "" Then BDT.U.Cnt = GetOneUnit("CT", 1, False)

        ' Basis 0, 1, 2 and 4 replace the mass, mole, volume or count unit with the part
        ' GetMassUnit takes from the flow. Any other basis leaves all four unchanged.
        Select Case BDT.BalBas
            Case 0
                BDT.U.Mass = GetMassUnit(BDT.U.Flow, "")
            Case 1
                BDT.U.Mole = GetMassUnit(BDT.U.Flow, "")
            Case 2
                BDT.U.Volu = GetMassUnit(BDT.U.Flow, "")
            Case 4
                BDT.U.Cnt = GetMassUnit(BDT.U.Flow, "")
        End Select

        'other units
        If BDT.U.Volu = "" Then BDT.U.Volu = GetOneUnit("VL", 1, False)
        If BDT.U.Heat = "" Then BDT.U.Heat = GetOneUnit("H", 1, False)
        If BDT.U.Conc = "" Then BDT.U.Conc = GetOneUnit("C", 1, False)
        If BDT.U.Temp = "" Then BDT.U.Temp = GetOneUnit("T", 1, False)
        If BDT.U.Pres = "" Then BDT.U.Pres = GetOneUnit("P", 1, False)
        If BDT.U.Wetn = "" Then BDT.U.Wetn = GetOneUnit("X", 1, False)
        If BDT.U.Leng = "" Then BDT.U.Leng = GetOneUnit("L", 1, False)
        If BDT.U.Dens = "" Then BDT.U.Dens = GetOneUnit("D", 1, False)
        If BDT.U.Visc = "" Then BDT.U.Visc = GetOneUnit("DV", 1, False)
        If BDT.U.HTC = "" Then BDT.U.HTC = GetOneUnit("HTC", 1, False)
        If BDT.U.Spen = "" Then BDT.U.Spen = GetOneUnit("SE", 1, False)
        ' An AtmPres of zero is treated as unset. In that case 101325 PA is converted into the
        ' unit GetAbsPresUt returns for the task pressure unit.
        If BDT.AtmPres = 0 Then BDT.AtmPres = RecalcP("PA", GetAbsPresUt(BDT.U.Pres), 101325)
    End Sub
    ''' <summary>
    ''' Converts oldVal from OldUnit into the task unit for code Tp. A missing value is returned
    ''' unchanged, and any code not listed returns 0. StrmPos indexes the stream flags and is also
    ''' passed to RecalcAuxValue.
    ''' </summary>
    Public Function RecalcToTaskUnits(Tp As String, OldUnit As String, oldVal As Double, Optional StrmPos As Integer = 0) As Double
        Dim Balb As Integer, TNewUnit As String
        RecalcToTaskUnits = 0#
        If IsValMissing(oldVal) Then Return oldVal

        Select Case Tp
            ' EnS is tested first, so a stream with both flags set is converted as heat flow.
            ' Otherwise StS=1 means an amount, and anything else means a mass flow.
            Case "S"
                If BDT.EnS(StrmPos) = 1 Then
                    TNewUnit = GetHFlowUnit(BDT.U.Flow, BDT.U.Heat)
                    RecalcToTaskUnits = RecalcHF(OldUnit, TNewUnit, oldVal)
                ElseIf BDT.StS(StrmPos) = 1 Then
                    ' The basis comes from the caller's unit, not BDT.BalBas, so the target is
                    ' built for the same basis as the input.
                    Balb = GetBalanceBasis(OldUnit)
                    TNewUnit = GetStreamUnit("M", Balb, False)
                    ' RecalcM receives only the mass parts that GetMassUnit takes from both units,
                    ' not the full unit strings.
                    RecalcToTaskUnits = RecalcM(GetMassUnit(OldUnit, ""), GetMassUnit(TNewUnit, ""), oldVal)
                Else
                    Balb = GetBalanceBasis(OldUnit)
                    TNewUnit = GetStreamUnit("MF", Balb, False)
                    RecalcToTaskUnits = RecalcMF(OldUnit, TNewUnit, oldVal)
                End If
            Case "MF"
                Balb = GetBalanceBasis(OldUnit)
                TNewUnit = GetStreamUnit("MF", Balb, False)
                RecalcToTaskUnits = RecalcMF(OldUnit, TNewUnit, oldVal)
            Case "HF"
                TNewUnit = GetHFlowUnit(BDT.U.Flow, BDT.U.Heat)
                RecalcToTaskUnits = RecalcHF(OldUnit, TNewUnit, oldVal)
            Case "M"
                Balb = GetBalanceBasis(OldUnit)
                TNewUnit = GetStreamUnit("M", Balb, False)
                RecalcToTaskUnits = RecalcM(GetMassUnit(OldUnit, ""), GetMassUnit(TNewUnit, ""), oldVal)
            Case "C"
                RecalcToTaskUnits = RecalcC(OldUnit, BDT.U.Conc, oldVal)
            Case "T"
                RecalcToTaskUnits = RecalcT(OldUnit, BDT.U.Temp, oldVal)
            Case "P"
                RecalcToTaskUnits = RecalcP(OldUnit, BDT.U.Pres, oldVal)
            Case "X"
                RecalcToTaskUnits = RecalcX(OldUnit, BDT.U.Wetn, oldVal)
            Case "EPS"
                RecalcToTaskUnits = RecalcEps(OldUnit, BDT.U.Leng, oldVal)
            Case "V"
                RecalcToTaskUnits = RecalcAuxValue(StrmPos, oldVal, OldUnit, True)
            Case "L"
                RecalcToTaskUnits = RecalcL(OldUnit, BDT.U.Leng, oldVal)
            Case "A"
                RecalcToTaskUnits = RecalcA(OldUnit, BDT.U.Leng, oldVal)
            ' Q uses the same task heat-flow unit as HF.
            Case "Q"
                TNewUnit = GetHFlowUnit(BDT.U.Flow, BDT.U.Heat)
                RecalcToTaskUnits = RecalcHF(OldUnit, TNewUnit, oldVal)
            Case "HTC"
                TNewUnit = GetHtcUnit(BDT.U.Heat, BDT.U.Flow, BDT.U.Leng, BDT.U.Temp)
                RecalcToTaskUnits = RecalcHTC(OldUnit, TNewUnit, oldVal)
            Case "NR", "RE"
                ' NR and RE share one reaction-extent unit, which is derived from the flow unit.
                RecalcToTaskUnits = RecalcRE(OldUnit, GetRExtentUnit(BDT.U.Flow), oldVal)
            Case "CP"
                RecalcToTaskUnits = RecalcCP(OldUnit, GetSHeatUnit(BDT.U.Spen, BDT.U.Temp), oldVal)
            Case "SE"
                RecalcToTaskUnits = RecalcSE(OldUnit, BDT.U.Spen, oldVal)
            Case "RH"
                RecalcToTaskUnits = RecalcH(OldUnit, BDT.U.Heat, oldVal)
            Case "D"
                RecalcToTaskUnits = RecalcD(OldUnit, BDT.U.Dens, oldVal)
            Case "DV"
                RecalcToTaskUnits = RecalcDV(OldUnit, BDT.U.Visc, oldVal)
            ' These codes are returned unchanged, with no unit applied.
            Case "QMIN", "CHI", "IT", "STAT", "FREE", "RED", "UO", "VARI", "QMIN2", "INDEP"
                RecalcToTaskUnits = oldVal
        End Select
    End Function

    ''' <summary>
    ''' Converts oldVal from task units into NewUnit. Its code list is shorter than
    ''' RecalcToTaskUnits: L, A, CP and every pass-through code except QMIN fall through and return
    ''' 0.
    ''' </summary>
    Public Function RecalcFromTaskUnits(Tp As String, NewUnit As String, oldVal As Double, Optional StrmPos As Integer = 0) As Double
        Dim Balb As Integer, TOldUnit As String
        RecalcFromTaskUnits = 0#
        If IsValMissing(oldVal) Then Return oldVal
        Select Case Tp
            Case "S"
                If BDT.EnS(StrmPos) = 1 Then
                    TOldUnit = GetHFlowUnit(BDT.U.Flow, BDT.U.Heat)
                    RecalcFromTaskUnits = RecalcHF(TOldUnit, NewUnit, oldVal)
                ElseIf BDT.StS(StrmPos) = 1 Then
                    ' The basis comes from NewUnit, so the task unit used as source matches the
                    ' caller's basis.
                    Balb = GetBalanceBasis(NewUnit)
                    TOldUnit = GetStreamUnit("M", Balb, False)
                    RecalcFromTaskUnits = RecalcM(GetMassUnit(TOldUnit, ""), GetMassUnit(NewUnit, ""), oldVal)
                Else
                    Balb = GetBalanceBasis(NewUnit)
                    TOldUnit = GetStreamUnit("MF", Balb, False)
                    RecalcFromTaskUnits = RecalcMF(TOldUnit, NewUnit, oldVal)
                End If
            Case "MF"
                Balb = GetBalanceBasis(NewUnit)
                TOldUnit = GetStreamUnit("MF", Balb, False)
                RecalcFromTaskUnits = RecalcMF(TOldUnit, NewUnit, oldVal)
            Case "HF"
                TOldUnit = GetHFlowUnit(BDT.U.Flow, BDT.U.Heat)
                RecalcFromTaskUnits = RecalcHF(TOldUnit, NewUnit, oldVal)
            Case "M"
                Balb = GetBalanceBasis(NewUnit)
                TOldUnit = GetStreamUnit("M", Balb, False)
                RecalcFromTaskUnits = RecalcM(GetMassUnit(TOldUnit, ""), GetMassUnit(NewUnit, ""), oldVal)
            Case "C"
                RecalcFromTaskUnits = RecalcC(BDT.U.Conc, NewUnit, oldVal)
            Case "T"
                RecalcFromTaskUnits = RecalcT(BDT.U.Temp, NewUnit, oldVal)
            Case "P"
                RecalcFromTaskUnits = RecalcP(BDT.U.Pres, NewUnit, oldVal)
            Case "X"
                RecalcFromTaskUnits = RecalcX(BDT.U.Wetn, NewUnit, oldVal)
            Case "EPS"
                RecalcFromTaskUnits = RecalcEps(BDT.U.Leng, NewUnit, oldVal)
            Case "V"
                ' This call differs from the one in RecalcToTaskUnits only by the flag, False here
                ' and True there.
                RecalcFromTaskUnits = RecalcAuxValue(StrmPos, oldVal, NewUnit, False)
            Case "Q"
                TOldUnit = GetHFlowUnit(BDT.U.Flow, BDT.U.Heat)
                RecalcFromTaskUnits = RecalcHF(TOldUnit, NewUnit, oldVal)
            Case "HTC"
                TOldUnit = GetHtcUnit(BDT.U.Heat, BDT.U.Flow, BDT.U.Leng, BDT.U.Temp)
                RecalcFromTaskUnits = RecalcHTC(TOldUnit, NewUnit, oldVal)
            Case "NR", "RE"
                RecalcFromTaskUnits = RecalcRE(GetRExtentUnit(BDT.U.Flow), NewUnit, oldVal)
            Case "SE"
                RecalcFromTaskUnits = RecalcSE(BDT.U.Spen, NewUnit, oldVal)
            Case "RH"
                RecalcFromTaskUnits = RecalcH(BDT.U.Heat, NewUnit, oldVal)
            Case "D"
                RecalcFromTaskUnits = RecalcD(BDT.U.Dens, NewUnit, oldVal)
            Case "DV"
                RecalcFromTaskUnits = RecalcDV(BDT.U.Visc, NewUnit, oldVal)
            Case "QMIN"
                RecalcFromTaskUnits = oldVal
        End Select
    End Function

    ''' <summary>
    ''' A unit match that ignores case returns oldVal untouched. Otherwise oldVal is turned into
    ''' kg/s, and the second GetKgPerSec call fills Val2 with the kg/s size of one NewUt. Example:
    ''' 3600 in an old unit whose kg/s total is 1, with a new unit worth 1/60 kg/s, gives 1 / (1/60)
    ''' = 60.
    ''' </summary>
    Public Function RecalcMF(OldUt As String, NewUt As String, oldVal As Double) As Double
        Dim Val1 As Double, Val2 As Double
        RecalcMF = oldVal
        If UCase(OldUt) <> UCase(NewUt) Then
            ' The third argument is 0 here because only the returned total is used.
            RecalcMF = GetKgPerSec(OldUt, oldVal, 0)
            Val1 = GetKgPerSec(NewUt, 0, Val2)
            RecalcMF = RecalcMF / Val2
        End If
    End Function

    ''' <summary>
    ''' This uses the same pattern as RecalcMF, with kilograms as the base amount through GetKg.
    ''' </summary>
    Public Function RecalcM(OldUt As String, NewUt As String, oldVal As Double) As Double
        Dim Val1 As Double, Val2 As Double
        RecalcM = oldVal
        If UCase(OldUt) <> UCase(NewUt) Then
            RecalcM = GetKg(OldUt, oldVal, 0)
            Val1 = GetKg(NewUt, 0, Val2)
            RecalcM = RecalcM / Val2
        End If
    End Function
    ''' <summary>
    ''' This uses the same pattern, with cubic metres as the base through GetM3.
    ''' </summary>
    Public Function RecalcV(OldUt As String, NewUt As String, oldVal As Double) As Double
        Dim Val1 As Double, Val2 As Double
        RecalcV = oldVal
        If UCase(OldUt) <> UCase(NewUt) Then
            RecalcV = GetM3(OldUt, oldVal, 0)
            Val1 = GetM3(NewUt, 0, Val2)
            RecalcV = RecalcV / Val2
        End If
    End Function

    ''' <summary>
    ''' This uses the same pattern, with joules per second as the base through GetJoulePerSec.
    ''' </summary>
    Public Function RecalcHF(OldUt As String, NewUt As String, oldVal As Double) As Double
        Dim Val1 As Double, Val2 As Double
        RecalcHF = oldVal
        If UCase(OldUt) <> UCase(NewUt) Then
            RecalcHF = GetJoulePerSec(OldUt, oldVal, 0)
            Val1 = GetJoulePerSec(NewUt, 0, Val2)
            RecalcHF = RecalcHF / Val2
        End If
    End Function
    ''' <summary>
    ''' Splits both units on "/" and uses pieces 1 to 3. Pieces 1 and 2 form an energy-per-mass unit
    ''' converted through GetJoulePerKg, and piece 3 is a temperature converted through RecalcTD. If
    ''' the piece counts differ, oldVal is returned unconverted.
    ''' </summary>
    Public Function RecalcCP(OldUt As String, NewUt As String, ByRef oldVal As Double) As Double
        Dim Prt1() As String = {}, Prt2() As String = {}, Val1 As Double, Val2 As Double, V1 As Double
        ' Upper-casing changes only the local copies, because the parameters are ByVal.
        OldUt = UCase(OldUt)
        NewUt = UCase(NewUt)
        RecalcCP = oldVal
        If OldUt <> NewUt Then
            LineDemount(OldUt, Prt1, "/", "")
            LineDemount(NewUt, Prt2, "/", "")
            ' Equal counts are required because pieces from both units are paired by index.
            If UBound(Prt1) = UBound(Prt2) Then
                RecalcCP = GetJoulePerKg(Prt1(1) & "/" & Prt1(2), oldVal, 0)
                Val1 = GetJoulePerKg(Prt2(1) & "/" & Prt2(2), 0, Val2)
                ' If Val2 is not above zero, the joules-per-kg total is returned without division.
                ' The temperature step is also skipped in that case.
                If IsGTZero(Val2) Then
                    RecalcCP = RecalcCP / Val2
                    ' V1 is RecalcTD applied to 1 between the two temperature pieces. The per-mass
                    ' result is divided by V1 only when V1 is positive.
                    V1 = RecalcTD(Prt1(3), Prt2(3), 1)
                    If IsGTZero(V1) Then RecalcCP = RecalcCP / V1
                End If
            End If
        End If
    End Function
End Module
End Namespace
