Namespace Torlafen.Net
Partial Module M40_FCH

	Function GetEnthIGasNASA(ByVal DtbName As String, ByVal T As Double, ByVal T0 As Double) As Double
		'------------------------------------------------------------------------------------
		'	Purpose:	Gets Enthalpy of Ideal Gas using NASA equation for certain compounds
		'	Input:		DtbName = Compound name, T = Temperature in K,  T0 = Ref Temp. in K
		'	Returns:	Change in Enthalpy in J/kg
		'------------------------------------------------------------------------------------
		Dim Enth As Double, Enth0 As Double
		Dim TMax As Double
		Dim a1 As Double, a2 As Double, a3 As Double, a4 As Double, a5 As Double, a6 As Double
		Dim b1 As Double, b2 As Double, b3 As Double, b4 As Double, b5 As Double, b6 As Double

		DtbName = UCase$(DtbName)
		' An unlisted name leaves every coefficient at zero.
		Select Case DtbName
			Case "WATER", "H2O", "STEAM"
				TMax = 6000.0#
				a1 = -157.346 : a2 = 0.5229877 : a3 = 3.089591E-04 : a4 = -5.974861E-08 : a5 = 6.290515E-12 : a6 = -2.7465E-16
				b1 = -239.4034 : b2 = 0.8274589 : b3 = -1.797539E-04 : b4 = 3.934614E-07 : b5 = -2.415873E-10 : b6 = 6.069264E-14
			Case "OXYGEN", "O2"
				TMax = 6000.0#
				a1 = -133.8989 : a2 = 0.4037813 : a3 = 4.183627E-05 : a4 = -7.38532E-09 : a5 = 9.431348E-13 : a6 = -5.344839E-17
				b1 = -118.9196 : b2 = 0.4229519 : b3 = -1.689791E-04 : b4 = 3.707174E-07 : b5 = -2.743949E-10 : b6 = 7.384742E-14
			Case "NITROGEN", "N2"
				TMax = 6000.0#
				a1 = -112.9166 : a2 = 0.3620126 : a3 = 1.006234E-04 : a4 = -2.63511E-08 : a5 = 3.59272E-12 : a6 = -1.960935E-16
				b1 = -134.723 : b2 = 0.4687224 : b3 = -8.899319E-05 : b4 = 1.198239E-07 : b5 = -3.771498E-11 : b6 = -3.50264E-16
			Case "CARBON DIOXIDE", "CO2"
				TMax = 6000.0#
				a1 = -132.775 : a2 = 0.3625601 : a3 = 1.259048E-04 : a4 = -3.357431E-08 : a5 = 4.620859E-12 : a6 = -2.523802E-16
				b1 = -85.31619 : b2 = 0.1951278 : b3 = 3.549806E-04 : b4 = -1.790011E-07 : b5 = 4.068285E-11 : b6 = 1.028543E-17
			Case "ARGON", "AR"
				TMax = 6000.0#
				a1 = -66.74374 : a2 = 0.2238471 : a3 = 0.0# : a4 = 0.0# : a5 = 0.0# : a6 = 0.0#
				b1 = -66.74373 : b2 = 0.2238471 : b3 = 0.0# : b4 = 0.0# : b5 = 0.0# : b6 = 0.0#
			Case "SULFUR DIOXIDE", "SO2"
				TMax = 2000.0#
				a1 = -103.7132 : a2 = 0.2928581 : a3 = 5.500845E-05 : a4 = -1.495906E-08 : a5 = 2.114717E-12 : a6 = -1.178996E-16
				b1 = -67.41655 : b2 = 0.1823844 : b3 = 1.486249E-04 : b4 = 1.273719E-08 : b5 = -7.371521E-11 : b6 = 2.857647E-14
			Case "CARBON MONOXIDE", "CO"
				TMax = 6000.0#
				a1 = -121.5554 : a2 = 0.3810603 : a3 = 9.508019E-05 : a4 = -2.461562E-08 : a5 = 3.308845E-12 : a6 = -1.771265E-16
				b1 = -135.7404 : b2 = 0.4737722 : b3 = -1.033779E-04 : b4 = 1.571692E-07 : b5 = -6.486965E-11 : b6 = 6.117598E-15
			Case "HYDROGEN", "H2"
				TMax = 6000.0#
				a1 = -1529.504 : a2 = 5.42195 : a3 = 5.299891E-04 : a4 = -9.905053E-10 : a5 = -9.424918E-12 : a6 = 8.940907E-16
				b1 = -1734.027 : b2 = 5.222199 : b3 = 0.003088671 : b4 = -4.596273E-06 : b5 = 3.326715E-09 : b6 = -8.943708E-13
			Case "HYDROGEN SULFIDE", "H2S"
				TMax = 2000.0#
				a1 = -100.1462 : a2 = 0.2881275 : a3 = 2.121929E-04 : a4 = -5.382326E-08 : a5 = 7.221044E-12 : a6 = -3.902708E-16
				b1 = -124.3482 : b2 = 0.4127238 : b3 = -2.637594E-05 : b4 = 1.606824E-07 : b5 = -8.345901E-11 : b6 = 1.395865E-14
			Case Else
		End Select

		' The a-set is used above 1000 K and the b-set from 255 to 1000 K. Below 255 K the b-set
		' is extrapolated linearly with the 254-255 K slope. For example, T = 250 gives H(255) - 5
		' * (H(255) - H(254)).
		If T > 1000.0# Then
			Enth = GetApiEq7A1_1_1(a1, a2, a3, a4, a5, a6, T)
		ElseIf T >= 255.0# Then
			Enth = GetApiEq7A1_1_1(b1, b2, b3, b4, b5, b6, T)
		Else
			Enth = GetApiEq7A1_1_1(b1, b2, b3, b4, b5, b6, 255.0#)
			Dim dH255 As Double = Enth - GetApiEq7A1_1_1(b1, b2, b3, b4, b5, b6, 254.0#)
			Enth -= (dH255 * (255.0# - T))
		End If

		' T0 goes through the same three ranges as T, so the difference stays consistent when both
		' lie below 255 K.
		If T0 > 1000.0# Then
			Enth0 = GetApiEq7A1_1_1(a1, a2, a3, a4, a5, a6, T0)
		ElseIf T0 >= 255.0# Then
			Enth0 = GetApiEq7A1_1_1(b1, b2, b3, b4, b5, b6, T0)
		Else
			Enth0 = GetApiEq7A1_1_1(b1, b2, b3, b4, b5, b6, 255.0#)
			Dim dH255 As Double = Enth0 - GetApiEq7A1_1_1(b1, b2, b3, b4, b5, b6, 254.0#)
			Enth0 -= (dH255 * (255.0# - T0))
		End If

		Enth -= Enth0

		' The coefficients give BTU/lb. The difference is converted to J/kg only after subtracting
		' the reference.
		Enth = RecalcSE("BTU/LB", "J/KG", Enth)

		Return Enth

	End Function


	Function GetEnthSRK(ByVal StrmPos As Integer, ByVal OV As Integer, ByVal T As Double, ByVal P As Double, ByRef EnthL As Double, ByRef HVapor As Double, ByRef CError As Boolean, Optional ByVal InputVals As Boolean = False, Optional ByVal ToBasicSI As Boolean = False) As Double
		'------------------------------------------------------------------------------------
		'	Purpose:	Gets Enthalpy of Stream in J/kg by using SRK equation
		'	Input:		StrmPos = Stream Position, OV = Overall Vapor (1) or Vapor (2)
		'				T = Temperature in K, P = Pressure in Pa
		'	Output:		EnthL = Liquid Phase Enthalpy, HVapor = Heat of Vaporization
		'				H = Enthalpy in J/kg
		'	Note:		Required Parameters:
		'				(1) Molecular Weight (Using User Inputted Values or Sample Method)
		'				(2) Critical Properties (Using User Inputted Values or Sample Method)
		'------------------------------------------------------------------------------------
		Dim pt As Integer, Status As Integer, Mix As Integer
		Dim Enth As Double, Enth0 As Double, DepEnthL As Double, DepEnthV As Double
		Dim EnthI As Double, EnthV As Double, EnthLM As Double, EnthVM As Double
		Dim X() As Double = {}
		Dim utpCRT As New TypeCRT
		Dim MW As Double

		' CError starts True and each step below overwrites it, so every early return yields 0.
		CError = True
		Status = 0
		Enth0 = 0#
		EnthL = 0#

		ProvideCRT(Status)
		CError = CBool(Status)
		If CError Then Return 0#

		ProvideMW(Status)
		CError = CBool(Status)
		If CError Then Return 0#

		MW = GetStrmMW(StrmPos, T, P, CError, InputVals, ToBasicSI)
		If CError Then Return 0#

		'Ideal-gas enthalpy
		EnthI = GetEnthIGas(StrmPos, T, P, HVapor, EnthV, CError, InputVals, ToBasicSI)
		If CError Then Return 0#
		' OV = 2 takes the vapor enthalpy from GetEnthIGas in place of the ideal-gas value.
		If OV = 2 Then EnthI = EnthV

		'Excess enthalpy
		If Not IsMoleFractOK(StrmPos, InputVals, ToBasicSI, T, P, 0#, X, CError) Then Return 0#

		Mix = GetMixTypeNum(StrmPos, X, pt)
		If pt = 0 Then CError = True : Return 0#

		Select Case Mix
			Case 1
				TakeCompoundCRT(StrmPos, pt, utpCRT)
				Status = CalcMEnthSRK(2, 2, OV, utpCRT.CName, utpCRT.xMole, utpCRT, T, P, DepEnthL, DepEnthV, EnthLM, EnthVM)
			Case 2		'---No Mixture at Absolute Temperature of Zero
				Return 0#
			Case 3
				Status = CalcMEnthSRK(2, 2, OV, CRTmix(pt).CName, CRTmix(pt).xMole, CRTmix(pt), T, P, DepEnthL, DepEnthV, EnthLM, EnthVM)
			Case 5
				Status = CalcMEnthSRK(2, 2, OV, BDT.C.DtbID, X, CRT, T, P, DepEnthL, DepEnthV, EnthLM, EnthVM)
			Case 6
				DissolveMixtureCRT(StrmPos, utpCRT, False)
				Status = CalcMEnthSRK(2, 2, OV, utpCRT.CName, utpCRT.xMole, utpCRT, T, P, DepEnthL, DepEnthV, EnthLM, EnthVM)
			Case Else
				CError = True
				Return 0#
		End Select

		If Status Then CError = True : Return 0#

		'Overall result
		EnthL = EnthLM / MW
		Enth0 = EnthVM / MW
		Enth = EnthI + Enth0

		Return Enth

	End Function


	Function IsEnthHC(ByVal CompPos As Integer, ByVal T As Double, ByVal P As Double, ByRef utpCRT As TypeCRT, ByRef utpTHP As TypeTHP, ByRef H As Double, ByRef HVapor As Double) As Boolean
		'--------------------------------------------------------------------------------------
		'	Purpose:	Gets Enthalpy of a Pure Component by Lee-Kesler Method
		'	Input:		CompPos = Database Position of component in CRT, T = Temperature (K),
		'				P = Pressure (Pa), utpCRT = Critical properties array, utpTHP = THP constants array
		'	Output:		H = Enthalpy (J/kg), HVapor = Heat of vaporization at temperature T (J/Kg)
		'	Calls:		CalcEnthHC in APIDLL.dll
		'---------------------------------------------------------------------------------------
		Dim CName As String, ApiName As String, Status As Integer
		Dim TC As Double, PC As Double, AF As Double, MW As Double, Tmax As Double
		Dim Tr As Double, Pr As Double, EnthI As Double, EnthIC As Double, EnthV As Double
		Dim ToK As Double, ToKT As Double

		H = 0#
		Status = 0

		CName = utpCRT.CName(CompPos)
		If Trim$(CName) = "" Then
			CE.ErrNum = 202		'Unknown Name
			Return False
		End If

		ApiName = GetApiName(CName)
		TC = utpCRT.TC(CompPos)
		PC = utpCRT.PC(CompPos)
		AF = utpCRT.AF(CompPos)
		MW = utpCRT.MW(CompPos)

		'Enthalpy of Ideal Gas at Given State
		If Not IsEnthIGas(CompPos, T, utpCRT, utpTHP, EnthI, 0#, 0#) Then Return False
		' TC and PC must be positive before they are used as divisors.
		If IsLEZero(TC) Then Return False
		If IsLEZero(PC) Then Return False
		Tr = T / TC
		Pr = P / PC

		Status = CalcEnthHC(2, 2, T, P, TC, PC, AF, MW, EnthI, H)

		Select Case Status
			Case 0, 100
				'Complete
			Case 102
				ToK = utpTHP.Tmin(CompPos)
				If IsEQZero(ToK) Then ToK = 0.3 * TC
				If IsLTZero(ToK - 0.3 * TC) Then ToK = 0.3 * TC
				If Not IsEnthIGas(CompPos, ToK, utpCRT, utpTHP, EnthIC, 0#, 0#) Then Return False
				Status = CalcEnthHC(2, 2, ToK, P, TC, PC, AF, MW, EnthIC, EnthV)
				If Status = 0 Then H = EnthV + (EnthI - EnthIC)
			' Same approach at the smaller of Tmax and 4 * TC.
			Case 116
				ToKT = utpTHP.Tmax(CompPos)
				If IsEQZero(ToKT) Then ToKT = 4.0# * TC
				If IsGTZero(ToKT - 4.0# * TC) Then ToKT = 4.0# * TC
				If Not IsEnthIGas(CompPos, ToKT, utpCRT, utpTHP, EnthIC, 0#, 0#) Then Return False
				Status = CalcEnthHC(2, 2, ToKT, P, TC, PC, AF, MW, EnthIC, EnthV)
				If Status = 0 Then H = EnthV + (EnthI - EnthIC)
			Case Else
		End Select

		' The heat-of-vaporization status is overwritten, so a failure there never fails the call.
		If Status = 0 Then
			Status = CalcHeatVaporPure(2, ApiName, T, TC, HVapor)
			Status = 0
		End If
		' Every remaining nonzero status is reported as the single code 212.
		If Status Then Status = 212		'API Unsuccessful

		CE.ErrNum = Status
		Return (Status = 0)

	End Function


	Function IsEnthHCMix(ByRef xMole() As Double, ByVal T As Double, ByVal P As Double, ByRef utpCRT As TypeCRT, ByRef utpTHP As TypeTHP, ByRef H As Double, ByRef HVapor As Double, Optional ByRef Enth0 As Double = 0#) As Boolean
		'--------------------------------------------------------------------------------------
		'	Purpose:	Gets Enthalpy of a Mixture by Lee-Kesler Method
		'	Input:		xMole() = Mole fractions,T = Temperature [K], P = Pressure [Pa]
		'				utpCRT = Critical properties array, utpTHP = THP constants array
		'	Output:		H = Overall Enthalpy (J/kg), HVapor = Heat of Vaporization
		'				Enth0 = Ideal Gas Enthalpy
		'	Calls:		CalcEnthHCMix in APIDLL.dll
		'---------------------------------------------------------------------------------------
		Dim CError As Boolean
		Dim XG() As Double = {}, TCG() As Double = {}, PCG() As Double = {}, AFG() As Double = {}, MWG() As Double = {}
		Dim HG() As Double = {}, HL() As Double = {}
		Dim XW() As Double = {}, TCW() As Double = {}, PCW() As Double = {}
		Dim AFW() As Double = {}, MWW() As Double = {}
		Dim xMole0() As Double = {}
		Dim i As Integer, Pos As Integer
		Dim Count As Integer, Status As Integer
		Dim Tr As Double, Pr As Double, PPartial As Double, PWet As Double
		Dim TC As Double, PC As Double, WFrac As Double
		Dim HTot As Double, HMix As Double, HMix0 As Double, HMixL As Double, HWet As Double
		Dim FTotG As Double, FTotV As Double, FTotL As Double
		Dim HRef As Double, Enth As Double
		Dim Ts As Double

		' xMole is ByRef and the wet loop below sets wet entries to zero, so this copy is restored
		' into it at the end; an early return before that loop leaves xMole untouched.
		M82_Libra.CopyVect(xMole, xMole0)

		H = 0#				'Initialize to Zero
		HVapor = 0#			'Initialize to Zero
		Enth0 = 0#			'Initialize to Zero

		TC = 0.0#			'So Compiler will not complain
		PC = 0.0#			'So Compiler will not complain

		HTot = 0.0#			'So Compiler will not complain
		Enth = 0.0#
		FTotG = 0.0#
		FTotL = 0.0#
		FTotV = 0.0#		'So Compiler will not complain

		'-----Create Vapor Part of Stream
		Dim WDRY() As Integer = {}
		CreateDryStream(utpCRT, xMole, XG, TCG, PCG, AFG, MWG, FTotG, WDRY)

		Count = UBound(WDRY)
		ReDim HG(Count), HL(Count)
		For i = 1 To Count
			Pos = WDRY(i)
			If Not IsEnthIGas(Pos, T, utpCRT, utpTHP, HG(i), HL(i), 0#) Then Return False
			WFrac = XG(i) * MWG(i) / FTotG
			HVapor = HVapor + (WFrac * HL(i))
			TC = TC + (XG(i) * TCG(i))
			PC = PC + (XG(i) * PCG(i))
			Enth = Enth + (WFrac * HG(i))
		Next i

		Enth0 = Enth

		'-----Create Wet Part of Stream
		Dim WWET() As Integer = {}
		Dim XW0() As Double = {}
		CreateWetStream(utpCRT, xMole, XW, TCW, PCW, AFW, MWW, FTotL, WWET)

		Count = UBound(WWET)
		ReDim XW0(Count)	'WET stream mole fraction
		' Wet components count only through their partial pressure. The dry-part model is then
		' evaluated at the remaining pressure P - PWet, not at P.
		PPartial = P
		PWet = 0.0#
		For i = 1 To Count
			Pos = WWET(i)
			PWet = PWet + (P * xMole(Pos))
			XW0(i) = xMole(Pos)
			xMole(Pos) = 0.0#
		Next i
		PPartial = P - PWet

		'-----Calculate Enthalpy at a Reference State and Convert back to Actual State
		Tr = T / TC
		Pr = PPartial / PC
		Status = CalcEnthHCMix(2, 2, T, PPartial, XG, TCG, PCG, AFG, MWG, HG, HRef)

		Select Case Status
			Case 0, 100
				'Complete
			Case 102
				Ts = 0.3 * TC
				Ts = Ts / 0.999		'To avoid being out of range error
				If IsEnthHCMix(xMole, Ts, PPartial, utpCRT, utpTHP, HMix, 0.0#, HMix0) Then
					HRef = HMix + (Enth - HMix0)
					Status = 0
				End If
			' Same approach at just below 4 * TC.
			Case 116
				Ts = 4.0# * TC
				Ts = Ts * 0.999		'To avoid being out of range error
				If IsEnthHCMix(xMole, Ts, PPartial, utpCRT, utpTHP, HMix, 0.0#, HMix0) Then
					HRef = HMix + (Enth - HMix0)
					Status = 0
				End If
			Case Else
		End Select

		'Calculate Wet Part
		H = HRef

		Count = UBound(WWET)
		Status = 0
		HMixL = 0.0#
		HWet = 0.0#
		For i = 1 To Count
			Pos = WWET(i)
			If Pos > 0 Then
				Select Case BDT.C.DtbID(Pos)
					Case "Steam"
						HWet = GetEnthWater(-5, T, PWet, 0.0#, 0.0#, CError, 0)
					Case "Water"
						HWet = GetEnthWater(-4, T, PWet, 0.0#, 0.0#, CError, 0)
					Case Else
				End Select
				' If the water model fails, the ideal-gas enthalpy of that component is used
				' instead.
				If CError Then
					If Not IsEnthIGas(Pos, T, utpCRT, utpTHP, HWet, 0.0#, 0.0#) Then
						CError = True
						Status = 115		'Can't get enthalpy for material
					Else
						CError = False
					End If
				End If
				If Not CError Then
					HMixL = HMixL + HWet	'J/Kmol
				End If
			End If
		Next i

		' The dry and wet results are weighted by their pressure shares, so P must be nonzero. For
		' example, P = 1e5 Pa with 0.2 water gives PWet = 2e4 and PPartial = 8e4, so the dry part
		' gets weight 0.8.
		HRef = HRef * (PPartial / P) * FTotG
		HMixL = HMixL * (PWet / P) * FTotL

		Dim FTot As Double = (FTotG * (PPartial / P)) + (FTotL * (PWet / P))
		H = (HRef + HMixL) / FTot

		Call M82_Libra.CopyVect(xMole0, xMole)

		CE.ErrNum = Status
		Return (Status = 0)

	End Function


	Function IsEnthIGas(ByVal CompPos As Integer, ByVal T As Double, ByRef utpCRT As TypeCRT, ByRef utpTHP As TypeTHP, ByRef H As Double, ByRef HVapor As Double, ByRef CP As Double) As Boolean
		'--------------------------------------------------------------------------------------
		'	Purpose:	Gets the Enthalpy of Ideal Gas of Given Component (i.e. H°)
		'	Input:		CompPos = Database Position of component in CRT, T = Temperature (K),
		'				utpCRT = Critical properties array, utpTHP = THP constants array
		'	Output:		H = Ideal gas enthalpy (J/kg), Hvapor = Vapor enthalpy (J/kg), 
		'	Calls:		CalcEnthIGas, CalcHeatVaporPure in APIDLL.dll
		'--------------------------------------------------------------------------------------
		Dim ApiName As String, Status As Integer
		Dim CError As Boolean
		Dim CName As String

		H = 0#
		HVapor = 0#
		CP = 0#
		' Position 0 means no component.
		If CompPos = 0 Then Return False
		If IsEQZero(utpCRT.TC(CompPos)) Then Return False
		If IsEQZero(utpCRT.MW(CompPos)) Then		'---No Molecular Weight
			CE.ErrNum = 203
			Return False
		End If

		H = CalcEnthIGas(CompPos, T, utpTHP, CError)	'Compute enthalpy of ideal gas
		If CError Then Return False

		CP = CalcHCapacityIGas(CompPos, T, utpTHP, CError)
		If CError Then Return False

		CName = utpTHP.CName(CompPos)
		If Trim$(CName) <> "" Then
			ApiName = GetApiName(CName)
			' The vaporization status is discarded, so only a blank name fails this step.
			Status = CalcHeatVaporPure(2, ApiName, T, utpCRT.TC(CompPos), HVapor)
			Status = 0
		Else
			Status = 202		'Unknown Name
		End If

		CE.ErrNum = Status
		Return (Status = 0)

	End Function


	Function IsEnthIGasMix(ByRef xMole() As Double, ByVal T As Double, ByRef utpCRT As TypeCRT, ByRef utpTHP As TypeTHP, ByRef H As Double, ByRef HVapor As Double, ByRef CP As Double) As Boolean
		'--------------------------------------------------------------------------------------
		'	Purpose:	Gets the Enthalpy of Ideal Gas of a Mixture 
		'	Input:		xMole() = Mole Fractions (Normalized), T = Temperature (K),
		'				utpCRT = Critical properties array, utpTHP = THP constants array	
		'	Output:		H = Ideal gas enthalpy (J/kg), Hvapor = Vapor enthalpy (J/kg), 
		'				Cp = Ideal Gas Heat Capacity
		'---------------------------------------------------------------------------------------
		Dim Count As Integer, i As Integer, i1 As Integer
		Dim F As Double, FMW As Double, HG As Double, Cpg As Double, HvG As Double
		Dim HMix As Double, CpMix As Double
		Dim X() As Double, XV() As Double, MW() As Double, Enth() As Double, CpI() As Double, HV() As Double

		H = 0.0#
		HVapor = 0.0#
		CP = 0.0#

		Count = UBound(xMole)
		ReDim X(Count), XV(Count), MW(Count), Enth(Count), CpI(Count), HV(Count)

		'---Find Enthalpies of individual components
		F = 0.0#		'Total Component Flowrate
		FMW = 0.0#		'Total MW * Flowrate (For Average MW)
		i1 = 0
		' Only components with a positive fraction are kept, packed into the indices 1 to i1.
		For i = 1 To Count
			If IsGTZero(xMole(i)) Then
				If Not IsEnthIGas(i, T, utpCRT, utpTHP, HG, HvG, Cpg) Then Return False
				i1 = i1 + 1
				X(i1) = xMole(i)	'Fractions in vapor phase
				MW(i1) = utpTHP.MW(i)
				Enth(i1) = HG
				CpI(i1) = Cpg
				HV(i1) = HvG
				F = F + X(i1)
				FMW = FMW + X(i1) * MW(i1)
			End If
		Next i
		' If every fraction is zero or negative, there is no mixture and the call fails.
		If IsLEZero(F) Then Return False
		FMW = FMW / F

		'---Find Mixture Enthalpy and Heat of Vaporization
		HMix = 0.0#
		CpMix = 0.0#
		For i = 1 To i1
			' Fractions are renormalized by their sum, so the input need not add to 1.
			X(i) = X(i) / F 	 		 'Mole fraction based on vapor-phase
			HVapor = HVapor + X(i) * HV(i) * MW(i)	'J/Kmol
			' J/kg times MW gives J/kmol, and dividing by the mean MW returns J/kg. For example,
			' equal moles with MW 18 and 44 give FMW = 31.
			HMix = HMix + X(i) * Enth(i) * MW(i)			'J/Kmol
			CpMix = CpMix + X(i) * CpI(i) * MW(i) '(Wt# * Kj/Kg K) = KJ/Kmol-K
		Next i
		HMix = HMix / FMW			'J/Kmol to J/Kg
		HVapor = HVapor / FMW		'J/Kmol to J/Kg
		CpMix = CpMix / FMW
		H = HMix
		CP = CpMix
		Return True

	End Function


	Function CalcEnthIGas(ByVal CompPos As Integer, ByVal T As Double, ByRef utpTHP As TypeTHP, ByRef CError As Boolean) As Double
		'------------------------------------------------------------------------------------
		'	Purpose:	Gets enthalpy of ideal component at pressure
		'	Input:		CompPos = Database position of a material, T = Temperature [K]
		'	Output:		CError = error flag, CalcEnthIGas = Ideal gas enthalpy [J/Kg]
		'------------------------------------------------------------------------------------
		Dim Count As Integer, i As Integer
		Dim FName As String
		Dim A As Double, B As Double, C As Double, D As Double, E As Double, F As Double
		Dim ToK As Double, ToKT As Double
		Dim IsWater As Boolean, IsArgon As Boolean
		Dim H255K As Double, HIG As Double, H0 As Double

		CError = True
		If Not IsArrayOK(utpTHP.A) Then Return 0.0#

		i = CompPos
		A = utpTHP.A(i)
		B = utpTHP.B(i)
		C = utpTHP.C(i)
		D = utpTHP.D(i)
		E = utpTHP.E(i)
		F = utpTHP.F(i)

		FName = utpTHP.CName(i)
		IsArgon = (FName = "Argon")
		IsWater = (FName = "Water" OrElse FName = "Steam")

		' When all six coefficients are zero there is no THP data, so this is an error. Argon is
		' exempt because it takes its values from the NASA table instead.
		CError = IsEQZero(Math.Abs(A) + Math.Abs(B) + Math.Abs(C) + Math.Abs(D) + Math.Abs(E) + Math.Abs(F))
		If IsArgon Then CError = False
		If CError Then Return 0.0#

		'------ Calculate enthalpy of ideal gas from THP eqns
		FName = utpTHP.CName(i)
		IsWater = (FName = "Water" Or FName = "Steam")

		If IsArgon Then

			'Get Enthalpy of Ideal Gas for ARGON using the NASA Method
			HIG = GetEnthIGasNASA("Argon", T, 273.15#) * utpTHP.MW(i)		'J/Kmol

		ElseIf IsWater Then

			If FName = "Steam" Then
				H255K = GetEnthISteam(T, Count)
			Else
				H255K = GetEnthWater(-2, T, 0.0#, 1.0#, 0.0#, CError, 0) / 1000.0#
			End If
			If IsValMissing(H255K) Then
				CError = True
				H255K = 0.0#
				Return 0.0#
			End If
			' H255K is taken as kJ/kg here. The water branch divides by 1000 above only for this
			' multiplication to undo it.
			HIG = H255K * 1000.0#	'H255K
			HIG = HIG * utpTHP.MW(i)

		Else

			HIG = GetApiEq7A1_1_1(A, B, C, D, E, F, T)

			ToK = utpTHP.Tmin(i)
			ToKT = utpTHP.Tmax(i)
			Dim dTEmp As Double = 2.0#		'Temp Diff in Kelvin
			Dim dH As Double, HL As Double, HU As Double

			' Below Tmin the enthalpy is extrapolated linearly with the slope over Tmin to Tmin +
			' 2 K. For example, Tmin = 200 and T = 190 gives H(200) - (H(202) - H(200)) * 10 / 2.
			If IsNonZero(ToK) Then
				If T < ToK Then
					HIG = GetApiEq7A1_1_1(A, B, C, D, E, F, ToK)
					dH = GetApiEq7A1_1_1(A, B, C, D, E, F, (ToK + dTEmp))
					HL = (dH - HIG) * (ToK - T) / dTEmp
					HIG = HIG - HL
				End If
			End If

			' Above Tmax the slope over Tmax - 2 K to Tmax is used.
			If IsNonZero(ToKT) Then
				If T > ToKT Then
					HIG = GetApiEq7A1_1_1(A, B, C, D, E, F, ToKT)
					dH = (HIG - GetApiEq7A1_1_1(A, B, C, D, E, F, (ToKT - dTEmp))) * (T - ToKT) / dTEmp
					HIG = HIG + dH
				End If
			End If

			' The reference is taken directly from the equation at 273.15 K, without the range
			' extrapolation.
			H0 = GetApiEq7A1_1_1(A, B, C, D, E, F, 273.15)		'Reference
			HIG = HIG - (H0 * 1.0#)

		End If

		'---All Enthalpies are relative to 273.15 K
		HIG = HIG / utpTHP.MW(i)	'J/Kmol to J/Kg
		Return HIG

	End Function


	Function GetEntroWater(ByVal ModelPos As Integer, ByVal T As Double, ByVal P As Double, ByVal X As Double, ByRef CError As Boolean) As Double
		'------------------------------------------------------------------------------------
		'	Purpose:	Gets Entropy of Steam and Water Using Various Methods
		'				-1 = Entropy (IAPS 97)
		'				-2 = Entropy (IAPS 84)
		'				-3 to -5 = Entropy (Haar Gallagher Kell)
		'	Input:		ModelPos = Position in Fluid Model Table, T = Temperature in K
		'	Notes:		Use Fluid Model for Properties of Hot Water < 500 C and steam <= 800 C
		'------------------------------------------------------------------------------------
		Dim FMP As Integer, Status As Integer, pt As Integer
		Dim Entro1 As Double, Entro2 As Double, Entro3 As Double, T21 As Double
		Dim Tmin As Double, Pmin As Double, XE As Double
		Dim Tq As Double, Pq As Double, Result As Double

		' On success, execution falls through into L0 with Err.Number = 0.
		On Error GoTo L0
		CE.ErrNum = 0
		CE.Quantity = "Entropy"
		CE.Temp = T
		CE.Pres = P

		Result = 0.0#
		Tmin = GetWaterMinT()
		Pmin = GetWaterMinP()
		Tq = T
		Pq = P

		Select Case ModelPos

			Case -1
				' X weights the two returned entropies. For example, X = 0.25 gives 0.25 * Entro1
				' + 0.75 * Entro2.
				Entro1 = GetEntroWater1(P, Entro2, CError)
				CError = IsValMissing(Entro1) Or CError
				If Not CError Then
					Result = (X * Entro1) + ((1.0# - X) * Entro2)
				Else
					Result = 0.0#
				End If

			Case -2
				Entro1 = GetEntroWater2(T, Entro2, Status)
				CError = IsValMissing(Entro1) Or Status <> 0
				If Not CError Then
					Result = (X * Entro1) + ((1.0# - X) * Entro2)
				Else
					Result = 0.0#
				End If

			Case -3
				Result = GetEntroWater3(T, P, XE, Status)
				CError = IsValMissing(Result) Or Status <> 0

			Case -4
				Result = GetEntroWater3(T, P, XE, Status)
				CError = IsValMissing(Result) Or Status <> 0
				' The direct result is kept only when XE > 0.5. Otherwise the entropy is
				' taken from IAPS 84 at the nearest liquid equilibrium point.
				If Not CError And XE > 0.5 Then
					Result = Result
				Else
					Result = 0.0#
					FindNearestEquiPoint(1, Tq, Pq, Status)	'Find Nearest Liquid Point
					CError = Status > 0
					If Not CError Then
						Result = GetEntroWater2(Tq, Entro3, Status)	'Use IAPS 84 ==> Tq is Wet Liquid Point
						CError = IsValMissing(Result) Or Status <> 0
						If Not CError Then
							Status = 0
						Else
							Result = 0.0#
						End If
					End If
				End If

			Case -5
				Result = GetEntroWater3(T, P, XE, Status)
				CError = IsValMissing(Result) Or Status <> 0
				' The direct result is kept only when XE < 0.5. Otherwise the second output
				' of IAPS 84 at equilibrium point 2 is used.
				If Not CError And XE < 0.5 Then
					Result = Result
				Else
					Result = 0.0#
					FindNearestEquiPoint(2, Tq, Pq, Status)
					CError = Status > 0
					If Not CError Then
						Entro1 = GetEntroWater2(Tq, Entro3, Status)
						CError = IsValMissing(Entro3) Or Status <> 0
						If Not CError Then
							Result = Entro3
							Status = 0
						Else
							Result = 0.0#
						End If
					End If
				End If

			Case Else

				ErrBeep()
				CError = True
				Return 0.0#

		End Select

		If CError Then
			CE.ErrNum = Status
			Return 0.0#
		End If

L0:
		If Err.Number <> 0 Then
			Status = -Err.Number
			Result = 0.0#
			CError = True
		End If

		CE.ErrNum = Status
		' Error paths return 0 before this line, except the trapped-error path, which passes
		' through here with Result = 0.
		Result = Result * 1000.0#	'Convert kJ/Kg.K to J/Kg.K

		Return Result

	End Function


End Module
End Namespace
