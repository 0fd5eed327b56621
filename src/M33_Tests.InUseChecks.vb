Namespace Torlafen.Net
Partial Module M33_Tests
    '********************************************************************************
    'This module contains functions to check if a variable is inside a formula or not
    '********************************************************************************

    '=== check if variable is used inside an expression, given position
    Function IsInUDE4(strFormula As String, VarTP As String, VarPos As Integer) As Boolean
        Dim k As Integer
        Dim p As Integer
        Dim x As String = ""
        Dim y As String = ""
        Dim z(-1) As String
        '
        IsInUDE4 = True
        p = 0
        Do
            ' Drops the text up to the position p returned by the previous GetSubstring call. p
            ' starts at 0, so the first pass keeps the whole formula.
            strFormula = Mid(strFormula, p + 1)
            x = GetSubstring(strFormula, "[PSEN<", ">]", k, p)
            LineDemount(x, z, ":", "")
            ' Pads the split fields up to index 6 so the slot tests below never index past the
            ' array when a token has fewer parts.
            ReDim Preserve z(6)
            ' Str puts a leading blank before a positive number, and Trim removes it so "5"
            ' compares equal to the field text.
            y = Trim(Str(VarPos))

            Select Case VarTP

                Case "S"
                    ' For a stream, a component reference also counts when its second field holds
                    ' the stream position, so a composition of that stream marks it as used.
                    If z(1) = "S" And z(2) = y Then Exit Function
                    If z(4) = "S" And z(5) = y Then Exit Function
                    If z(1) = "C" And z(2) = y Then Exit Function
                    If z(4) = "C" And z(5) = y Then Exit Function
                Case "C"
                    ' For a component the position is in the third field of a slot. Fields 1 to 3
                    ' and 4 to 6 form two slots of one token, and each slot is tested on its own.
                    If z(1) = "C" And z(3) = y Then Exit Function
                    If z(4) = "C" And z(6) = y Then Exit Function
                Case "N"
                    If z(1) = "NR" And z(2) = y Then Exit Function
                    If z(4) = "NR" And z(5) = y Then Exit Function
                Case "R"
                    If z(1) = "NR" And z(3) = y Then Exit Function
                    If z(4) = "NR" And z(6) = y Then Exit Function
                Case Else
                    If z(1) = VarTP And z(2) = y Then Exit Function
                    If z(4) = VarTP And z(5) = y Then Exit Function
            End Select
        Loop While x <> ""
        '
        IsInUDE4 = False
    End Function
    '= is variable in UD expression (when not known tank or component)
    Function IsInUDE5(strFormula As String,
                        VarTP As String,
                        FuncTP As String,
                        VarPos As Integer) As Boolean
        Dim x, y, w, uType As String
        Dim a As Integer
        Dim z As String
        Dim uPos As Integer
        Dim uq As Integer
        Dim ut As Integer
        '
        uType = ""
        IsInUDE5 = False
        y = strFormula
        ' Takes the second character of FuncTP, so FuncTP must be at least two characters long or
        ' Substring throws. If the character is none of the four below, uType stays empty.
        Dim fChar As String = FuncTP.Substring(1, 1)
        Do
            a = InStr(1, y, FuncTP, CompareMethod.Binary)
            ' When no further occurrence of FuncTP is found, the search ends and returns False.
            If a = 0 Then Exit Function
            y = Strings.Mid(y, a)
            x = GetSubstring(y, "<", ">", ut, uq)
            w = GetSubstring(y, FuncTP, "<", 0, 0)

            Select Case fChar
                Case "@"
                    uType = "TANK"
                Case "&"
                    uType = "DENS"
                Case "~"
                    uType = "VISC"
                Case "#"
                    uType = "AUX"
            End Select
            '
            z = GetStrapVarType(w, uType, True)
            ' MF and HF are mapped to S so that these kinds match a stream search.
            If z = "MF" Then z = "S"
            If z = "HF" Then z = "S"
            If VarTP = z Then
                uPos = Val(x)
                If uPos = VarPos Then
                    IsInUDE5 = True
                    Exit Function
                End If
            End If
            ' Cuts the text at the position GetSubstring returned before the next InStr searches
            ' again.
            y = Mid(y, ut)
        Loop
        '
    End Function

    '= check if an item is inside a group
    'Purpose:
    '   Check if an item is inside a group
    'Input:
    '   QTP                 - item to search TP     - I -
    '   QID                 - item to search ID     - I -
    '   CID                 - item to search Comp   - I -
    '   MembPos             - member position found - O -
    '
    Function IsInGrp(GroupPos As Integer,
                        QTP As String,
                        QID As String,
                        CID As String,
                        Optional ByRef MembPos As Integer = 0) As Boolean
        Dim u, n As Integer
        '
        IsInGrp = False                         'assume failure
        '
        If GroupPos < 1 Then Exit Function      'no group
        If Trim(QTP) = "" Then Exit Function    'strange
        n = GetNGM(GroupPos)                    'group membership cnt
        '
        '§ Exit if no check is required
        '
        If Trim(QTP + QID + CID) = "" Then Exit Function
        '
        '§ Check the group for the given item
        '
        MembPos = 0
        For u = 1 To n
            ' Member fields are 0 type, 1 ID and 2 component. Only members of the searched type
            ' are compared, and the first match wins.
            If BDT.Group.Memb(GroupPos, u, 0) <> QTP Then Continue For
            Select Case QTP                         'based on item type
                Case "C", "RE"                      'composition/reaction
                    ' For type C or RE with neither ID nor component given, the first member of
                    ' that type ends the search with False and leaves MembPos at 0.
                    If QID = "" And CID = "" Then Exit Function
                    ' When both values are given, both must match. Otherwise only the one given
                    ' field is compared.
                    If QID <> "" And CID <> "" Then 'all values are given
                        If BDT.Group.Memb(GroupPos, u, 1) <> QID Then Continue For 'id check
                        If BDT.Group.Memb(GroupPos, u, 2) <> CID Then Continue For 'comp check
                        MembPos = u                                     'yes, the search item (valve) is inside the group
                        Exit For                                        'and group scan complete
                    End If
                    If QID <> "" Then                   'only valve id is given
                        If BDT.Group.Memb(GroupPos, u, 1) <> QID Then Continue For 'id check
                        MembPos = u                                     'yes, the search item (valve) is inside the group
                        Exit For                                        'and group scan complete
                    End If
                    If CID <> "" Then                   'only comp name is given
                        If BDT.Group.Memb(GroupPos, u, 2) <> CID Then Continue For 'comp check
                        MembPos = u                                     'yes, the search item (valve) is inside the group
                        Exit For                                        'and group scan complete
                    End If
                    '
                Case Else                               'other types
                    If BDT.Group.Memb(GroupPos, u, 1) <> QID Then Continue For '
                    MembPos = u                                         'yes, the search item (valve) is inside the group
                    Exit For                                            'and group scan complete
            End Select
            '
        Next
        IsInGrp = (MembPos > 0)
    End Function
    '= check if a stream is inside a yield bundle
    '
    'Purpose:
    '   Check if a stream is inside a yield bundle
    'Input:
    '   QTP                 - item to search TP     - I -
    '   QID                 - item to search ID     - I -
    '   CID                 - item to search Comp   - I -
    '   MembPos             - member position found - O -
    '
    Function IsInYld(YieldPos As Integer,
                        QTP As String,
                        QID As String,
                        CID As String,
                        ByRef MembPos As Integer) As Boolean
        Dim u, n As Integer
        '
        IsInYld = False                                 'assume failure
        If YieldPos < 1 Then Exit Function              'no group
        ' Only type N is accepted, which is why the Select below has just that case. Other types
        ' return False and leave MembPos untouched.
        If Trim(QTP) <> "N" Then Exit Function          'wrong usage
        n = GetNYM(YieldPos)                            'group membership cnt
        MembPos = 0
        '
        '§ Check the yield bundle for the given item
        '
        For u = 1 To n
            If BDT.Yield.Memb(YieldPos, u, 0) <> QTP Then Continue For 'n or fully ignored
            Select Case QTP                             'based on item type
                Case "N"
                    If BDT.Yield.Memb(YieldPos, u, 1) <> QID Then Continue For  '
                    MembPos = u                         'yes, the search item is inside the group
                    Exit For                            'and group scan complete
            End Select
            '
        Next
        IsInYld = (MembPos > 0)
    End Function
    '= check if a variable is declared as given component or reaction

    'Input:  - i           - component position      - I -
    'Input:  - VarTP       - variable type          - I -
    'Input:  - VarPos      - variable position      - I -
    '
    '
    Function IsInComp(i As Integer, VarTP As String, VarPos As Integer) As Boolean
        ' = True if the Var is involved in that component definitions
        Dim j As Integer
        '
        IsInComp = True
        ' Only valves are searched, and every other type returns False.
        Select Case VarTP                   'variable type
            Case "V"                        'a valve
                With BDT.C
                    ' NEC may be stored negative, and its absolute value is the count of action
                    ' entries.
                    For j = 1 To Math.Abs(.NEC(i)) 'check it in the valve action defn
                        ' The token includes the closing ">]", so position 1 does not match
                        ' "[V<12>]". Concatenating an Integer adds no leading blank.
                        If InStr(1, .ECX(i, j), "[V<" & VarPos & ">]") > 0 Then Exit Function
                    Next j
                    If InStr(1, .CHL(i), "[V<" & VarPos & ">]") > 0 Then Exit Function
                End With
        End Select
        IsInComp = False
    End Function
    '= check if a variable is declared as given component or reaction
    Function IsInReac(i As Integer, VarTP As String, VarPos As Integer) As Boolean
        ' = True if the Var is involved in that component definitions
        'Input:  - i           - component (reaction) position     - I -
        '        - VarTP       - variable type                    - I -
        '        - VarPos      - variable position                - I -
        Dim j As Integer
        '
        IsInReac = True
        Select Case VarTP                   'variable type
            Case "V"                        'a valve
                With BDT
                    ' The stoichiometry row has one column per component, up to BDT.C.n.
                    For j = 1 To .C.n       'stoichiometry defn
                        If .Reac.SCA(i, j) = VarPos Then Exit Function
                    Next j
                    If .Reac.HeatA(i) = VarPos Then Exit Function 'heat definition checked
                End With
        End Select
        '
        IsInReac = False
        '
    End Function
    '= check if a variable is declared as given function
    Function IsInFunc(i As Integer, VarTP As String, VarPos As Integer) As Boolean
        ' = True if the Var is involved in that function definitions
        'Input:  - i           - position                 - I -
        '        - VarTP       - variable type            - I -
        '        - VarPos      - variable position        - I -
        Dim j As Integer
        '
        IsInFunc = True
        Select Case VarTP                   'variable type
            Case "V"                        'a valve
                With BDT.F                  'UD function
                    ' A function has four argument slots, and each holds a variable position.
                    For j = 1 To 4          'all arguments
                        If .CoefA(i, j) = VarPos Then Exit Function
                    Next j
                End With
        End Select
        '
        IsInFunc = False
        '
    End Function
    '= return true if variable is forced to some value
    Function IsFixedVar(VarTP As String, i As Integer, j As Integer) As Boolean
        Dim Grou As String
        '
        IsFixedVar = True
        Select Case VarTP 'check var type
            Case "S" : Grou = BDT.Strm.Tp(i)
            ' A component entry is addressed with BDT.MS(i) as the row and j as the column.
            Case "C" : Grou = BDT.C.Tp(BDT.MS(i), j)
            Case "T" : Grou = BDT.T.Tp(i)
            Case "P" : Grou = BDT.P.Tp(i)
            Case "X" : Grou = BDT.X.Tp(i)
            Case "EPS" : Grou = BDT.Eps.Tp(i)
            Case "V" : Grou = BDT.A.Tp(i)
            ' Unknown types are treated as not fixed.
            Case Else
                IsFixedVar = False
                Exit Function
        End Select
        ' Only the first character of the type code decides. The variable is fixed when it is
        ' ValTP.f or ValTP.z.
        Grou = Left(Grou, 1)
        IsFixedVar = (Grou = ValTP.f) Or (Grou = ValTP.z)
        '
    End Function

    '************************************************************************************
    '**   Check if U.M. Input is electing a proper string as variable type or not      ***
    '************************************************************************************
    '= check if the variable type is a ValueType of the UM element

    '
    Function IsValTpProper(Tp As String) As Boolean
        'return true if passed var type is proper
        IsValTpProper = True
        'Memorize and Treat the variable
        Tp = UCase(Trim(Tp))
        ' Tp is passed by value, so the trimming and upper-casing above do not change the caller's
        ' string.
        Select Case Tp
            Case ValTP.M, ValTP.n, ValTP.f, ValTP.z 'proper
                Exit Function
            Case Else
                Exit Select
        End Select
        IsValTpProper = False
    End Function

    '*****************************************************
    '**  Check if variable is used as an UD Parameter  ***
    '*****************************************************


    Function IsInImpRef(strVarTP As String,
                           VarPos As Integer,
                           ByRef Mess As String,
                           Optional ShowInfo As Boolean = True) As Boolean
        Dim i, Tg As Integer
        Dim sq As String
        Dim SrcID() As String = {}
        Dim TagNm() As String = {}
        Dim RatePos() As Integer = {}
        Dim ConcPos() As Integer = {}
        Dim VarTP() As String = {}
        Dim Tp() As String = {}
        Dim MUnit() As String = {}
        Dim MinVal() As String = {}
        Dim LastVal() As String = {}
        Dim MasterTag() As String = {}
        Dim MValue() As Double = {}
        Dim RValue() As Double = {}
        Dim EValue() As Double = {}

        '
        '§ Count the ID tags in the given formula & normalize
        '
        Mess = ""
        Tg = RetrieveITagParams(SrcID, TagNm, RatePos, ConcPos, VarTP, Tp,
                                MValue, RValue, EValue, MUnit, False,
                                MinVal, LastVal, MasterTag)
        ' VarTP and RatePos must be filled in step with MasterTag, since the same index i is used for all
        ' three.
        For i = 0 To UBound(MasterTag)
            'normalization of the refences
            sq = Trim(MasterTag(i) & "")       'fully normalized formula
            sq = ConvertReferences(sq, True)
            'empty
            If sq = "" Then Continue For
            If IsInUDE(sq, strVarTP, VarPos, 0) Then
                'if UD Params are used let the user know
                'see error 2128
                If ShowInfo Then
                    Mess = Msg(2128, -1) & ": "
                    Mess = Mess + GetVarTypeDesc(VarTP(i), RatePos(i))
                    Mess = Mess & vbCrLf & Msg(422, -1)
                    ShowError(Mess, GetVarTypeDesc(strVarTP, VarPos) & ":")
                    ' With ShowInfo, the first hit is shown and returned at once, and Mess keeps
                    ' the shown text as it is.
                    Return True
                Else
                    'no ShowError, only collect the descriptions
                    Dim szDesc As String = GetVarDesc(VarTP(i), RatePos(i), 0)
                    If szDesc = "" Then szDesc = "(" & VarTP(i) & ")"
                    ' Without ShowInfo, every hit adds two fields, each led by ";". For example,
                    ' two hits give ";TypeA;DescA;TypeB;DescB".
                    Mess = Mess & ";" & GetVarTypeDesc(VarTP(i), RatePos(i))
                    Mess = Mess & ";" & szDesc

                End If

            End If
        Next i

        'everything is fine

        If Mess = "" Then IsInImpRef = False Else IsInImpRef = True

        ' Drops the leading ";" so two hits give "TypeA;DescA;TypeB;DescB".
        Mess = Mid(Mess, 2)
        Return IsInImpRef
    End Function

    '===========================================================
    '***** check if a reac node is not involved in reactions ***
    Function IsRNodeFree(NodePos As Integer, Optional ToShowMess As Boolean = True) As Boolean
        Dim i, RNodePos As Integer
        '
        IsRNodeFree = True 'initially true
        '
        If IsReacNode(NodePos, RNodePos) Then 'this is a reactive node
            '
            'On the UDE(s)
            '
            With BDT.UDE
                For i = 1 To .n
                    ' Rate expressions refer to the node through its reaction node position
                    ' with type N, not through NodePos.
                    If IsInUDE(.Body(i), "N", RNodePos, 0) Then
                        If ToShowMess Then
                            'error message : " has a rate expression attached !"
                            ShowError(Msg(1237, -1) & " '" & BDT.UDE.ID(i) & "' !" & vbCrLf & Msg(422, -1), BDT.Node.ID(NodePos) & ":")
                        End If
                        ' The first UDE hit returns at once, so the group check is skipped.
                        Return False
                    End If
                Next
            End With
            '
            '§ In the groups
            With BDT.Group
                For i = 1 To .n
                    ' Reaction members hold the node position as trimmed text in the ID field and
                    ' leave the component empty. Only the first group found is reported.
                    If IsInGrp(i, "RE", Trim(NodePos.ToString), "", 0) Then
                        If ToShowMess Then
                            'has a chemical reaction contained in group
                            ShowError(Msg(466, -1) & " '" & BDT.Group.ID(i) & "' !" & vbCrLf & Msg(422, -1), BDT.Node.ID(NodePos) & ":")
                        End If
                        IsRNodeFree = False
                        Exit For
                    End If
                Next i
            End With
        End If

    End Function

    '
    '= check if a name is unique given its type (TP) and position (Pos)
    ' If true unique and position() same name already exists, but
    ' the position is different
    Function IsNameUnique(TheName As String, CurTP As String, CurPos As Integer, ShowMessage As Boolean) As Boolean
        Dim k As Integer
        Dim x As String
        '
        IsNameUnique = True         'assume it is unique
        k = 0
        Select Case CurTP
            Case "S" : k = GetVectorIdx(1, TheName, BDT.Strm.ID)
            Case "E" : k = GetVectorIdx(1, TheName, BDT.Exch.ID)
            Case "N" : k = GetVectorIdx(1, TheName, BDT.Node.ID)
                ' The node name ENVIRON, in any letter case, is always rejected, even when no node
                ' has it yet.
                If UCase(TheName) = UCase("ENVIRON") Then GoTo SkipSame
            Case "G" : k = GetVectorIdx(1, TheName, BDT.Group.ID)
            Case "Y" : k = GetVectorIdx(1, TheName, BDT.Yield.ID)
            Case "C" : k = GetVectorIdx(1, TheName, BDT.C.ID)
            Case "R" : k = GetVectorIdx(1, TheName, BDT.Reac.ID)
            Case "F" : k = GetVectorIdx(1, TheName, BDT.F.ID)
            Case "T" : k = GetVectorIdx(1, TheName, BDT.T.ID)
            Case "P" : k = GetVectorIdx(1, TheName, BDT.P.ID)
            Case "X" : k = GetVectorIdx(1, TheName, BDT.X.ID)
            Case "EPS" : k = GetVectorIdx(1, TheName, BDT.Eps.ID)
            Case "V" : k = GetVectorIdx(1, TheName, BDT.A.ID)
            Case "SRC" : k = GetVectorIdx(1, TheName, src.ID)
            Case "I"
                Dim strxAttachments(0, 0) As String
                FillImageArray("IMAG", strxAttachments)
                ' Adds 1 so the 0-based array index compares with the 1-based positions used by
                ' CurPos.
                k = GetArrayIdx(0, TheName, strxAttachments, 0) + 1
                ReDim strxAttachments(0, 0)

            Case "VARI"
                ' Type VARI is never checked and always counts as unique.
                Exit Function
            ' For an unknown type k stays 0, so after the beep the name is reported unique.
            Case Else : ErrBeep()
        End Select
        If k < 1 Then Exit Function         'not found
        ' A match at the object's own position means the object keeps its own name, so the name
        ' counts as unique.
        If k = CurPos Then Exit Function    'Found but the same object
SkipSame:
        If ShowMessage Then             'error message : unique names violation
            x = Msg(425, -1) & " '" & TheName & "' " & Msg(426, -1)      'name already used for
            '                               unique identification !<CR><LF>
            '       Try to use alphanumeric unique IDs
            x = x & vbCrLf & Msg(424, -1)
            ShowError(x, "") 'the message
        End If
        IsNameUnique = False
        '
    End Function
    '= check whether a stream is inside an UD expression
    'Purpose:
    '   Check if a stream is inside an User Defined Expression
    'Input:
    '   strFormula              - formulae          - I -
    '   StrmPos                 - stream to search for  - I -
    Function IsSFlowInUDE(strFormula As String, StrmPos As Integer) As Boolean
        Dim strSearch As String
        '
        strSearch = "[S<" & StrmPos & ">]"
        ' Matches only the exact token "[S<n>]". For example, stream 1 does not match "[S<12>]"
        ' because of the closing ">]".
        IsSFlowInUDE = InStr(1, strFormula, strSearch) > 0
        '
    End Function

    '= check if the row input of a picturebox is containing s name so redundant
    'Purpose
    '   Check the text is proper and return meaningful keycode
    'Input
    'TheText                - the char
    'KeyCode                - keycode value returned
    'Repet                  - the char repetition value
    Sub Grid_CheckValue(TheText As String, ByRef KeyCode As Integer, ByRef Repet As Integer)
        'check the number input
        '
        TheText = Trim(TheText)
        If Not IsAppDbl(TheText, 0.0) Then            'check is number and convert
            ' GetCharCount also writes Repet for each character it tests.
            If GetCharCount(TheText, ".", Repet) > 1 Then 'kill and set the error 2 times for errbeep (msgbox bug)
                ' KeyCode 0 marks the input as rejected for the caller.
                KeyCode = 0
                ErrBeep()
            ElseIf GetCharCount(TheText, "+", Repet) > 1 Then
                KeyCode = 0
                ErrBeep()
            ElseIf GetCharCount(TheText, "-", Repet) > 1 Then
                KeyCode = 0
                ErrBeep()
            ElseIf InStr(TheText, "+") > 1 Then
                Repet = 2
                KeyCode = 0
                ErrBeep()
            ElseIf InStr(TheText, "-") > 1 Then
                Repet = 2
                KeyCode = 0
                ErrBeep()
            End If
        Else
            '
            If InStr(UCase(TheText), "E") = 0 Then
                If InStr(TheText, "+") > 1 Then
                    Repet = 2
                    KeyCode = 0
                    ErrBeep()
                ElseIf InStr(TheText, "-") > 1 Then
                    Repet = 2
                    KeyCode = 0
                    ErrBeep()
                End If
            Else
                If InStr(TheText, "+") > 1 Then
                    ' With an exponent, a sign after the E is accepted, as in "1.5E-3". Only a
                    ' sign before the E and past the first character is rejected.
                    If InStr(TheText, "+") < InStr(UCase(TheText), "E") Then
                        Repet = 2
                        KeyCode = 0
                        ErrBeep()
                    End If
                ElseIf InStr(TheText, "-") > 1 Then
                    If InStr(TheText, "-") < InStr(UCase(TheText), "E") Then
                        Repet = 2
                        KeyCode = 0
                        ErrBeep()
                    End If
                End If
            End If
        End If
    End Sub

    '= check the string proper to validate number input avoiding redundant char
    Sub Grid_CheckError(TheText As String, ByRef KeyCode As Integer, ByRef Repet As Integer)
        'Check the input according to the variables
        'Rules assumed
        Repet = 0
        Dim lstLen As Integer = TheText.Length() - 1
        Dim p As Integer = TheText.IndexOf("%"c)
        Dim q As Integer = TheText.LastIndexOf("%"c)
        Dim dblVal As Double
        Dim strChar As String
        Dim intPos As Integer
        Dim bSign, bDot, bPerc, bExp, bDigit, bFirst, bLast As Boolean

    End Sub


    '+-+ get the stream diameter value from
    Function GetDiamVal(StrmPos As Integer) As Double
        '
        If BDT.EnS(StrmPos) = 1 Then
            ' EnS equal to 1 gives a diameter of 0 and takes precedence over the other two
            ' sources.
            GetDiamVal = 0.0#
        ElseIf BDT.HyS(StrmPos) = 0 Then
            ' When HyS is 0 the stored stream diameter is used; otherwise the pipe diameter is
            ' returned.
            GetDiamVal = BDT.SDiam(StrmPos).Val
        Else
            GetDiamVal = BDT.DPipe(StrmPos)
        End If

    End Function

End Module
End Namespace
