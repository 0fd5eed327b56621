' Groups stream-related helpers: concentration recalculation, a guarded database read, coefficient
' lookup with variable overrides, boiling point and pressure estimates, and a phase check that
' reports streams whose state contradicts their property function. CheckStreamPhase drives the
' phase check. For every stream position and every user-defined unit body, it collects
' temperature, pressure and a third value. It then passes them to CheckPhase_Enth and
' CheckPhase_Hydr, which each pick the function codes they handle and ignore the rest. Both write
' their findings to the RF.LOG file and to the shared vntErrArr table. They read the context from
' the CE fields that CheckStreamPhase sets before each call.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Torlafen.Net.M82_Libra

Namespace Torlafen.Net
Partial Module M40_FCH
	''' <summary>
	''' Applies a linear correction C*A+B to every component concentration of one stream. When
	''' ToBasicSI is set, each value is converted from BDT.U.Conc to "%/100" before the correction
	''' and back afterwards. For example, C=0.5 with A=0.9 and B=0.01 becomes 0.46.
	''' </summary>
	Public Sub RecalcStrmConcs(ByVal StrmPos As Integer, ByVal InputVals As Boolean, ByVal ToBasicSI As Boolean, ByRef CError As Boolean)
		Dim i As Integer
		Dim C0 As Double
		Dim A As Double, B As Double
		Dim CN(BDT.C.n) As Double

		For i = 1 To BDT.C.n
			Call CalcConcCor(StrmPos, i, A, B, CError, InputVals, ToBasicSI)
			C0 = GetVarValue("C", StrmPos, i, InputVals)
			If ToBasicSI Then C0 = RecalcC(BDT.U.Conc, "%/100", C0)
			C0 = C0 * A + B
			If ToBasicSI Then C0 = RecalcC("%/100", BDT.U.Conc, C0)
			CN(i) = C0
		Next i

		' Results are buffered in CN and written only in this second pass, so no stored
		' concentration changes while later components are still being corrected.
		For i = 1 To BDT.C.n
			SetVarValue("C", BDT.MS(StrmPos), i, CN(i), InputVals)
		Next i
	End Sub
	Sub LoadFCH(ByVal strSQL As String, ByRef Array2D As String(,))
		' Resetting to a 1x1 array first means the caller gets a defined array even when the
		' database is closed or the read fails.
		ReDim Array2D(0, 0)

		If Not IsFchOpen() Then
			Exit Sub
		End If

		On Error GoTo ErrorHandler

		StoreCursor()

		' On success, execution falls through into ErrorHandler with Err.Number 0, so only
		' RestoreCursor runs.
		Call ReadArray(FCH.Dbs, strSQL, Array2D, True)
ErrorHandler: 
		If Err.Number <> 0 Then
			CursorDefault2Current()
			' The message includes the failing SQL text when there is one.
			If strSQL <> "" Then
				ShowErrorVBW("LoadFCH", Msg(363) & vbNewLine & strSQL)
			Else
				ShowErrorVBW("LoadFCH", Msg(364))
			End If
		End If
		RestoreCursor()
	End Sub
	''' <summary>
	''' Returns the stored coefficient unless SCA holds a positive variable index; in that case the
	''' value of variable "V" with that index replaces it.
	''' </summary>
	Function GetRCoef(ByVal ReacPos As Integer, ByVal CompPos As Integer, Optional ByVal InputVals As Boolean = False) As Double
		Dim i As Integer

		GetRCoef = BDT.Reac.SC(ReacPos, CompPos)

		i = BDT.Reac.SCA(ReacPos, CompPos)

		If i > 0 Then GetRCoef = GetVarValue("V", i, 0, InputVals)
	End Function
	''' <summary>
	''' Same override scheme as GetRCoef, using the F.Coef and F.CoefA tables.
	''' </summary>
	Function GetFCoef(ByVal FuncPos As Integer, ByVal ParPos As Integer, Optional ByVal InputVals As Boolean = False) As Double
		Dim i As Integer

		GetFCoef = BDT.F.Coef(FuncPos, ParPos)

		i = BDT.F.CoefA(FuncPos, ParPos)

		If i > 0 Then GetFCoef = GetVarValue("V", i, 0, InputVals)
	End Function
	' Function is used only for basic SI units.
	Function RecalcBoilingPoint(ByVal NBP As Double, ByVal Hvap As Double, ByVal P As Double) As Double
		Const P0 As Double = 101325 ' [Pa]
		Dim Val As Double

		Val = NBP

		' Clausius–Clapeyron form: 1/T = 1/NBP − R·ln(P/P0)/Hvap. At P = P0 the log term is 0 and
		' the result is NBP. When Hvap is zero nothing is assigned and the function returns 0.
		If IsNonZero(Hvap) Then RecalcBoilingPoint = 1 / (1 / Val - G_R * Math.Log(P / P0) / Hvap)
	End Function
	' Function is used only for basic SI units.
	Function RecalcBoilingPressure(ByVal T0 As Double, ByVal P0 As Double, ByVal Hvap0 As Double, ByVal T As Double) As Double
		' Inverse of the relation above. At T = T0 the exponent is 0, so the result is P0. A zero
		' Hvap0 returns 0.
		If IsNonZero(Hvap0) Then RecalcBoilingPressure = P0 * Math.Exp(-Hvap0 / G_R * (1 / T - 1 / T0))
	End Function
	Sub CheckStreamPhase(Optional ByVal InputVals As Boolean = False, Optional ByRef vntErrArr As String(,) = Nothing)
		' Check all streams, which are connected to heat exchangers and nodes,
		' for phase conditions on input and output.

		Dim SolErrSave As Boolean
		Dim i As Integer, j As Integer, k As Integer, FuncPos As Integer, EP As Integer, Pos1 As Integer, Pos2 As Integer
		Dim T As Double, P As Double, X As Double, S As Double
		Dim StrmID As String = "", VarName As String = ""
		Dim CP As Integer, NP As Integer, HSP As Integer
		Dim vsErrID() As Object
		Dim vstr() As String = {}

		Try
			' Streams are visited in the order given by SPOS after this sort.
			Call SortStreams()

			' CE.Ignore is forced False for the duration of the check and restored in Finally,
			' even if an exception escapes.
			SolErrSave = CE.Ignore
			CE.Ignore = False

			CE.Iter = SLV.IT

			For k = 1 To BDT.Strm.n
				EP = SPOS(k)
				' Enthalpies
				CE.Quantity = "Enthalpy"
				' Streams with a nonzero EnS entry skip all three checks.
				If BDT.EnS(EP) <> 0 Then GoTo Skip
				CE.StrmID = BDT.Strm.ID(EP)
				' Heat exchangers.
				CE.NodeTP = "E"
				For i = 1 To BDT.Exch.n
					' A BilTep value other than 1 leaves the exchanger loop at once, so no
					' exchanger is checked.
					If SLV.BilTep <> 1 Then Exit For
					If BDT.Exch.BAL(i) <> 1 Then GoTo NextExch
					CE.NodeID = BDT.Exch.ID(i)
					' A stream that is the cold side is checked at both the CI and CO ends; the
					' hot side is checked at HI and HO.
					If BDT.Exch.CS(i) = EP Then
						Call ParamsHE(i, "CI", InputVals, FuncPos, T, P, X, S, 0, 0)
						Call CheckPhase_Enth(EP, FuncPos, T, P, X, vntErrArr)
						Call ParamsHE(i, "CO", InputVals, FuncPos, T, P, X, S, 0, 0)
						Call CheckPhase_Enth(EP, FuncPos, T, P, X, vntErrArr)
					End If
					If BDT.Exch.HS(i) = EP Then
						Call ParamsHE(i, "HI", InputVals, FuncPos, T, P, X, S, 0, 0)
						Call CheckPhase_Enth(EP, FuncPos, T, P, X, vntErrArr)
						Call ParamsHE(i, "HO", InputVals, FuncPos, T, P, X, S, 0, 0)
						Call CheckPhase_Enth(EP, FuncPos, T, P, X, vntErrArr)
					End If
NextExch: 
				Next i
				' Nodes.
				CE.NodeTP = "HN"
				For i = 1 To BDT.HNode.n
					If SLV.BilTep <> 1 Then Exit For
					If BDT.Node.BaN(BDT.HNode.Node(i)) <> 1 Then GoTo NextNode
					CE.NodeID = BDT.Node.ID(BDT.HNode.Node(i))
					For j = 1 To BDT.Node.nInS(BDT.HNode.Node(i))
						' Inlet entries may be stored with a sign, so they are compared by
						' absolute value.
						If EP = Math.Abs(BDT.Node.InS(BDT.HNode.Node(i), j)) Then
							Call ParamsHN(i, j, InputVals, FuncPos, T, P, X, S, 0, 0)
							Call CheckPhase_Enth(EP, FuncPos, T, P, X, vntErrArr)
						End If
					Next j
NextNode: 
				Next i
				' Hydraulic streams.
				CE.NodeTP = "HS"
				CE.Quantity = "Density"
				If SLV.HydrVyp <> 1 Then GoTo NextPrs
				' Hydraulic checks need HydrVyp = 1, a HyS flag of 1, a zero PRPipe entry and both
				' SN1 and SN2 end references set.
				If BDT.HyS(EP) <> 1 Or BDT.PRPipe(EP) <> 0 Then GoTo NextPrs
				If BDT.SN1(EP) = 0 Or BDT.SN2(EP) = 0 Then GoTo NextPrs
				Call ParamsS(EP, FuncPos, T, P, 0.0#, False, False)

				Call CheckPhase_Hydr(EP, FuncPos, T, P, X, vntErrArr)
NextPrs: 
Skip: 
			Next k

			' Used defined units.
			CE.NodeTP = "UE"
			' Index k into these prefixes selects the token layout and the function code. For k
			' 0–3 the token has three fields (CP:NP:HSP). For k 4–5 it has five fields
			' (EP:FuncPos:CP:NP:HSP).
			vsErrID = New Object() {"F<-4:", "F<-5:", "WD4<", "WD5<", "F<-7:", "F<-8:", "F<-9:"}
			For i = 1 To BDT.UDE.n
				If BDT.UDE.Used(i) <> 1 Then GoTo NextUnit
				CE.NodeID = BDT.UDE.ID(i)

				VarName = BDT.UDE.Body(i)

				For k = 0 To UBound(vsErrID)
					' Each matched token is cut out of VarName below, so the Do loop ends once no
					' token with the current prefix remains.
					If VarName = "" Then Exit For
					Do
						StrmID = Trim(GetSubstring(VarName, "[" & CStr(vsErrID(k)), ">]", Pos1, Pos2))
						If StrmID = "" Then Exit Do
						LineDemount(StrmID, vstr, ":", "")
						Select Case k
							Case Is <= 3
								' Extending vstr guarantees that fields 1 to 3 exist, so a short
								' token does not index past the end.
								ReDim Preserve vstr(3)
								EP = 0
								' Gives -4, -5, -6 and -7 for k 0 to 3. For k = 3 the code is
								' later overwritten with -5.
								FuncPos = -(k + 4)
								CP = Val(vstr(1))
								NP = Val(vstr(2))
								HSP = Val(vstr(3))
							Case 4 To 5
								ReDim Preserve vstr(5)
								EP = Val(vstr(1))
								FuncPos = Val(vstr(2))
								CP = Val(vstr(3))
								NP = Val(vstr(4))
								HSP = Val(vstr(5))
						End Select
						' CP, NP and HSP are variable indexes; the values are read through
						' GetVarValue rather than taken from a stream.
						T = GetVarValue(VarTP.T, CP, 0, InputVals)
						P = GetVarValue(VarTP.P, NP, 0, InputVals)
						X = GetVarValue(VarTP.X, HSP, 0, InputVals)
						CE.StrmID = "ASME97("
						Select Case k
							Case 0
								CE.Quantity = "Enthalpy"
								CE.StrmID = CE.StrmID & Msg(515, -1)
							Case 1
								CE.Quantity = "Enthalpy"
								CE.StrmID = CE.StrmID & Msg(517, -1)
							Case 2
								CE.Quantity = "Density"
								CE.StrmID = CE.StrmID & Msg(515, -1)
							Case 3
								FuncPos = -5
								CE.Quantity = "Density"
								CE.StrmID = CE.StrmID & Msg(517, -1)
						End Select
						CE.StrmID = CE.StrmID & ")"
						Select Case k
							Case 4
								CE.Quantity = "Enthalpy"
								CE.StrmID = IHF2.ID(Math.Abs(FuncPos))
							Case 5
								CE.Quantity = "Density"
								CE.StrmID = IHF3.ID(Math.Abs(FuncPos))
						End Select
						' Both checks are called for every token; each returns at once for
						' function codes outside its own range. For example, -5 is handled only by
						' CheckPhase_Enth.
						Call CheckPhase_Enth(EP, FuncPos, T, P, X, vntErrArr)
						Call CheckPhase_Hydr(EP, FuncPos, T, P, X, vntErrArr)
						' Removes the text from Pos1 to Pos2 so the next GetSubstring call finds
						' the following token.
						VarName = Trim(Left(VarName, Pos1 - 1)) & Trim(Mid(VarName, Pos2 + 1))
						If VarName = "" Then GoTo NextUnit
					Loop
				Next k
NextUnit: 
			Next i
		Catch ex As System.Runtime.InteropServices.ExternalException
			Call ShowErrorNET("CheckStreamPhase", ex, "")
		Finally
			' G_W and G_CS are rebuilt from their initial copies, discarding whatever the property
			' calls left in them.
			G_W = CloneObj(G_W_Init)
			G_CS = CloneObj(G_CS_Init)
			CE.Ignore = SolErrSave
		End Try
	End Sub
	''' <summary>
	''' Handles only codes -4 (liquid water) and -5 (steam). Every other code returns without a
	''' check.
	''' </summary>
	Sub CheckPhase_Enth(ByVal StrmPos As Integer, ByVal FuncPos As Integer, ByVal T As Double, ByVal P As Double, ByVal X As Double, Optional ByRef vntErrArr As String(,) = Nothing)
		Dim ErrNum As Integer, Ni As Integer
		Dim Phase As Boolean
		Dim sDelT As String, ErrID As String, sDelP As String, vstr As String
		Dim Den As Double, H As Double, DelT As Double, DelP As Double
		' TE and PE start at T and P and are passed to FindNearestEquiPoint; the differences below
		' use their values after that call.
		Dim TE As Double = T
		Dim PE As Double = P

		Select Case FuncPos
			Case Is > -4 ' Other functions without phase check.
				Exit Sub
			Case -4 ' H2O(T,P)
				H = GetEnthWater3(T, P, Den, ErrNum, 0)
				Phase = IsValMissing(H) Or (ErrNum <> 0)
				' A successful evaluation with density below 0.5 contradicts the liquid code, so
				' it is compared with the nearest equilibrium point of kind 1.
				If Phase = False And Den < 0.5 Then
					Call FindNearestEquiPoint(1, TE, PE, ErrNum)
					If ErrNum = 0 Then
						DelT = T - TE
						DelP = P - PE
						' Reported only when both differences, scaled by 1/100, are nonzero.
						If IsNonZero(DelT / 100.0#) And IsNonZero(DelP / 100.0#) Then
							' The differences are recomputed from converted values so the message
							' is in the user's units.
							DelT = RecalcT("K", BDT.U.Temp, T) - RecalcT("K", BDT.U.Temp, TE)
							DelP = RecalcP("PA", BDT.U.Pres, P) - RecalcP("PA", BDT.U.Pres, PE)
							CE.ErrNum = 32
							CE.Temp = 8.0E+29
							CE.Pres = 8.0E+29
							Call AppendToFile(RF.LOG, "")
							Call AppendError(RF.LOG, True, vntErrArr)
							sDelT = Str(RoundAdv(DelT, 3))
							' A difference of 0.001 or less would round to 0 at three decimals, so
							' FmtNum is used to keep it visible.
							If Math.Abs(DelT) <= 0.001 Then sDelT = FmtNum(DelT, 6, 2, "", 0)
							ErrID = "T - TE = " & sDelT & " " & BDT.U.Temp & "; "
							sDelP = Str(RoundAdv(DelP, 3))
							If Math.Abs(DelP) <= 0.001 Then sDelP = FmtNum(DelP, 7, 2, "", 0)
							vstr = "P - PE = " & sDelP & " " & BDT.U.Pres
							' The detail columns 4, 7 and 8 are written into the last row of
							' vntErrArr.
							If IsArrayOK(vntErrArr) Then
								Ni = UBound(vntErrArr, 2)
								vntErrArr(4, Ni) = "H2OL(T,P)"
								vntErrArr(7, Ni) = sDelT & " " & BDT.U.Temp
								vntErrArr(8, Ni) = sDelP & " " & BDT.U.Pres
							End If
							ErrID = ErrID & vstr
							Call AppendError2(RF.LOG, ErrID)
						End If
					End If
				End If
			Case -5 ' Steam(T,P)
				H = GetEnthWater3(T, P, Den, ErrNum, 0)
				Phase = IsValMissing(H) Or (ErrNum <> 0)
				' Mirror of the liquid case: a density above 0.5 contradicts the steam code and
				' uses equilibrium point kind 2 and error number 33.
				If Phase = False And Den > 0.5 Then
					Call FindNearestEquiPoint(2, TE, PE, ErrNum)
					If ErrNum = 0 Then
						DelT = T - TE
						DelP = P - PE
						If IsNonZero(DelT / 100.0#) And IsNonZero(DelP / 100.0#) Then
							DelT = RecalcT("K", BDT.U.Temp, T) - RecalcT("K", BDT.U.Temp, TE)
							DelP = RecalcP("PA", BDT.U.Pres, P) - RecalcP("PA", BDT.U.Pres, PE)
							CE.ErrNum = 33
							CE.Temp = 8.0E+29
							CE.Pres = 8.0E+29
							Call AppendToFile(RF.LOG, "")
							Call AppendError(RF.LOG, True, vntErrArr)
							sDelT = Str(RoundAdv(DelT, 3))
							If Math.Abs(DelT) <= 0.001 Then sDelT = FmtNum(DelT, 7, 2, "", 0)
							ErrID = "T - TE = " & sDelT & " " & BDT.U.Temp & "; "
							sDelP = Str(RoundAdv(DelP, 3))
							If Math.Abs(DelP) <= 0.001 Then sDelP = FmtNum(DelP, 6, 2, "", 0)
							vstr = "P - PE = " & sDelP & " " & BDT.U.Pres
							If IsArrayOK(vntErrArr) Then
								Ni = UBound(vntErrArr, 2)
								vntErrArr(4, Ni) = "H2OV(T,P)"
								vntErrArr(7, Ni) = sDelT & " " & BDT.U.Temp
								vntErrArr(8, Ni) = sDelP & " " & BDT.U.Pres
							End If
							ErrID = ErrID & vstr
							Call AppendError2(RF.LOG, ErrID)
						End If
					End If
				End If
			Case -9 To -6
				Exit Sub
			Case Is <= -10
				Exit Sub
		End Select
	End Sub
	''' <summary>
	''' Classifies the state against the temperatures returned by InitFeed. The result is reported
	''' only for codes -6 to -15, and only when both data files are present.
	''' </summary>
	Sub CheckPhase_Hydr(ByVal StrmPos As Integer, ByVal FuncPos As Integer, ByVal T As Double, ByVal P As Double, ByVal X As Double, Optional ByRef vntErrArr As String(,) = Nothing)
		' Check for Superheating or/and Subcooling
		' Store error message into log file.

		Dim ErrID As String, Deriv As String
		Dim DT As Double, DTr As Double, TRelax As Double, P1 As Double
		Dim Err As Boolean
		Dim ND As Integer
		Dim RH0 As Double, RHL0 As Double, m0 As Double, RHg0 As Double, Pr As Double, Hr0 As Double
		Dim vsMsg(8) As String
		Dim vstr As String
		Dim FileID As String

		If FuncPos > -6 Then Exit Sub

		If FuncPos < -15 Then Exit Sub

		FileID = PathTo.Data & "Wilson.XLS"
		If Not FilePresent(FileID) Then Exit Sub

		FileID = PathTo.Data & "ChaoSead.XLS"
		If Not FilePresent(FileID) Then Exit Sub

		vstr = "H"
		P1 = P * 1.0#
		Call InitFeed(StrmPos, vstr, T, P, P1, RH0, RHL0, m0, RHg0, Pr, Hr0, ND, False, False)

		Err = ND <> 0
		' A nonzero ND from InitFeed aborts the check silently.
		If Err Then Exit Sub

		' in K and Pa.
		T = RecalcT("K", BDT.U.Temp, T)
		Hr0 = RecalcT("K", BDT.U.Temp, Hr0)
		Pr = RecalcT("K", BDT.U.Temp, Pr)
		P = RecalcP("PA", BDT.U.Pres, P)

		DT = T - Pr ' in K.
		DTr = Hr0 - T
		TRelax = 0.0#

		' Negative m0 is clamped to 0 before it is used in the thresholds and the percentage.
		If m0 < 0 Then m0 = 0

		ErrID = ""

		Select Case CE.NodeTP
			Case "E" ' Exchanger
				ErrID = "Exchanger"
			Case "HN" ' Node
				ErrID = "Node"
			Case "HS" ' Stream
				ErrID = "Stream"
			Case "UE", "UDE" ' Used defined unit.
				ErrID = "UDE"
			Case "UF" ' Used defined function.
				ErrID = "UDF"
		End Select

		ErrID = ErrID & " " & CE.NodeID & "; "

		vsMsg(1) = Left(CE.NodeTP & " ", 2) & ": " & CE.NodeID

		vstr = ""

		If CE.StrmID <> "" Then
			If CE.NodeTP <> "UE" Then
				vstr = "Stream"
			Else
				vstr = "UDE"
			End If
		End If

		ErrID = ErrID & vstr & " " & CE.StrmID & "; "
		vsMsg(2) = Left(CE.NodeTP & " ", 1) & ": " & CE.StrmID

		vstr = ""

		TRelax = 1e-1 ' in K.

		' The tolerance is 0.1. T − Pr above it means vapor; Hr0 − T above it means liquid. For
		' example, T=400 and Pr=390 gives DT=10, "Overheated vapor". A mixture also needs DTr <
		' -0.5; m0=0.25 prints "25% of liquid".
		If DT > TRelax Then
			vsMsg(7) = Str(RoundAdv(DT, 3)) & " " & BDT.U.Temp & "; " & "Overheated vapor"
			vstr = "T - TD = " & vsMsg(7)
		ElseIf DTr > TRelax Then
			vsMsg(7) = Str(RoundAdv(DTr, 3)) & " " & BDT.U.Temp & "; " & "Subcooled liquid"
			vstr = "TB - T = " & vsMsg(7)
		ElseIf DT < -TRelax And DTr < -0.5 Then
			vsMsg(7) = Str(RoundAdv(DT, 3)) & " " & BDT.U.Temp & "; " & "V-L mixture"
			vsMsg(7) = vsMsg(7) & " (" & Trim(Str(CInt(m0 * 100.0#))) & "% of liquid)"
			vstr = "T - TD = " & vsMsg(7)
		End If

		Deriv = "Function "

		' A cleared ErrID suppresses the report. Nearly all liquid (m0 > 0.95) clears codes -8 and
		' -9. Nearly all vapor (m0 < 0.05) clears codes -10 to -15 and, for exchangers and nodes,
		' also -7 to -9.
		Select Case CE.NodeTP
			Case "E", "HN"
				Select Case FuncPos
					Case -9 To -7
						If m0 < 0.05 Then
							ErrID = ""
							ErrID = ErrID
						ElseIf (m0 > 0.95) Then
							' Near-pure liquid still reports, but the text is tagged "Warning"
							' only for -8.
							If FuncPos = -8 Then ErrID = ErrID & "Warning"
						Else
							ErrID = ErrID & "Warning"
						End If
						Deriv = "Enthalpy -> " & Deriv & IHF2.ID(Math.Abs(FuncPos))
						vsMsg(3) = "Enthalpy"
						vsMsg(4) = IHF2.ID(Math.Abs(FuncPos))
				End Select
			Case "HS"
				Select Case FuncPos
					Case -8
						If m0 > 0.95 Then ErrID = ""
					Case -9
						If m0 > 0.95 Then ErrID = ""
					Case -10
						If m0 < 0.05 Then ErrID = ""
					Case -11
						If m0 < 0.05 Then ErrID = ""
					Case -12
						If m0 < 0.05 Then ErrID = ""
					Case -13
						If m0 < 0.05 Then ErrID = ""
					Case -14
						If m0 < 0.05 Then ErrID = ""
					Case -15
						If m0 < 0.05 Then ErrID = ""
				End Select
				Deriv = "Density -> " & Deriv & IHF3.ID(Math.Abs(FuncPos))
				vsMsg(3) = "Density"
				vsMsg(4) = IHF3.ID(Math.Abs(FuncPos))
			Case "UE", "UDE", "UF"
				' User-defined units carry no function code to test here, so CE.StrmID is compared
				' with the function IDs instead.
				Select Case CE.StrmID
					Case IHF2.ID(7), IHF2.ID(8), IHF2.ID(9)
						If m0 < 0.05 Then
							ErrID = ""
							ErrID = ErrID
						ElseIf (m0 > 0.95) Then
							If FuncPos = -8 Then ErrID = ErrID & "Warning"
						Else
							ErrID = ErrID & "Warning"
						End If
						Deriv = "Enthalpy -> " & Deriv & CE.StrmID
						vsMsg(3) = "Enthalpy"
						vsMsg(4) = CE.StrmID
					Case Else
						Select Case CE.StrmID
							Case IHF3.ID(8)
								If m0 > 0.95 Then ErrID = ""
							Case IHF3.ID(9)
								If m0 > 0.95 Then ErrID = ""
							Case IHF3.ID(10)
								If m0 < 0.05 Then ErrID = ""
							Case IHF3.ID(11)
								If m0 < 0.05 Then ErrID = ""
							Case IHF3.ID(12)
								If m0 < 0.05 Then ErrID = ""
							Case IHF3.ID(13)
								If m0 < 0.05 Then ErrID = ""
							Case IHF3.ID(14)
								If m0 < 0.05 Then ErrID = ""
							Case IHF3.ID(15)
								If m0 < 0.05 Then ErrID = ""
						End Select
						Deriv = "Density -> " & Deriv & CE.StrmID
						vsMsg(3) = "Density"
						vsMsg(4) = Deriv & CE.StrmID
				End Select
		End Select

		If ErrID = "" Then Exit Sub

		vsMsg(0) = Str(CE.Iter)

		Dim NewRow As Integer = -1
		' A missing table is created with nine columns. NewRow stays -1 in that case, so the first
		' row written is 0; otherwise the new row goes after the last one.
		If Not IsArrayOK(vntErrArr) Then
			ReDim vntErrArr(8, 0)
		Else
			NewRow = UBound(vntErrArr, 2)
		End If

		NewRow = NewRow + 1
		ReDim Preserve vntErrArr(UBound(vntErrArr, 1), NewRow)

		vsMsg(0) = Str(CE.Iter)
		' Swapping puts the stream text in column 1 and the node text in column 2.
		Swap(vsMsg(1), vsMsg(2))

		vsMsg(6) = vsMsg(5) & ": " & vsMsg(6)

		Dim counter As Integer
		' Every column of the new row is filled from vsMsg, one-to-one by index.
		For counter = 0 To UBound(vntErrArr, 1)
			vntErrArr(counter, NewRow) = vsMsg(counter)
		Next

		Call AppendToFile(RF.LOG, "")

		' Each report is logged as a blank line, then the iteration and context line, then the
		' property path and the classification.
		ErrID = "Iter. " & CE.Iter & "; " & ErrID
		Call AppendToFile(RF.LOG, ErrID)
		Call AppendError2(RF.LOG, Deriv & "; " & vstr)

	End Sub

End Module
End Namespace
