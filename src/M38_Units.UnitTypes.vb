' Sorts unit strings into short variable-type codes and converts auxiliary values between a unit
' and the base unit of its type. GetAuxType is the hub: RecalcAuxValue and GetAuxBaseUt call it
' directly, and GetVarType falls back to it after its own checks for temperature, pressure, heat
' flow, flow rate, mass and concentration. The strap getters read the X and Y units of a
' correlation from STRAPS.ACCDB and type them through GetVarType. The description helpers take a
' bracketed unit out of an auxiliary variable's description. Shared state is read from the
' M02_Declar.BDT tables: auxiliary IDs, descriptions and references, correlation lines, stream
' flow bases and task units.
Namespace Torlafen.Net
Partial Module M38_Units

''' <summary>
''' Returns TheVal converted between TheUnit and the base unit of its type; Swap is called on the
''' two units when ToTask is False, so the Recalc helpers receive them in the other order.
''' </summary>
Function RecalcAuxValue(AuxPos As Integer, TheVal As Double,
   TheUnit As String, ToTask As Boolean) As Double

   Dim thisUnitTp As String
   Dim baseUt As String

   TheUnit = UCase(Trim(TheUnit))

   ' An empty unit is typed from the correlation tables at AuxPos instead of from the unit text.
   thisUnitTp = GetAuxType(TheUnit, AuxPos)
   baseUt = BaseUnit(thisUnitTp)

   If (Not ToTask) Then
      M82_Libra.Swap(TheUnit, baseUt)
   End If

   ' The default result is TheVal unchanged, which is also what any type without a case below
   ' gets, such as "ML" or "HTC" when its helper is not reached.
   RecalcAuxValue = TheVal
   If (TheUnit = baseUt) Then Exit Function

   ' Each helper receives the source unit, the target unit and the value, in that order.
   Select Case thisUnitTp
      Case "M"
         RecalcAuxValue = RecalcM(TheUnit, baseUt, TheVal)
      Case "VL"
         RecalcAuxValue = RecalcV(TheUnit, baseUt, TheVal)
      Case "L"
         RecalcAuxValue = RecalcL(TheUnit, baseUt, TheVal)
      Case "DV"
         RecalcAuxValue = RecalcDV(TheUnit, baseUt, TheVal)
      Case "D"
         RecalcAuxValue = RecalcD(TheUnit, baseUt, TheVal)
      Case "H"
         RecalcAuxValue = RecalcH(TheUnit, baseUt, TheVal)
      Case "SE"
         RecalcAuxValue = RecalcSE(TheUnit, baseUt, TheVal)
      Case "C"
         RecalcAuxValue = RecalcC(TheUnit, baseUt, TheVal)
      Case "CT"
         RecalcAuxValue = RecalcCT(TheUnit, baseUt, TheVal)
      Case "HTC"
         RecalcAuxValue = RecalcHTC(TheUnit, baseUt, TheVal)
      Case "HF"
         RecalcAuxValue = RecalcHF(TheUnit, baseUt, TheVal)
      Case "U"
         RecalcAuxValue = TheVal
   End Select
End Function

'Gets baseunit [BU] of correlation variable
Public Function GetAuxBaseUt(ByVal Idx As Integer,
   Optional ByRef UnitTp As String = "",
   Optional ByRef TaskUnit As String = "",
   Optional ByRef RefUnit As String = "") As String

   'Updated 12.9.dev2
	
	Dim i As Integer
	Dim iCpr As String
	
	' Outputs are cleared first, so a failed unpack leaves TaskUnit and RefUnit empty rather than
	' holding earlier values.
	GetAuxBaseUt = ""
	
	TaskUnit = ""
   RefUnit = ""
	
	' RefUnit goes into the fifth place of IMP_Unpack, and its value afterwards decides the type.
	iCpr = M02_Declar.BDT.A.ImpRef(Idx)
   Call IMP_Unpack(iCpr, "", "", "", RefUnit, "", "", "", False)
	
   UnitTp = GetAuxType(RefUnit, Idx)
   GetAuxBaseUt = BaseUnit(UnitTp)
	' A blank base unit is reported as "1".
	If (Trim(GetAuxBaseUt) = "") Then GetAuxBaseUt = "1"
	
	' Types that have no task unit in BDT.U, for example "HTC", "HF" or "U", give TaskUnit "1".
	Select Case UnitTp
      Case "M"
         TaskUnit = M02_Declar.BDT.U.Mass
      Case "ML"
         TaskUnit = M02_Declar.BDT.U.Mole
      Case "VL"
         TaskUnit = M02_Declar.BDT.U.Volu
      Case "CT"
         TaskUnit = M02_Declar.BDT.U.Cnt
      Case "C"
         TaskUnit = M02_Declar.BDT.U.Conc
		Case "L"
         TaskUnit = M02_Declar.BDT.U.Leng
		Case "D"
         TaskUnit = M02_Declar.BDT.U.Dens
      Case "DV"
         TaskUnit = M02_Declar.BDT.U.Visc
      Case "H"
         TaskUnit = M02_Declar.BDT.U.Heat
		Case "SE"
         TaskUnit = M02_Declar.BDT.U.Spen
      Case Else
         TaskUnit = "1"
   End Select

End Function

''' <summary>
''' Checks run in a fixed order and the first match wins. A unit passing the mass test is
''' sub-classed as count, then volume, then molar. Any other unit is tried as length, viscosity,
''' density, heat, specific energy, concentration, HTC and heat duty in that order.
''' </summary>
Function GetAuxType(Unit As String, AuxPos As Integer) As String
   'Gets aux/stream variable type, based on unit
   'Updated 18.4.12.v9
   'Returns "U" if invalid/unknown

   If (Unit = "") Then
      ' For an empty unit, a concentration correlation at AuxPos takes precedence over a heat
      ' correlation.
      If (IsAuxConc(AuxPos)) Then
         GetAuxType = "C"
      ElseIf (IsAuxCHeat(AuxPos)) Then
         GetAuxType = "SE"
      Else
         GetAuxType = "U"
      End If
      Exit Function
   End If

   If (IsMassUnit(Unit)) Then
      If (IsCountUnit(Unit)) Then
         GetAuxType = "CT"
      Else
         If (IsVoluUnit(Unit)) Then
            GetAuxType = "VL"
         ElseIf (IsMolarBalance(Unit)) Then
            GetAuxType = "ML"
         Else
            GetAuxType = "M"
         End If
      End If
      Exit Function
   End If

   If (IsLengUnit(Unit)) Then GetAuxType = "L" : Exit Function
   If (IsViscUnit(Unit)) Then GetAuxType = "DV" : Exit Function
   If (IsDensUnit(Unit)) Then GetAuxType = "D" : Exit Function
   If (IsHeatUnit(Unit)) Then GetAuxType = "H" : Exit Function
   If (IsSpenUnit(Unit)) Then GetAuxType = "SE" : Exit Function
   If (IsConcUnit(Unit)) Then GetAuxType = "C" : Exit Function
   If (IsHTCUnit(Unit)) Then GetAuxType = "HTC" : Exit Function
   If (IsHDutyUnit(Unit)) Then GetAuxType = "HF" : Exit Function

   GetAuxType = "U"
End Function

Public Function GetStrapVarType(ByVal StrapID As String, ByVal StrapTab As String,
   Optional ByVal blnVarX As Boolean = True) As String

	Dim xType, yType As String
   Dim xUnit, yUnit As String
	
	' An empty table name falls back to "AUX".
	If StrapTab = "" Then StrapTab = "AUX"

   GetStrapVarType = ""
   ' Each call repeats the full database read in IsStrapVarTypes.
   If (IsStrapVarTypes(CPar, StrapID, StrapTab, xType, yType, xUnit, yUnit)) Then
      If (blnVarX) Then
         GetStrapVarType = xType
      Else
         GetStrapVarType = yType
      End If
   End If

End Function

''' <summary>
''' Same lookup as GetStrapVarType, but it returns the unit text instead of its type code.
''' </summary>
Public Function GetStrapVarUnit(ByVal StrapID As String, ByVal StrapTab As String,
   Optional ByVal blnVarX As Boolean = True) As String

	Dim xType, yType As String
   Dim xUnit, yUnit As String
	
   GetStrapVarUnit = ""
	
	If StrapTab = "" Then StrapTab = "AUX"
	
   If (IsStrapVarTypes(CPar, StrapID, StrapTab, xType, yType, xUnit, yUnit)) Then
      If (blnVarX) Then
         GetStrapVarUnit = xUnit
      Else
         GetStrapVarUnit = yUnit
      End If
   End If

End Function

''' <summary>
''' Returns False, with all four outputs empty, when the strap file is absent or cannot be opened.
''' Otherwise it returns True only when both units get a non-empty type from GetVarType.
''' </summary>
Function IsStrapVarTypes(ByVal utpTPar As TypeTPar, StrapID As String, ByVal strTab As String,
                         ByRef TypeX As String, ByRef TypeY As String, ByRef xUnit As String, ByRef yUnit As String) As Boolean

   'Gets strap correlation variable types (TypeX,Y), based on unit

   Dim ActPath, strSQL As String
   Dim n As Integer
   Dim arrStrps(,) As String
   Dim adoCN As OleDb.OleDbConnection

   TypeX = ""
   TypeY = ""
   xUnit = ""
   yUnit = ""

   ActPath = M02_Declar.PathTo.Data & "STRAPS.ACCDB"
   If Not FilePresent(ActPath) Then Return False
   adoCN = GetOleDbConnection("MDB", ActPath, "", "", "", Nothing)
   If adoCN Is Nothing Then Return False

   ' A 1x1 array lets the (0,0) test run even if ReadArray fills nothing.
   arrStrps = New String(0, 0) {}

   strSQL = GetStrapUnits_SQL(StrapID, strTab, "XUNIT,YUNIT")

   Call ReadArray(adoCN, strSQL, arrStrps, True)
   ' Only the first row is used. An empty X unit there leaves every output empty, even if a Y unit
   ' exists.
   If Not String.IsNullOrEmpty(arrStrps(0, 0)) Then
      xUnit = arrStrps(0, 0)
      yUnit = arrStrps(0, 1)
      TypeX = GetVarType(xUnit, "")
      TypeY = GetVarType(yUnit, "")
   End If

   adoCN.Close()
   adoCN = Nothing

   Return (TypeX <> "" And TypeY <> "")
End Function

''' <summary>
''' The answer rests on the factor GetKg leaves in the ByRef Fact, tested by IsGTZero, and that
''' factor is handed back to the caller. The same pattern holds for the other Is...Unit functions
''' below that have a Fact parameter.
''' </summary>
Function IsMassUnit(TheUnit As String, Optional ByRef Fact As Double = 0) As Boolean
   Dim ActFact As Double = GetKg(TheUnit, 1000, Fact)
   IsMassUnit = IsGTZero(Fact)
End Function

Function IsVoluUnit(TheUnit As String, Optional ByRef Fact As Double = 0) As Boolean
   Dim ActFact As Double = GetM3(TheUnit, 1000, Fact)
   IsVoluUnit = IsGTZero(Fact)
End Function

Function IsCountUnit(TheUnit As String, Optional ByRef Fact As Double = 0) As Boolean
   Dim ActFact As Double = GetCount(TheUnit, 1000, Fact)
   IsCountUnit = IsGTZero(Fact)
End Function

Function IsConcUnit(TheUnit As String, Optional ByRef Fact As Double = 0) As Boolean
   Dim ActFact As Double = GetFraction(TheUnit, 1000, Fact)
   IsConcUnit = IsGTZero(Fact)
End Function

''' <summary>
''' Scans every line of every correlation and compares the number in its first &lt;...&gt; tag with
''' AuxPos. For example, a line holding "&lt;3&gt;" matches AuxPos 3. Val of a non-numeric tag gives
''' 0, and AuxPos 0 is rejected at the start, so such tags never match.
''' </summary>
Function IsAuxConc(ByVal AuxPos As Integer) As Boolean

   Dim i, j, iC As Integer
   Dim CorLine, tStr As String

   If AuxPos = 0 Then Return False
   For j = 1 To BDT.C.n
      ' The sign of NEC is ignored; only its size sets the line count.
      For i = 1 To Math.Abs(BDT.C.NEC(j))
         CorLine = BDT.C.ECX(j, i)
         tStr = GetSubstring(CorLine, "<", ">", 0, 0)
         If (tStr <> "") Then
            iC = Val(tStr)
            If (iC = AuxPos) Then Return True
         End If
      Next i
   Next j

   Return False
End Function

''' <summary>
''' Like IsAuxConc, but it checks the single CHL line of each correlation.
''' </summary>
Function IsAuxCHeat(ByVal AuxPos As Integer) As Boolean

   Dim i, iL As Integer
   Dim CorLine, tStr As String

   If AuxPos = 0 Then Return False
   For i = 1 To BDT.C.n
      CorLine = BDT.C.CHL(i)
      tStr = GetSubstring(CorLine, "<", ">", 0, 0)
      If (tStr <> "") Then
         iL = Val(tStr)
         If (iL = AuxPos) Then Return True
      End If
   Next i

   Return False
End Function

Function IsLengUnit(TheUnit As String, Optional ByRef Fact As Double = 0) As Boolean
   Dim ActFact As Double = GetMeter(TheUnit, 1000, Fact)
   IsLengUnit = IsGTZero(Fact)
End Function

Function IsViscUnit(TheUnit As String, Optional ByRef Fact As Double = 0) As Boolean
   Dim ActFact As Double = GetPascalSec(TheUnit, 1000, Fact)
   IsViscUnit = IsGTZero(Fact)
End Function

Function IsDensUnit(TheUnit As String, Optional ByRef Fact As Double = 0) As Boolean
   Dim ActFact As Double = GetKgPerM3(TheUnit, 1000, Fact)
   IsDensUnit = IsGTZero(Fact)
End Function

Function IsHeatUnit(TheUnit As String, Optional ByRef Fact As Double = 0) As Boolean
   Dim ActFact As Double = GetJoule(TheUnit, 1000, Fact)
   IsHeatUnit = IsGTZero(Fact)
End Function

Function IsSpenUnit(TheUnit As String, Optional ByRef Fact As Double = 0) As Boolean
   Dim ActFact As Double = GetJoulePerKg(TheUnit, 1000, Fact)
   IsSpenUnit = IsGTZero(Fact)
End Function

''' <summary>
''' Looks TheUnit up in column 0 of the HTC unit list exactly as passed, so case and spaces matter
''' here. Fact is not set.
''' </summary>
Function IsHTCUnit(ByVal TheUnit As String, Optional ByRef Fact As Double = 0) As Boolean
   'Updated 25.9.09
   'Checks if Unit is in list (array) of valid STA heat transfer coeff units
   Dim ValidUnits(,) As String = New String(-1, -1) {}
   UnitsArray("HTC", ValidUnits)
   Dim PosUnit As Integer = GetArrayIdx(0, TheUnit, ValidUnits, 0)
   Return (PosUnit >= 0)   'y/n
End Function

''' <summary>
''' Same list lookup as IsHTCUnit, using the "HF" list from Units_Array2.
''' </summary>
Function IsHDutyUnit(ByVal TheUnit As String) As Boolean
   'Updated 25.9.09
   'Checks if Unit is in list (array) of valid heat interchange units
   Dim ValidUnits(,) As String = New String(-1, -1) {}
   Units_Array2("HF", 0, ValidUnits)
   Dim PosUnit As Integer = GetArrayIdx(0, TheUnit, ValidUnits, 0)
   Return (PosUnit >= 0)   'y/n
End Function

''' <summary>
''' Walks the list for TheType from index 1 until it returns an empty string. An unlisted type
''' yields "" at once, so the result is False.
''' </summary>
Function IsThisUnitType(TheUnit As String, TheType As String) As Boolean
	
	Dim i As Integer
	Dim ActUnit As String
	
	TheType = UCase(Trim(TheType))
	If (TheType = "") Then Return False
	
	TheUnit = UCase(Trim(TheUnit))
	If (TheUnit = "") Then Return False
	
	IsThisUnitType = False

   i = 1
   While (True)
      Select Case TheType
         Case "M"
            ActUnit = MassUnits(i)
         Case "ML"
            ActUnit = MoleUnits(i, False)
         Case "VL"
            ActUnit = VoluUnits(i)
         Case "CT"
            ActUnit = CountUnits(i)
         Case "H"
            ActUnit = HeatUnits(i)
         Case "E"
            ActUnit = EnerUnits(i)
         Case "SE"
            ActUnit = SpenUnits(i)
         Case "TM"
            ActUnit = TimeUnits(i)
         Case "C"
            ActUnit = ConcUnits(i)
         Case "T"
            ActUnit = TempUnits(i)
         Case "P"
            ActUnit = PresUnits(i)
         Case "X"
            ActUnit = WetnUnits(i)
         Case "L"
            ActUnit = LengUnits(i)
         Case "D"
            ActUnit = DensUnits(i)
         Case "DV"
            ActUnit = ViscUnits(i)
         Case Else
            ActUnit = ""
      End Select

      If (ActUnit = "") Then Exit While

      ' For volume units written without "^", each list entry is passed through PrunedText with
      ' "^" before the comparison.
      If (TheType = "VL") Then
         If InStr(TheUnit, "^") = 0 Then ActUnit = PrunedText(ActUnit, "^")
      End If

      If (ActUnit = TheUnit) Then Return True
      i = i + 1
   End While

End Function

''' <summary>
''' Returns 0 for mass, 1 for mole, 2 for volume, 4 for count and -1 for none, testing in that
''' order. It never returns 3, although stream bases can hold it.
''' </summary>
Function GetBalanceBasis(ByVal RateUnit As String) As Integer
   If (IsMassBalance(RateUnit)) Then
      GetBalanceBasis = 0
   ElseIf (IsMolarBalance(RateUnit)) Then
      GetBalanceBasis = 1
   ElseIf (IsVoluBalance(RateUnit)) Then
      GetBalanceBasis = 2
   ElseIf (IsCountBalance(RateUnit)) Then
      GetBalanceBasis = 4
   Else
      GetBalanceBasis = -1
   End If
End Function

''' <summary>
''' MBUnit takes the first unit of the list for the stream's flow basis, and basis 3 uses the volume
''' list like 2. Any other basis leaves it empty. The factor stays 1 unless VarTP, after "S" is
''' resolved, is "HF", "MF" or "M".
''' </summary>
Function GetStreamFact(VarTP As String, StrmPos As Integer, Optional ByRef MBUnit As String = "") As Double
   'Updated 6.2.2011'
   'Returns target stream unit factor - AND - UNIT 
   'relative to COMMON stream unit
   'UOS uses metric units for internal representation

   Dim BasU As String = ""
   Dim Fact As Double
   GetStreamFact = 1   'default

   MBUnit = ""   'default
   Dim Bas As Integer = BDT.FlowBas(StrmPos)   'Basis of flowrates in this stream
   Select Case Bas
      Case 0   'Mass
         MBUnit = MassUnits(1)
      Case 1   'Mole
         MBUnit = MoleUnits(1, False)
      Case 2   'Volume
         MBUnit = VoluUnits(1)
      Case 3 	'Volume (relative frame, use metric units)
         MBUnit = VoluUnits(1)
      Case 4   'Count
         MBUnit = CountUnits(1)
   End Select

   If (VarTP = "S") Then VarTP = GetStrmSymbol(StrmPos)
	
   Select Case VarTP
      Case "HF"       '	Heat flow
         GetStreamFact = uFactHF   '	conversion factor has been built before call
      Case "MF"       '	Total flowrate
         BasU = GetStreamUnit("MF", Bas, False)
         ' GetStreamFact itself is the third argument, so the factor lands directly in the result.
         Fact = GetKgPerSec(BasU, 0, GetStreamFact)
      Case "M"   '	Total mass in a stream at current time
         BasU = GetStreamUnit("M", Bas, False)
         Fact = GetKg(BasU, 0, GetStreamFact)
   End Select

End Function


''' <summary>
''' Variable type of a unit as the task lists use it: "T", "P", "HF", "MF" (an amount per time),
''' "M", "C"; any other known unit gives "V" with its auxiliary type in AuxType. An empty or
''' unknown unit gives "".
''' </summary>
Public Function GetVarType(ByVal TheUnit As String, ByRef AuxType As String) As String
   ' Order matters: a unit with a listed time part and any balance basis is "MF" before the plain
   ' mass test can make it "M".
   Dim TimeU As String = ""
   AuxType = ""
   TheUnit = UCase(Trim(TheUnit))
   If TheUnit = "" Then Return ""
   If IsThisUnitType(TheUnit, "T") Then Return "T"
   If IsThisUnitType(TheUnit, "P") Then Return "P"
   If IsHDutyUnit(TheUnit) Then Return "HF"
   GetMassUnit(TheUnit, TimeU)
   If TimeU <> "" AndAlso IsThisUnitType(TimeU, "TM") AndAlso GetBalanceBasis(TheUnit) >= 0 Then Return "MF"
   If GetBalanceBasis(TheUnit) = 0 Then Return "M"
   If IsThisUnitType(TheUnit, "C") Then Return "C"
   AuxType = GetAuxType(TheUnit, 0)
   ' "U" is turned into an empty type, so callers see the same result for unknown and empty units.
   If AuxType = "U" Then AuxType = "" : Return ""
   Return "V"
End Function

''' <summary>
''' Takes the unit written in brackets in a description, e.g. "[kg/h] Fuel" gives "KG/H" in Unit
''' and "Fuel" in Desc. Without brackets both stay as they are.
''' </summary>
Public Sub UnitFromDesc(ByVal VarTP As String, ByRef Desc As String, ByRef Unit As String)
   ' Appending "" guards against Nothing. InStr is 1-based and 0 means not found. Tracing "[kg/h]
   ' Fuel": i1=1 and i2=6, Mid(Desc,2,4) is "kg/h", and " Fuel" trims to "Fuel". Only the first
   ' bracket pair is used.
   Dim i1 As Integer = InStr(Desc & "", "[")
   If i1 = 0 Then Exit Sub
   Dim i2 As Integer = InStr(i1 + 1, Desc & "", "]")
   If i2 = 0 Then Exit Sub
   Unit = UCase(Trim(Mid(Desc, i1 + 1, i2 - i1 - 1)))
   Desc = Trim(Left(Desc, i1 - 1) & Mid(Desc, i2 + 1))
End Sub

''' <summary>
''' Unit of the auxiliary variable AuxID from its description, in brackets ("[KG/H]"), or DefUnit
''' when the description holds none. NoBrackets drops the brackets from either.
''' </summary>
Public Function AuxUnitFromDesc2(ByVal AuxID As String, ByVal DefUnit As String, ByVal NoBrackets As Boolean) As String
   Dim Unit As String = ""
   ' An ID that is not found leaves Unit empty, so DefUnit is returned. With NoBrackets, every
   ' bracket is stripped, including any inside DefUnit.
   Dim pos As Integer = GetVectorIdx(1, AuxID, M02_Declar.BDT.A.ID)
   If pos > 0 Then
      Dim Desc As String = M02_Declar.BDT.A.Desc(pos)
      UnitFromDesc("V", Desc, Unit)
   End If
   ' For example, Unit "KG/H" gives "[KG/H]", or "KG/H" when NoBrackets is set.
   Dim Res As String = If(Unit <> "", "[" & Unit & "]", DefUnit)
   If NoBrackets Then Res = Res.Replace("[", "").Replace("]", "")
   Return Res
End Function

''' <summary>
''' Unit written in the description Desc of the auxiliary variable ID (its own description when
''' Desc is empty); VarTP receives the variable type of that unit ("U" when it has none).
''' </summary>
Public Function AuxUnitFromDesc(ByVal ID As String, ByVal Desc As String, ByRef VarTP As String) As String
   Dim Unit As String = ""
   Dim AuxTp As String = ""
   ' VarTP ends up "" when no bracketed unit is found, and "U" when a unit is found but GetVarType
   ' cannot type it.
   If Trim(Desc & "") = "" Then
      Dim pos As Integer = GetVectorIdx(1, ID, M02_Declar.BDT.A.ID)
      If pos > 0 Then Desc = M02_Declar.BDT.A.Desc(pos)
   End If
   UnitFromDesc("V", Desc, Unit)
   VarTP = ""
   If Unit <> "" Then
      VarTP = GetVarType(Unit, AuxTp)
      If VarTP = "" Then VarTP = "U"
   End If
   Return Unit
End Function

Public Enum eSpUnit
   kJkgK = 2
End Enum

Public Enum eTempUnit
   Kelvin = 2
End Enum

''' <summary>
''' Pressure along a pipe between its end pressures P1 and P2, taken on the straight line between
''' them, as the pipe temperature is the mean of its ends.
''' </summary>
Public Function GetMedianPres(ByVal P1 As Double, ByVal P2 As Double) As Double
   ' For example, P1 = 200 and P2 = 100 give 150.
   Return (P1 + P2) / 2
End Function
End Module
End Namespace
