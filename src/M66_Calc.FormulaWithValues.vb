' Turns variable references inside a formula into text the evaluator can read, and then evaluates
' the finished formula text to a number. PutValues22 takes a reference's type code and identifier.
' It returns either a literal value, read from model data or computed by a model routine, or a
' call text such as GETSP(4) that the evaluator resolves later. Identifiers with colons carry
' several arguments, and most of those types become call texts with commas in place of the colons.
' PutValues33 resets the evaluator's shared stacks and counters, normalises the formula and runs
' InterpretFormula on it, returning the value left on the number stack and an error code in
' ErrNum.
Namespace Torlafen.Net
Partial Module M66_Calc
'extraction of variables

    Private Const LastDim As Long = 100 'horní mez do které jsou definovány prom. pole

    '_________________________________________________________________________________

    'Calculation of formula - with values input

    '_________________________________________________________________________________

    Function PutValues22(strTP As String, ByVal strID As String, ByRef ErrNum As Integer) As String

        ' Builds the text that replaces one reference, given its type code strTP and identifier
        ' strID. Numbers are printed with Str and trimmed, so the decimal separator stays a period
        ' in any culture. ErrNum is only handed on to the model routines and is not set here.
        Dim objPos, idTok As Integer

        ' A colon splits the identifier into arguments, e.g. "3:7" for node 3 and connector 7;
        ' without one the identifier is a single number.
        objPos = InStr(strID, ":")

        If objPos = 0 Then

            idTok = Val(strID)

            ' SP, SP2, ST and MW are not valued here; they become call texts with the identifier
            ' unchanged, e.g. type SP and "4" give "GETSP(4)".
            Select Case strTP
                Case "SP" : PutValues22 = "GETSP(" & strID & ")"
                Case "SP2" : PutValues22 = "GETSP2(" & strID & ")"
                Case "ST" : PutValues22 = "GETST(" & strID & ")"
                Case "MW"
                    PutValues22 = "GETMW(" & strID & ")"
                Case "MWC"
                    ' MWC needs a nonzero BDT.C.MW entry; when it is zero, ProvideMW(0) is called,
                    ' and if it is still zero the method leaves without assigning a result.
                    If IsEQZero(BDT.C.MW(idTok)) Then ProvideMW(0) '! omezit na jeden provedeni
                    If IsEQZero(BDT.C.MW(idTok)) Then Exit Function '400

                    PutValues22 = Trim(Str(BDT.C.MW(idTok)))
                Case "P2" '31.5.06 wire na tlak na primce stejnym vypoctem tlaku
                    Dim P1, P2, TstrID As Double

                    ' P2 reads the values at the two nodes that the index links through BDT.SN1
                    ' and BDT.SN2, and GetMedianPres merges them into one number.
                    P1 = GetVarValue("P", BDT.Node.Pres(BDT.SN1(idTok)), 0, L_InputVals) 'tlak na uzlu
                    P2 = GetVarValue("P", BDT.Node.Pres(BDT.SN2(idTok)), 0, L_InputVals) 'tlak na uzlu
                    'Pinlet, Pexit

                    TstrID = GetMedianPres(P1, P2)

                    PutValues22 = Trim(Str(TstrID))

                Case Else
                    ' Types starting with @, &, ~ or # pass through as calls of their own name,
                    ' e.g. "@X" with "5" gives "@X(5)".
                    If Left(strTP, 1) = "@" Then
                        PutValues22 = strTP & "(" & strID & ")" '15.1.04
                    ElseIf Left(strTP, 1) = "&" Then
                        PutValues22 = strTP & "(" & strID & ")" '15.1.04
                    ElseIf Left(strTP, 1) = "~" Then
                        PutValues22 = strTP & "(" & strID & ")" '15.1.04
                    ElseIf Left(strTP, 1) = "#" Then
                        PutValues22 = strTP & "(" & strID & ")" '17.1.07
                    Else

                        Dim UDEfact, TstrID As Double, vypTP As Boolean

                        Select Case strTP
                            ' Only S, MF and M, and only with L_InputVals set, go through
                            ' CalcFlowCor, which receives the factor UDEfact and the flag vypTP.
                            Case "S", "MF", "M"
                                UDEfact = 1
                                If L_InputVals Then CalcFlowCor(idTok, UDEfact, vypTP, L_InputVals, L_ArgsToBasic)
                            Case Else
                                UDEfact = 1 : vypTP = False
                        End Select

                        ' When vypTP comes back set, the factor returns to 1, so the value is not
                        ' scaled.
                        If vypTP Then UDEfact = 1

                        TstrID = GetVarValue(strTP, idTok, 0, L_InputVals)
                        ' With both L_ArgsToBasic and L_VarsToBasic set, RecalcArgUDE converts the
                        ' value and the stock-factor step is skipped.
                        If L_ArgsToBasic And L_VarsToBasic Then
                            TstrID = RecalcArgUDE(strTP, TstrID, True, idTok)
                        ElseIf strTP = "S" And IsNonZero(BDT.StockFact - 1) Then
                            Dim Stream As String
                            Stream = GetStrmSymbol(idTok)
                            If Stream <> VarTP.M Then TstrID /= BDT.StockFact '4.12.06
                        End If

                        TstrID = TstrID * UDEfact
                        PutValues22 = Trim(Str(TstrID))

                    End If
            End Select

        Else

            'objPos>1
            Dim strTP1, strID2 As String, PrvnichNula As Integer
            Dim idxTP As Integer, [ctype] As String
            Dim vel, zn, TstrID, TstrID2, vyp As Double, vypTP As Boolean

            ' For "3:7:2" the part before the first colon, "3", is the first argument and "7:2"
            ' stays in strID2.
            strTP1 = Left(strID, objPos - 1) 'typ argumentu
            strID2 = Mid(strID, objPos + 1) 'id argumentu
            idTok = Val(strTP1)
            ' idxTP stays 0 unless the F or EM case sets it; further down it chooses between a
            ' read value and a GetH call text.
            idxTP = 0
            [ctype] = strTP
            Select Case [ctype] 'typ funkce
                ' TEQ and PEQ split the identifier at its colons and pass parts 1 to 3 to
                ' ModelProperty, giving a numeric result.
                Case "TEQ", "PEQ" '9.3.2010

                    Dim strArr() As String, Arg As Integer, aTstrID, aTstrID2, aTstrID3 As Integer

                    LineDemount(strID, strArr, ":", "")
                    ' ReDim Preserve makes indexes up to 3 exist even when fewer parts were
                    ' written.
                    ReDim Preserve strArr(3)

                    aTstrID = Val(strArr(1))
                    aTstrID2 = Val(strArr(2))
                    aTstrID3 = Val(strArr(3))

                    TstrID = ModelProperty("GET" & strTP, 0, 0, aTstrID, aTstrID2, aTstrID3, 0, vypTP, ErrNum)

                    PutValues22 = Trim(Str(TstrID))

                    Exit Function

                ' STB, SPB, D, D2, the WD and WE types, E, NWE and F2 become call texts with
                ' colons turned into commas, e.g. STB with "4:1:2:0.3" gives "GETSTB(4,1,2,0.3)".
                Case "STB"
                    'vzorec:STB(node:master stream:slave stream:fract)
                    strID = ReplaceCode(strID, ":", ",") '4.12.07
                    PutValues22 = "GETSTB(" & strID & ")"
                    Exit Function
                Case "SPB"
                    'vzorec:STB(node:master stream:slave stream:fract)
                    strID = ReplaceCode(strID, ":", ",") '4.12.07
                    PutValues22 = "GETSPB(" & strID & ")"
                    Exit Function
                Case "D" 'použito i na kalkulátor
                    'vzorec D(node:master stream:slave stream:division)
                    strID = ReplaceCode(strID, ":", ",")
                    PutValues22 = "GETD(" & strID & ")"
                    Exit Function

                Case "D2" '30.10.06
                    'vzorec D()
                    strID = ReplaceCode(strID, ":", ",")
                    'vzorec GETTP(node operation object) - type of object (T,D,L,W,connections,doors,windows,sockets)
                    PutValues22 = "GETD2(" & strID & ")"
                    Exit Function

                Case "WD3", "WD1", "WD2", "WD4", "WD5" '  7.6.2004 přepracovat variabilitu použití modelu

                    strID = ReplaceCode(strID, ":", ",")

                    PutValues22 = "GET" & strTP & "(" & strID & ")"

                    Exit Function

                ' NWE is written the same way as E, as a GETE call.
                Case "E", "NWE" 'sálavost
                    'vzorec F(node:numfunc:param:div:val)
                    strID = ReplaceCode(strID, ":", ",") '4.12.07
                    PutValues22 = "GETE(" & strID & ")"
                    Exit Function

                Case "WE3", "WE1", "WE2", "WE4", "WE5" '7.6.2004 přepracovat variabilitu použití modelu

                    strID = ReplaceCode(strID, ":", ",")

                    PutValues22 = "GET" & strTP & "(" & strID & ")"

                    Exit Function

                Case "EM"
                    'vzorec EM(node:division)
                    idxTP = idTok
                    ' Only the part of strID2 before its next ':' is kept, when strID2 has one.
                    objPos = InStr(strID2, ":")
                    If objPos > 0 Then strID2 = Left(strID2, objPos - 1) 'id argumentu
                    ' EM keeps only two arguments, so "5:2:9" gives "GETH(5,2)".
                    PutValues22 = "GETH(" & strTP1 & "," & strID2 & ")"
                    Exit Function
                Case "F" '18.4.01
                    'vzorec F(node:numfunc:param:div:val)
                    objPos = InStr(strID2, ":")

                    If objPos > 0 Then
                        strID2 = Left(strID2, objPos - 1) 'id argumentu
                    End If
                    ' F does not exit here. idxTP takes the first argument without its sign, so a
                    ' nonzero first argument leads to the GetH call text below, e.g. "-2:3:1"
                    ' gives "GetH(-2,3,1)". A first argument of 0 is read as a value instead.
                    idxTP = idTok
                    If idTok < 0 Then idxTP = 0 - idTok '7.6.2004
                Case "F2" '26.10.06
                    'vzorec F(node:numfunc:param:div:val)
                    strID = ReplaceCode(strID, ":", ",")

                    PutValues22 = "GETH2(" & strID & ")"
                    Exit Function

                ' LMTD, LMTD2 and AMTD take five colon parts; AMTD goes to ModelAMTD and the other
                ' two go to ModelLMTD.
                Case "LMTD", "LMTD2", "AMTD"
                    'v.5
                    Dim strArr() As String, Arg As Integer, aTstrID, aTstrID2, aTstrID3, aTstrID4, aTstrID5 As Integer

                    LineDemount(strID, strArr, ":", "")
                    ReDim Preserve strArr(5)

                    aTstrID = Val(strArr(1)) 'typNU
                    aTstrID2 = Val(strArr(2))  'typNU
                    aTstrID3 = Val(strArr(3)) 'typNU
                    aTstrID4 = Val(strArr(4)) 'typNU
                    aTstrID5 = Val(strArr(5)) 'typNU
                    If strTP = "AMTD" Then
                        TstrID = ModelAMTD(aTstrID, aTstrID2, aTstrID3, aTstrID4, aTstrID5, vypTP, ErrNum)
                    Else
                        TstrID = ModelLMTD(aTstrID, aTstrID2, aTstrID3, aTstrID4, aTstrID5, vypTP, ErrNum)
                    End If

                    PutValues22 = Trim(Str(TstrID))

                    Exit Function

                ' PSEN hands the whole part array, padded to index 6, to ModelSen.
                Case "PSEN"
                    'v.7 120211
                    Dim strArr() As String

                    LineDemount(strID, strArr, ":", "")
                    ReDim Preserve strArr(6)

                    TstrID = ModelSen(strArr, vypTP, ErrNum)

                    PutValues22 = Trim(Str(TstrID))

                    Exit Function

            End Select

            ' Reached by F and by every colon type not handled above; these are read as values for
            ' node strTP1 and connector strID2.
            If idxTP = 0 Then

                Dim idTok2 As Integer
                idTok2 = Val(strID2)
                ' Only type C, and only with L_InputVals set, gets a correction: CalcConcCor
                ' receives a multiplier vel and an offset zn, which start as 1 and 0.
                If [ctype] = "C" Then
                    vel = 1
                    zn = 0
                    If L_InputVals Then CalcConcCor(Val(strTP1), idTok2, vel, zn, vypTP, L_InputVals, L_ArgsToBasic) 'vstupni koncentrace
                Else
                    vel = 1 : zn = 0 : vypTP = False
                End If

                ' If vypTP comes back set, the correction is dropped.
                If vypTP Then vel = 1 : zn = 0

                TstrID = GetVarValue([ctype], Val(strTP1), idTok2, L_InputVals) 'hodinoris strid jako uzel, strid2 jako  konektor
                If L_ArgsToBasic And L_VarsToBasic Then TstrID = RecalcArgUDE([ctype], TstrID, True, Val(strTP1))
                ' Example: value 2 with vel 1.5 and zn 0.1 gives 3.1.
                TstrID = TstrID * vel + zn 'oprava na korekci koncentrace

                PutValues22 = Trim(Str(TstrID))

            Else

                strID = ReplaceCode(strID, ":", ",") '4.12.07
                PutValues22 = "GetH(" & strID & ")" 'v.1

            End If

        End If

L5:

    End Function

    '_________________________________________________________________________________

    Function PutValues33(ByVal strFormWithValues As String, ByRef ErrNum As Integer) As Double

        'podrezanie formule o prazdnych znakov zo zacuatku a konca, aby ich interpretecna nacitala

        On Error GoTo ErrHandl

        ' Evaluates a formula whose references are already replaced, returning the number and
        ' setting ErrNum. Idx is a one-element array handed to InterpretFormula.
        Dim Idx(0) As TypIdentifikator
        Dim [Char] As Integer
        Dim FormStr As String, Result As Double

        ' StackNum, StackOper, their tops STN and STO and the bracket count Zavorky are shared
        ' with InterpretFormula and PopNum, so they are reset before every run. With LastDim at
        ' 100, each stack has indexes 0 to 100.
        ReDim StackNum(LastDim), StackOper(LastDim) 'dimenzovani
        STN = 0 : STO = 0 'zasobniku
        Zavorky = 0
        ErrNum = 0

        strFormWithValues = UCase(Trim(strFormWithValues))
        ' "**" is rewritten as "^" plus a space, which keeps the length so the Mid statement can
        ' overwrite in place; e.g. "2**3" becomes "2^ 3".
        Dim pos As Integer = InStr(strFormWithValues, "**")
        Do Until pos = 0
            Mid(strFormWithValues, pos, 2) = "^ "
            pos = InStr(strFormWithValues, "**")
        Loop

        If strFormWithValues <> "" Then
            ' Outer brackets let InterpretFormula read the whole formula as one group closed by
            ' ")", e.g. "2+3" is read as "(2+3)".
            FormStr = "(" & strFormWithValues & ")"
        Else
            PutValues33 = 0
            ErrNum = -12 'prazdna formule
        End If

        ' DelkaFunkce holds the length of the bracketed text, and [Char] is the 1-based read
        ' position.
        DelkaFunkce = Len(FormStr)
        [Char] = 1

        Promennych = 0 ' aby počítadlo bylo od nulby při každém požádání o výpočet

        InterpretFormula(FormStr, Idx, [Char], ErrNum, ")")

        ' After a clean run, a nonzero Zavorky means the brackets did not balance, which is
        ' reported as -8.
        If ErrNum = 0 Then
            If Zavorky Then ErrNum = -8 'Konci '41 - '402 podezřelé
        Else
            'V InterpretFormula ošetřeno
            ErrNum = ErrNum
        End If

        ' The value left on the number stack is the result, even when ErrNum is set.
        Result = PopNum()

        PutValues33 = Result

        Exit Function

ErrHandl:
        ' Any runtime error gives 0, with the error number in ErrNum.
        PutValues33 = 0.0#
        ErrNum = Err.Number

        ' Errors 5, 6 and 11 are an invalid procedure call, overflow and division by zero in VB
        ' numbering. They are made negative like the evaluator's own codes such as -8 and -12,
        ' while other numbers stay positive.
        If ErrNum = 5 Then ErrNum = -ErrNum 'proc nepoužívá 13?
        If ErrNum = 6 Then ErrNum = -ErrNum '401
        If ErrNum = 11 Then ErrNum = -ErrNum '401

    End Function

End Module
End Namespace
