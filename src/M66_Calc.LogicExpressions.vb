' Turns user-defined expression text into results: VariablesInUDE2 appends the type codes and
' positions of the variables named by an identifier to three parallel arrays, and PutBools reduces
' each brace-delimited condition in a formula. PutBools takes one "{...}" group at a time and runs
' alternating passes over it. In each pass, relational operators are switched from "." to ";"
' delimiters and reduced by DemountRelatExpress, then logical operators are reduced the same way
' by DemountLogicExpress. An operator between ";" is active; one set back to "." is dormant and
' waits for a later pass, so an operand still holding the other kind of operator is left until
' that kind has been reduced. Passes repeat until IsAllFinished reports the text done or ten
' passes run out.
Namespace Torlafen.Net
    Partial Module M66_Calc
        '================================================================================================
        Public Sub VariablesInUDE2(ByVal strTP As String, ByVal strID As String, ByVal blnToIdx As Boolean, ByRef VarTP() As String, ByRef VarPos() As Integer,
    ByRef VarPos2() As Integer)
            ' strPos receives the ":"-separated fields of the full identifier from LineDemount in
            ' the D/F2/E and F cases.
            Dim strPos() As String
            Dim intUB As Integer = UBound(VarTP)
            ' A single empty element counts as an empty list, so the first appended variable lands
            ' at index 0 rather than 1.
            If intUB = 0 AndAlso VarTP(0) = "" Then intUB = -1
            'VarPos2 is index to second variable (for Si - y coord.)
            '-------------------------------------------------------------------------------------
            Dim strFullID As String = strID
            Dim F As Integer = InStr(strID, ":")
            Dim strNames() As String
            ' Without a colon the identifier names one variable, and strTP picks its stored type
            ' code; e.g. "SP" is stored as "T" and any type starting with "@" as "V".
            If F = 0 Then
                '     ... this is single variable - not difference, trend or velocity...
                Dim strAddTP As String
                Select Case strTP
                    Case "SP"
                        strAddTP = "T"
                    Case "S"
                        strAddTP = "S"
                    Case "T"
                        strAddTP = "T"
                    Case "P"
                        strAddTP = "P"
                    Case "X"
                        strAddTP = "X"
                    Case "EPS"
                        strAddTP = "EPS"
                    Case "V"
                        strAddTP = "V"
                    Case Else
                        If Left$(strTP, 1) = "@" Then
                            strAddTP = "V"
                        ElseIf Left$(strTP, 1) = "&" Then
                            strAddTP = "T"
                        ElseIf Left$(strTP, 1) = "~" Then
                            strAddTP = "T"
                        ElseIf Left$(strTP, 1) = "#" Then
                            strAddTP = "V"
                        Else
                            ' An unrecognised type adds nothing and leaves all three arrays as
                            ' they were.
                            Exit Sub
                        End If
                End Select
                ' All three arrays grow together so that one index addresses the type, position
                ' and second position of the same variable.
                intUB = intUB + 1
                ReDim Preserve VarTP(intUB)
                ReDim Preserve VarPos(intUB)
                ReDim Preserve VarPos2(intUB)
                VarTP(intUB) = strAddTP
                ' With blnToIdx the identifier is resolved by GetVarPos; otherwise Val reads it as
                ' a number, so "12" gives 12.
                If blnToIdx Then
                    VarPos(intUB) = GetVarPos(strAddTP, strID, "")
                Else
                    VarPos(intUB) = Val(strID)
                End If
            Else
                ' Split at the first colon: for "3:7", strID becomes "3" and strID2 becomes "7".
                Dim strID2 As String = Mid$(strID, F + 1)
                strID = Left$(strID, F - 1)
                ' A colon-separated identifier whose type is not listed below appends nothing.
                Select Case strTP
                    ' Two-part identifiers append two entries, the first field under the first
                    ' type and the second field under the other; e.g. "WD2" with "3:7" and
                    ' blnToIdx False appends ("T",3) and ("X",7).
                    Case "WD1", "WE1"
                        intUB = intUB + 2
                        ReDim Preserve VarTP(intUB)
                        ReDim Preserve VarPos(intUB)
                        ReDim Preserve VarPos2(intUB)
                        VarTP(intUB - 1) = "P"
                        VarTP(intUB - 0) = "X"
                        If blnToIdx Then
                            VarPos(intUB - 1) = GetVarPos("P", strID, "")
                            VarPos(intUB - 0) = GetVarPos("X", strID2, "")
                        Else
                            VarPos(intUB - 1) = Val(strID)
                            VarPos(intUB - 0) = Val(strID2)
                        End If
                    Case "WD2", "WE2"
                        intUB = intUB + 2
                        ReDim Preserve VarTP(intUB)
                        ReDim Preserve VarPos(intUB)
                        ReDim Preserve VarPos2(intUB)
                        VarTP(intUB - 1) = "T"
                        VarTP(intUB - 0) = "X"
                        If blnToIdx Then
                            VarPos(intUB - 1) = GetVarPos("T", strID, "")
                            VarPos(intUB - 0) = GetVarPos("X", strID2, "")
                        Else
                            VarPos(intUB - 1) = Val(strID)
                            VarPos(intUB - 0) = Val(strID2)
                        End If
                    Case "WD3", "WE3"
                        intUB = intUB + 2
                        ReDim Preserve VarTP(intUB)
                        ReDim Preserve VarPos(intUB)
                        ReDim Preserve VarPos2(intUB)
                        VarTP(intUB - 1) = "T"
                        VarTP(intUB - 0) = "P"
                        If blnToIdx Then
                            VarPos(intUB - 1) = GetVarPos("T", strID, "")
                            VarPos(intUB - 0) = GetVarPos("P", strID2, "")
                        Else
                            VarPos(intUB - 1) = Val(strID)
                            VarPos(intUB - 0) = Val(strID2)
                        End If
                    Case "WD4", "WD5", "WE4", "WE5"
                        intUB = intUB + 2
                        ReDim Preserve VarTP(intUB)
                        ReDim Preserve VarPos(intUB)
                        ReDim Preserve VarPos2(intUB)
                        VarTP(intUB - 1) = "T"
                        VarTP(intUB - 0) = "P"
                        If blnToIdx Then
                            VarPos(intUB - 1) = GetVarPos("T", strID, "")
                            VarPos(intUB - 0) = GetVarPos("P", strID2, "")
                        Else
                            VarPos(intUB - 1) = Val(strID)
                            VarPos(intUB - 0) = Val(strID2)
                        End If
                    Case "D", "F2", "E"
                        ' strNames is offset so that strNames(count-1) maps strPos(3), strPos(4)
                        ' and strPos(5) to "T", "P" and "X".
                        strNames = {"", "", "T", "P", "X"}
                        LineDemount(strFullID, strPos, ":", "")
                        intUB = intUB + 3
                        ReDim Preserve VarTP(intUB)
                        ReDim Preserve VarPos(intUB)
                        ReDim Preserve VarPos2(intUB)
                        ' Sizing strPos to index 5 lets the loop read fields 3 to 5 even when the
                        ' identifier has fewer fields; missing ones count as empty.
                        ReDim Preserve strPos(5)
                        VarTP(intUB - 2) = ""
                        VarTP(intUB - 1) = ""
                        VarTP(intUB - 0) = ""
                        VarPos(intUB - 2) = 0
                        VarPos(intUB - 1) = 0
                        VarPos(intUB - 0) = 0
                        ' Three slots are reserved after the existing entries; n0 is the first of
                        ' them.
                        Dim n0 As Integer = intUB - 2
                        Dim n1 As Integer = intUB
                        Dim count As Integer = 2
                        Dim m As Integer = -1
                        ' intUB serves only as the loop counter here; count walks 3, 4, 5 and m
                        ' counts filled fields, so empty fields are skipped and the rest packed
                        ' from n0, e.g. fields "2", "", "9" give ("T",2) and ("X",9).
                        For intUB = n0 To n1
                            count = count + 1
                            If strPos(count) <> "" Then
                                m = m + 1
                                VarTP(n0 + m) = strNames(count - 1)
                                If blnToIdx Then
                                    VarPos(n0 + m) = GetVarPos(VarTP(n0 + m), strPos(count), "")
                                Else
                                    VarPos(n0 + m) = Val(strPos(count))
                                End If
                            End If
                        Next
                        ' Trim the unused reserved slots; if no field was filled, m is -1 and the
                        ' arrays return to their previous length.
                        ReDim Preserve VarTP(n0 + m)
                        ReDim Preserve VarPos(n0 + m)
                        ReDim Preserve VarPos2(n0 + m)
                    Case "F"
                        ' Same scheme as the D/F2/E case shifted one field left: strPos(2),
                        ' strPos(3) and strPos(4) give "T", "P" and "X".
                        strNames = {"", "T", "P", "X"}
                        LineDemount(strFullID, strPos, ":", "")
                        intUB = intUB + 3
                        ReDim Preserve VarTP(intUB)
                        ReDim Preserve VarPos(intUB)
                        ReDim Preserve VarPos2(intUB)
                        ReDim Preserve strPos(4)
                        VarTP(intUB - 2) = ""
                        VarTP(intUB - 1) = ""
                        VarTP(intUB - 0) = ""
                        VarPos(intUB - 2) = 0
                        VarPos(intUB - 1) = 0
                        VarPos(intUB - 0) = 0
                        Dim n0 As Integer = intUB - 2
                        Dim n1 As Integer = intUB
                        Dim count As Integer = 1
                        Dim m As Integer = -1
                        For intUB = n0 To n1
                            count = count + 1
                            If strPos(count) <> "" Then
                                m = m + 1
                                VarTP(n0 + m) = strNames(count - 1)
                                If blnToIdx Then
                                    VarPos(n0 + m) = GetVarPos(VarTP(n0 + m), strPos(count), "")
                                Else
                                    VarPos(n0 + m) = Val(strPos(count))
                                End If
                            End If
                        Next
                        ReDim Preserve VarTP(n0 + m)
                        ReDim Preserve VarPos(n0 + m)
                        ReDim Preserve VarPos2(n0 + m)
                    ' Only the part after the colon is used, as one "T" variable.
                    Case "EM"
                        intUB = intUB + 1
                        ReDim Preserve VarTP(intUB)
                        ReDim Preserve VarPos(intUB)
                        ReDim Preserve VarPos2(intUB)
                        VarTP(intUB) = "T"
                        If blnToIdx Then
                            VarPos(intUB) = GetVarPos(VarTP(intUB), strID2, "")
                        Else
                            VarPos(intUB) = Val(strID2)
                        End If
                    ' One "C" entry carries two positions: VarPos from the first field looked up
                    ' as "S", VarPos2 from both fields looked up as "C".
                    Case "C"
                        intUB = intUB + 1
                        ReDim Preserve VarTP(intUB)
                        ReDim Preserve VarPos(intUB)
                        ReDim Preserve VarPos2(intUB)
                        VarTP(intUB) = "C"
                        If blnToIdx Then
                            VarPos(intUB) = GetVarPos("S", strID, "")
                            VarPos2(intUB) = GetVarPos("C", strID, strID2)
                        Else
                            VarPos(intUB) = Val(strID)
                            VarPos2(intUB - 0) = Val(strID2)
                        End If
                End Select
            End If
        End Sub
        '================================================================================================
        Public Function PutBools(ByVal strFormula As String, ByRef ErrNum As Integer) As String
            Dim n0 As Integer
            Dim n1 As Integer
            Dim strPar As String
            Dim strTrue As String = ""
            Dim success As Boolean
            Dim count As Integer
            Dim strConstr As String
            Dim strRes As String
            ' ErrNum ends as -14 when a group cannot be finished in ten passes; otherwise it holds
            ' the code left by the last Demount call, or 0 if none ran.
            ErrNum = 0
            strFormula = UCase$(Trim$(strFormula))
            Do While True
                ' n0 and n1 are the group's bounds in strFormula, used below to splice the result
                ' back; with no group left the formula is finished and returned.
                strPar = GetDeepSubstring(strFormula, "{", "}", n0, n1)
                If strPar = "" Then Return (strFormula)
                strConstr = "(" & strPar & ")"
                StandardOpers(strConstr)
                success = False
                ' Each pass reduces what can be reduced now; operators made dormant because an
                ' operand still held the other kind are retried on the next pass, hence several
                ' passes.
                For count = 1 To 10
                    strTrue = strConstr
                    ' Relational operators are made active by switching their delimiters from "."
                    ' to ";", which is the marker DemountRelatExpress searches for.
                    ChangeRelatDelims(strTrue, ".", ";")
                    success = IsAllFinished(strTrue)
                    If success Then Exit For
                    ' DemountRelatExpress returns "" when no active operator is found or an
                    ' operand search fails; each non-empty result replaces strTrue.
                    Do While True
                        strRes = DemountRelatExpress(strTrue, ErrNum)
                        If strRes = "" Then Exit Do
                        strTrue = strRes
                    Loop
                    ' Relational operators go back to dormant before logical ones are activated,
                    ' so the two kinds never share the ";" marker in one step.
                    ChangeRelatDelims(strTrue, ";", ".")
                    ChangeLogicDelims(strTrue, ".", ";")
                    Do While True
                        strRes = DemountLogicExpress(strTrue, ErrNum)
                        If strRes = "" Then Exit Do
                        strTrue = strRes
                    Loop
                    ChangeLogicDelims(strTrue, ";", ".")
                    ' The pass result is the input of the next pass.
                    strConstr = strTrue
                Next
                ' Only an error-free but unfinished group gives -14, which stops processing and
                ' returns the formula with that group's braces still in place; a nonzero code from
                ' a Demount call does not stop the splice.
                If ErrNum = 0 Then
                    If success = False Then
                        ErrNum = -14
                        Exit Do
                    End If
                End If
                ' Splice: text before position n0, the reduced group in parentheses, then text
                ' from position n1 on; with these braces gone the next search finds another group.
                strConstr = Left$(strFormula, n0 - 1) & "("
                strConstr = strConstr & strTrue & ")"
                strConstr = strConstr & Mid$(strFormula, n1)
                strFormula = strConstr
            Loop
            Return (strFormula)
        End Function
        '================================================================================================
        Public Function DemountRelatExpress(ByRef strRelation As String, ByRef ErrNum As Integer) As String
            ' Returns the rewritten text, which is also left in strRelation, or "" when no active
            ' operator was found or an operand could not be located.
            ErrNum = 0
            If strRelation = "" Then Return ("")
            Dim strPart As String
            Dim startA As Integer
            Dim endA As Integer
            Dim startB As Integer
            Dim endB As Integer
            Dim partA As String
            Dim partB As String
            Dim n0 As Integer
            Dim n1 As Integer
            ' strPart is the active operator text between the pair of ";" at positions n0 and n1;
            ' a zero position means no pair was found.
            strPart = GetSubstring2(strRelation, ";", n0, n1)
            If strPart = "" Or n0 * n1 = 0 Then Return ("")
            Do While True
                ' Preset to -4 so that a failed operand search returns "" with that code.
                ErrNum = -4
                FindLeftPart(strRelation, n0, n1, partA, startA, endA, ErrNum)
                If ErrNum <> 0 Then Return ("")
                If partA = "" Then Return ("")
                FindRightPart(strRelation, n0, n1, partB, startB, endB, ErrNum)
                If ErrNum <> 0 Then Return ("")
                If partA = "" Then Return ("")
                Dim strPartA As String = ""
                Dim strPartB As String = ""
                ' An operand that still holds a dormant logical operator is not reduced now:
                ' strPartA stays "" and this operator is deferred.
                If Not IsLogicPresent(partA, ".") Then
                    Dim strOnePart1 As String = partA
                    ' An operand without its own active operator is already a value; one that has
                    ' one is reduced first by recursion.
                    Dim strOnePart2 As String = GetSubstring2(strOnePart1, ";", 0, 0)
                    If strOnePart2 = "" Then
                        ErrNum = 0
                        strPartA = partA
                    Else
                        strPartA = DemountRelatExpress(partA, ErrNum)
                    End If
                    ' If the recursion failed, the operand is treated as unresolved.
                    If ErrNum = 0 Then
                        partA = strPartA
                    Else
                        strPartA = ""
                    End If
                End If
                If Not IsLogicPresent(partB, ".") Then
                    Dim strOnePart3 As String = partB
                    Dim strOnePart4 As String = GetSubstring2(strOnePart3, ";", 0, 0)
                    If strOnePart4 = "" Then
                        ErrNum = 0
                        strPartB = partB
                    Else
                        strPartB = DemountRelatExpress(partB, ErrNum)
                    End If
                    If ErrNum = 0 Then
                        partB = strPartB
                    Else
                        strPartB = ""
                    End If
                End If
                ' With neither operand resolved, the two ";" become "." so this operator turns
                ' dormant and the next search moves past it instead of finding it again.
                If strPartA = "" And strPartB = "" Then
                    Mid$(strRelation, n0, 1) = "."
                    Mid$(strRelation, n1, 1) = "."
                ElseIf strPartA = "" Then
                    strRelation = Left$(strRelation, n0 - 1) & "." & strPart & "." & partB & Mid$(strRelation, n1 + endB + 1)
                ElseIf strPartB = "" Then
                    strRelation = Left$(strRelation, startA - 1) & partA & "." & strPart & "." & Mid$(strRelation, startB + n1)
                Else
                    ' Both resolved: GetLogicVal computes the operator's value on the two
                    ' operands, and that value replaces the whole span from startA to the end of
                    ' partB.
                    Dim strVal As String = GetLogicVal(strPart, partA, partB, ErrNum, "")
                    ' Parentheses are added only when neither neighbour of the span is already a
                    ' parenthesis.
                    If Mid$(strRelation, startA - 1, 1) <> "(" And Mid$(strRelation, n1 + endB + 1, 1) <> ")" Then
                        strVal = "(" & strVal & ")"
                    End If
                    strRelation = Left$(strRelation, startA - 1) & strVal & Mid$(strRelation, n1 + endB + 1)
                End If
                ' Search again in the rewritten text; the loop ends when no active operator is
                ' left.
                strPart = GetSubstring2(strRelation, ";", n0, n1)
                If strPart = "" Or n0 * n1 = 0 Then Exit Do
            Loop
            Return (strRelation)
        End Function
        '================================================================================================
        Public Function DemountLogicExpress(ByRef strRelation As String, ByRef ErrNum As Integer) As String
            ' Same scheme as DemountRelatExpress with the roles swapped: active logical operators
            ' are reduced, and an operand holding a dormant relational operator is deferred.
            ErrNum = 0
            If strRelation = "" Then Return ("")
            Dim strPart As String
            Dim startA As Integer
            Dim endA As Integer
            Dim startB As Integer
            Dim endB As Integer
            Dim partA As String
            Dim partB As String
            Dim n0 As Integer
            Dim n1 As Integer
            Dim strVal As String
            strPart = GetSubstring2(strRelation, ";", n0, n1)
            If strPart = "" Or n0 * n1 = 0 Then Return ("")
            Do While True
                ErrNum = -4
                FindLeftPart(strRelation, n0, n1, partA, startA, endA, ErrNum)
                If ErrNum <> 0 Then Return ("")
                If partA = "" Then Return ("")
                FindRightPart(strRelation, n0, n1, partB, startB, endB, ErrNum)
                If ErrNum <> 0 Then Return ("")
                If partA = "" Then Return ("")
                Dim strPartA As String = ""
                Dim strPartB As String = ""
                ' An operand still holding a dormant relational operator keeps strPartA empty,
                ' which defers this logical operator to a later pass.
                If Not IsRelatPresent(partA, ".") Then
                    Dim strOnePart1 As String = partA
                    Dim strOnePart2 As String = GetSubstring2(strOnePart1, ";", 0, 0)
                    If strOnePart2 = "" Then
                        ErrNum = 0
                        strPartA = partA
                    Else
                        strPartA = DemountLogicExpress(partA, ErrNum)
                    End If
                    If ErrNum = 0 Then
                        partA = strPartA
                    Else
                        strPartA = ""
                    End If
                End If
                If Not IsRelatPresent(partB, ".") Then
                    Dim strOnePart3 As String = partB
                    Dim strOnePart4 As String = GetSubstring2(strOnePart3, ";", 0, 0)
                    If strOnePart4 = "" Then
                        ErrNum = 0
                        strPartB = partB
                    Else
                        strPartB = DemountLogicExpress(partB, ErrNum)
                    End If
                    If ErrNum = 0 Then
                        partB = strPartB
                    Else
                        strPartB = ""
                    End If
                End If
                ' Neither operand resolved: the delimiters turn to "." so this operator becomes
                ' dormant and is skipped by the next search.
                If strPartA = "" And strPartB = "" Then
                    Mid$(strRelation, n0, 1) = "."
                    Mid$(strRelation, n1, 1) = "."
                ElseIf strPartA = "" Then
                    strRelation = Left$(strRelation, n0 - 1) & "." & strPart & "." & partB & Mid$(strRelation, n1 + endB + 1)
                ElseIf strPartB = "" Then
                    strRelation = Left$(strRelation, startA - 1) & partA & "." & strPart & "." & Mid$(strRelation, startB + n1)
                Else
                    ' Both operands resolved: the computed value replaces the
                    ' operand-operator-operand span.
                    strVal = GetLogicVal(strPart, partA, partB, ErrNum, "")
                    ' Unlike the relational case, the value is parenthesised whenever it does not
                    ' already start with "(".
                    If Left$(strVal, 1) <> "(" Then
                        strVal = "(" & strVal & ")"
                    End If
                    strRelation = Left$(strRelation, startA - 1) & strVal & Mid$(strRelation, n1 + endB + 1)
                End If
                ' The loop ends once no ";"-delimited operator remains in the rewritten text.
                strPart = GetSubstring2(strRelation, ";", n0, n1)
                If strPart = "" Or n0 * n1 = 0 Then Exit Do
            Loop
            Return (strRelation)
        End Function
    End Module
End Namespace
