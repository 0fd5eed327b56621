' Builds finite-difference Jacobian entries for a nonlinear solver, and collects non-measured
' variables for reporting. The DerivHyS_ routines perturb one variable in a stream's hydraulic
' residual and recompute it through GetPipeDrop and GetPumpHead. That residual is upstream
' pressure minus downstream pressure minus pipe drop plus pump head. Each routine divides the
' change from the caller's base residual by the perturbation. The DerivUDE_ routines do the same
' for a user-defined equation through GetRhsUDE. Each routine perturbs the shared BDT value in
' place and restores it before returning, and nonzero results go through DerivVar into SLV.GX or
' SLV.GY for row SLV.iEQ.
Option Explicit On
Option Strict On
Option Infer Off

Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.Math

Namespace Torlafen.Net
Partial Module M64_Solver2


	''' <summary>
	''' Derivative of the stream's hydraulic residual with respect to temperature slot
	''' BDT.T2Pipe(StrmPos); Baze must be the unperturbed residual. Nothing is written when that
	''' slot equals T1Pipe or when its type starts with ValTP.f.
	''' </summary>
	Sub DerivHyS_T2(StrmPos As Integer, ByVal Baze As Double, ByRef CError As Boolean)

		Dim PipeDropI, PumpHead, PresI, dRdV, PertY, dY,
			Pres, dPres, Accum, Dens As Double,
			PipTP As String
		Dim NodeP1, NodeP2, tPipe, kPipe As Integer

		CError = False
		Dim Ptr As Integer = StrmPos
		NodeP1 = BDT.Node.Pres(BDT.SN1(Ptr))  '1-based
		NodeP2 = BDT.Node.Pres(BDT.SN2(Ptr))

		tPipe = BDT.T1Pipe(Ptr)
		kPipe = BDT.T2Pipe(Ptr)

		If tPipe = kPipe Then Return

		PipTP = Left(BDT.T.Tp(kPipe), 1)
		If PipTP = ValTP.f Then Return

		PresI = BDT.T.OutV(kPipe)

		PertY = GetHyPerturb(PresI)

		BDT.T.OutV(kPipe) = PresI + PertY			    'Perturb
		PipeDropI = GetPipeDrop((Ptr), Dens, Accum, CError)
		' If the pipe drop fails or Dens is not positive, the value is restored and no entry is
		' written.
		If CError OrElse IsLEZero(Dens) Then		'only dP
			BDT.T.OutV(kPipe) = PresI
			Exit Sub
		End If
		PumpHead = GetPumpHead(Ptr)
		Pres = BDT.P.OutV(NodeP1)
		dPres = BDT.P.OutV(NodeP2)

		' Same residual form as Baze, now evaluated with the perturbed temperature feeding the
		' pipe drop.
		dRdV = Pres - dPres - PipeDropI + PumpHead

		' Forward difference scaled by SLV.QNH; e.g. Baze 2.0, dRdV 2.3 and PertY 0.1 give 3 *
		' SLV.QNH.
		dY = (dRdV - Baze) / PertY * SLV.QNH

		' Restored before DerivVar, so later residual evaluations see the original temperature.
		BDT.T.OutV(kPipe) = PresI
		If CError Then Exit Sub

		DerivVar(PipTP, dY, SLV.iTep(kPipe))

	End Sub

	''' <summary>
	''' Same scheme with the upstream node pressure as the perturbed variable; the downstream
	''' pressure is read before perturbing.
	''' </summary>
	Sub DerivHyS_P1(StrmPos As Integer, ByVal Baze As Double, ByRef CError As Boolean)

		Dim PipeDropI, PumpHead, PresI, dRdV, PertY, dY,
				Pres, Accum, Dens As Double

		Dim PipTP As String

		Dim NodeP1, NodeP2 As Integer

		CError = False
		Dim Ptr As Integer = StrmPos
		NodeP1 = BDT.Node.Pres(BDT.SN1(Ptr))  '1-based
		NodeP2 = BDT.Node.Pres(BDT.SN2(Ptr))

		PipTP = Left(BDT.P.Tp(NodeP1), 1)		'P1 
		If PipTP = ValTP.f Then Return

		PresI = BDT.P.OutV(NodeP1)
		Pres = BDT.P.OutV(NodeP2)

		PertY = GetHyPerturb(PresI)

		BDT.P.OutV(NodeP1) = PresI + PertY			    'Perturb y(P1)
		PipeDropI = GetPipeDrop((Ptr), Dens, Accum, CError)
		If CError OrElse IsLEZero(Dens) Then		'only dP
			BDT.P.OutV(NodeP1) = PresI
			Exit Sub
		End If
		PumpHead = GetPumpHead(Ptr)
		' Reads the perturbed pressure back from BDT, so the residual moves by PertY directly,
		' plus any change in pipe drop and pump head.
		dRdV = BDT.P.OutV(NodeP1) - Pres - PipeDropI + PumpHead
		dY = (dRdV - Baze) / PertY * SLV.QNH
		BDT.P.OutV(NodeP1) = PresI
		If CError Then Exit Sub

		DerivVar(PipTP, dY, SLV.iTlak(NodeP1))

	End Sub

	''' <summary>
	''' Same scheme with the downstream node pressure perturbed.
	''' </summary>
	Sub DerivHyS_P2(StrmPos As Integer, ByVal Baze As Double, ByRef CError As Boolean)

		Dim PipeDropI, PumpHead, PresI, dRdV, PertY, dY,
			 dPres, Accum, Dens As Double

		Dim PipTP As String

		Dim NodeP1, NodeP2 As Integer

		CError = False

		Dim Ptr As Integer = StrmPos

		NodeP1 = BDT.Node.Pres(BDT.SN1(Ptr))  '1-based
		NodeP2 = BDT.Node.Pres(BDT.SN2(Ptr))

		' When both ends share one pressure node, no entry is written.
		If NodeP1 = NodeP2 Then Return

		PipTP = Left(BDT.P.Tp(NodeP2), 1)		'P2 
		If PipTP = ValTP.f Then Return

		PresI = BDT.P.OutV(NodeP1)
		dPres = BDT.P.OutV(NodeP2)

		PertY = GetHyPerturb(dPres)

		BDT.P.OutV(NodeP2) = dPres + PertY			    'Perturb y(P2)
		PipeDropI = GetPipeDrop((Ptr), Dens, Accum, CError)
		If CError OrElse IsLEZero(Dens) Then		'only dP
			BDT.P.OutV(NodeP2) = dPres
			Exit Sub
		End If

		PumpHead = GetPumpHead(Ptr)

		' PresI holds the upstream pressure here; dPres holds the original downstream value that
		' is restored below.
		dRdV = PresI - BDT.P.OutV(NodeP2) - PipeDropI + PumpHead
		dY = (dRdV - Baze) / PertY * SLV.QNH
		BDT.P.OutV(NodeP2) = dPres
		If CError Then Exit Sub

		DerivVar(PipTP, dY, SLV.iTlak(NodeP2))

	End Sub

	''' <summary>
	''' Perturbs the pipe's epsilon value at BDT.EpsPipe(StrmPos). Both node pressures are read
	''' beforehand and stay fixed, so only pipe drop and pump head can move the residual.
	''' </summary>
	Sub DerivHyS_Eps(StrmPos As Integer, ByVal Baze As Double, ByRef CError As Boolean)					 'HYS Epsilon

		Dim PipeDropI, PumpHead, dRdV, PertY, dY,
		 Accum, Dens, EpsI, Mult1, Mult2 As Double

		Dim PipTP As String

		Dim EpsP As Integer

		CError = False
		Dim Ptr As Integer = StrmPos

		EpsP = BDT.EpsPipe(Ptr)

		PipTP = Left(BDT.Eps.Tp(BDT.EpsPipe(Ptr)), 1)		'pipe only Epsilon
		If PipTP = ValTP.f Then Return
		Mult1 = BDT.P.OutV(BDT.Node.Pres(BDT.SN1(Ptr)))
		Mult2 = BDT.P.OutV(BDT.Node.Pres(BDT.SN2(Ptr)))
		EpsI = BDT.Eps.OutV(EpsP)

		PertY = GetHyPerturb(EpsI)

		BDT.Eps.OutV(EpsP) = EpsI + PertY			    'Perturb y(Pipe)
		PipeDropI = GetPipeDrop((Ptr), Dens, Accum, CError)
		If CError OrElse IsLEZero(Dens) Then
			BDT.Eps.OutV(EpsP) = EpsI
			Exit Sub
		End If

		PumpHead = GetPumpHead(Ptr)
		dRdV = Mult1 - Mult2 - PipeDropI + PumpHead
		dY = (dRdV - Baze) / PertY * SLV.QNH
		BDT.Eps.OutV(EpsP) = EpsI
		If CError Then Exit Sub
		DerivVar(PipTP, dY, SLV.iEps(BDT.EpsPipe(Ptr)))


	End Sub

	''' <summary>
	''' Difference quotient of user-defined equation UDEPos with respect to the flow of stream
	''' StrmPos, where UDEVal is the equation's value at the current point. Fixed flows, and streams
	''' absent from the equation body, are skipped without error.
	''' </summary>
	Sub DerivUDE_M(UDEPos As Integer, StrmPos As Integer, UDEVal As Double, ByRef CError As Boolean)

		CError = False
		If IsFixedVar("S", StrmPos, 0) Then Exit Sub
		If Not IsSFlowInUDE(BDT.UDE.Body(UDEPos), StrmPos) Then Exit Sub

		Dim X As Double = BDT.Strm.OutV(StrmPos)
		Dim X_0 As Double = BDT.Strm.OutV(StrmPos)
		Dim Valx As Double = UDEVal
		Dim ValX2, dYdX, RhsUDE1, dY As Double
		Dim Tp As String

		Tp = "S"
		' Writing (X) passes a copy, so the ByRef reassignment inside the step functions cannot
		' change X.
		dYdX = GetDerivStep(Tp, (X), 20000)
		Tp = "S"
		dYdX = GetDerivStep2(Tp, (X))
		ValX2 = X + dYdX

		' A step too small to register would make the quotient divide by zero, so it is reported
		' through CError instead.
		If IsEQZero(ValX2 - X_0) Then
			CError = True
			Exit Sub
		End If
		BDT.Strm.OutV(StrmPos) = ValX2
		' The flow is put back before CError is checked, so a failed evaluation still leaves BDT
		' unchanged.
		RhsUDE1 = GetRhsUDE(UDEPos, CError)
		BDT.Strm.OutV(StrmPos) = X
		If CError Then Return
		' With flow X = 40, the step 0.2 gives ValX2 = 40.2; equation values 5.0 then 5.1 give dY
		' = 0.5.
		dY = (RhsUDE1 - Valx) / (ValX2 - X_0)

		' The entry type comes from the stream's own type code, not the "S" used for choosing the
		' step.
		Tp = Left(BDT.Strm.Tp(StrmPos), 1)
		DerivVar(Tp, dY, SLV.iHmot(StrmPos))

	End Sub

	''' <summary>
	''' Works on the concentration of component CompPos in stream StrmPos, stored in BDT.C row
	''' BDT.MS(StrmPos). It counts as present if IsSConcInUDE finds it or IsInUDE3 finds the stream
	''' in the body.
	''' </summary>
	Sub DerivUDE_C(UDEPos As Integer, StrmPos As Integer, CompPos As Integer, UDEVal As Double, ByRef CError As Boolean)

		Dim dYdX, RhsUDE1, dY As Double
		Dim ValX2 As Double
		Dim M As Integer = BDT.MS(StrmPos)
		Dim iComp As Integer = CompPos

		CError = False
		If IsFixedVar("C", StrmPos, iComp) Then Exit Sub
		If Not IsSConcInUDE(UDEPos, StrmPos, iComp) Then
			If Not IsInUDE3(BDT.UDE.Body(UDEPos), StrmPos) Then Exit Sub
		End If

		Dim X As Double = BDT.C.OutV(M, iComp)
		Dim X_0 As Double = BDT.C.OutV(M, iComp)
		Dim Valx As Double = UDEVal

		Dim Tp As String

		Tp = "C"
		dYdX = GetDerivStep(Tp, (X))
		Tp = "C"
		dYdX = GetDerivStep2(Tp, (X))
		ValX2 = X + dYdX

		' A step that would push the concentration above 1 is taken backward: X = 0.999 gives step
		' 0.004995 and ValX2 = 0.994005 instead of 1.003995. The quotient stays correct because
		' its denominator turns negative.
		If IsGTZero(ValX2 - 1) Then ValX2 = X - dYdX
		If IsEQZero(ValX2 - X_0) Then
			CError = True
			Exit Sub
		End If
		BDT.C.OutV(M, iComp) = ValX2
		RhsUDE1 = GetRhsUDE(UDEPos, CError)
		BDT.C.OutV(M, iComp) = X
		If CError Then Return
		dY = (RhsUDE1 - Valx) / (ValX2 - X_0)

		Tp = Left(BDT.C.Tp(M, iComp), 1)
		DerivVar(Tp, dY, SLV.iKonc(M, iComp))

	End Sub

	''' <summary>
	''' Same scheme as DerivUDE_M for temperature slot TempPos.
	''' </summary>
	Sub DerivUDE_T(UDEPos As Integer, TempPos As Integer, UDEVal As Double, ByRef CError As Boolean)							  'Temperature

		Dim dYdX, RhsUDE1, dY, ValX2 As Double
		Dim X As Double, X_0 As Double
		Dim Tp As String

		CError = False
		Dim Ptr As Integer = TempPos
		If IsFixedVar("T", Ptr, 0) Then Exit Sub
		If Not IsInUDE(BDT.UDE.Body(UDEPos), "T", Ptr, 0) Then Exit Sub

		X = BDT.T.OutV(Ptr)
		X_0 = BDT.T.OutV(Ptr)
		Dim Valx As Double = UDEVal

		Tp = "T"
		dYdX = GetDerivStep(Tp, (X), 20000)
		Tp = "T"
		dYdX = GetDerivStep2(Tp, (X))
		ValX2 = X + dYdX
		If IsEQZero(ValX2 - X_0) Then
			CError = True
			Exit Sub
		End If
		BDT.T.OutV(Ptr) = ValX2
		RhsUDE1 = GetRhsUDE(UDEPos, CError)
		BDT.T.OutV(Ptr) = X
		If CError Then Exit Sub
		dY = (RhsUDE1 - Valx) / (ValX2 - X_0)

		Tp = Left(BDT.T.Tp(Ptr), 1)
		DerivVar(Tp, dY, SLV.iTep(Ptr))

	End Sub

	''' <summary>
	''' Same scheme for pressure slot PresPos.
	''' </summary>
	Sub DerivUDE_P(UDEPos As Integer, PresPos As Integer, UDEVal As Double, ByRef CError As Boolean)						  'Pressure

		Dim dYdX, RhsUDE1, dY, ValX2 As Double
		Dim X As Double
		Dim X_0 As Double
		Dim Tp As String

		CError = False
		Dim Ptr As Integer = PresPos
		If IsFixedVar("P", Ptr, 0) Then Exit Sub
		If Not IsInUDE(BDT.UDE.Body(UDEPos), "P", Ptr, 0) Then Exit Sub

		X = BDT.P.OutV(Ptr)
		X_0 = BDT.P.OutV(Ptr)
		Dim Valx As Double = UDEVal

		Tp = "P"
		dYdX = GetDerivStep(Tp, (X), 20000)
		Tp = "P"
		dYdX = GetDerivStep2(Tp, (X))
		ValX2 = X + dYdX
		If IsEQZero(ValX2 - X_0) Then
			CError = True
			Exit Sub
		End If
		BDT.P.OutV(Ptr) = ValX2
		RhsUDE1 = GetRhsUDE(UDEPos, CError)
		BDT.P.OutV(Ptr) = X
		If CError Then Exit Sub
		dY = (RhsUDE1 - Valx) / (ValX2 - X_0)

		Tp = Left(BDT.P.Tp(Ptr), 1)
		DerivVar(Tp, dY, SLV.iTlak(Ptr))

	End Sub

	''' <summary>
	''' Same scheme for BDT.X slot WetnPos.
	''' </summary>
	Sub DerivUDE_X(UDEPos As Integer, WetnPos As Integer, UDEVal As Double, ByRef CError As Boolean)							  'Wetness

		Dim dYdX, RhsUDE1, dY, ValX2 As Double
		Dim X As Double
		Dim X_0 As Double
		Dim Tp As String

		CError = False
		Dim Ptr As Integer = WetnPos
		If IsFixedVar("X", Ptr, 0) Then Exit Sub
		If Not IsInUDE(BDT.UDE.Body(UDEPos), "X", Ptr, 0) Then Exit Sub

		X = BDT.X.OutV(Ptr)
		X_0 = BDT.X.OutV(Ptr)
		Dim Valx As Double = UDEVal

		Tp = "X"
		dYdX = GetDerivStep(Tp, (X), 20000)
		Tp = "X"
		dYdX = GetDerivStep2(Tp, (X))
		ValX2 = X + dYdX
		' The backward step past 1 applies only to slots up to BDT.X.n; higher slots step forward.
		If IsGTZero(ValX2 - 1) AndAlso Ptr <= BDT.X.n Then
			ValX2 = X - dYdX
		End If
		If IsEQZero(ValX2 - X_0) Then
			CError = True
			Exit Sub
		End If
		BDT.X.OutV(Ptr) = ValX2
		RhsUDE1 = GetRhsUDE(UDEPos, CError)
		BDT.X.OutV(Ptr) = X
		If CError Then Exit Sub
		dY = (RhsUDE1 - Valx) / (ValX2 - X_0)

		Tp = Left(BDT.X.Tp(Ptr), 1)
		DerivVar(Tp, dY, SLV.iVlh(Ptr))

	End Sub

	''' <summary>
	''' Same scheme for BDT.Eps slot EpsPOS under type code EPS.
	''' </summary>
	Sub DerivUDE_Eps(UDEPos As Integer, EpsPOS As Integer, UDEVal As Double, ByRef CError As Boolean)							  'Epsilon

		Dim dYdX, RhsUDE1, dY, ValX2 As Double
		Dim X As Double
		Dim X_0 As Double
		Dim Tp As String

		CError = False
		Dim Ptr As Integer = EpsPOS
		If IsFixedVar("EPS", Ptr, 0) Then Exit Sub
		If Not IsInUDE(BDT.UDE.Body(UDEPos), "EPS", Ptr, 0) Then Exit Sub

		X = BDT.Eps.OutV(Ptr)
		X_0 = BDT.Eps.OutV(Ptr)
		Dim Valx As Double = UDEVal

		Tp = "EPS"
		dYdX = GetDerivStep(Tp, (X), 20000)
		Tp = "EPS"
		dYdX = GetDerivStep2(Tp, (X))

		ValX2 = X + dYdX
		If IsEQZero(ValX2 - X_0) Then
			CError = True
			Exit Sub
		End If
		BDT.Eps.OutV(Ptr) = ValX2
		RhsUDE1 = GetRhsUDE(UDEPos, CError)
		BDT.Eps.OutV(Ptr) = X
		If CError Then Exit Sub
		dY = (RhsUDE1 - Valx) / (ValX2 - X_0)

		Tp = Left(BDT.Eps.Tp(Ptr), 1)
		DerivVar(Tp, dY, SLV.iEps(Ptr))

	End Sub

	''' <summary>
	''' Same scheme for BDT.A slot VarPos under type V; as with S, a negative value gives a negative
	''' step.
	''' </summary>
	Sub DerivUDE_V(UDEPos As Integer, VarPos As Integer, UDEVal As Double, ByRef CError As Boolean)							  'Velocity

		Dim dYdX, RhsUDE1, dY, ValX2 As Double
		Dim X As Double
		Dim X_0 As Double
		Dim Tp As String

		CError = False
		Dim Ptr As Integer = VarPos
		If IsFixedVar("V", Ptr, 0) Then Exit Sub
		If Not IsInUDE(BDT.UDE.Body(UDEPos), "V", Ptr, 0) Then Exit Sub

		X = BDT.A.OutV(Ptr)
		X_0 = BDT.A.OutV(Ptr)
		Dim Valx As Double = UDEVal

		Tp = "V"
		dYdX = GetDerivStep(Tp, (X), 20000)
		Tp = "V"
		dYdX = GetDerivStep2(Tp, (X))

		X_0 = X
		ValX2 = X + dYdX
		If IsEQZero(ValX2 - X_0) Then
			CError = True
			Exit Sub
		End If
		BDT.A.OutV(Ptr) = ValX2
		RhsUDE1 = GetRhsUDE(UDEPos, CError)
		BDT.A.OutV(Ptr) = X
		If CError Then Exit Sub
		dY = (RhsUDE1 - Valx) / (ValX2 - X_0)

		Tp = Left(BDT.A.Tp(Ptr), 1)
		DerivVar(Tp, dY, SLV.iRuz(Ptr))

	End Sub

	''' <summary>
	''' The step is ValX / Divisor, with a zero result replaced through GetNonzeroStepX. For types
	''' other than S and V, a negative ValX gives a positive step and ValX is overwritten with twice
	''' that step; e.g. ValX = -400 with Divisor 200 yields step 2 and ValX 4.
	''' </summary>
	Function GetDerivStep(VarTP As String, ByRef ValX As Double, Optional Divisor As Double = 200) As Double

		Dim StepX As Double = ValX / Divisor
		StepX = GetNonzeroStepX(StepX)
		Select Case VarTP
			Case "S", "V"
			Case Else
				If IsLTZero(ValX) Then
					StepX = -StepX
					ValX = 2 * StepX
				End If
		End Select
		Return StepX

	End Function

	Function GetDerivStep2(VarTP As String, ByRef ValX As Double) As Double

		'return an estimate of Deriv step based on Variable's current value
		'or, if current val of X is 0, then return a fixed small value
		Dim AbsX As Double = Abs(ValX)
		If IsEQZero(AbsX) Then Return 0.000001
		' Unlike GetDerivStep there is no divisor argument and no GetNonzeroStepX fallback.
		Dim StepX As Double = ValX / 200
		Select Case VarTP
			Case "S", "V"
			Case Else
				' A negative S or V value keeps a negative step (-50 gives -0.25); other types get
				' +0.25, and ValX becomes 0.5.
				If IsLTZero(ValX) Then
					StepX = -StepX
					ValX = 2 * StepX
				End If
		End Select
		Return StepX

	End Function

	Function GetNonzeroStepX(StepX As Double) As Double

		'return same value if it is non-zero, or return a small nonzero value if it is zero
		Dim NewStepX As Double = StepX
		If IsEQZero(NewStepX) Then NewStepX = 2 * SLV.EpsA * If(NewStepX < 0, -1, 1)
		Return NewStepX

	End Function

	''' <summary>
	''' Returns a bracket one GetDerivStep step (divisor 200) on each side of X. X = 400 gives 398
	''' and 402, and X = -100 gives -100.5 and -99.5, because the step is made positive.
	''' </summary>
	Sub SpanForT(X As Double, ByRef X1 As Double, ByRef X2 As Double)

		Dim Step1 As Double = GetDerivStep("T", (X))
		X2 = X + Step1
		X1 = X - Step1

	End Sub

	''' <summary>
	''' Adds Deriv to the slot held in SLV.IY (type ValTP.n) or SLV.IX (type ValTP.M) for row
	''' SLV.iEQ and column Pointer; other types and zero derivatives are ignored. With
	''' CreatePointers the slot is first set to the current KGY or KGX. The counter advances on
	''' every accepted call, including calls that create no pointer.
	''' </summary>
	Sub DerivMass(TP As String, Deriv As Double, Pointer As Integer, Optional CreatePointers As Boolean = False)

		'derivative in mass balance equation
		Dim Ptr As Integer
		If IsEQZero(Deriv) Then Exit Sub
		If TP = ValTP.n Then  'Enthalpy mass balance
			If CreatePointers Then
				SLV.IY(SLV.iEQ, Pointer) = SLV.KGY
			End If
			Ptr = SLV.IY(SLV.iEQ, Pointer)
			SLV.GY(Ptr) += Deriv
			SLV.KGY += 1
		ElseIf TP = ValTP.M Then
			If CreatePointers Then
				SLV.IX(SLV.iEQ, Pointer) = SLV.KGX
			End If
			Ptr = SLV.IX(SLV.iEQ, Pointer)
			SLV.GX(Ptr) += Deriv
			SLV.KGX += 1
		End If

	End Sub

	''' <summary>
	''' Like DerivMass, except that when no pointer is created and the stored slot is 0, a new slot
	''' is appended by growing SLV.GY or SLV.GX.
	''' </summary>
	Sub DerivConc(TP As String, Deriv As Double, Pointer As Integer, Optional CreatePointers As Boolean = False)

		'derivative in mass balance equation
		Dim Ptr As Integer
		If IsEQZero(Deriv) Then Exit Sub
		If TP = ValTP.n Then  'Enthalpy mass balance
			If CreatePointers Then
				SLV.IY(SLV.iEQ, Pointer) = SLV.KGY
			ElseIf SLV.IY(SLV.iEQ, Pointer) = 0 Then
				' UBound + 1 is the first index past the array, so ReDim Preserve makes exactly
				' that index valid and keeps the existing entries.
				SLV.IY(SLV.iEQ, Pointer) = UBound(SLV.GY) + 1
				ReDim Preserve SLV.GY(SLV.IY(SLV.iEQ, Pointer))
			End If
			Ptr = SLV.IY(SLV.iEQ, Pointer)
			SLV.GY(Ptr) += Deriv
			SLV.KGY += 1
		ElseIf TP = ValTP.M Then
			If CreatePointers Then
				SLV.IX(SLV.iEQ, Pointer) = SLV.KGX
			ElseIf SLV.IX(SLV.iEQ, Pointer) = 0 Then
				SLV.IX(SLV.iEQ, Pointer) = UBound(SLV.GX) + 1
				ReDim Preserve SLV.GX(SLV.IX(SLV.iEQ, Pointer))
			End If
			Ptr = SLV.IX(SLV.iEQ, Pointer)
			SLV.GX(Ptr) = SLV.GX(Ptr) + Deriv
			SLV.KGX += 1
		End If

	End Sub

	''' <summary>
	''' A slot index of 0 means row SLV.iEQ has no entry yet for column Pointer. In that case the
	''' next free index KGY or KGX is claimed, Deriv is stored there and the counter advances;
	''' otherwise Deriv is added to the existing entry. GY and GX must already extend to the
	''' counter, because nothing here resizes them.
	''' </summary>
	Sub DerivVar(TP As String, Deriv As Double, Pointer As Integer)

		'derivative in mass balance equation
		Dim Ptr As Integer
		If IsEQZero(Deriv) Then Exit Sub
		If TP = ValTP.n Then  'Enthalpy mass balance
			Ptr = SLV.IY(SLV.iEQ, Pointer)
			If Ptr = 0 Then
				SLV.IY(SLV.iEQ, Pointer) = SLV.KGY
				SLV.GY(SLV.KGY) = Deriv
				SLV.KGY += 1
			Else
				SLV.GY(Ptr) += Deriv
			End If
		ElseIf TP = ValTP.M Then
			Ptr = SLV.IX(SLV.iEQ, Pointer)
			If Ptr = 0 Then
				SLV.IX(SLV.iEQ, Pointer) = SLV.KGX
				SLV.GX(SLV.KGX) = Deriv
				SLV.KGX += 1
			Else
				SLV.GX(Ptr) += Deriv
			End If
		End If

	End Sub

	''' <summary>
	''' Builds NNArr from results-table rows whose column 3 equals ValTP.n and whose type, resolved
	''' by GetValTypeX, is ValTP.NN. When LogFile exists, it also logs each such variable with the
	''' places GetVarUsed reports for it.
	''' </summary>
	Sub RetrieveNonmeasVars(LogFile As String, ByRef NNArr(,) As Object, ByRef ErrNum As Integer)

		' Any runtime error jumps to L0, which also runs on normal completion to reset the cursor.
		On Error GoTo L0
		NNArr = Nothing
		ErrNum = 0
		' When SLV.NY equals SLV.nSP, nothing is retrieved and NNArr stays Nothing.
		If SLV.NY - SLV.nSP = 0 Then Exit Sub

		CursorWait2Current()

		Dim WVarsArr(,) As Object = Nothing
		Dim UsedArr(,) As String
		Dim Pvar, SVar, PVarx, VarTypeX, VarTypeDesc, DesirKind As String
		Dim I, j, nROWS, nCols, CurrCol, PointToInput1, PointToInput2, Pointer As Integer
		Dim IsLog As Boolean
		ResultsToExcel2(WVarsArr, False)

		If Not IsArrayOK(WVarsArr) Then
			CursorDefault2Current()
			Exit Sub
		End If

		IsLog = FilePresent(LogFile)

		nROWS = UBound(WVarsArr, 1)
		nCols = UBound(WVarsArr, 2)
		' Sized like the source table, then trimmed once the number of matching rows is known.
		ReDim NNArr(nROWS, nCols)

		'Loop through ALL variables
		CurrCol = -1
		' Source rows start at 1, so row 0 is never copied, while NNArr is filled from row 0.
		For I = 1 To nROWS
			'RETRIEVE only "generic NN" variables
			Pvar = WVarsArr(I, 1).ToString
			SVar = WVarsArr(I, 0).ToString
			DesirKind = WVarsArr(I, 3).ToString
			If DesirKind <> ValTP.n Then Continue For		'Not Generic Non-measured Variable
			PVarx = GetSubstring(Pvar, "<", ">", PointToInput1, 0)
			' When PointToInput1 comes back past position 1, PVarx is looked up as an S name and
			' the trimmed text before that position as a C name. Otherwise column 0 gives the type
			' and column 1 the name.
			If PointToInput1 > 1 Then
				Pointer = GetVarPos("S", PVarx, "")
				PointToInput2 = GetVarPos("C", "", Trim(Left(Pvar, PointToInput1 - 1)))
			Else
				Pointer = GetVarPos(SVar, Pvar, "")
				PointToInput2 = 0
			End If
			VarTypeX = GetValTypeX(SVar, Pointer, PointToInput2, BDT_Solv)

			If VarTypeX = ValTP.NN Then

				CurrCol = CurrCol + 1
				For j = 0 To nCols
					NNArr(CurrCol, j) = WVarsArr(I, j)
				Next

				' Replaces the column 3 value copied from the source with the resolved type.
				NNArr(CurrCol, 3) = VarTypeX
				If IsLog Then
					' The section header is written once, before the first matching variable.
					If CurrCol = 0 Then
						AppendToFile(LogFile, " ", " ", " " & UCase(Msg(1029, -1)), " ")
					End If
					If PointToInput2 > 0 Then
						VarTypeDesc = GetVarTypeDesc(SVar, PointToInput2)
					Else
						VarTypeDesc = GetVarTypeDesc(SVar, Pointer)
					End If
					If WVarsArr(I, 2).ToString <> "" Then
						VarTypeDesc = VarTypeDesc & "  (" & WVarsArr(I, 2).ToString & ")"
					Else
						If PointToInput2 > 0 Then VarTypeDesc = VarTypeDesc & "  (S " & PVarx & ")"
					End If
					AppendToFile(LogFile, " ", " " & VarTypeDesc, " ".PadRight(VarTypeDesc.Length, "-"c))
					UsedArr = GetVarUsed(SVar, Pointer, 0, False, False)

					If Not IsArrayOK(UsedArr) Then
						' With no usages found, a one-column placeholder holding message 1875 is
						' logged instead.
						ReDim UsedArr(3, 0)
						UsedArr(0, 0) = Msg(1875, -1) & " !"
					End If

					' PointToInput1 is reused as the loop counter; GetSubstring sets it afresh on
					' the next row.
					For PointToInput1 = 0 To UBound(UsedArr, 2)
						VarTypeDesc = UsedArr(0, PointToInput1)
						If UsedArr(1, PointToInput1) <> "" Then VarTypeDesc = VarTypeDesc & ":  " & UsedArr(1, PointToInput1)
						If UsedArr(2, PointToInput1) <> "" Then VarTypeDesc = VarTypeDesc & "  (" & UsedArr(2, PointToInput1) & ")"
						AppendToFile(LogFile, " " & VarTypeDesc)
					Next
					AppendToFile(LogFile, " ")
				End If
			End If		'ending the generic Nonmeasured Variable "IF"
		Next			' ending NEXT I

		' With no matches, NNArr becomes Nothing; otherwise rows beyond CurrCol are dropped and
		' all columns kept.
		If CurrCol < 0 Then
			NNArr = Nothing
		Else
			RedimPreserveObj2(NNArr, CurrCol, UBound(NNArr, 2))
		End If

L0:
		CursorDefault2Current()
		' Err.Number is 0 when no error occurred, so ErrNum is 0 then and the negated error number
		' otherwise.
		ErrNum = -Err.Number

	End Sub

End Module
End Namespace
