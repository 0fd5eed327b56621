' Converts a reference string between its name form and its index form, in the direction blnToIdx
' selects; the type code strTP decides how the string is laid out. A reference with no ':' is one
' variable, looked up with GetVarPos or GetVarName. A reference with ':' is split into parts, and
' each part is looked up under its own variable type before the parts are rejoined with ':' in the
' same order. Most type codes return from their own Case; C, R, NR and EM only set up a prefix
' type (EM also a vector index) and then use the shared code after the Select. F references store
' their vector index negated in the index form, while D, E, F2 and NWE mark their F-type index
' with a leading '-'.
Namespace Torlafen.Net
Partial Module M66_Calc

    Public Function ConvertReferences2(strTP As String, strID As String, blnToIdx As Boolean) As String
        '********************************************************************************************************************************************************************
        'FUNCTION:	      ConvertReferences2
        'ARGUMENTS: 
        '               blnToIdx - Indicates direction of conversion. True - Convert from String Names to Idx
        '               False - convert from Idx to String Names
        '********************************************************************************************************************************************************************


        Dim strRet As String = ""           'Convert to Variable NAME *
        Dim strID2 As String = ""           'Save original ID - need it for some cases
        Dim strCND As String = ""           'Variable type
        Dim intCDI As Integer               'Condensor ID
        Dim strRef As String                'Reference value - TP
        Dim intPos As Integer               'reference point in string
        Dim sz As Integer                   'Index
        Dim lstSplit() As String
        Dim lstSplit2() As String = {}
        Dim intNumDim As Integer
        Dim g As Integer
        Dim i As Integer
        Dim h As Integer
        Dim l As Integer
        Dim strTP2 As String
        Dim strTP3 As String
        Dim strTP4 As String
        Dim strRefTP As String
        Dim strRefVector As String
        Dim lstVarTypesF() As String
        Dim lstVarTypes3() As String = {}
        Dim intCnt As Integer
        Dim tN As Integer
        Dim rCnt As Integer
        Dim strtC As String
        Dim strtPnt As String
        Dim strSfx As String
        Dim strMthd As String
        Dim strPfx As String

        ' Slots 1 to 3 give the types T, P and X for the first, second and third bit parts of an F
        ' reference; slot 0 stays empty and is never read.
        ReDim lstVarTypes3(0 To 3)
        lstVarTypes3(1) = "T"
        lstVarTypes3(2) = "P"
        lstVarTypes3(3) = "X"

        ' strID is cut down to its first part further on, so the whole text is kept here for the
        ' cases that split it again with LineDemount.
        strID2 = strID
        ' Position of the first ':'; zero means a single-variable reference, which is handled and
        ' returned inside the If below.
        intPos = InStr(strID, ":", CompareMethod.Binary)
        If intPos = 0 Then
            'Deal with single variable types
            strRef = strTP
            ' Any type code starting with @, &, ~ or # collapses to that one character, so '@abc'
            ' is looked up as type '@', and '#' is then treated as an object below.
            If Microsoft.VisualBasic.Left(strRef, 1) = "@" Then strRef = "@"
            If Microsoft.VisualBasic.Left(strRef, 1) = "&" Then strRef = "&"
            If Microsoft.VisualBasic.Left(strRef, 1) = "~" Then strRef = "~"
            If Microsoft.VisualBasic.Left(strRef, 1) = "#" Then strRef = "#"

            'Find index of Argument
            If strRef <> "#" Then
                '-- not OBJECT
                If blnToIdx = True Then
                    'From Name to INDEX
                    strRet = GetVarPos(strRef, strID, "").ToString().Trim()
                Else
                    'From INDEX to Name
                    g = Val(strID)
                    ' Val reads the leading number of strID, so '12' gives 12 and text that does
                    ' not start with a digit gives 0.
                    strRet = GetVarName(strRef, g, 0)
                End If
            Else
                'It's OBJECT
                '(get the qualifing NAME, in strCND)
                strCND = GetStrapVarType(Mid(strTP, 2), "AUX", True)
                ' The characters after '#' go to GetStrapVarType to get the real variable type;
                ' when it yields an empty string, strRet stays empty and is returned as it is.
                If strCND <> "" Then
                    If blnToIdx = True Then
                        'From Name to INDEX
                        strRet = GetVarPos(strCND, strID, "").ToString().Trim()
                    Else
                        'From INDEX to Name
                        g = Val(strID)
                        strRet = GetVarName(strCND, g, 0)
                    End If
                Else
                    'BAD REFERENCE
                End If
            End If


            Return strRet
        End If


        'We have a Complex string (condensor, 2N/3N/4N variables, ...)
        strTP2 = Mid(strID, intPos + 1)
        ' Example: '12:7:3' leaves strID '12' and strTP2 '7:3'; strTP2 keeps every later colon, so
        ' the cases that need more than two parts split strID2 instead.
        strID = Left(strID, intPos - 1)
        strRef = strTP
        ' intCDI stays zero unless EM sets it; the shared code after the Select picks its layout
        ' by whether it is zero.
        intCDI = 0
        Select Case strTP
            Case "TEQ", "PEQ"
                'Separate into elements
                LineDemount(strID2, lstSplit, ":", "")
                ' Parts are read from index 1. Growing the array to index 3 keeps a short
                ' reference from going out of range, and any missing parts are left as Nothing.
                ReDim Preserve lstSplit(0 To 3)
                If blnToIdx = True Then
                    'From Name to INDEX
                    strRet = Trim(Str(GetVarPos("T", lstSplit(1), "")))
                    strTP2 = Trim(Str(GetVarPos("P", lstSplit(2), "")))
                    strTP3 = Trim(Str(GetVarPos("X", lstSplit(3), "")))
                Else
                    'From INDEX to Name
                    strRet = Trim(GetVarName("T", Val(lstSplit(1)), 0))
                    strTP2 = Trim(GetVarName("P", Val(lstSplit(2)), 0))
                    strTP3 = Trim(GetVarName("X", Val(lstSplit(3)), 0))
                End If

                ' Example: 'Ta:Pb:Xc' with indices 4, 2 and 9 becomes '4:2:9', and the reverse
                ' call turns '4:2:9' back into the three names.
                strRet = strRet & ":" & strTP2 & ":" & strTP3
                Return strRet

            Case "STB"
                'Return StrapName:StrapBit
                If blnToIdx = True Then
                    'From Name to INDEX
                    strRet = Trim(Str(GetVarPos("S", strID, "")))
                    ' strTP2 is all text after the first colon, so only a two-part reference
                    ' converts fully here and in SPB.
                    strID = Trim(Str(GetVarPos("P", strTP2, "")))

                Else
                    'From INDEX to Name
                    strRet = Trim(GetVarName("S", Val(strID), 0))
                    strID = Trim(GetVarName("P", Val(strTP2), 0))

                End If
                strRet = strRet & ":" & strID
                Return strRet

            Case "SPB"
                If blnToIdx = True Then
                    'From Name to INDEX
                    strRet = Trim(Str(GetVarPos("S", strID, "")))
                    strID = Trim(Str(GetVarPos("T", strTP2, "")))

                Else
                    'From INDEX to Name
                    strRet = Trim(GetVarName("S", Val(strID), 0))
                    strID = Trim(GetVarName("T", Val(strTP2), 0))

                End If
                strRet = strRet & ":" & strID
                Return strRet


            Case "D", "E"
                'Separate into elements
                'strID has the strap name, strTP2 has bitNO

                lstVarTypesF = {"S", "F3", "T", "P", "X"}  'These are variable TYPES, not variables
                ' Parts 1 to 5 of strID2 are strap, F3, T, P and X in that order, matched one to
                ' one with lstVarTypesF.
                LineDemount(strID2, lstSplit, ":", "")
                ReDim Preserve lstSplit(0 To UBound(lstVarTypesF) + 1)
                If blnToIdx = True Then
                    'From Name to INDEX
                    strRet = Trim(Str(GetVarPos(lstVarTypesF(0), lstSplit(1), "")))
                    For sz = 1 To UBound(lstVarTypesF)
                        strID = Trim(Str(GetVarPos(lstVarTypesF(sz), lstSplit(sz + 1), "")))
                        ' The F3 index is written with a leading '-', as in '3:-5:7:2:4'; the
                        ' reverse branch takes Math.Abs before the lookup, so either sign works
                        ' there.
                        If lstVarTypesF(sz) = "F3" Then strID = "-" & strID
                        strRet = strRet & ":" & strID
                    Next sz
                Else
                    'From INDEX to Name
                    strRet = GetVarName(lstVarTypesF(0), Val(lstSplit(1)), 0)
                    For sz = 1 To UBound(lstVarTypesF)
                        strID = GetVarName(lstVarTypesF(sz), Math.Abs(Val(lstSplit(sz + 1))), 0)
                        If lstVarTypesF(sz) = "F3" Then
                            ' Prepending '<' gives GetSubstring a start marker in front of the
                            ' name, so the piece asked for runs from the start of the F3 name to
                            ' its '(' and the bracketed part is dropped.
                            strID = GetSubstring("<" & strID, "<", "(", 0, 0)
                        End If
                        strRet = strRet & ":" & strID
                    Next sz
                End If


                Return strRet


            Case "D2"
                ErrBeep()

            ' In the W and point cases, GetVarPos results are joined with '&', which converts
            ' without the leading space Str would add, so no Trim is needed.
            Case "WD1", "WE1"
                'Separate into elements
                'strID has P, strTP2 has X
                If blnToIdx = True Then
                    'From Name to INDEX
                    strRet = GetVarPos("P", strID, "") & ":" & GetVarPos("X", strTP2, "")
                Else
                    'From INDEX to Name
                    g = Val(strID)
                    ' Val stops at the first character that cannot belong to a number, so a strTP2
                    ' of '9:4' gives 9 and later parts are ignored.
                    i = Val(strTP2)
                    strRet = GetVarName("P", g, 0) & ":" & GetVarName("X", i, 0)
                End If
                Return strRet

            Case "WD2", "WE2"
                'Separate into elements
                'strID has T, strTP2 has X
                If blnToIdx = True Then
                    'From Name to INDEX
                    strRet = GetVarPos("T", strID, "") & ":" & GetVarPos("X", strTP2, "")
                Else
                    'From INDEX to Name
                    g = Val(strID)
                    i = Val(strTP2)
                    strRet = GetVarName("T", g, 0) & ":" & GetVarName("X", i, 0)
                End If
                Return strRet
            Case "WD3", "WE3"
                'Separate into elements
                'strID has T, strTP2 has P
                If blnToIdx = True Then
                    'From Name to INDEX
                    strRet = GetVarPos("T", strID, "") & ":" & GetVarPos("P", strTP2, "")
                Else
                    'From INDEX to Name
                    g = Val(strID)
                    i = Val(strTP2)
                    strRet = GetVarName("T", g, 0) & ":" & GetVarName("P", i, 0)
                End If
                Return strRet

            ' WD4, WD5, WE4 and WE5 use the same T:P layout as WD3 and WE3.
            Case "WD4", "WD5", "WE4", "WE5"
                'Separate into elements
                'strID has T, strTP2 has P
                If blnToIdx = True Then
                    'From Name to INDEX
                    strRet = GetVarPos("T", strID, "") & ":" & GetVarPos("P", strTP2, "")
                Else
                    'From INDEX to Name
                    g = Val(strID)
                    i = Val(strTP2)
                    strRet = GetVarName("T", g, 0) & ":" & GetVarName("P", i, 0)
                End If
                Return strRet

            Case "F2"
                'Separate into elements
                lstVarTypesF = {"S", "F2", "T", "P", "X"}  'These are variable TYPES, not variables
                LineDemount(strID2, lstSplit, ":", "")
                ReDim Preserve lstSplit(0 To UBound(lstVarTypesF) + 1)

                If blnToIdx = True Then
                    'From Name to INDEX
                    strRet = Trim(Str(GetVarPos(lstVarTypesF(0), lstSplit(1), "")))
                    For sz = 1 To UBound(lstVarTypesF)
                        strID = Trim(Str(GetVarPos(lstVarTypesF(sz), lstSplit(sz + 1), "")))
                        ' As in the D and E case, only the F2 index is marked with '-', and the
                        ' reverse branch strips the sign with Math.Abs.
                        If lstVarTypesF(sz) = "F2" Then strID = "-" & strID
                        strRet = strRet & ":" & strID
                    Next sz
                Else
                    'From INDEX to Name
                    strRet = GetVarName(lstVarTypesF(0), Val(lstSplit(1)), 0)
                    For sz = 1 To UBound(lstVarTypesF)
                        strID = GetVarName(lstVarTypesF(sz), Math.Abs(Val(lstSplit(sz + 1))), 0)
                        If lstVarTypesF(sz) = "F2" Then
                            strID = GetSubstring("<" & strID, "<", "(", 0, 0)
                        End If
                        strRet = strRet & ":" & strID
                    Next sz
                End If
                Return strRet

            Case "NWE"
                'Separate into elements
                'Note that n must be the same in all variables

                lstVarTypesF = {"S", "F4", "T", "P", "X"}  'These are variable TYPES, not variables
                ' NWE follows the D and E layout, with F4 as the marked second type.
                LineDemount(strID2, lstSplit, ":", "")
                ReDim Preserve lstSplit(0 To UBound(lstVarTypesF) + 1)
                If blnToIdx = True Then
                    'From Name to INDEX
                    strRet = Trim(Str(GetVarPos(lstVarTypesF(0), lstSplit(1), "")))

                    For sz = 1 To UBound(lstVarTypesF)
                        strID = Trim(Str(GetVarPos(lstVarTypesF(sz), lstSplit(sz + 1), "")))
                        If lstVarTypesF(sz) = "F4" Then strID = "-" & strID
                        strRet = strRet & ":" & strID
                    Next sz
                Else
                    'From INDEX to Name
                    strRet = GetVarName(lstVarTypesF(0), Val(lstSplit(1)), 0)
                    For sz = 1 To UBound(lstVarTypesF)
                        strID = GetVarName(lstVarTypesF(sz), Math.Abs(Val(lstSplit(sz + 1))), 0)
                        If lstVarTypesF(sz) = "F4" Then   'The sign is due to msgbox results after function return
                            strID = GetSubstring("<" & strID, "<", "(", 0, 0)
                        End If
                        strRet = strRet & ":" & strID
                    Next sz
                End If


                Return strRet


            ' C, R and NR only choose the prefix type and leave intCDI at zero, so the two-part
            ' code after the Select converts them.
            Case "C"
                strPfx = "MF"

            Case "R", "NR"
                strPfx = "RN"

            Case "EM"
                strPfx = "T"

                ' Name to index stores the negated GetVectorIdx result, which the shared code
                ' negates again, so the output begins with GetVectorIdx's own value; index to name
                ' uses strID directly as the index into BDT.F.ID.
                If blnToIdx = True Then
                    'From Name to INDEX
                    intCDI = -1 * GetVectorIdx(1, strID, BDT.F.ID)
                Else
                    'From INDEX to Name
                    g = Val(strID)
                    intCDI = g
                    strRefTP = BDT.F.ID(intCDI)
                    intPos = InStr(strTP2, ":", CompareMethod.Binary)
                    ' Only the part of strTP2 before its next ':' is kept, so the index form must
                    ' have at least three parts; with no further colon, Left gets a length of -1
                    ' and throws an ArgumentException.
                    strTP2 = Left(strTP2, intPos - 1)
                End If

            Case "F"

                'Separate into elements
                'strID = STRAP NUMBER
                'strTP2 = 1,2,3,4..BIT info

                strPfx = strRef
                ' strPfx keeps 'F', while strRef and strRefTP become 'T', the type list used when
                ' no bit parts are given.
                strRef = "T"
                strRefTP = strRef

                ' Only the bit parts after the strap are split here, and the result is again read
                ' from index 1.
                LineDemount(strTP2, lstSplit2, ":", "")
                intNumDim = UBound(lstSplit2)

                'Mutiple TPs
                If intNumDim > 0 Then
                    strRefVector = ""
                    intCnt = 0
                    For sz = 1 To intNumDim
                        ' Each bit part that is non-empty and not '0' adds its type letter from
                        ' lstVarTypes3, and strRefTP stops growing after the second such part.
                        ' 'T1:P2:X3' gives strRefVector 'T,P,X' and strRefTP 'T,P', while '0:P2'
                        ' gives 'P' for both.
                        If lstSplit2(sz) <> "" And lstSplit2(sz) <> "0" Then
                            strRefVector = strRefVector & "," & lstVarTypes3(sz)
                            intCnt = intCnt + 1
                            If Not (intCnt > 2) Then strRefTP = strRefVector
                        End If
                    Next sz
                    strRefVector = Mid(strRefVector, 2)
                    ' If every bit part is empty or '0', strRefTP loses its default 'T' here and
                    ' ends up empty.
                    strRefTP = Mid(strRefTP, 2)
                End If

                ' From here on all three bit slots T, P and X are converted whatever was given, so
                ' the F result always has four fields.
                intNumDim = UBound(lstVarTypes3)

                If blnToIdx = True Then
                    'From Name to INDEX
                    strRefTP = strID & "(" & strRefTP & ")"
                    ' The vector is looked up in IHF.ID by its full name, such as 'STRAP1(T,P)'.
                    ' Its index is written negated as the first field, so 4 becomes '-4'.
                    intCDI = GetVectorIdx(1, strRefTP, IHF.ID)
                    ReDim Preserve lstSplit2(0 To intNumDim)
                    strRet = (-intCDI).ToString()
                    For sz = 1 To intNumDim
                        strRet = strRet & ":" & GetVarPos(lstVarTypes3(sz), lstSplit2(sz), "")
                    Next
                Else
                    'From INDEX to Name
                    ReDim Preserve lstSplit2(0 To intNumDim)
                    ' Negating the stored value undoes the '-' of the index form, so '-4' reads
                    ' IHF.ID(4).
                    intCDI = -CInt(Val(strID))
                    strRefTP = IHF.ID(intCDI)
                    ' Prepending ':' gives GetSubstring a start marker, so the vector's name is
                    ' taken up to its '(' and the bracketed type list is dropped.
                    strRet = GetSubstring(":" & strRefTP, ":", "(", 0, 0)

                    For sz = 1 To intNumDim
                        strRet = strRet & ":" & GetVarID(lstVarTypes3(sz), Val(lstSplit2(sz)), 0)
                    Next
                End If

                Return strRet

            Case "LMTD"
                'Separate into elements

                lstVarTypesF = {"T", "T", "T", "T"} 'These are variable TYPES, not variables
                LineDemount(strID2, lstSplit, ":", "")
                ' All four parts are T variables, and the array is grown to index 4 so that each
                ' of them has a slot.
                ReDim Preserve lstSplit(0 To UBound(lstVarTypesF) + 1)
                If blnToIdx = True Then
                    'From Name to INDEX
                    strRet = Trim(Str(GetVarPos(lstVarTypesF(0), lstSplit(1), "")))
                    For sz = 1 To UBound(lstVarTypesF)
                        strID = Trim(Str(GetVarPos(lstVarTypesF(sz), lstSplit(sz + 1), "")))
                        strRet = strRet & ":" & strID
                    Next sz
                Else
                    'From INDEX to Name
                    strRet = GetVarName(lstVarTypesF(0), Val(lstSplit(1)), 0)
                    For sz = 1 To UBound(lstVarTypesF)
                        strID = GetVarName(lstVarTypesF(sz), Math.Abs(Val(lstSplit(sz + 1))), 0)
                        strRet = strRet & ":" & strID
                    Next sz
                End If

                Return strRet

            Case "LMTD2", "AMTD"
                'Separate into elements

                lstVarTypesF = {"T", "T", "T", "T"} 'These are variable TYPES, not variables
                LineDemount(strID2, lstSplit, ":", "")
                ' This array has one slot more than LMTD's. Part 5 is not a variable and is copied
                ' unchanged onto the end in both directions; if it is missing, the result ends in
                ' a bare ':'.
                ReDim Preserve lstSplit(0 To UBound(lstVarTypesF) + 1 + 1)
                If blnToIdx = True Then
                    'From Name to INDEX
                    strRet = Trim(Str(GetVarPos(lstVarTypesF(0), lstSplit(1), "")))
                    For sz = 1 To UBound(lstVarTypesF)
                        strID = Trim(Str(GetVarPos(lstVarTypesF(sz), lstSplit(sz + 1), "")))
                        strRet = strRet & ":" & strID
                    Next sz
                Else
                    'From INDEX to Name
                    strRet = GetVarName(lstVarTypesF(0), Val(lstSplit(1)), 0)
                    For sz = 1 To UBound(lstVarTypesF)
                        strID = GetVarName(lstVarTypesF(sz), Math.Abs(Val(lstSplit(sz + 1))), 0)
                        strRet = strRet & ":" & strID
                    Next sz
                End If
                sz = UBound(lstVarTypesF)

                ' sz + 2 is 5, the slot after the four T parts.
                strID = lstSplit(sz + 2)
                strRet = strRet & ":" & strID

                Return strRet

            ' Same P:X layout as WD1 and WE1.
            Case "XPS", "TPS", "HPS"
                'To be used with point defs

                If blnToIdx = True Then
                    'From Name to INDEX
                    strRet = GetVarPos("P", strID, "") & ":" & GetVarPos("X", strTP2, "")
                Else
                    'From INDEX to Name
                    g = Val(strID)
                    i = Val(strTP2)
                    strRet = GetVarName("P", g, 0) & ":" & GetVarName("X", i, 0)
                End If


                Return strRet

            Case "PSEN"

                '=================================================================================================================================
                ' PROCEDURE
                '=================================================================================================================================

                M82_Libra.LineDemount(strID2, lstSplit, ":", "")

                'Set up variable types
                lstVarTypesF = {"", "", "", "", "", "", ""}
                ' Slots 1 and 4 hold type codes that set the types of the slots after each. Their
                ' own types stay empty, so they are copied through unchanged.
                ReDim Preserve lstSplit(0 To 6)

                ' C gives a strap slot and then a C slot, and NR gives N and then R. Any other
                ' code types only the next slot and leaves the second unconverted. Example:
                ' 'C:S1:C2:P:P5' types slots 2 and 3 as S and C, types slot 5 as P and leaves slot
                ' 6 alone.
                Select Case lstSplit(1)
                    Case "C"
                        lstVarTypesF(2) = "S"
                        lstVarTypesF(3) = "C"
                    Case "NR"
                        lstVarTypesF(2) = "N"
                        lstVarTypesF(3) = "R"
                    Case Else
                        lstVarTypesF(2) = lstSplit(1)
                End Select

                Select Case lstSplit(4)
                    Case "C"
                        lstVarTypesF(5) = "S"
                        lstVarTypesF(6) = "C"
                    Case "NR"
                        lstVarTypesF(5) = "N"
                        lstVarTypesF(6) = "R"
                    Case Else
                        lstVarTypesF(5) = lstSplit(4)
                End Select
                strtC = ""
                strtPnt = ""
                If blnToIdx = True Then
                    'Convert from Name To Idx =====================================
                    For sz = 1 To 6
                        strCND = lstVarTypesF(sz)
                        strtC = lstSplit(sz)
                        ' A slot is converted only when both its type and its text are non-empty,
                        ' and the result replaces the text in place.
                        If strCND <> "" And strtC <> "" Then
                            strtPnt = ""
                            ' For type C, the slot's text is passed through Swap with strtPnt,
                            ' which is reset to empty for each slot, before both go to GetVarPos
                            ' as its name and third arguments.
                            If strCND = "C" Then Swap(strtC, strtPnt)
                            tN = GetVarPos(strCND, strtC, strtPnt)
                            strID = Trim(Str(tN))
                            lstSplit(sz) = strID
                        End If
                    Next

                Else
                    'CONVERT FROM IDX TO NAME =====================================
                    For sz = 1 To 6
                        strtC = lstSplit(sz)      'Var idx value
                        strCND = lstVarTypesF(sz)
                        If strCND <> "" AndAlso strtC <> "" Then
                            tN = Val(strtC)
                            rCnt = 0
                            ' As in the other direction, a C slot's number passes through Swap
                            ' with rCnt, freshly zeroed, before the pair is given to GetVarName.
                            If strCND = "C" Then Swap(tN, rCnt)
                            strtC = GetVarName(strCND, tN, rCnt)
                            strID = Trim(strtC)
                            lstSplit(sz) = strID
                        End If
                    Next
                End If

                ' All slots, converted or not, are joined back with ':' by JoinStrings3.
                strRet = JoinStrings3(":", lstSplit)

                Return strRet

                '=================================================================================================================================
                ' END OF PROCEDURE
                '=================================================================================================================================

        End Select

        ' Shared conversion for C, R, NR and EM, and for any type code that no Case returned for.
        If blnToIdx = True Then
            'From Name to INDEX
            If intCDI = 0 Then

                If strPfx = "F" Then
                    strRet = GetVarPos(strPfx, strID, "") & ":" & GetVarPos(strRef, strTP2, "")
                Else
                    ' The first field converts strID under the prefix type. The second looks up
                    ' strTP2 under the reference's own type code, with strID as its partner; C
                    ' with 'M1:C3' calls GetVarPos('MF', 'M1', '') and GetVarPos('C', 'M1', 'C3').
                    strRet = GetVarPos(strPfx, strID, "") & ":" & GetVarPos(strRef, strID, strTP2)
                End If

            Else
                ' Only EM reaches this branch. Its intCDI is the negated vector index, so
                ' Trim(-intCDI) writes the GetVectorIdx value back as text.
                strRet = Trim(-intCDI) & ":" & GetVarPos(strPfx, strTP2, "") & ":" & GetVarPos(strMthd, strTP3, "") & ":" & GetVarPos(strSfx, strTP4, "")
            End If
        Else
            'From INDEX to Name
            If intCDI = 0 Then

                g = Val(strID)
                i = Val(strTP2)

                If strPfx = "F" Then
                    strRet = GetVarName(strPfx, g, 0) & ":" & GetVarName(strRef, i, 0)
                Else
                    ' The second name is found from both numbers, the first part's index g and the
                    ' second part's index i, matching the name-to-index call above.
                    strRet = GetVarName(strPfx, g, 0) & ":" & GetVarName(strRef, g, i)
                End If
            Else

                g = Val(strID)
                i = Val(strTP2)
                h = Val(strTP3)
                l = Val(strTP4)

                ' EM does not need the tp3, tp4 pointers
                If strTP = "EM" Then
                    ' EM's first field is the BDT.F.ID entry read in its Case, and only the T
                    ' index that followed it is converted.
                    strRet = strRefTP & ":" & GetVarName(strPfx, i, 0)
                Else
                    strRet = strRefTP & ":" & GetVarName(strPfx, i, 0) & ":" & GetVarName(strMthd, h, l) & ":" & GetVarName(strSfx, l, 0)

                End If
            End If

        End If

        Return strRet
    End Function
End Module
End Namespace
