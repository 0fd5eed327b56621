Imports System.Data.OleDb
Imports Torlafen.Net.M02_Declar
Imports Torlafen.Net.M03_Declar2
Imports Torlafen.Net.M06_Setup
Imports Torlafen.Net.M09_RecSim
Imports Torlafen.Net.M14_Thermo
Imports Torlafen.Net.M16_NodeFl
Imports Torlafen.Net.M21_BalEq
Imports Torlafen.Net.M27_EqEta
Imports Torlafen.Net.M29_SQL
Imports Torlafen.Net.M33_LstSQ
Imports Torlafen.Net.M35_Color
Imports Torlafen.Net.M38_Units
Imports Torlafen.Net.M45_Api2005
Imports Torlafen.Net.M54_Import
Imports Torlafen.Net.M60_Start
Imports Torlafen.Net.M62_Solver
Imports Torlafen.Net.M63_Solver1
Imports Torlafen.Net.M64_Solver2
Imports Torlafen.Net.M65_IdSolve
Imports Torlafen.Net.M66_RivSolv
Imports Torlafen.Net.M67_BrSolv
Imports Torlafen.Net.M68_MxSolv
Imports Torlafen.Net.M82_Libra
Imports Torlafen.Net.M83_Libra1
Imports Torlafen.Net.M84_Libra2
Imports Torlafen.Net.M98_ADONET

Namespace Torlafen.Net
Partial Module M40_FCH
	Public Sub PropsHE(ExchPos%, strTP$, ByRef MW#, ByRef Dens#, ByRef CError As Boolean)
		' ****************************************************************
		' Purpose: Deliver molecular weight and density of an exchanger stream
		'          Convenient for reporting purposes
		' ****************************************************************
		Dim FuncPos As Integer, StrmPos As Integer, Model As Integer
		Dim T As Double, P As Double, X As Double, S As Double

		MW = 1
		Dens = 1
		CError = False
		StrmPos = If(Left(UCase(Trim(strTP)), 1) = "H", BDT.Exch.HS(ExchPos), BDT.Exch.CS(ExchPos))
		If BDT.EnS(StrmPos) = 1 Then Exit Sub
		If BDT.BalBas = 0 Then Exit Sub

		ParamsHE(ExchPos, strTP, False, FuncPos, T, P, X, S)
		Select Case BDT.BalBas
			Case 1 : MW = GetStrmMW(StrmPos, T, P, CError, False, False)
			Case 2
				ParamsS(StrmPos, Model, 0, 0, 0)
				If Model = 0 Then Model = GetFakeModel(FuncPos)
				Dens = GetStrmDens(StrmPos, Model, T, P, X, 0, CError, False)
			Case Else
		End Select
		' A zero result falls back to 1 so the caller can divide by it. BalBas 1 fills only MW,
		' BalBas 2 only Dens, and any other value leaves both at 1.
		If IsEQZero(MW) Then MW = 1
		If IsEQZero(Dens) Then Dens = 1
	End Sub

	Public Sub ParamsHN(HNodePos As Integer, IStrmPos As Integer, InputVals As Boolean, _
	ByRef FuncPos As Integer, ByRef T#, ByRef P#, ByRef X#, ByRef S#, _
	Optional ByRef WetnPos As Integer = 0, Optional ByRef EntroPos As Integer = 0)
		' ******************************************************************************
		' Purpose:  Identify parameters for Hypernode Stream
		' ******************************************************************************
		Dim CError As Boolean
		Dim dblTc#, dblPc#

		S = - 1
		ParamsHN2(HNodePos, IStrmPos, InputVals, FuncPos, T, P, X, WetnPos, EntroPos)
		' *** If water above its critical point, no phase can be inferred
		If FuncPos = - 3 Then
			Call CritWater(dblTc, dblPc, 0, 0, 0)
			' At or above either the critical temperature or the critical pressure counts as
			' supercritical. Clearing both indexes makes the sub exit with S = -1.
			If IsGEZero(T - dblTc) Or IsGEZero(P - dblPc) Then
				WetnPos = 0
				EntroPos = 0 ' no means of inferring a phase
			End If
		End If
		If WetnPos = 0 Then Exit Sub
		If FuncPos <> - 3 Then Exit Sub

		CError = False
		If EntroPos = 0 Then
			' The virtual entropy index is created once and cached in column 4 of Func, so later
			' calls reuse it. It must be stored before the array is resized below.
			EntroPos = GetVectorIdx(1, "[X<" & WetnPos & ">]", BDT.X.ID)
			BDT.HNode.Func(HNodePos, IStrmPos, 4) = EntroPos
		End If

		' The index can lie beyond the current InV bound, so both value arrays are grown before
		' either is read.
		If UBound(BDT.X.InV) < EntroPos Then RedimPresWetness(EntroPos)

		If InputVals Then
			S = BDT.X.InV(EntroPos)
		Else
			S = BDT.X.OutV(EntroPos)
		End If

		' *** Instate new entropy value into unknowns
		If IsLEZero(S) And EntroPos > BDT.X.n Then
			S = GetEntroWater(- 3, T, P, 0, CError)
			If CError = False Then
				If InputVals Then
					BDT.X.InV(EntroPos) = S
				Else
					BDT.X.OutV(EntroPos) = S
				End If
				If BDT.X.Tp(EntroPos) = ValTP.f Then BDT.X.Tp(EntroPos) = ValTP.n
			Else
				' With CError set, the 1000 is returned to the caller but never stored, so the
				' next call will try the seeding again.
				S = 1000
			End If
		End If
	End Sub

	Public Sub ParamsHN2(HNodePos As Integer, IStrmPos As Integer, InputVals As Boolean, _
	ByRef FuncPos As Integer, ByRef T#, ByRef P#, ByRef X#, ByRef WetnPos As Integer, _
	ByRef EntroPos As Integer)
		' ******************************************************************************
		' Purpose:  Read Parameters from Hnode data
		' ******************************************************************************
		With BDT.HNode
			' Func columns 0 to 4 hold the function code and the T, P, wetness and entropy
			' indexes. The exchanger arrays use the same layout.
			FuncPos = .Func(HNodePos, IStrmPos, 0)
			Dim TempPos% = .Func(HNodePos, IStrmPos, 1)
			Dim PresPos% = .Func(HNodePos, IStrmPos, 2)
			WetnPos = .Func(HNodePos, IStrmPos, 3)
			If InputVals Then
				T = BDT.T.InV(TempPos)
				P = BDT.P.InV(PresPos)
				X = BDT.X.InV(WetnPos)
			Else
				T = BDT.T.OutV(TempPos)
				P = BDT.P.OutV(PresPos)
				X = BDT.X.OutV(WetnPos)
			End If
			EntroPos = .Func(HNodePos, IStrmPos, 4)
		End With
	End Sub

	Public Sub ParamsHE(ExchPos%, strTP$, InputVals As Boolean, _
	                    ByRef FuncPos%, ByRef T#, ByRef P#, ByRef X#, ByRef S#, _
	                    Optional ByRef WetnPos% = 0, Optional ByRef EntroPos% = 0)
		' ******************************************************************************
		' Purpose:  Identify parameters for Exchanger Stream
		' ******************************************************************************
		Dim CError As Boolean
		Dim dblTC#, dblPC#

		S = - 1
		ParamsHE2(ExchPos, strTP, InputVals, FuncPos, T, P, X, WetnPos, EntroPos)
		' *** If water above its critical point, no phase can be inferred
		If FuncPos = - 3 Then
			Call CritWater(dblTC, dblPC, 0, 0, 0)
			If IsGEZero(T - dblTC) Or IsGEZero(P - dblPC) Then
				WetnPos = 0
				EntroPos = 0 ' no means of inferring phase
			End If
		End If
		If WetnPos = 0 Then Exit Sub
		If FuncPos <> - 3 Then Exit Sub

		CError = False
		If EntroPos = 0 Then
			EntroPos = GetVectorIdx(1, "[X<" & WetnPos & ">]", BDT.X.ID)
			Select Case strTP
				' Same caching as for hypernodes: the entropy index goes into column 4 of the
				' exchanger side given by strTP.
				Case "HI" : BDT.Exch.HI(ExchPos, 4) = EntroPos
				Case "HO" : BDT.Exch.HO(ExchPos, 4) = EntroPos
				Case "CI" : BDT.Exch.CI(ExchPos, 4) = EntroPos
				Case "CO" : BDT.Exch.CO(ExchPos, 4) = EntroPos
				Case Else
			End Select
		End If

		If UBound(BDT.X.InV) < EntroPos Then RedimPresWetness(EntroPos)

		If InputVals Then
			S = BDT.X.InV(EntroPos)
		Else
			S = BDT.X.OutV(EntroPos)
		End If

		' *** Instate new entropy value into unknowns
		If IsLEZero(S) And EntroPos > BDT.X.n Then
			S = GetEntroWaterX(- 3, T, P, X, CError)
			If CError = False Then
				If InputVals Then
					BDT.X.InV(EntroPos) = S
				Else
					BDT.X.OutV(EntroPos) = S
				End If
				If BDT.X.Tp(EntroPos) = ValTP.f Then BDT.X.Tp(EntroPos) = ValTP.n
			Else
				S = 1000
			End If
		End If
	End Sub

	Public Sub ParamsHE2(ExchPos%, ByRef strTP$, InputVals As Boolean, _
	ByRef FuncPos%, ByRef T#, ByRef P#, ByRef X#, ByRef WetnPos As Integer, _
	ByRef EntroPos As Integer)
		' ******************************************************************************
		' Purpose:  Read Parameters from Exchanger data
		' ******************************************************************************
		Dim TempPos As Integer, PresPos As Integer

		' strTP is ByRef, so the caller's tag is normalised in place. ParamsHE depends on this,
		' because its own Select matches upper-case tags only. An unknown tag leaves every output
		' as the caller passed it.
		strTP = UCase(Trim(strTP))
		Select Case strTP
			Case "HI"
				With BDT.Exch
					FuncPos = .HI(ExchPos, 0)
					TempPos = .HI(ExchPos, 1)
					PresPos = .HI(ExchPos, 2)
					WetnPos = .HI(ExchPos, 3)
					If InputVals Then
						T = BDT.T.InV(TempPos)
						P = BDT.P.InV(PresPos)
						X = BDT.X.InV(WetnPos)
					Else
						T = BDT.T.OutV(TempPos)
						P = BDT.P.OutV(PresPos)
						X = BDT.X.OutV(WetnPos)
					End If
					EntroPos = .HI(ExchPos, 4)
				End With
			Case "HO"
				With BDT.Exch
					FuncPos = .HO(ExchPos, 0)
					TempPos = .HO(ExchPos, 1)
					PresPos = .HO(ExchPos, 2)
					WetnPos = .HO(ExchPos, 3)
					If InputVals Then
						T = BDT.T.InV(TempPos)
						P = BDT.P.InV(PresPos)
						X = BDT.X.InV(WetnPos)
					Else
						T = BDT.T.OutV(TempPos)
						P = BDT.P.OutV(PresPos)
						X = BDT.X.OutV(WetnPos)
					End If
					EntroPos = .HO(ExchPos, 4)
				End With
			Case "CI"
				With BDT.Exch
					FuncPos = .CI(ExchPos, 0)
					TempPos = .CI(ExchPos, 1)
					PresPos = .CI(ExchPos, 2)
					WetnPos = .CI(ExchPos, 3)
					If InputVals Then
						T = BDT.T.InV(TempPos)
						P = BDT.P.InV(PresPos)
						X = BDT.X.InV(WetnPos)
					Else
						T = BDT.T.OutV(TempPos)
						P = BDT.P.OutV(PresPos)
						X = BDT.X.OutV(WetnPos)
					End If
					EntroPos = .CI(ExchPos, 4)
				End With
			Case "CO"
				With BDT.Exch
					FuncPos = .CO(ExchPos, 0)
					TempPos = .CO(ExchPos, 1)
					PresPos = .CO(ExchPos, 2)
					WetnPos = .CO(ExchPos, 3)
					If InputVals Then
						T = BDT.T.InV(TempPos)
						P = BDT.P.InV(PresPos)
						X = BDT.X.InV(WetnPos)
					Else
						T = BDT.T.OutV(TempPos)
						P = BDT.P.OutV(PresPos)
						X = BDT.X.OutV(WetnPos)
					End If
					EntroPos = .CO(ExchPos, 4)
				End With
			Case Else
		End Select
	End Sub

	Public Sub ParamsTPX(strTP$, strID$, InputVals As Boolean, _
						ByRef VectTPX() As String)
		' ****************************************************************
		' Purpose: To extract V{T,P,X} from an array in the case of #3
		' ****************************************************************
		Dim dblS As Double, pos% = InStr(strID, ":")
		' strID is expected as "function:rest". Without a colon, nothing is done.
		If pos = 0 Then Exit Sub

		Dim strTempo$ = Left(strID, pos - 1)
		Dim ID$ = Mid(strID, pos + 1)
		Dim FuncPos As Integer = CInt(Val(strTempo))
		Dim T#, P#, X#
		Dim iT As Integer, iP As Integer, iX As Integer

		Select Case strTP
			Case "F"
				ID = ReplaceCode(ID, ":", "&")
			Case Else
				Exit Sub
		End Select

		Dim Vect$() = {}
		Call LineDemount(ID, Vect, "&", "")
		' Padding to index 3 lets the three index fields be read even when fewer tokens were
		' found.
		ReDim Preserve Vect(3)
		FuncPos = CInt(Val(strTempo))
		iT = CInt(Val(Vect(1)))
		iP = CInt(Val(Vect(2)))
		iX = CInt(Val(Vect(3)))
		' Only FuncPos -3 with a wetness index gets a virtual entropy entry.
		If FuncPos = - 3 And iX > 0 Then
			If InputVals Then
				T = BDT.T.InV(iT)
				P = BDT.P.InV(iP)
				X = BDT.X.InV(iX)
			Else
				T = BDT.T.OutV(iT)
				P = BDT.P.OutV(iP)
				X = BDT.X.OutV(iX)
			End If
			Call CreateVirtEntro(FuncPos, iT, iP, iX, VectTPX, T, P, X, dblS, 0)
		End If
	End Sub

	Public Sub ParamsS(StrmPos%, ByRef ModelPos%, ByRef T#, ByRef P#, ByRef X#, _
		Optional InputVals As Boolean = False, Optional ToBasicSI As Boolean = False)
		' INPUTVAL : T,P,X
		' INPUTREF : M,S,C,L
		' OUTPUTVAL: M,T,P,X
		' ******************************************************************************
		' Note : ModelPos is set to the negative value of the stream model variable
		'        When the flow basis is 3, T, P and X are set to standard conditions
		' ******************************************************************************
		Dim FlowBasPos As Integer, T1 As Double, T2 As Double, P1 As Double, P2 As Double

		ModelPos = 0
		T = 0
		P = 0
		X = 0
		ModelPos = - BDT.SModel(StrmPos).Var ' these are always negative
		Dim TempPos As Integer = BDT.sTemp(StrmPos).Var
		Dim PresPos As Integer = BDT.SPres(StrmPos).Var
		Dim WetnPos As Integer = BDT.SWetn(StrmPos).Var
		If BDT.HyS(StrmPos) = 0 Then
			If InputVals Then
				T = BDT.T.InV(TempPos)
				P = BDT.P.InV(PresPos)
				X = BDT.X.InV(WetnPos)
			Else
				T = BDT.T.OutV(TempPos)
				P = BDT.P.OutV(PresPos)
				X = BDT.X.OutV(WetnPos)
			End If
		Else
			Call ParamsHyS(StrmPos, ModelPos, T1, T2, P1, P2, 0, 0, X, InputVals)
			' For hyperbolic streams, T is the mean of the two pipe end temperatures and P comes
			' from GetMedianPres of the two node pressures.
			T = (T1 + T2) / 2
			P = GetMedianPres(P1, P2)
		End If

		If ToBasicSI Then
			T = GetKelvin(BDT.U.Temp, T, 0, 1)
			P = GetPascal(BDT.U.Pres, P, 0, 1)
			X = GetFraction(BDT.U.Wetn, X, 1)
		End If

		FlowBasPos = BDT.FlowBas(StrmPos)
		' The standard conditions are written in K and Pa even when ToBasicSI is False, so a
		' caller working in display units gets SI values for FlowBas 3 streams.
		If ModelPos < 0 Then If FlowBasPos = 3 Then T = 273.15 : P = 101325 : X = 0
	End Sub

	Public Sub ParamsHyS(StrmPos%, ByRef ModelPos%, ByRef T1#, ByRef T2#, ByRef P1#, ByRef P2#, _
	ByRef H1#, ByRef H2#, ByRef X#, Optional InputVals As Boolean = False)
		' ******************************************************************************
		' Purpose: For Stream StrmPos set the vbls for model, T1, T2, P1, P2 and Hyperbolic limits
		' Note :  ModelPos for streams is fed the (-) sign of the variable in .Var
		' ******************************************************************************
		ModelPos = - BDT.SModel(StrmPos).Var
		Dim tmpPos1% = BDT.T1Pipe(StrmPos)
		Dim tmpPos2% = BDT.T2Pipe(StrmPos)
		Dim prePos1% = BDT.Node.Pres(BDT.SN1(StrmPos))
		Dim prePos2% = BDT.Node.Pres(BDT.SN2(StrmPos))
		If InputVals Then
			T1 = BDT.T.InV(tmpPos1)
			T2 = BDT.T.InV(tmpPos2)
			P1 = BDT.P.InV(prePos1)
			P2 = BDT.P.InV(prePos2)
		Else
			T1 = BDT.T.OutV(tmpPos1)
			T2 = BDT.T.OutV(tmpPos2)
			P1 = BDT.P.OutV(prePos1)
			P2 = BDT.P.OutV(prePos2)
		End If
		' H1 and H2 are read from node data and do not depend on InputVals.
		H1 = BDT.Node.HyH(BDT.SN1(StrmPos))
		H2 = BDT.Node.HyH(BDT.SN2(StrmPos))
		Select Case ModelPos
			' Model -5 forces X to 0 and -4 forces it to 1. Other models leave X as the caller
			' passed it.
			Case - 5 : X = 0
			Case - 4 : X = 1
			Case Else
		End Select
	End Sub

	Public Function GetFakeModel(FuncPos As Integer) As Integer
		Select Case FuncPos
			Case 0 : GetFakeModel = 0
			' This case also catches every positive value, which is returned unchanged. Mapping:
			' 0→0, -5..-1 kept, -6→-7, -7→-12, anything below -7→-13.
			Case Is >= - 5 : GetFakeModel = FuncPos
			Case - 6 : GetFakeModel = - 7
			Case - 7 : GetFakeModel = - 12
			Case Else : GetFakeModel = - 13
		End Select
	End Function

	Public Function IsMoleFractOK(StrmPos%, InputVals As Boolean, _
		ToBasicSI As Boolean, T#, P#, X#, ByRef xMole#(), ByRef CError As Boolean) As Boolean
		' ****************************************************************
		' Purpose :  Validation that concentrations are consistent
		' Inputs  :  StrmPos - stream being checked
		'            xMole - mole fractions of the components of the stream
		' Calls   :  GetCompMoles - recalculate mole fractions of components
		' ****************************************************************
		CError = False
		xMole = GetCompMoles(StrmPos, InputVals, ToBasicSI, CError)
		' xMole is replaced on every call, whatever the result.
		IsMoleFractOK = Not (CError)
	End Function

	Public Function GetCompMoles(StrmPos%, InputVals As Boolean, _
								ToBasicSI As Boolean, ByRef CError As Boolean) As Double()
		' ****************************************************************
		' Purpose : If mole fractions cannot come about directly (i.e. not flowrates),
		'           then they are to be determined here
		' Calls   : RecalcMasToMol - For mass fractions
		'           RecalcVolToMol - For volume concentrations
		'           RecalcMasDtoMol, RecalcMolDtoMol - For concentrations on a dry basis
		' ****************************************************************
		Dim xMole() As Double, i% = 0, BasPos% = 0, ModelPos% = 0

		CError = False
		' A single component is pure, so no conversion is attempted. Index 0 is left unused,
		' matching the 1-based component arrays.
		If BDT.C.n = 1 Then
			ReDim xMole(1)
			xMole(1) = 1
			Return xMole
		End If

		BasPos = BDT.BalBas
		ModelPos = BDT.FlowBas(StrmPos)
		Select Case BDT.ConcBas(BDT.MS(StrmPos))
			Case 0 : Call RecalcMasToMol(StrmPos, InputVals, xMole, CError)
			Case 1
				' A zero first molecular weight is taken to mean the weights are not loaded.
				' ProvideMW reports failure through a nonzero code.
				If IsEQZero(BDT.C.MW(1)) = True Then Call ProvideMW(i)
				CError = (i <> 0)
				If CError = False Then Call MakeConcVector(StrmPos, InputVals, xMole) : ReconcConc(xMole)
			Case 2 : Call RecalcVolToMol(StrmPos, InputVals, ToBasicSI, xMole, CError)
			Case 10 : Call RecalcMasDtoMol(StrmPos, InputVals, ToBasicSI, xMole, CError)
			Case 11 : Call RecalcMolDtoMol(StrmPos, InputVals, ToBasicSI, xMole, CError)
			Case 12
				Call ErrBeep() ' NOT FOR NOW
				CError = True
			Case Else : Call ErrBeep() : CError = True
		End Select
		' Errors from every branch are logged here once.
		If CError = True Then Call AppendError(RF.LOG, CError, Nothing)

		Return xMole
	End Function

	Public Sub RecalcMasToMol(StrmPos%, InputVals As Boolean, ByRef xMole#(), ByRef CError As Boolean)
		' ****************************************************************
		' Purpose : Calculation of mole fractions when concentrations are by mass
		' ****************************************************************
		Dim xMas#()
		Dim i% = 0

		xMas = {} ' set the array size
		If IsEQZero(BDT.C.MW(1)) = True Then Call ProvideMW(i)
		CError = (i <> 0)
		If CError = False Then Call MakeConcVector(StrmPos, InputVals, xMas) : CalcMoleFractions(xMas, xMole, 0, CError)
	End Sub

	Public Sub RecalcMasDtoMol(StrmPos%, InputVals As Boolean, ToBasicSI As Boolean, ByRef xMole#(), ByRef CError As Boolean)
		' ****************************************************************
		' Purpose : Calculation of mole fractions when concentrations are by mass with water on a dry basis
		' Calls   : RecalcMasToMol; CalcFractH2O
		' ****************************************************************
		Dim iMol% = BDT.ConcBas(BDT.MS(StrmPos))
		Dim i% = 0, WatPos% = 0
		Dim WFrac As Double, blnMoles As Boolean
		Dim TC3 As TypeC

		' *** Get main function components
		Call RecalcMasToMol(StrmPos, InputVals, xMole, CError)
		TC3 = CloneObj(BDT.C) ' keep a copy of the component data
		' *** Set Basis to molar basis to load values
		For i = 1 To BDT.C.n : SetVarValue("C", BDT.MS(StrmPos), i, xMole(i), InputVals) : Next i
		' CalcFractH2O reads ConcBas to decide blnMoles, so the basis is switched to molar (11)
		' before the call and restored only after it.
		BDT.ConcBas(BDT.MS(StrmPos)) = 11
		' *** Calculate the fraction of water
		Call CalcFractH2O(StrmPos, InputVals, ToBasicSI, WFrac, WatPos, blnMoles, CError)
		' *** For every non-water component, moles = moles*(1 - fractwater)
		For i = 1 To BDT.C.n
			' The water slot is scaled too but is overwritten just below. For example, dry
			' fractions 0.6 and 0.4 with WFrac 0.2 become 0.48, 0.32 and water 0.2, which sum to
			' 1.
			xMole(i) = xMole(i) * (1 - WFrac)
			SetVarValue("C", BDT.MS(StrmPos), i, xMole(i), InputVals)
		Next

		' *** For water component, moles = water fraction
		xMole(WatPos) = WFrac
		SetVarValue("C", BDT.MS(StrmPos), WatPos, WFrac, InputVals)
		' *** Restore original XC basis
		BDT.ConcBas(BDT.MS(StrmPos)) = iMol
		' Assigning the clone replaces BDT.C as a whole, so any change made to the component data
		' since the copy was taken is discarded.
		BDT.C = CloneObj(TC3)
	End Sub

	Public Sub RecalcMolDtoMol(StrmPos%, InputVals As Boolean, ToBasicSI As Boolean, ByRef xMole#(), ByRef CError As Boolean)
		' ****************************************************************
		' Purpose : Obtain mole fractions given mole fractions of a water-free stream
		' Called  by: GetCompMoles
		' ****************************************************************
		Dim i As Integer, WatPos As Integer, WFrac As Double, blnMoles As Boolean
		Dim TC3 As TypeC

		MakeConcVector(StrmPos, InputVals, xMole)
		TC3 = CloneObj(BDT.C) ' keep a copy of the component data
		' *** Get fraction of water
		Call CalcFractH2O(StrmPos, InputVals, ToBasicSI, WFrac, WatPos, blnMoles, CError)
		' *** For every non-water component, moles = moles*(1 - fractwater)
		For i = 1 To BDT.C.n : xMole(i) = xMole(i) * (1 - WFrac) : SetVarValue("C", BDT.MS(StrmPos), i, xMole(i), InputVals) : Next i
		' *** For water component, moles = water fraction
		xMole(WatPos) = WFrac
		SetVarValue("C", BDT.MS(StrmPos), WatPos, WFrac, InputVals)
		' *** Restore the stored dry-basis component data
		BDT.C = CloneObj(TC3)
	End Sub

	Public Sub RecalcVolToMol(StrmPos%, InputVals As Boolean, ToBasicSI As Boolean, ByRef xMole#(), ByRef CError As Boolean)
		' ****************************************************************
		' Purpose : Calculate mole fractions given volume concentrations
		' Outputs : xMole#()
		' Calls   : ParamsS; VolToMolFract
		' ****************************************************************
		Dim Model As Integer = 0, T As Double, P As Double, X As Double
		Dim xVol() As Double = {}

		Call MakeConcVector(StrmPos, InputVals, xVol)
		ReconcConc(xVol)

		' Conversion to SI is requested only when the stored data is not already in SI.
		Call ParamsS(StrmPos, Model, T, P, X, InputVals, Not (BDT.BasicSI))
		Call VolToMolFract(StrmPos, Model, T, P, X, InputVals, xVol, xMole, 0, CError)
	End Sub

	Public Sub CalcFractH2O(StrmPos%, InputVals As Boolean, ToBasicSI As Boolean, _
	ByRef SC#, ByRef SteamPos%, ByRef blnMoles As Boolean, ByRef CError As Boolean)
		' ******************************************************************************
		' Purpose: Set value SC to the fraction of water in the stream
		' Inputs:  StrmPos referring to the stream
		' ******************************************************************************
		Dim iWet As Integer, lngTester As Integer = 0, ModelPos As Integer
		Dim Tm#, Pm#, Xm#

		On Error GoTo L0
		CError = False
		SteamPos = 0
		SC = 0 : blnMoles = True
		' *** No water component in the balance group
		If BDT.BalBas = 4 Then Exit Sub
		Call ParamsS(StrmPos, ModelPos, Tm, Pm, Xm, InputVals, ToBasicSI)
		' *** Make sure molecular weights are available
		If IsEQZero(BDT.C.MW(1)) Then Call ProvideMW(lngTester)
		CError = (lngTester <> 0)
		If CError = True Then Exit Sub

		iWet = BDT.ConcBas(BDT.MS(StrmPos))
		Select Case iWet
			' *** Concentrations not on a dry basis
			Case Is < 10 : SC = SC : blnMoles = (iWet = 1)
			' *** Concentrations on a dry basis
			Case Else
				blnMoles = (iWet = 11)
				If BDT.SWater(StrmPos) = 0 Then
					SteamPos = GetSteamPos()
					' Being a one-line If, everything after Else, including the
					' percent-to-fraction conversion, runs only when the value comes from the
					' stream's own concentration. GetSteamMFrac's result is taken as it is and
					' marks the fraction as molar.
					If BDT.SSteam(StrmPos) <> "" Then SC = GetSteamMFrac(StrmPos, InputVals, ToBasicSI, SteamPos, CError, Tm, Pm, Xm) : blnMoles = True Else SC = GetVarValue("C", StrmPos, SteamPos, InputVals) : If ToBasicSI Then SC = RecalcC(BDT.U.Conc, "%/100", SC)
				Else ' Else case when BDT.SWater(StrmPos) > 0
					' A stream with its own wetness variable takes the water fraction from that X
					' entry instead of from the steam component.
					SC = GetVarValue("X", BDT.SWater(StrmPos), 0, InputVals)
					If ToBasicSI Then SC = RecalcC(BDT.U.Conc, "%/100", SC)
					SteamPos = GetWaterPos()
				End If
		End Select
L0:
		' Any runtime error in the body ends up here and is reported only through CError.
		If Err.Number <> 0 Then CError = True
	End Sub

	Public Function ReadReconTHP( _
		cnn As OleDbConnection, _
		strDtbName$, _
		ByRef A#, _
		ByRef B#, _
		ByRef C#, _
		ByRef D#, _
		ByRef E#, _
		ByRef F#, _
		ByRef G#, _
		ByRef Known As Boolean, _
		Optional ByVal MixPos As Integer = 0 _
	) As Integer
		' Reads reduced form CP functions
		Dim strVect() As String = {}

		On Error GoTo L0
		ReadReconTHP = 1
		strVect = LookForReconTHP(cnn, strDtbName, MixPos)
		' Returns 1 when no row of exactly five values is found, 0 when one is, and the error
		' number on an exception.
		If strVect IsNot Nothing AndAlso strVect.Length = 5 Then
			A = 0
			' Known is only ever cleared here, never set, so the caller must set it to True before
			' the call. A is always 0 and G is never written.
			If IsAppDbl(strVect(0), B) = False Then Known = False
			If IsAppDbl(strVect(1), C) = False Then Known = False
			If IsAppDbl(strVect(2), D) = False Then Known = False
			If IsAppDbl(strVect(3), E) = False Then Known = False
			If IsAppDbl(strVect(4), F) = False Then Known = False
			ReadReconTHP = 0
		End If
L0:
		If Err.Number <> 0 Then ReadReconTHP = Err.Number
	End Function

	Public Function ReadReconAPI( _
		cnn As OleDbConnection, _
		strDtbName$, _
		ByRef SpGr#, _
		ByRef MeABP#, _
		ByRef KV100#, _
		ByRef KV210# _
	) As Integer
		' Reads API data: specific gravity, mean average boiling point and viscosities
		Dim strCompID$, strSQL$
		Dim strVect() As String = {}

		On Error GoTo L0
		SpGr = 0
		MeABP = 0
		KV100 = 0
		KV210 = 0
		ReadReconAPI = 1

		strCompID = LookForCompCounter(strDtbName, 0).ToString()
		strSQL = GetChemCompsSQL(6, strCompID, "", "", True, "")
		Call ReadSingleRow(cnn, strSQL, strVect, False)
		' The result is 0 as soon as any one of the four columns parses. Columns that fail to
		' parse keep the zeros set above.
		If (strVect.Length = 4) Then
			If IsAppDbl(strVect(0), SpGr) Then ReadReconAPI = 0
			If IsAppDbl(strVect(1), MeABP) Then ReadReconAPI = 0
			If IsAppDbl(strVect(2), KV100) Then
				' Viscosities are stored as cSt and converted to m2/s.
				KV100 = RecalcKV("CST", "M^2/S", KV100)
				ReadReconAPI = 0
			End If
			If IsAppDbl(strVect(3), KV210) Then
				KV210 = RecalcKV("CST", "M^2/S", KV210)
				ReadReconAPI = 0
			End If
		End If

L0:
		If Err.Number <> 0 Then ReadReconAPI = Err.Number
	End Function

	Public Function ReadReconCrit( _
		cnn As OleDbConnection, _
		strDtbName$, _
		ByRef TC#, _
		ByRef PC#, _
		ByRef VC#, _
		ByRef ZC#, _
		ByRef AF# _
	) As Integer
		' ****************************************************************
		' Purpose: Reads the Critical Values of a component
		' Inputs:  strDtbName as a string
		' ****************************************************************
		Dim Vect() As String = {}
		Dim Flagged As Boolean

		On Error GoTo L0
		ReadReconCrit = 1

		' ***************************************
		' *** Critical Property Information ***
		' ***************************************
		Vect = LookForReconCRT(cnn, strDtbName)
		' GetUpperBound(0) = 3 means exactly four fields: TC, PC, ZC and the acentric factor.
		If Vect IsNot Nothing AndAlso Vect.GetUpperBound(0) = 3 Then
			If IsAppDbl(Vect(0), TC) = False Then Flagged = True
			' The pressure is read in MPa and multiplied by 1e6 to give Pa.
			If IsAppDbl(Vect(1), PC) Then PC *= 1000000.0# Else Flagged = True
			If IsAppDbl(Vect(2), ZC) = False Then Flagged = True
			' VC = R·TC·ZC/PC with R = 8314.5 J/(kmol·K). For example, TC 500 K, ZC 0.25 and PC
			' 5e6 Pa give 0.208 m3/kmol. VC is left untouched unless all three values are
			' positive, and it plays no part in Flagged.
			If IsGTZero(TC) And IsGTZero(PC) And IsGTZero(ZC) Then VC = G_R * TC * ZC / PC
			' At this point VC is given in m3/kmol

			If IsAppDbl(Vect(3), AF) = False Then Flagged = True
			If Flagged = False Then ReadReconCrit = 0
		End If
L0:
		If Err.Number <> 0 Then ReadReconCrit = Err.Number
	End Function

	''' <summary>
	''' Concentrations of all components of the stream (through its master stream) into x(1..n),
	''' in the task's concentration unit and basis. x(0) stays unused.
	''' </summary>
	Public Sub MakeConcVector(ByVal StrmPos As Integer, ByVal InputVals As Boolean, ByRef x() As Double)
		Dim c As Integer
		ReDim x(BDT.C.n)
		For c = 1 To BDT.C.n
			x(c) = GetVarValue("C", Math.Abs(StrmPos), c, InputVals)
		Next c
	End Sub

	''' <summary>
	''' Scales the fractions x(1..n) so that they sum to 1, e.g. 20, 30, 50 (%) give 0.2, 0.3, 0.5.
	''' A zero or negative sum leaves them as they are.
	''' </summary>
	Public Sub ReconcConc(ByRef x() As Double)
		Dim c As Integer, Sum As Double = 0
		For c = 1 To UBound(x)
			Sum = Sum + x(c)
		Next c
		If Not IsGTZero(Sum) Then Exit Sub
		For c = 1 To UBound(x)
			x(c) = x(c) / Sum
		Next c
	End Sub

	''' <summary>
	''' Mole fractions from mass fractions (in any unit) with the components' molecular weights.
	''' MWm receives the mixture's molar mass; CError is set when a weight is missing or the sum is
	''' zero.
	''' </summary>
	Public Sub CalcMoleFractions(ByVal xMas() As Double, ByRef xMole() As Double, ByRef MWm As Double, ByRef CError As Boolean)
		Dim c As Integer, Sum As Double = 0, SumMas As Double = 0, iErr As Integer = 0
		CError = False
		ReDim xMole(BDT.C.n)
		If IsEQZero(BDT.C.MW(1)) Then ProvideMW(iErr)
		For c = 1 To BDT.C.n
			If IsEQZero(BDT.C.MW(c)) Then
				If IsNonZero(xMas(c)) Then CError = True
			Else
				xMole(c) = xMas(c) / BDT.C.MW(c)
				Sum = Sum + xMole(c)
				SumMas = SumMas + xMas(c)
			End If
		Next c
		If Not IsGTZero(Sum) Then CError = True : Exit Sub
		For c = 1 To BDT.C.n
			xMole(c) = xMole(c) / Sum
		Next c
		MWm = SumMas / Sum
	End Sub

	''' <summary>
	''' Mass fractions into mole fractions; haveSoln is True when the conversion succeeded.
	''' </summary>
	Public Sub MasToMolFract(ByVal xMas() As Double, ByRef xMole() As Double, ByRef MWm As Double, ByRef haveSoln As Boolean)
		Dim CError As Boolean
		CalcMoleFractions(xMas, xMole, MWm, CError)
		haveSoln = Not CError
	End Sub

	''' <summary>
	''' Mole fractions from volume fractions: each volume share times the pure component's density
	''' at T and P (the stream's model) over its molecular weight. For ideal gases at one T and P
	''' this leaves the fractions as they are. MWm receives the mixture's molar mass.
	''' </summary>
	Public Sub VolToMolFract(ByVal StrmPos As Integer, ByVal ModelPos As Integer, ByVal T As Double, ByVal P As Double, ByVal X As Double,
		ByVal InputVals As Boolean, ByVal xVol() As Double, ByRef xMole() As Double, ByRef MWm As Double, ByRef CError As Boolean)
		Dim c As Integer, Sum As Double = 0, SumMas As Double = 0, iErr As Integer = 0
		Dim CompDens As Double
		CError = False
		ReDim xMole(BDT.C.n)
		If IsEQZero(BDT.C.MW(1)) Then ProvideMW(iErr)
		For c = 1 To BDT.C.n
			If IsNonZero(xVol(c)) Then
				CompDens = GetCompDensPure(StrmPos, c, ModelPos, InputVals, T, P, X, CError)
				If CError Or Not IsGTZero(CompDens) Or IsEQZero(BDT.C.MW(c)) Then CError = True : Exit Sub
				xMole(c) = xVol(c) * CompDens / BDT.C.MW(c)
				Sum = Sum + xMole(c)
				SumMas = SumMas + xVol(c) * CompDens
			End If
		Next c
		If Not IsGTZero(Sum) Then CError = True : Exit Sub
		For c = 1 To BDT.C.n
			xMole(c) = xMole(c) / Sum
		Next c
		MWm = SumMas / Sum
	End Sub

	''' <summary>
	''' Mass fractions of the stream's components from its concentrations on whatever basis the
	''' master stream uses, through the mole fractions of GetCompMoles.
	''' </summary>
	Public Sub CalcMassFractions(ByVal StrmPos As Integer, ByRef xMas() As Double, ByRef CError As Boolean, Optional ByVal InputVals As Boolean = True)
		Dim c As Integer, Sum As Double = 0
		Dim xMole() As Double = GetCompMoles(StrmPos, InputVals, False, CError)
		ReDim xMas(BDT.C.n)
		If CError Then Exit Sub
		For c = 1 To BDT.C.n
			xMas(c) = xMole(c) * BDT.C.MW(c)
			Sum = Sum + xMas(c)
		Next c
		If Not IsGTZero(Sum) Then CError = True : Exit Sub
		For c = 1 To BDT.C.n
			xMas(c) = xMas(c) / Sum
		Next c
	End Sub
End Module
End Namespace
