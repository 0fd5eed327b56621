' Renumbers the integer indexes inside formula blocks written as [NAME<value>]. Every index of the
' kind VarTP that is greater than VarPos drops by one, and indexes at or below VarPos stay as they
' are. The upper-cased formula is consumed block by block with GetSubstring, and the text between
' blocks is copied unchanged. For each block, the block name or its first character decides which
' colon-separated field holds a VarTP index. That field is rewritten either by slicing the raw
' value at its colons or through the strValue fields, which are rejoined with JoinStrings2.
Namespace Torlafen.Net
Partial Module M05_Common

    '''--------------------------------------------------------------------------------------------------------------------
    ''' <summary>refresh indexes of blocks inside formula</summary>
    ''' <param name="strFormula"> input formula</param>
    ''' <param name="VarTP"> variable type</param>
    ''' <param name="VarPos"> index </param>
    ''' <param name="RNodePos"> position</param>
    ''' <returns>the formula with its indexes updated</returns>
    '''--------------------------------------------------------------------------------------------------------------------
    Public Function UpdateIndexesUDE2(strFormula As String, VarTP As String, VarPos As Integer,
                                      Optional RNodePos As Integer = 0) As String
        Dim VarType As String
        Dim intAux1 As Int32, intAux2 As Int32, intAux3 As Int32, VarPosIni As Integer
        Dim strInput As String, strBlockInput As String, strOutput As String
        Dim strTemp As String, StrTemp2 As String, strVarType As String
        Dim V_DiaryPos As Integer, dVarAux1 As Integer, dVarAux2 As Integer
        Dim VarPos2 As Integer, VarPosLast As Integer, strValue() As String
        Dim intAux4 As Integer, intAux7 As Integer
        Dim strValue0 As String

        UpdateIndexesUDE2 = ""
        StrTemp2 = ""

        ' The whole formula is upper-cased, so the result is upper-case even outside blocks; a
        ' blank formula returns an empty string.
        strInput = UCase(Trim(strFormula))
        If strInput = "" Then Exit Function

        strOutput = ""

        ' Each pass takes one block off the front of strInput, and the loop stops once no further
        ' "[name<" or "<value>" is found.
        Do While True

            strBlockInput = GetSubstring(strInput, "[", "<", intAux1, 0)
            If strBlockInput = "" Then Exit Do

            strValue0 = GetSubstring(strInput, "<", ">", intAux2, intAux3)
            If strValue0 = "" Then Exit Do

            ' strTemp starts as the untouched value, so a block that carries no VarTP index, or
            ' whose index is not above VarPos, is written back exactly as read.
            strTemp = strValue0
            ' Position of the first colon, or 0 for a single-field value; the position-based
            ' branches below slice the raw value around it.
            VarPosIni = InStr(strValue0, ":")

            ' From here on strValue is used as the colon-separated fields, with field 0 first;
            ' field-based branches change one entry and rejoin all of them, so the other fields
            ' are kept.
            LineDemount(strValue0, strValue, ":", "")

            VarType = Left(strBlockInput, 1)
            If VarType = "#" Then
                strVarType = Mid(strBlockInput, 2)
                ' For a #-prefixed name, the rest of the name is mapped to an index kind, with MF
                ' and HF counted as S. StrTemp2 is not reset between blocks, but every read of it
                ' sits under a # test, so the value read always belongs to the current block.
                StrTemp2 = GetStrapVarType(strVarType, "AUX", True)
                If StrTemp2 = "MF" Then StrTemp2 = "S"
                If StrTemp2 = "HF" Then StrTemp2 = "S"
            End If

            ' Val reads only the leading number, so "7:3" gives 7. A non-numeric value gives 0,
            ' which never exceeds a non-negative VarPos and so leaves the block unchanged.
            V_DiaryPos = Val(strValue0)
            ' VarTP chooses the kind of index being renumbered, and within each kind the block
            ' name picks the field. One block can hold several kinds: C keeps an S index in its
            ' first field and a C index in its second.
            Select Case VarTP
                Case "S"
                    Select Case strBlockInput
                        Case "C"
                            ' With VarPos 2, "4:2" becomes "3:2", and the text from the colon on
                            ' is kept.
                            V_DiaryPos = Val(Left(strValue0, VarPosIni - 1))
                            If VarPos < V_DiaryPos Then _
                                strTemp = CStr(V_DiaryPos - 1).Trim & Mid(strValue0, VarPosIni)

                        Case "S"
                            If VarPos < V_DiaryPos Then _
                                strTemp = CStr(V_DiaryPos - 1).Trim

                        Case "MW"
                            V_DiaryPos = Val(strValue(1))
                            If VarPos < V_DiaryPos Then _
                                strTemp = CStr(V_DiaryPos - 1).Trim

                        ' D, F2, E and NWE blocks keep their S index in field 1, their T index in
                        ' field 3 and their P index in field 4; with VarPos 2, "0:5:1" becomes
                        ' "0:4:1".
                        Case "D", "F2", "E"
                            V_DiaryPos = Val(strValue(1))
                            If VarPos < V_DiaryPos Then strValue(1) = Trim$(Str(V_DiaryPos - 1))
                            strTemp = JoinStrings2(":", strValue)

                        Case "NWE"          'Non-ejected water
                            V_DiaryPos = Val(strValue(1))
                            If VarPos < V_DiaryPos Then strValue(1) = Trim$(Str(V_DiaryPos - 1))
                            strTemp = JoinStrings2(":", strValue)

                        Case "STB", "SPB"          'vessel
                            V_DiaryPos = Val(strValue(1))
                            If VarPos < V_DiaryPos Then strValue(1) = Trim$(Str(V_DiaryPos - 1))
                            strTemp = JoinStrings2(":", strValue)

                        Case Else

                            ' A # block is renumbered here only when its name maps to S.
                            If VarType = "#" Then
                                If StrTemp2 = "S" Then
                                    If VarPos < V_DiaryPos Then _
                                    strTemp = Trim(Str(V_DiaryPos - 1))
                                End If

                            End If

                    End Select
                Case "T"
                    Select Case strBlockInput
                        Case "T"
                            If VarPos < V_DiaryPos Then _
                                strTemp = CStr(V_DiaryPos - 1).Trim

                        Case "F"
                            ' When the first field is positive, the text up to the first colon is
                            ' kept and the decremented second field is appended: "2:5" with VarPos
                            ' 3 gives "2:4".
                            V_DiaryPos = Val(Left(strValue0, VarPosIni - 1))
                            If V_DiaryPos > 0 Then
                                dVarAux1 = Val(Mid(strValue0, VarPosIni + 1))
                                If VarPos < dVarAux1 Then _
                                    strTemp = Left(strValue0, VarPosIni) & CStr(dVarAux1 - 1).Trim
                            Else
                                ' Otherwise the T index sits between the first and second colons,
                                ' and the tail from the second colon is kept: "0:5:1" with VarPos
                                ' 3 gives "0:4:1". The length passed to Mid can run past the
                                ' second colon, but Val stops reading there.
                                VarPos2 = InStr(VarPosIni + 1, strValue0, ":")
                                dVarAux1 = Val(Mid(strValue0, VarPosIni + 1, VarPos2 - VarPosIni + 1))
                                If VarPos < dVarAux1 Then _
                                    strTemp = Left(strValue0, VarPosIni) & CStr(dVarAux1 - 1).Trim & Mid(strValue0, VarPos2)
                            End If

                        Case "D", "F2", "E"
                            dVarAux2 = Val(strValue(3))
                            If VarPos < dVarAux2 Then strValue(3) = Trim$(Str(dVarAux2 - 1))
                            strTemp = JoinStrings2(":", strValue)

                        Case "NWE"          'Non-ejected water
                            dVarAux2 = Val(strValue(3))
                            If VarPos < dVarAux2 Then strValue(3) = Trim$(Str(dVarAux2 - 1))
                            strTemp = JoinStrings2(":", strValue)

                        Case "SP"
                            If VarPos < V_DiaryPos Then _
                                strTemp = CStr(V_DiaryPos - 1).Trim

                        Case "WD3", "WE2"
                            V_DiaryPos = Val(Left(strValue0, VarPosIni - 1))
                            If VarPos < V_DiaryPos Then _
                                strTemp = Trim(Str(V_DiaryPos - 1)) & Mid(strValue0, VarPosIni)

                        Case "WD2", "WD4", "WD5", "WE4", "WE5"
                            V_DiaryPos = Val(Left(strValue0, VarPosIni - 1))
                            If VarPos < V_DiaryPos Then _
                            strTemp = Trim(Str(V_DiaryPos - 1)) & Mid(strValue0, VarPosIni)

                        ' EM blocks keep their T index in field 2, while the F kind uses their
                        ' first field.
                        Case "EM"
                            dVarAux1 = Val(strValue(2))
                            If VarPos < dVarAux1 Then strValue(2) = Trim$(Str(dVarAux1 - 1))
                            strTemp = JoinStrings2(":", strValue)

                        Case "LMTD", "LMTD2", "AMTD"
                            ' These blocks can list several indexes after field 0; only fields 1
                            ' to 4 are renumbered, and any later field is left as read.
                            Dim ValueUBound = strValue.GetUpperBound(0)
                            For intAux2 = 1 To ValueUBound
                                dVarAux1 = Val(strValue(intAux2))
                                If VarPos < dVarAux1 Then
                                    If intAux2 <= 4 Then
                                        strValue(intAux2) = Trim(Str(dVarAux1 - 1))
                                    End If
                                End If
                            Next intAux2
                            strTemp = JoinStrings2(":", strValue)

                        Case "SPB"
                            dVarAux1 = Val(strValue(2))
                            If VarPos < dVarAux1 Then strValue(2) = Trim$(Str(dVarAux1 - 1))
                            strTemp = JoinStrings2(":", strValue)

                        ' Blocks prefixed & or ~ are always treated as T indexes; a # block is
                        ' treated as one only when its name maps to T.
                        Case Else
                            If VarType = "&" Or VarType = "~" Then
                                If VarPos < V_DiaryPos Then _
                                strTemp = Trim(Str(V_DiaryPos - 1))
                            ElseIf VarType = "#" Then
                                If VarTP = StrTemp2 Then _
                                    If VarPos < V_DiaryPos Then _
                                strTemp = Trim(Str(V_DiaryPos - 1))
                            End If

                    End Select
                Case "P"
                    Select Case strBlockInput
                        Case "P"
                            If VarPos < V_DiaryPos Then _
                                strTemp = CStr(V_DiaryPos - 1).Trim

                        Case "F"
                            ' Here the index is the third field, which lies between the second and
                            ' third colons. The tail from the third colon is kept: "1:2:6:4" with
                            ' VarPos 5 gives "1:2:5:4".
                            VarPos2 = InStr(VarPosIni + 1, strValue0, ":")
                            VarPosLast = InStr(VarPos2 + 1, strValue0, ":")

                            dVarAux1 = Val(Mid(strValue0, VarPos2 + 1, VarPosLast - VarPos2 + 1))
                            If VarPos < dVarAux1 Then _
                                strTemp = Left(strValue0, VarPos2) & CStr(dVarAux1 - 1).Trim & Mid(strValue0, VarPosLast)

                        Case "D", "F2", "E"

                            dVarAux2 = Val(strValue(4))
                            If VarPos < dVarAux2 Then strValue(4) = Trim$(Str(dVarAux2 - 1))
                            strTemp = JoinStrings2(":", strValue)

                        Case "NWE"          'Non-ejected water
                            dVarAux2 = Val(strValue(4))
                            If VarPos < dVarAux2 Then strValue(4) = Trim$(Str(dVarAux2 - 1))
                            strTemp = JoinStrings2(":", strValue)

                        Case "ST"
                            If VarPos < V_DiaryPos Then _
                                strTemp = CStr(V_DiaryPos - 1).Trim

                        Case "WD1", "WE1"
                            V_DiaryPos = Val(Left(strValue0, VarPosIni - 1))
                            If VarPos < V_DiaryPos Then _
                                strTemp = CStr(V_DiaryPos - 1).Trim & Mid(strValue0, VarPosIni)

                        Case "WD3", "WE3"
                            ' The index is read from after the first colon, and only the text up
                            ' to that colon is kept before the new number: "1:9" with VarPos 4
                            ' gives "1:8".
                            V_DiaryPos = Val(Mid(strValue0, VarPosIni + 1))
                            If VarPos < V_DiaryPos Then _
                                strTemp = Left(strValue0, VarPosIni) &
                                    Trim(Str(V_DiaryPos - 1))

                        Case "WD4", "WD5", "WE4", "WE5"
                            V_DiaryPos = Val(Mid(strValue0, VarPosIni + 1))
                            If VarPos < V_DiaryPos Then _
                                strTemp = Left(strValue0, VarPosIni) &
                                    Trim(Str(V_DiaryPos - 1))

                        ' STB blocks keep their P index in field 2, while the S kind uses their
                        ' field 1.
                        Case "STB"
                            V_DiaryPos = Val(strValue(2))
                            If VarPos < V_DiaryPos Then strValue(2) = Trim$(Str(V_DiaryPos - 1))
                            strTemp = JoinStrings2(":", strValue)

                        Case Else
                            If VarType = "#" Then
                                If VarTP = StrTemp2 Then _
                                    If VarPos < V_DiaryPos Then _
                                        strTemp = Trim(Str(V_DiaryPos - 1))
                            End If
                    End Select

                Case "X"
                    Select Case strBlockInput
                        Case "X"
                            If VarPos < V_DiaryPos Then _
                                strTemp = CStr(V_DiaryPos - 1).Trim

                        Case "F"
                            VarPos2 = InStr(VarPosIni + 1, strValue0, ":")
                            VarPosLast = InStr(VarPos2 + 1, strValue0, ":")
                            ' Everything after the third colon, the fourth field (Wetn), is the index.
                            ' Example with VarPos 5: "1:2:3:9" becomes "1:2:3:8".
                            dVarAux1 = Val(Mid(strValue0, VarPosLast + 1))
                            If VarPos < dVarAux1 Then _
                                strTemp = Left(strValue0, VarPosLast) & CStr(dVarAux1 - 1).Trim

                        Case "D", "F2", "E"
                            ' The X index of D, F2 and E blocks is field 5.
                            intAux7 = Val(strValue(5))
                            If VarPos < intAux7 Then strValue(5) = Trim$(Str(intAux7 - 1))
                            strTemp = JoinStrings2(":", strValue)

                        Case "WD1", "WD2", "WE1", "WE2"
                            V_DiaryPos = Val(Mid(strValue0, VarPosIni + 1))
                            If VarPos < V_DiaryPos Then _
                                strTemp = Left(strValue0, VarPosIni) & Trim(Str(V_DiaryPos - 1))

                        Case Else
                            If VarType = "#" Then
                                If VarTP = StrTemp2 Then _
                                    If VarPos < V_DiaryPos Then _
                                        strTemp = Trim(Str(V_DiaryPos - 1))
                            End If

                    End Select
                ' For V the first character of the name decides, not the whole name. The @ and V
                ' prefixes always renumber the leading number, and # does so only when the name
                ' maps to V.
                Case "V"
                    Select Case VarType
                        Case "@"
                            If VarPos < V_DiaryPos Then _
                                strTemp = Trim(Str(V_DiaryPos - 1))
                        Case "#"
                            If VarTP = StrTemp2 Then _
                                If VarPos < V_DiaryPos Then _
                                    strTemp = Trim(Str(V_DiaryPos - 1))
                        Case "V"
                            If VarPos < V_DiaryPos Then _
                                strTemp = Trim(Str(V_DiaryPos - 1))
                    End Select
                ' A block named exactly VarTP, or prefixed @, or prefixed # with any mapping, has
                ' its leading number renumbered.
                Case "EPS", "Q", "HTC", "UE"
                    If strBlockInput = VarTP Then
                        If VarPos < V_DiaryPos Then _
                            strTemp = CStr(V_DiaryPos - 1).Trim
                    ElseIf VarType = "@" Then
                        If VarPos < V_DiaryPos Then _
                            strTemp = CStr(V_DiaryPos - 1).Trim
                    ElseIf VarType = "#" Then
                        If VarPos < V_DiaryPos Then _
                                strTemp = Trim(Str(V_DiaryPos - 1))
                    End If
                ' C blocks hold the C index after the first colon, and the renumbered value keeps
                ' only the text up to that colon.
                Case "C"
                    If strBlockInput = "C" Then
                        dVarAux1 = Val(Mid(strValue0, VarPosIni + 1))
                        If VarPos < dVarAux1 Then _
                            strTemp = Left(strValue0, VarPosIni) & CStr(dVarAux1 - 1).Trim
                    End If

                ' EM blocks are changed only when their first field is positive, and the tail from
                ' the first colon is kept.
                Case "F"
                    If strBlockInput = "EM" Then
                        V_DiaryPos = Val(Left(strValue0, VarPosIni - 1))
                        If V_DiaryPos > 0 Then
                            If VarPos < V_DiaryPos Then _
                                strTemp = CStr(V_DiaryPos - 1).Trim & Mid(strValue0, VarPosIni)

                        End If

                    End If

                ' Only NR blocks whose first field equals RNodePos (0 when omitted) have their
                ' second field renumbered: "3:7" with RNodePos 3 and VarPos 5 gives "3:6".
                Case "R"
                    If strBlockInput = "NR" Then
                        intAux4 = VarPos
                        V_DiaryPos = Val(Left(strValue0, VarPosIni - 1))
                        If V_DiaryPos = RNodePos Then
                            dVarAux1 = Val(Mid(strValue0, VarPosIni + 1))
                            If intAux4 < dVarAux1 Then strTemp = Left(strValue0, VarPosIni) & CStr(dVarAux1 - 1).Trim
                        End If
                    End If

                ' The N kind uses the first field of NR blocks, while the R kind uses their
                ' second.
                Case "N"
                    If strBlockInput = "NR" Then
                        V_DiaryPos = Val(Left(strValue0, VarPosIni - 1))
                        If VarPos < V_DiaryPos Then _
                            strTemp = CStr(V_DiaryPos - 1).Trim & Mid(strValue0, VarPosIni)
                    End If

            End Select

            ' PSEN blocks are rebuilt by UpdateIndicesSenUDE for every VarTP, which replaces
            ' whatever the branches above produced.
            If strBlockInput = "PSEN" Then
                strTemp = UpdateIndicesSenUDE(strValue, VarTP, VarPos)
            End If

            ' Text before the block's "[" (at intAux1) is copied unchanged, and the block is
            ' rebuilt from its name and new value with ">]" closing it. Scanning then resumes
            ' after position intAux3.
            strOutput = strOutput & Left(strInput, intAux1 - 1) & "[" & strBlockInput & "<" & strTemp & ">]"
            strInput = Mid(strInput, intAux3 + 1)

        Loop

        ' Any text after the last complete block is appended as it stands.
        If strInput <> "" Then strOutput = strOutput & strInput

        UpdateIndexesUDE2 = strOutput

    End Function

End Module
End Namespace
