' Parses and evaluates expression text. StandardOpers rewrites comparison symbols into
' dot-delimited tokens such as .GT. and .EQ., and ChangeLogicDelims and ChangeRelatDelims swap
' those delimiters, for example "." for ";". IsAllFinished reports when no delimited token of
' either kind remains. FindLeftPart and FindRightPart use GetLSubstring, GetRSubstring and
' GetInStrLast to find the operands on each side of a relation and wrap bare operands in
' parentheses, shifting the caller's ByRef positions to match. GetLogicVal reduces two operands
' and an operator to "1" or "0", and EvaluateExpression computes arithmetic recursively.
Option Strict Off
Option Explicit On

Namespace Torlafen.Net
Partial Module M66_Calc


	' get logic value for two logics
	Public Function GetLogicVal(ByVal strOper As String, ByVal strLogicL As String, ByVal strLogicR As String, ByRef ErrNum As Integer, ByRef strErrMess As String) As String
		' strOper = type of logical operation
		' strLogicL = left part
		' strLogicR = right part
		Dim dblL As Double
		' Both operands are turned into Doubles, so every operator below compares numbers. AND and
		' OR treat any nonzero value as true.
		Dim dblR As Double
		Dim intLogVal As Integer


		' get values
		dblL = PutValues3(strLogicL, ErrNum, strErrMess)
		' A nonzero ErrNum from PutValues3 stops the evaluation, and the function returns "" with
		' that error left in place.
		If ErrNum <> 0 Then Return ""

		dblR = PutValues3(strLogicR, ErrNum, strErrMess)
		If ErrNum <> 0 Then Return ""

		ErrNum = 0
		' An operator code not listed below leaves the result at 0.
		intLogVal = 0

		' calculate result of logic
		Select Case strOper
			Case "GT"
				If dblL > dblR Then intLogVal = 1
			Case "GE"
				If dblL >= dblR Then intLogVal = 1
			Case "EQ"
				If dblL = dblR Then intLogVal = 1
			Case "NE"
				If dblL <> dblR Then intLogVal = 1
			Case "LE"
				If dblL <= dblR Then intLogVal = 1
			Case "LT"
				If dblL < dblR Then intLogVal = 1
			Case "AND"
				If Not (dblL = 0) And Not (dblR = 0) Then intLogVal = 1
			Case "OR"
				If Not (dblL = 0) Or Not (dblR = 0) Then intLogVal = 1
		End Select
		' Str puts a leading space before a non-negative number, and Trim removes it, so the
		' result is exactly "1" or "0".
		GetLogicVal = Trim(Str(intLogVal))

	End Function


	' get substring in brackets: left option
	Public Function GetLSubstring(ByVal strString As String, ByVal strChar1 As String, ByVal strChar2 As String, ByRef Pos1 As Integer, ByRef Pos2 As Integer, ByRef ErrNum As Integer) As String
		' strString = string
		' strChar1 = left char
		' strChar2 = right char
		' intI1 = result left place
		' intI2 = result right place

		Pos1 = 0
		Pos2 = 0
		ErrNum = 0
		' Positions returned in Pos1 and Pos2 are 1-based and count from the trimmed string.
		strString = Trim(strString)
		Dim intL, intI1, intI2, intC As Integer
		Dim strChar As String
		Dim strResult As String = ""
		intC = 0
		intI2 = 0
		intI1 = 0

		'   if left-char vs. right-char options are different
		For intL = Len(strString) To 1 Step -1
			' Scans right to left. Each closer adds one to intC and each opener subtracts one, and
			' the first closer seen marks the end of the group. For "a(b(c))": the closers at 7
			' and 6 raise intC to 2, the openers at 4 and 2 lower it to 0, and the result is
			' "(b(c))" with Pos1=2 and Pos2=7.
			strChar = Mid(strString, intL, 1)
			If strChar = strChar2 Then
				intC = intC + 1
				If intI2 = 0 And intC = 1 Then intI2 = intL
			End If
			If strChar = strChar1 Then
				intC = intC - 1
				If intC = 0 Then
					intI1 = intL
					Exit For
				End If
			End If
		Next intL
		' If no closer was found, or an opener never brought the count back to zero, one of the
		' positions is still 0. The function then returns "" with ErrNum -8 and both positions
		' left at 0.
		If intI1 * intI2 = 0 Then
			ErrNum = -8 ' parentheses didn't match
		Else
			Pos1 = intI1
			Pos2 = intI2
			strResult = Mid(strString, Pos1, Pos2 - Pos1 + 1)
		End If

		GetLSubstring = strResult

	End Function

	' get substring in brackets: right option
	Public Function GetRSubstring(ByVal strString As String, ByVal strChar1 As String, ByVal strChar2 As String, ByRef Pos1 As Integer, ByRef Pos2 As Integer, ByRef ErrNum As Integer) As String
		' strString = string
		' strChar1 = left char
		' strChar2 = right char
		' intI1 = result left place
		' intI2 = result right place
		Pos1 = 0
		Pos2 = 0
		ErrNum = 0
		strString = Trim(strString)
		Dim intL, intI1, intI2, intC As Integer
		Dim strChar As String
		Dim strResult As String = ""
		intC = 0
		intI2 = 0
		intI1 = 0
		' Mirror of GetLSubstring, scanning left to right. The first opener marks the start, and
		' the closer that brings the depth back to zero marks the end. For "(a)+(b)" the result is
		' "(a)", with Pos1=1 and Pos2=3.
		For intL = 1 To Len(strString)
			strChar = Mid(strString, intL, 1)
			If strChar = strChar1 Then
				intC = intC + 1
				If intI1 = 0 And intC = 1 Then intI1 = intL
			End If
			If strChar = strChar2 Then
				intC = intC - 1
				If intC = 0 Then
					intI2 = intL
					Exit For
				End If
			End If
		Next intL
		If intI1 * intI2 = 0 Then
			ErrNum = -8 ' parentheses didn't match
		Else
			Pos1 = intI1
			Pos2 = intI2
			strResult = Mid(strString, Pos1, Pos2 - Pos1 + 1)
		End If
		GetRSubstring = strResult
	End Function

	' find and process left part of built relation
	Public Sub FindLeftPart(ByRef strRelation As String, ByRef intLSemi As Integer, ByRef intRSemi As Integer, ByRef strPartL As String, ByRef i1 As Integer, ByRef i2 As Integer, ByRef ErrNum As Integer)
		ErrNum = 0

		Dim strChar As String
		' intLSemi is the position of the delimiter that opens the relation token, so the operand
		' ends just before it.
		strChar = Mid(strRelation, intLSemi - 1, 1)
		If strChar = ")" Then
			' If the operand already ends with ")", the balanced group ending there is used as it
			' is. In that case i1 and i2 are positions in strRelation.
			strPartL = GetLSubstring(Left(strRelation, intLSemi - 1), "(", ")", i1, i2, ErrNum)
		Else
			i2 = intLSemi - 1
			' A bare operand runs from the last "(" before the token, or from the start of the
			' string, up to the token.
			i1 = GetInStrLast(Left(strRelation, intLSemi - 1), "(")
			If i1 = 0 Then i1 = 1
			strPartL = Mid(Left(strRelation, intLSemi - 1), i1)
		End If
		If ErrNum <> 0 Then Exit Sub

		If strPartL = "" Then Exit Sub ' all is done - go to next

		If strChar <> ")" Then
			' Wraps the bare operand in new parentheses. Both inserted characters land before
			' intLSemi, so intLSemi and intRSemi each shift by 2. For "x.GT.3" with intLSemi=2 and
			' intRSemi=5, the result is "(x).GT.3" with intLSemi=4 and intRSemi=7.
			strRelation = Left(strRelation, i1 - 1) + "(" + strPartL + ")" + Mid(strRelation, i2 + 1)
			intLSemi = intLSemi + 2
			intRSemi = intRSemi + 2
			' Re-reads the operand so that strPartL, i1 and i2 describe the wrapped group, "(x)"
			' at 1..3 in the example above.
			strPartL = GetLSubstring(Left(strRelation, intLSemi - 1), "(", ")", i1, i2, ErrNum)
			If strPartL = "" Then Exit Sub ' all is done - go to next
		End If

	End Sub

	' find and process right part of built relation
	Public Sub FindRightPart(ByRef strRelation As String, ByRef intLSemi As Integer, ByRef intRSemi As Integer, ByRef strPartR As String, ByRef j1 As Integer, ByRef j2 As Integer, ByRef ErrNum As Integer)
		ErrNum = 0

		Dim strChar As String
		' intRSemi is the position of the delimiter that closes the relation token, so the operand
		' starts just after it.
		strChar = Mid(strRelation, intRSemi + 1, 1)
		If strChar = "(" Then
			' j1 and j2 are positions within the tail that starts after intRSemi, not within
			' strRelation.
			strPartR = GetRSubstring(Mid(strRelation, intRSemi + 1), "(", ")", j1, j2, ErrNum)
		Else
			' A bare operand runs up to and including the first ")" in the tail. If the tail has
			' no ")", j2 is 0 and strPartR is "", which ends the call with ErrNum 0.
			j2 = InStr(Mid(strRelation, intRSemi + 1), ")")
			strPartR = Left(Mid(strRelation, intRSemi + 1), j2)
		End If
		If ErrNum <> 0 Then Exit Sub

		If strPartR = "" Then Exit Sub ' all is done - go to next

		If strChar <> "(" Then
			' Only text after the token changes, so neither position needs adjusting. The group is
			' then read again from the same tail.
			strRelation = Left(strRelation, intRSemi) + "(" + strPartR + ")" + Mid(strRelation, intRSemi + j2 + 1)
			strPartR = GetRSubstring(Mid(strRelation, intRSemi + 1), "(", ")", j1, j2, ErrNum)
			If strPartR = "" Then Exit Sub ' all is done - go to next
		End If

	End Sub

	' check whether the code has done sequential evaluation
	Public Function IsAllFinished(ByVal strCode As String) As Boolean
		' Returns True only when no AND, OR or relation token remains, with either the ";" or the
		' "." delimiter.
		Dim blnYes As Boolean = False

		If IsLogicPresent(strCode, ";") = True Then Return blnYes
		If IsLogicPresent(strCode, ".") = True Then Return blnYes
		If IsRelatPresent(strCode, ";") = True Then Return blnYes
		If IsRelatPresent(strCode, ".") = True Then Return blnYes
		blnYes = True

		Return blnYes
	End Function

	' check whether code has logical signs
	Public Function IsLogicPresent(ByVal strCode As String, Optional ByVal strDelim As String = ".") As Boolean

		Dim blnReturnFlag As Boolean = True

		If InStr(strCode, strDelim & "AND" & strDelim) > 0 Then Return blnReturnFlag
		If InStr(strCode, strDelim & "OR" & strDelim) > 0 Then Return blnReturnFlag
		blnReturnFlag = False

		Return blnReturnFlag
	End Function

	' check whether code has relation signs
	Public Function IsRelatPresent(ByVal strCode As String, Optional ByVal strDelim As String = ".") As Boolean

		Dim blnReturnFlag As Boolean = True

		If InStr(strCode, strDelim & "GT" & strDelim) > 0 Then Return blnReturnFlag
		If InStr(strCode, strDelim & "LT" & strDelim) > 0 Then Return blnReturnFlag
		If InStr(strCode, strDelim & "GE" & strDelim) > 0 Then Return blnReturnFlag
		If InStr(strCode, strDelim & "LE" & strDelim) > 0 Then Return blnReturnFlag
		If InStr(strCode, strDelim & "EQ" & strDelim) > 0 Then Return blnReturnFlag
		If InStr(strCode, strDelim & "NE" & strDelim) > 0 Then Return blnReturnFlag

		blnReturnFlag = False

		Return blnReturnFlag
	End Function

	' change standard operator notations with new delimiters
	Public Sub StandardOpers(ByRef strCode As String)

		' Two-character symbols are replaced before their one-character prefixes. Otherwise ">="
		' would become ".GT.=" and the "=" pass would then add another token. In the same way "=="
		' is handled before "=".
		strCode = ReplaceCode(strCode, ">=", ".GE.") : strCode = ReplaceCode(strCode, "<=", ".LE.")
		strCode = ReplaceCode(strCode, "<>", ".NE.") : strCode = ReplaceCode(strCode, "!=", ".NE.")
		strCode = ReplaceCode(strCode, ">", ".GT.") : strCode = ReplaceCode(strCode, "<", ".LT.")
		strCode = ReplaceCode(strCode, "==", ".EQ.") : strCode = ReplaceCode(strCode, "=", ".EQ.")
		strCode = ReplaceCode(strCode, "|", ".OR.")

	End Sub

	' change operator notation delimiters
	Public Sub ChangeLogicDelims(ByRef strCode As String, ByRef strOldDelim As String, ByRef strNewDelim As String)

		strCode = ReplaceCode(strCode, strOldDelim & "AND" & strOldDelim, strNewDelim & "AND" & strNewDelim)
		strCode = ReplaceCode(strCode, strOldDelim & "OR" & strOldDelim, strNewDelim & "OR" & strNewDelim)
	End Sub

	' change relation notation delimiters
	Public Sub ChangeRelatDelims(ByRef strCode As String, ByRef strOldDelim As String, ByRef strNewDelim As String)

		strCode = ReplaceCode(strCode, strOldDelim & "GE" & strOldDelim, strNewDelim & "GE" & strNewDelim)
		strCode = ReplaceCode(strCode, strOldDelim & "LE" & strOldDelim, strNewDelim & "LE" & strNewDelim)
		strCode = ReplaceCode(strCode, strOldDelim & "NE" & strOldDelim, strNewDelim & "NE" & strNewDelim)
		strCode = ReplaceCode(strCode, strOldDelim & "GT" & strOldDelim, strNewDelim & "GT" & strNewDelim)
		strCode = ReplaceCode(strCode, strOldDelim & "LT" & strOldDelim, strNewDelim & "LT" & strNewDelim)
		strCode = ReplaceCode(strCode, strOldDelim & "EQ" & strOldDelim, strNewDelim & "EQ" & strNewDelim)

	End Sub

	' get substring search from the end
	Public Function GetInStrLast(ByVal strString As String, ByVal strChar As String) As Integer

		Dim i1, i2, intCharLen As Integer
		i2 = 0

		intCharLen = Len(strChar)
		' The scan starts at the last position where the whole pattern still fits. For example,
		' GetInStrLast("a(b(c", "(") returns 4, and a string without the pattern returns 0.
		i1 = Len(strString) + 1 - intCharLen

		For i1 = i1 To 1 Step -1
			If Mid(strString, i1, intCharLen) = strChar Then
				i2 = i1
				Exit For
			End If
		Next i1

		Return i2
	End Function

	''' <summary>
	''' Evaluates by splitting at the lowest-ranked operator outside parentheses and recursing on
	''' both sides. When no operator is chosen, it tries, in order: outer parentheses, a unary sign,
	''' a function call and finally a plain number. Malformed input raises FormatException.
	''' </summary>
	Private Function EvaluateExpression(ByVal expression As String) As Double

		' remove all the spaces from the expression
		Dim l_Expression As String
		l_Expression = expression.Replace(" ", "")
		' Decimal points are replaced with the value of GetDelim before parsing, and the text is
		' lowercased so that exponent letters and function names match in lower case.
		l_Expression = l_Expression.Replace(".", GetDelim).ToLower()
		Dim len_expression As Integer = Len(l_Expression)
		If (len_expression = 0) Then
			EvaluateExpression = 0
			Exit Function
		End If

		' Look for terms joined by + or -.
		Dim paren_level As Integer
		Dim new_level As Boolean
		Dim max_op_precedence As Precedence
		Dim last_paren As Integer = 0
		Dim pre_op_char As String
		Dim this_char As String
		Dim prev_char As String
		Dim this_op_index As Integer
		Dim i As Integer

		' Look for low precedence operators.
		Dim counting As Boolean = True
		paren_level = 0
		max_op_precedence = Precedence.None
		prev_char = ""
		For i = 0 To len_expression - 1
			this_char = l_Expression.Substring(i, 1)
			If i > 0 Then prev_char = l_Expression.Substring(i - 1, 1)
			new_level = False
			If this_char = " " Then
			ElseIf this_char = "(" Then
				paren_level = paren_level + 1
				new_level = True
			ElseIf this_char = ")" Then
				paren_level = paren_level - 1
				new_level = False
				If paren_level < 0 Then
					Throw New System.FormatException _
						("Too many close parentheses in '" & expression & "'")
				End If
			Else
				If paren_level = 0 Then
					pre_op_char = "^*/\%+-"
					this_op_index = pre_op_char.IndexOf(this_char)
					If this_op_index >= 0 Then
						new_level = True
						Select Case this_char
							Case "^"
								' A later operator replaces the chosen one when its rank is not
								' above the current one. Among operators of equal rank, the last
								' one wins, so "8-3-2" splits at the second minus and evaluates as
								' (8-3)-2 = 3.
								If max_op_precedence >= Precedence.Power Then max_op_precedence = Precedence.Power : last_paren = i
							Case "*", "/"
								If max_op_precedence >= Precedence.Times Then max_op_precedence = Precedence.Times : last_paren = i
							Case "\"
								If max_op_precedence >= Precedence.IntDiv Then max_op_precedence = Precedence.IntDiv : last_paren = i
							Case "%"
								If max_op_precedence >= Precedence.Modulus Then max_op_precedence = Precedence.Modulus : last_paren = i
							Case "+", "-"
								If Not counting Then
									If max_op_precedence >= Precedence.Plus Then
										' A "+" or "-" right after "e" or "d" belongs to a number
										' written in exponent form, such as "1e-5", and is not a
										' split point.
										If prev_char <> "e" AndAlso prev_char <> "d" Then
											max_op_precedence = Precedence.Plus : last_paren = i
										End If
									End If
								End If
						End Select
					End If
				End If
			End If
			counting = new_level
		Next i

		' check for unbalanced parentheses
		If paren_level <> 0 Then
			Throw New System.FormatException("Missing close parenthesis in '" & expression & "'")
		End If

		' Only a chosen operator leads into this block. A "+" or "-" case that does not return
		' falls through to the checks below.
		If max_op_precedence < Precedence.Factorial Then

			Dim subexp1 As String, subexp2 As String
			subexp1 = l_Expression.Substring(0, last_paren)
			subexp2 = l_Expression.Substring(last_paren + 1)
			Select Case l_Expression.Substring(last_paren, 1)
				Case "^"
					Return System.Math.Pow(EvaluateExpression(subexp1), EvaluateExpression(subexp2))
				Case "*"
					Return EvaluateExpression(subexp1) * EvaluateExpression(subexp2)
				Case "/"
					Return EvaluateExpression(subexp1) / EvaluateExpression(subexp2)
				Case "\"
					Return EvaluateExpression(subexp1) \ EvaluateExpression(subexp2)
				Case "%"
					Return EvaluateExpression(subexp1) Mod EvaluateExpression(subexp2)
				Case "+"
					If Not IsNothing(subexp1) Then
						If subexp1.Length > 0 Then
							If Not subexp1.EndsWith("e") AndAlso Not subexp1.EndsWith("d") Then Return EvaluateExpression(subexp1) + EvaluateExpression(subexp2)
						End If
					End If
				Case "-"
					If Not IsNothing(subexp1) Then
						If subexp1.Length > 0 Then
							If Not subexp1.EndsWith("e") AndAlso Not subexp1.EndsWith("d") Then Return EvaluateExpression(subexp1) - EvaluateExpression(subexp2)
						End If
					End If
			End Select
		End If


		' check for parentheses around the entire expression
		If l_Expression.StartsWith("(") And l_Expression.EndsWith(")") Then
			' remove parentheses and evaluate again
			Return EvaluateExpression(l_Expression.Substring(1, len_expression - 2))
		End If

		If l_Expression.StartsWith("-") Then
			Return -EvaluateExpression((l_Expression.Substring(1)))
		End If
		If l_Expression.StartsWith("+") Then
			Return EvaluateExpression(l_Expression.Substring(1))
		End If

		' look for functions, separating the name from the arguments
		' (arguments may be literal strings or identifiers; but not expressions)
		If (len_expression >= 5 And l_Expression.EndsWith(")")) Then
			Dim iParen As Integer = l_Expression.IndexOf("(")
			If iParen > 0 Then
				Dim sFunctionName As String = l_Expression.Substring(0, iParen)
				Dim sArguments$ = l_Expression.Substring(iParen + 1, len_expression - iParen - 2)

				Select Case sFunctionName.ToLower()
					Case "sin" : Return Math.Sin(EvaluateExpression(sArguments))
					Case "cos" : Return Math.Cos(EvaluateExpression(sArguments))
					Case "tan" : Return Math.Tan(EvaluateExpression(sArguments))
					Case "sqrt", "sqr" : Return Math.Sqrt(EvaluateExpression(sArguments))
					Case "factorial" : Return Factorial(EvaluateExpression(sArguments))
					Case "abs" : Return Math.Abs(EvaluateExpression(sArguments))
					Case "sgn" : Return Math.Sign(EvaluateExpression(sArguments))
					Case "ln", "log" : Return Math.Log(EvaluateExpression(sArguments))
					Case "log10" : Return Math.Log10(EvaluateExpression(sArguments))
					Case "exp" : Return Math.Exp(EvaluateExpression(sArguments))

				End Select
			End If
		End If

		' IsNumeric is very liberal, in what it allows
		' This a wrapper for Double.TryParse so we know that
		' the entire expression strictly forms a Double
		Try
			' A name not listed above falls through to this point, where parsing fails and the
			' error is reported as a FormatException.
			l_Expression = l_Expression.Replace(",", GetDelim).ToLower()
			Return Double.Parse(l_Expression)
		Catch Ex As System.Exception
			Throw New System.FormatException("Error evaluating '" & expression & "' as a constant.")
		End Try

	End Function


	Private Function Factorial(ByVal value As Double) As Double
		' CInt rounds, so any value with a fractional part fails this check and raises
		' ArgumentException.
		If CInt(value) <> value Then
			Throw New System.ArgumentException _
				("Parameter to Factorial function must be an integer " & _
				"in Factorial(" & Format(value) & ")")
		End If

		' iterate to compute result
		Dim result As Double = 1
		' Values of 1 or less, including 0 and negative integers, skip the loop and return 1. For
		' example, 4 gives 4*3*2 = 24.
		Do While value > 1
			result = result * value
			value = value - 1
		Loop

		' return the result
		Return result
	End Function

End Module
End Namespace
