' Converts stored original-parameter texts of the form type:value[:error][unit] into numbers in
' the current units, and back again. ORI_UpdateUnits rewrites these texts after the unit settings
' in BDT.U change. For each entry, AnalOriginalPar parses the text and converts its value (and its
' error, where one is present), and GetOriginalPar rebuilds the text with the new unit. This is
' done for the entries of BDT.Strm, C, T, P, X, Eps and A. NameVarType and SetValType map the same
' short type codes to a caption and to the matching BDT type array. GetAdjustedStr fits a number
' into a fixed column width.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Namespace Torlafen.Net
Partial Module M54_Import

	''' <summary>
	''' Returns a caption for a type code, mostly a text looked up through Msg. Because strDesc
	''' starts as the code itself, codes with an empty case (such as MWC or #) and any unlisted code
	''' come back unchanged.
	''' </summary>
	Function NameVarType(ByVal VarTP As String) As String
		Dim strDesc As String

		strDesc = VarTP

		Select Case VarTP
			Case "S"
				strDesc = Msg(132, -1) 'Stream
			Case "MF"
				strDesc = Msg(1142, -1) 'Mass flow
			Case "HF"
				strDesc = Msg(1143, -1) 'Heat flow
			Case "M"
				strDesc = Msg(1805, -1) 'Node balance
			Case "C"
				strDesc = Msg(188, -1) 'Concentration
			Case "T"
				strDesc = Msg(134, -1) 'Temperature
			Case "P"
				strDesc = Msg(135, -1) 'Pressure
			Case "X"
				strDesc = Msg(136, -1) 'Humidity
			Case "EPS"
				strDesc = Msg(191, -1) 'Heterogeneity
			Case "V"
				strDesc = Msg(247, -1) 'Volume
			Case "E"
				strDesc = Msg(542, -1)
			Case "HTC"
				strDesc = Msg(1104, -1) 'Heat transfer coefficient
			Case "Q"
				strDesc = Msg(1787, -1) 'Heat Power
			Case "N"
				strDesc = Msg(50, -1) 'NRE_Node Reaction Equil.
			Case "RN"
				strDesc = Msg(2022, -1) 'Node reaction rate
			Case "IMB"
				strDesc = Msg(2080, -1) 'IMB_Node balance
			Case "R"
				strDesc = Msg(105, -1)
			Case "NR"
				strDesc = "Node reaction"
			Case "RE"
				strDesc = Msg(2019, -1)
			Case "F", "F2", "F3"
				strDesc = Msg(133, -1)
			Case "UE", "UDE"
				strDesc = Msg(1101, -1)
			Case "UF", "UDF"
				strDesc = Msg(1886, -1)
			Case "SP"
				strDesc = "Saturated pressure"
			Case "ST"
				strDesc = "Saturated temperature"
			Case "MW"
				strDesc = Msg(1806, -1) 'NET_Transf.z area based
			Case "MWC"
			Case "@"
			Case "&"
			Case "~"
			Case "#"
			Case "GD"
				strDesc = Msg(759, -1) 'Get diagnostic value
			Case "QMIN"
				strDesc = GetQminDesc(1)
		End Select

		NameVarType = strDesc
	End Function

	''' <summary>
	''' Stores strValTP in the Tp array of the collection chosen by the code. S, MF, HF and M share
	''' the stream array, and concentrations are addressed by entry BDT.MS(Idx) and component Idx2.
	''' Codes with an empty case and unlisted codes change nothing.
	''' </summary>
	Sub SetValType(ByVal VarTP As String, ByVal Idx As Integer, ByVal Idx2 As Integer, ByRef strValTP As String)
		Select Case VarTP
			Case "S", "MF", "HF", "M"
				BDT.Strm.Tp(Idx) = strValTP
			Case "C"
				BDT.C.Tp(BDT.MS(Idx), Idx2) = strValTP
			Case "T"
				BDT.T.Tp(Idx) = strValTP
			Case "P"
				BDT.P.Tp(Idx) = strValTP
			Case "X"
				BDT.X.Tp(Idx) = strValTP
			Case "EPS"
				BDT.Eps.Tp(Idx) = strValTP
			Case "V"
				BDT.A.Tp(Idx) = strValTP
			Case "QMIN"
			Case "E", "Q"
			Case "HTC"
			Case "NR", "RE", "UDE"
		End Select
	End Sub

	''' <summary>
	''' Rewrites each non-empty original-parameter text whose unit differs from the unit now
	''' expected. Returns True when no runtime error occurred. The first error jumps to ErrH,
	''' leaving later entries unconverted, and yields False.
	''' </summary>
	Function ORI_UpdateUnits() As Boolean
		Dim TValue As Double
		Dim sMUnit As String
		Dim TError As Double
		Dim i As Integer, ic As Integer
		Dim strTp As String
		Dim strOld As String
		Dim NewU As String
		Dim DefU As String

		On Error GoTo ErrH

		strTp = ""
		sMUnit = ""
		NewU = ""
		DefU = ""
		NewU = GetHFlowUnit(BDT.U.Flow, BDT.U.Heat)

		For i = 1 To BDT.Strm.n

			If BDT.Strm.OrigSet(i) <> "" Then
				' The target unit depends on the stream. Where EnS is 1 it is the heat-flow unit
				' computed above; where StS is 1 it is the M stream unit; otherwise it is the MF
				' unit. Both stream units are taken for the stream's FlowBas.
				If BDT.EnS(i) = 1 Then
					Call AnalOriginalPar("S", i, BDT.Strm.OrigSet(i), strTp, TValue, TError, sMUnit)
					' AnalOriginalPar uppercases the text, so the parsed unit is compared with the
					' uppercased target. The rebuilt text holds the number already converted by
					' AnalOriginalPar.
					If sMUnit <> UCase(NewU) Then
						BDT.Strm.OrigSet(i) = GetOriginalPar(strTp, TValue, TError, NewU)
					End If
				Else
					If BDT.StS(i) = 1 Then
						Call AnalOriginalPar("S", i, BDT.Strm.OrigSet(i), strTp, TValue, TError, sMUnit)
						DefU = GetStreamUnit("M", BDT.FlowBas(i), False)
						If sMUnit <> UCase(DefU) Then
							BDT.Strm.OrigSet(i) = GetOriginalPar(strTp, TValue, TError, DefU)
						End If
					Else
						Call AnalOriginalPar("S", i, BDT.Strm.OrigSet(i), strTp, TValue, TError, sMUnit)
						DefU = GetStreamUnit("MF", BDT.FlowBas(i), False)
						If sMUnit <> UCase(DefU) Then
							BDT.Strm.OrigSet(i) = GetOriginalPar(strTp, TValue, TError, DefU)
						End If
					End If
				End If
			End If

			'Only for diluted solutions
			If AreCompsBalanced(i) = True Then
				For ic = 1 To BDT.C.n
					If BDT.C.OrigSet(i, ic) <> "" Then
						Call AnalOriginalPar("C", i, BDT.C.OrigSet(i, ic), strTp, TValue, TError, sMUnit)
						If sMUnit <> UCase(BDT.U.Conc) Then
							BDT.C.OrigSet(i, ic) = GetOriginalPar(strTp, TValue, TError, BDT.U.Conc)
						End If
					End If
				Next ic
			End If
		Next i

		For i = 1 To BDT.T.n
			If BDT.T.OrigSet(i) <> "" Then
				Call AnalOriginalPar("T", i, BDT.T.OrigSet(i), strTp, TValue, TError, sMUnit)
				If sMUnit <> UCase(BDT.U.Temp) Then
					BDT.T.OrigSet(i) = GetOriginalPar(strTp, TValue, TError, BDT.U.Temp)
				End If
			End If
		Next i

		For i = 1 To BDT.P.n
			If BDT.P.OrigSet(i) <> "" Then
				Call AnalOriginalPar("P", i, BDT.P.OrigSet(i), strTp, TValue, TError, sMUnit)
				If sMUnit <> UCase(BDT.U.Pres) Then
					BDT.P.OrigSet(i) = GetOriginalPar(strTp, TValue, TError, BDT.U.Pres)
				End If
			End If
		Next i

		For i = 1 To BDT.X.n
			If BDT.X.OrigSet(i) <> "" Then
				Call AnalOriginalPar("X", i, BDT.X.OrigSet(i), strTp, TValue, TError, sMUnit)
				If sMUnit <> UCase(BDT.U.Wetn) Then
					BDT.X.OrigSet(i) = GetOriginalPar(strTp, TValue, TError, BDT.U.Wetn)
				End If
			End If
		Next i

		For i = 1 To BDT.Eps.n
			If BDT.Eps.OrigSet(i) <> "" Then
				Call AnalOriginalPar("EPS", i, BDT.Eps.OrigSet(i), strTp, TValue, TError, sMUnit)
				If sMUnit <> UCase(BDT.U.Leng) Then
					BDT.Eps.OrigSet(i) = GetOriginalPar(strTp, TValue, TError, BDT.U.Leng)
				End If
			End If
		Next i

		For i = 1 To BDT.A.n
			If BDT.A.OrigSet(i) <> "" Then
				'-----------------------------------------------
				'Modif Apr2011
				Call AnalOriginalPar("V", i, BDT.A.OrigSet(i), strTp, TValue, TError, sMUnit)
				' Volume texts are relabelled with the unit 1. AnalOriginalPar applies no
				' conversion for V, so only the label changes.
				If sMUnit <> "1" Then
					BDT.A.OrigSet(i) = GetOriginalPar(strTp, TValue, TError, "1")
				End If
			End If
		Next i

' Reached both by falling through after the last loop and by an error, so the result only reflects
' whether Err is set.
ErrH:	 'Note wie lbnNone is entered it is not a problem
		ORI_UpdateUnits = (Err.Number = 0)
	End Function

	''' <summary>
	''' Parses one original-parameter text and returns, through its ByRef arguments, the type letter
	''' in Tp, the value in TheVal and, for ValTP.M texts, the error in TheErr, converted into
	''' current units. The bracketed unit goes in MUnit. A text without a colon leaves every output
	''' as it was.
	''' </summary>
	Sub AnalOriginalPar(ByVal ParTp As String, ByVal i As Integer, ByVal Orig As String, ByRef Tp As String, ByRef TheVal As Double, ByRef TheErr As Double, Optional ByRef MUnit As String = "")
		Dim str1 As String, str2 As String, str3 As String, str4 As String
		Dim TheValO As Double
		Dim TheErrO As Double
		Dim strTp As String
		Dim sMUnit As String
		Dim mFac As Double

		str1 = ""
		str2 = ""
		str3 = ""
		str4 = ""

		'This Sub analyzes the input string, for instance
		'M:255.7:15[g/s]

		If InStr(Orig, ":") = 0 Then Exit Sub

		' Traced for M:255.7:15[g/s] after uppercasing: str1 is M and str2 is 255.7:15[G/S]. The M
		' branch splits that into 255.7, 15 and G/S], and the bracket split below leaves G/S in
		' str4.
		Call LineSplitting(UCase(Orig), ":", str1, str2)

		' Padding with a space yields a one-character type even when nothing precedes the colon.
		strTp = Left$(str1 + " ", 1)

		If strTp = ValTP.M Then
			Call LineSplitting(str2, ":", str2, str3)
			Call LineSplitting(str3, "[", str3, str4)
		Else
			Call LineSplitting(str2, "[", str2, str4)
		End If

		Dim tmpMunit As String
		tmpMunit = ""
		Call LineSplitting(str4, "]", str4, tmpMunit)

		TheValO = TheVal
		sMUnit = str4
		MUnit = sMUnit
		' A value or error that does not parse restores the caller's number and leaves Tp unset,
		' although MUnit has already been assigned.
		If IsAppDbl(str2, TheVal) = False Then
			TheVal = TheValO
			Exit Sub 'If IsAppDbl doesn't like the string exit without recalc
		ElseIf strTp = ValTP.M Then
			TheErrO = TheErr
			If IsAppDbl(str3, TheErr) = False Then
				TheErr = TheErrO
				Exit Sub 'If IsAppDbl doesn't like the string exit without recalc
			End If
		End If

		Select Case ParTp
			Case "S"
				TheVal = GetStreamFlow(i, sMUnit, TheVal, True, False)
				' A negative error is left as it is, without conversion.
				If TheErr >= 0 Then
					TheErr = GetStreamFlow(i, sMUnit, TheErr, True, False)
				End If
			Case "C"
				TheVal = RecalcC(sMUnit, BDT.U.Conc, TheVal)
				If TheErr >= 0 Then
					TheErr = RecalcC(sMUnit, BDT.U.Conc, TheErr)
				End If
			Case "T"
				TheVal = RecalcT(sMUnit, BDT.U.Temp, TheVal)
				If TheErr >= 0 Then
					' Temperature and pressure errors are treated as differences, so the converted
					' zero is subtracted. With a conversion a*x+b, the error e becomes (a*e+b)-b =
					' a*e, dropping any offset.
					mFac = RecalcT(sMUnit, BDT.U.Temp, 0)
					TheErr = RecalcT(sMUnit, BDT.U.Temp, TheErr) - mFac
				End If
			Case "P"
				TheVal = RecalcP(sMUnit, BDT.U.Pres, TheVal)
				If TheErr >= 0 Then
					mFac = RecalcP(sMUnit, BDT.U.Pres, 0)
					TheErr = RecalcP(sMUnit, BDT.U.Pres, TheErr) - mFac
				End If
			Case "X"
				TheVal = RecalcX(sMUnit, BDT.U.Wetn, TheVal)
				If TheErr >= 0 Then
					TheErr = RecalcX(sMUnit, BDT.U.Wetn, TheErr)
				End If
			Case "EPS"
				TheVal = RecalcEps(sMUnit, BDT.U.Leng, TheVal)
				If TheErr >= 0 Then
					TheErr = RecalcEps(sMUnit, BDT.U.Leng, TheErr)
				End If
			Case "V"
		End Select

		Tp = strTp
	End Sub

	''' <summary>
	''' Builds the text AnalOriginalPar reads: the type, a colon and the value, then a colon and the
	''' error only for ValTP.M, then the unit in brackets. For example, M, 255.7, 15 and g/s give
	''' M:255.7:15[g/s]. Str$ writes a period whatever the culture, and Trim$ drops its leading
	''' space.
	''' </summary>
	Function GetOriginalPar(ByVal Tp As String, ByVal TheVal As Double, ByVal TheErr As Double, ByVal MUnit As String) As String
		Dim str1 As String, str2 As String, str3 As String
		Dim mRes As String

		str1 = VB.Trim$(Str$(TheVal))
		mRes = Tp + ":" + str1
		If Tp = ValTP.M Then
			str2 = VB.Trim$(Str$(TheErr))
			mRes = mRes + ":" + str2
		End If
		mRes = mRes + "[" + MUnit + "]"

		GetOriginalPar = mRes
	End Function

	''' <summary>
	''' Sets the Strm, nStS, T, P, X and A counts back to those of OldBDT. UpdateArrays and
	''' IncidStreams are called afterwards so that they work on the restored counts.
	''' </summary>
	Public Sub RemoveOpeningStocks(ByVal OldBDT As TypeBDT)
		BDT.Strm.n = OldBDT.Strm.n
		BDT.nStS = OldBDT.nStS
		BDT.T.n = OldBDT.T.n
		BDT.P.n = OldBDT.P.n
		BDT.X.n = OldBDT.X.n
		BDT.A.n = OldBDT.A.n

		Call UpdateArrays()
		Call IncidStreams()
	End Sub

	''' <summary>
	''' Returns MVal's number as text within intColSize characters where possible; Str$ text shorter
	''' than the width is returned unchanged. Non-numeric input exits with no result assigned, which
	''' for a String function is Nothing.
	''' </summary>
	Function GetAdjustedStr(ByVal MVal As String, Optional ByVal intColSize As Integer = 14) As String
		Dim TheRes As String

		Dim j As Integer
		Dim TheVal As Double
		Dim nDst As Integer
		Dim i As Integer
		Dim Dig1 As Integer
		Dim StrTest As String
		Dim nSgn1 As Integer
		Dim TheFmt As String

		TheRes = ""

		If IsAppDbl(MVal, TheVal) = False Then Exit Function

		StrTest = VB.Trim$(Str$(TheVal))
		nDst = Len(StrTest)
		TheFmt = ""

		If nDst >= intColSize Then
			'----------------------------------------------

			If IsLTZero(TheVal) = True Then
				' One character is reserved for a minus sign.
				nSgn1 = 1
			Else
				nSgn1 = 0
			End If

			' Dig1 is the decimal exponent, so values of 1 or more have Dig1+1 digits before the
			' point.
			Dig1 = Int(System.Math.Log10(System.Math.Abs(TheVal)))

			' For magnitudes below 1, two characters go to the leading 0 and the point, and the
			' rest go to decimals. For example, 0.000123456789012345 in 14 columns gets 12
			' decimals: 0.000123456789.
			If Dig1 < 0 Then
				'----------------------------------------------
				i = intColSize - nSgn1 - 2

				If i = 0 Then
					TheFmt = "0"
				End If
				If i > 0 Then
					TheFmt = "0." & New String("0", i)
				End If
			ElseIf Dig1 <= intColSize - nSgn1 - 2 Then
				'----------------------------------------------
				i = intColSize - nSgn1 - Dig1 - 2

				' Integer digits, point and decimals fill the width. For example,
				' 12345.678901234567 has Dig1 4, so 14-0-4-2 = 8 decimals give 12345.67890123,
				' which is 14 characters.
				If i = 0 Then
					TheFmt = "0"
				End If
				If i > 0 Then
					TheFmt = "0." & New String("0", i)
				End If
			Else
				'----------------------------------------------
				Dig1 = 4
				' The value is too large for fixed notation, so four characters are kept for the
				' exponent E+00. A positive value in 14 columns then gets 8 decimals, as in
				' 1.23456789E+15.
				i = intColSize - nSgn1 - 2 - Dig1

				If i = 0 Then
					TheFmt = "0"
				End If

				If i > 0 Then
					TheFmt = "0." & New String("0", i) & "E+00"
				End If
			End If

			' When i came out negative no format is set, and the full Str$ text is returned.
			' Format$ follows the current culture's decimal separator, and its result goes through
			' PutDot.
			If TheFmt <> "" Then
				StrTest = PutDot(VB.Trim$(Format$(TheVal, TheFmt)))
			End If
		End If

		GetAdjustedStr = StrTest

	End Function

End Module
End Namespace
