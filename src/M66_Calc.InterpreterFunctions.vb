' Parses and evaluates function calls inside a text formula, working on module-level number and
' operator stacks (StackNum/STN, StackOper/STO) and a shared read pointer UkazatelFunkce. The
' Interpret routines read comma-separated arguments through ArgumentFound, which reads a token
' with KousekVyrazu and hands the rest to InterpretFormula, and then pop each argument's value off
' the number stack. Argument values pick input variables through GetVarValue, are optionally
' converted to base units and checked, and then go to a property routine. The result goes back to
' task units unless L_VarsToBasic is set. The density and entropy routines change composition data
' in BDT for the call and restore it afterwards. Errors come back as codes in ErrNum, and any
' error sets the result to zero.
Namespace Torlafen.Net
Partial Module M66_Calc

    ''' <summary>
    ''' Expects three arguments, which are T, P and X references passed to GetVarValue. X selects
    ''' the phase and strKousek picks GetTEQ or GetPEQ. Any other name leaves the result at zero
    ''' without an error. A QC flag set by the property call becomes error -13.
    ''' </summary>
    Public Sub InterpretEquiPoint(ByVal strFormula As String, ByVal strKousek As String, ByVal Identifikatory() As TypIdentifikator, ByRef UkazatelFunkce As Integer, ByRef TypKousku As Integer, ByRef Hodnota As Double, ByRef ErrNum As Integer)

        Dim FoundArg1 As Boolean, FoundArg2 As Boolean, FoundArg3 As Boolean
        Dim Count As Integer
        Dim TVal As Double, PVal As Double, XVal As Double, Phase As Integer
        Dim QC As Boolean

        ' The result starts at zero because the early Exit Sub paths for a bad T or P skip the
        ' final reset.
        Hodnota = 0
        ErrNum = noerror

        FoundArg1 = ArgumentFound(strFormula, Identifikatory, UkazatelFunkce, TypKousku, ErrNum, ",")
        If FoundArg1 Then
            ' ArgumentFound leaves the evaluated argument on the number stack, and the popped
            ' value becomes GetVarValue's index argument.
            Count = PopNum
            ' Steps the pointer back one character before the next argument, because ArgumentFound
            ' starts by consuming one token through KousekVyrazu. The third argument has no such
            ' step back.
            UkazatelFunkce -= 1
            TVal = GetVarValue("T", Count, 0, L_InputVals)
            If L_ArgsToBasic Then TVal = RecalcVAL(TVal, uFactT, uRefT, True)
            ' A non-positive temperature is rejected with -5 only when Count is positive, so a
            ' Count of zero or less lets a zero value through.
            If IsLEZero(TVal) And Count > 0 Then
                ErrNum = -5
                Exit Sub
            End If
            FoundArg2 = ArgumentFound(strFormula, Identifikatory, UkazatelFunkce, TypKousku, ErrNum, ",")
            If FoundArg2 Then
                Count = PopNum
                UkazatelFunkce -= 1
                PVal = GetVarValue("P", Count, 0, L_InputVals)
                If L_ArgsToBasic Then PVal = RecalcVAL(PVal, uFactP, uRefP, True)
                If IsLEZero(PVal) And Count > 0 Then
                    ErrNum = -5
                    Exit Sub
                End If
                FoundArg3 = ArgumentFound(strFormula, Identifikatory, UkazatelFunkce, TypKousku, ErrNum, ",")
                If FoundArg3 Then
                    Count = PopNum
                    XVal = GetVarValue("X", Count, 0, L_InputVals)
                    If L_ArgsToBasic Then XVal = RecalcVAL(XVal, uFactX, 0, True)
                    ' Example: X = 0.8 gives phase 1, and X = 0.5 exactly gives phase 2.
                    Phase = IIf(XVal > 0.5, 1, 2)
                    If strKousek = "GETTEQ" Then
                        Hodnota = GetTEQ(Phase, TVal, PVal, QC, 0)
                        ' Converts from the "K" unit code only when results are not wanted in base
                        ' units.
                        If Not L_VarsToBasic Then Hodnota = RecalcToTaskUnits("T", "K", Hodnota, 0)
                    ElseIf strKousek = "GETPEQ" Then
                        Hodnota = GetPEQ(Phase, TVal, PVal, QC, 0)
                        If Not L_VarsToBasic Then Hodnota = RecalcToTaskUnits("P", "PA", Hodnota, 0)
                    End If

                    ' QC is a local that only the property call sets, and it starts False.
                    If Not QC Then
                        ErrNum = noerror
                    Else
                        ErrNum = -13
                    End If
                End If
            End If
        End If

        If ErrNum <> noerror Then Hodnota = 0

    End Sub

    ''' <summary>
    ''' Takes five arguments in order: a component selector, a stream number, and the T, P and X
    ''' references. Unlike InterpretEquiPoint, no phase is derived from X, and the second argument
    ''' goes to GetStrmDensM as StrNum.
    ''' </summary>
    Public Sub InterpretDens(ByVal strFormula As String, ByVal Identifikatory() As TypIdentifikator, ByRef UkazatelFunkce As Integer, ByRef TypKousku As Integer, ByRef Hodnota As Double, ByRef ErrNum As Integer)

        Dim FoundArg1 As Boolean, FoundArg2 As Boolean, FoundArg3 As Boolean, FoundArg4 As Boolean, FoundArg5 As Boolean
        Dim StrNum As Integer, Count As Integer
        Dim Phase As Double
        Dim Tval As Double, PVal As Double, Xval As Double, Cval As Double
        Dim QC As Boolean, i As Integer, k As Integer, kk As Integer
        Dim CS As TypeC
        Dim EL As TypeELM

        Hodnota = 0
        ErrNum = noerror

        FoundArg1 = ArgumentFound(strFormula, Identifikatory, UkazatelFunkce, TypKousku, ErrNum, ",")
        If FoundArg1 Then
            Cval = PopNum
            UkazatelFunkce -= 1
            FoundArg2 = ArgumentFound(strFormula, Identifikatory, UkazatelFunkce, TypKousku, ErrNum, ",")
            If FoundArg2 Then
                Phase = PopNum
                ' Implicit Double-to-Integer conversion rounds to the nearest value with halves to
                ' even, so 2.5 becomes 2 and 3.5 becomes 4.
                StrNum = Phase
                UkazatelFunkce -= 1
                FoundArg3 = ArgumentFound(strFormula, Identifikatory, UkazatelFunkce, TypKousku, ErrNum, ",")
                If FoundArg3 Then
                    Count = PopNum
                    Tval = GetVarValue("T", Count, 0, L_InputVals)
                    If L_ArgsToBasic Then Tval = RecalcVAL(Tval, uFactT, uRefT, True)
                    If IsLEZero(Tval) And Count > 0 Then
                        ErrNum = -5
                        Exit Sub
                    End If
                    UkazatelFunkce -= 1
                    FoundArg4 = ArgumentFound(strFormula, Identifikatory, UkazatelFunkce, TypKousku, ErrNum, ",")
                    If FoundArg4 Then
                        Count = PopNum
                        PVal = GetVarValue("P", Count, 0, L_InputVals)
                        If L_ArgsToBasic Then PVal = RecalcVAL(PVal, uFactP, uRefP, True)
                        If IsLEZero(PVal) And Count > 0 Then
                            ErrNum = -5
                            Exit Sub
                        End If
                        UkazatelFunkce -= 1
                        FoundArg5 = ArgumentFound(strFormula, Identifikatory, UkazatelFunkce, TypKousku, ErrNum, ",")
                        If FoundArg5 Then
                            Count = PopNum
                            Xval = GetVarValue("X", Count, 0, L_InputVals)
                            If L_ArgsToBasic Then Xval = RecalcVAL(Xval, uFactX, 0, True)
                            ' The same rounding applies to the component selector.
                            kk = Cval
                            ' With L_InputVals, the input composition row MS(kk) is copied into
                            ' OutV for columns 1 to C.n, converted with uFactC when L_ArgsToBasic
                            ' is set, so the density routine works on input values. C and ELM are
                            ' saved first and put back after the call.
                            If L_InputVals Then
                                With BDT
                                    CS = .C
                                    EL = ELM
                                    ' Clone gives OutV its own array before its row is
                                    ' overwritten.
                                    .C.OutV = .C.OutV.Clone()
                                    For k = 1 To .C.n
                                        .C.OutV(.MS(kk), k) = .C.InV(.MS(kk), k)
                                        If L_ArgsToBasic Then .C.OutV(.MS(kk), k) = RecalcVAL(.C.OutV(.MS(kk), k), uFactC, 0, True)
                                    Next
                                End With
                            Else
                                ' Otherwise the ConcBas entry for MS(|kk|) is saved in i and
                                ' replaced with BalBas for the call.
                                i = BDT.ConcBas(BDT.MS(Math.Abs(kk)))
                                BDT.ConcBas(BDT.MS(Math.Abs(kk))) = BDT.BalBas
                            End If
                            ' When both T and P are exactly zero, which can only pass the checks
                            ' above with a Count of zero or less, they fall back to 273.15 and
                            ' 101325.
                            If IsEQZero(Tval) And IsEQZero(PVal) Then
                                Tval = 273.15
                                PVal = 101325
                            End If
                            Hodnota = GetStrmDensM(kk, StrNum, Tval, PVal, Xval, 0, QC, False)
                            ' Restoring happens before QC is examined, so the shared state is put
                            ' back whether or not the call succeeded.
                            If L_InputVals Then
                                BDT.C = CS
                                ELM = EL
                            Else
                                BDT.ConcBas(BDT.MS(Math.Abs(kk))) = i
                            End If


                            If Not QC Then
                                ' The density is converted from "KG/M^3" only on success. On -13
                                ' the result is zeroed below anyway.
                                If Not L_VarsToBasic Then Hodnota = RecalcToTaskUnits("D", "KG/M^3", Hodnota, 0)
                                ErrNum = noerror
                            Else
                                ErrNum = -13
                            End If

                        End If

                    End If

                End If
            End If
        End If

        If ErrNum <> noerror Then Hodnota = 0

    End Sub

    ''' <summary>
    ''' Uses the same argument layout as InterpretDens, but the second argument is a flag. A
    ''' positive value selects GetCompDensPure with that index, and zero or below selects
    ''' GetCompDensMix, which also receives L_InputVals and L_ArgsToBasic.
    ''' </summary>
    Public Sub InterpretDens2(ByVal strFormula As String, ByVal Identifikatory() As TypIdentifikator, ByRef UkazatelFunkce As Integer, ByRef TypKousku As Integer, ByRef Hodnota As Double, ByRef ErrNum As Integer)

        Dim FoundArg1 As Boolean, FoundArg2 As Boolean, FoundArg3 As Boolean, FoundArg4 As Boolean, FoundArg5 As Boolean
        Dim StrNum As Integer, Count As Integer
        Dim Priznak As Double
        Dim Tval As Double, PVal As Double, Xval As Double, Cval As Double
        Dim QC As Boolean, i As Integer, k As Integer, kk As Integer
        Dim CS As TypeC
        Dim EL As TypeELM

        Hodnota = 0
        ErrNum = noerror

        FoundArg1 = ArgumentFound(strFormula, Identifikatory, UkazatelFunkce, TypKousku, ErrNum, ",")
        If FoundArg1 Then
            Cval = PopNum
            UkazatelFunkce -= 1
            FoundArg2 = ArgumentFound(strFormula, Identifikatory, UkazatelFunkce, TypKousku, ErrNum, ",")
            If FoundArg2 Then
                Priznak = PopNum
                StrNum = Priznak
                UkazatelFunkce -= 1
                FoundArg3 = ArgumentFound(strFormula, Identifikatory, UkazatelFunkce, TypKousku, ErrNum, ",")
                If FoundArg3 Then
                    Count = PopNum
                    Tval = GetVarValue("T", Count, 0, L_InputVals)
                    If L_ArgsToBasic Then Tval = RecalcVAL(Tval, uFactT, uRefT, True)
                    If IsLEZero(Tval) And Count > 0 Then
                        ErrNum = -5
                        Exit Sub
                    End If
                    UkazatelFunkce -= 1
                    FoundArg4 = ArgumentFound(strFormula, Identifikatory, UkazatelFunkce, TypKousku, ErrNum, ",")
                    If FoundArg4 Then
                        Count = PopNum
                        PVal = GetVarValue("P", Count, 0, L_InputVals)
                        If L_ArgsToBasic Then PVal = RecalcVAL(PVal, uFactP, uRefP, True)
                        If IsLEZero(PVal) And Count > 0 Then
                            ErrNum = -5
                            Exit Sub
                        End If
                        UkazatelFunkce -= 1
                        FoundArg5 = ArgumentFound(strFormula, Identifikatory, UkazatelFunkce, TypKousku, ErrNum, ",")
                        If FoundArg5 Then
                            Count = PopNum
                            Xval = GetVarValue("X", Count, 0, L_InputVals)
                            If L_ArgsToBasic Then Xval = RecalcVAL(Xval, uFactX, 0, True)
                            kk = Cval
                            If L_InputVals Then
                                With BDT
                                    CS = .C
                                    EL = ELM
                                    .C.OutV = .C.OutV.Clone()
                                    For k = 1 To .C.n
                                        .C.OutV(.MS(kk), k) = .C.InV(.MS(kk), k)
                                        If L_ArgsToBasic Then .C.OutV(.MS(kk), k) = RecalcVAL(.C.OutV(.MS(kk), k), uFactC, 0, True)
                                    Next
                                End With
                            Else
                                ' Only the ConcBas entry is saved here, and it is not replaced
                                ' before the call. It is still written back afterwards.
                                i = BDT.ConcBas(BDT.MS(Math.Abs(kk)))
                            End If
                            If IsEQZero(Tval) And IsEQZero(PVal) Then
                                Tval = 273.15
                                PVal = 101325
                            End If
                            ' Example: a flag of 2 calls GetCompDensPure(kk, 2, ...), while 0, 0.4
                            ' or -1 use the mixture routine.
                            If CInt(Priznak) > 0 Then
                                Hodnota = GetCompDensPure(kk, CInt(Priznak), 0, L_InputVals, Tval, PVal, Xval, QC)
                            Else
                                Hodnota = GetCompDensMix(kk, 0, L_InputVals, L_ArgsToBasic, Tval, PVal, Xval, QC, 0)
                            End If
                            If L_InputVals Then
                                BDT.C = CS
                                ELM = EL
                            Else
                                BDT.ConcBas(BDT.MS(Math.Abs(kk))) = i
                            End If

                            If Not QC Then
                                If Not L_VarsToBasic Then Hodnota = RecalcToTaskUnits("D", "KG/M^3", Hodnota, 0)
                                ErrNum = noerror
                            Else
                                ErrNum = -13
                            End If

                        End If

                    End If

                End If
            End If
        End If

        If ErrNum <> noerror Then Hodnota = 0

    End Sub

    ''' <summary>
    ''' Uses the same five arguments and composition handling as InterpretDens but calls
    ''' GetStrmEntro, and it has no zero T/P fallback.
    ''' </summary>
    Public Sub InterpretEntro(ByVal strFormula As String, ByVal Identifikatory() As TypIdentifikator, ByRef UkazatelFunkce As Integer, ByRef TypKousku As Integer, ByRef Hodnota As Double, ByRef ErrNum As Integer)

        Dim FoundArg1 As Boolean, FoundArg2 As Boolean, FoundArg3 As Boolean, FoundArg4 As Boolean, FoundArg5 As Boolean
        Dim StrNum As Integer, Count As Integer
        Dim Phase As Double
        Dim Tval As Double, PVal As Double, Xval As Double, Cval As Double
        Dim QC As Boolean, i As Integer, k As Integer, kk As Integer
        Dim CS As TypeC
        Dim EL As TypeELM

        Hodnota = 0
        ErrNum = noerror

        FoundArg1 = ArgumentFound(strFormula, Identifikatory, UkazatelFunkce, TypKousku, ErrNum, ",")
        If FoundArg1 Then
            Cval = PopNum
            UkazatelFunkce -= 1
            FoundArg2 = ArgumentFound(strFormula, Identifikatory, UkazatelFunkce, TypKousku, ErrNum, ",")
            If FoundArg2 Then
                Phase = PopNum
                StrNum = Phase
                UkazatelFunkce -= 1
                FoundArg3 = ArgumentFound(strFormula, Identifikatory, UkazatelFunkce, TypKousku, ErrNum, ",")
                If FoundArg3 Then
                    Count = PopNum
                    Tval = GetVarValue("T", Count, 0, L_InputVals)
                    If L_ArgsToBasic Then Tval = RecalcVAL(Tval, uFactT, uRefT, True)
                    If IsLEZero(Tval) And Count > 0 Then
                        ErrNum = -5
                        Exit Sub
                    End If
                    UkazatelFunkce -= 1
                    FoundArg4 = ArgumentFound(strFormula, Identifikatory, UkazatelFunkce, TypKousku, ErrNum, ",")
                    If FoundArg4 Then
                        Count = PopNum
                        PVal = GetVarValue("P", Count, 0, L_InputVals)
                        If L_ArgsToBasic Then PVal = RecalcVAL(PVal, uFactP, uRefP, True)
                        If IsLEZero(PVal) And Count > 0 Then
                            ErrNum = -5
                            Exit Sub
                        End If
                        UkazatelFunkce -= 1
                        FoundArg5 = ArgumentFound(strFormula, Identifikatory, UkazatelFunkce, TypKousku, ErrNum, ",")
                        If FoundArg5 Then
                            Count = PopNum
                            Xval = GetVarValue("X", Count, 0, L_InputVals)
                            If L_ArgsToBasic Then Xval = RecalcVAL(Xval, uFactX, 0, True)
                            kk = Cval
                            If L_InputVals Then
                                With BDT
                                    CS = .C
                                    EL = ELM
                                    .C.OutV = .C.OutV.Clone()
                                    For k = 1 To .C.n
                                        .C.OutV(.MS(kk), k) = .C.InV(.MS(kk), k)
                                        If L_ArgsToBasic Then .C.OutV(.MS(kk), k) = RecalcVAL(.C.OutV(.MS(kk), k), uFactC, 0, True)
                                    Next
                                End With
                            Else
                                i = BDT.ConcBas(BDT.MS(Math.Abs(kk)))
                                BDT.ConcBas(BDT.MS(Math.Abs(kk))) = BDT.BalBas
                            End If
                            Hodnota = GetStrmEntro(kk, StrNum, Tval, PVal, Xval, QC, False, False)
                            If L_InputVals Then
                                BDT.C = CS
                                ELM = EL
                            Else
                                BDT.ConcBas(BDT.MS(Math.Abs(kk))) = i
                            End If

                            If Not QC Then
                                ' On success, converts from the base CP unit to a specific-heat
                                ' unit built from the task's Spen and Temp units.
                                If Not L_VarsToBasic Then Hodnota = RecalcCP(BaseUnit("CP"), GetSHeatUnit(BDT.U.Spen, BDT.U.Temp), Hodnota)
                                ErrNum = noerror
                            Else
                                ErrNum = -13
                            End If

                        End If

                    End If

                End If
            End If
        End If

        If ErrNum <> noerror Then Hodnota = 0

    End Sub

    ''' <summary>
    ''' Reads one token, then evaluates the argument through InterpretFormula up to EndChar. With
    ''' the default ")", the token must be "(" or the error is -10, and it is counted in Zavorky and
    ''' pushed onto the operator stack. With "," the token is not checked. Returns True only if
    ''' every step left ErrNum at noerror, and the value stays on the number stack for the caller to
    ''' pop.
    ''' </summary>
    Private Function ArgumentFound(ByVal strFormula As String, ByVal Identifikatory() As TypIdentifikator, ByRef UkazatelFunkce As Integer, ByRef TypKousku As Integer, ByRef ErrNum As Integer, Optional ByVal EndChar As String = ")") As Boolean

        Dim strKousek As String
        Dim Found As Boolean
        Found = False
        strKousek = KousekVyrazu(strFormula, UkazatelFunkce, TypKousku, ErrNum, EndChar)
        If ErrNum = noerror Then
            If EndChar = ")" Then If strKousek <> "(" Then ErrNum = -10
            If ErrNum <> noerror Then Exit Function
            If EndChar = ")" Then Zavorky += 1
            If EndChar = ")" Then PushOper("(", ErrNum)
            If ErrNum <> noerror Then Exit Function
            InterpretFormula(strFormula, Identifikatory, UkazatelFunkce, ErrNum, EndChar)
            If ErrNum <> noerror Then Exit Function
            Found = True
        End If
        ArgumentFound = Found

    End Function

    ''' <summary>
    ''' Skips spaces, upper-cases the character read and classifies it in TypKousku. The codes are 1
    ''' for "(", 2 for the end character or ")", 3 for an operator, 4 for a number start, 5 for a
    ''' letter, and 6 to 9 for the prefixes @, &amp;, ~ and #. Numbers continue through Cislo and
    ''' identifiers through Identifikator, and any other character sets -2.
    ''' </summary>
    Private Function KousekVyrazu(ByVal strFormula As String, ByRef UkazatelFunkce As Integer, ByRef TypKousku As Integer, ByRef ErrNum As Integer, Optional ByVal EndChar As String = ")") As String

        Dim strTypZnam As String, EofNum As Integer
        Dim strZnak As String

        TypKousku = noerror

        Do

            ' Past DelkaFunkce the function returns with no token, and TypKousku keeps its reset
            ' value.
            If UkazatelFunkce > DelkaFunkce Then Exit Function

            strZnak = UCase(Mid(strFormula, UkazatelFunkce, 1))
            UkazatelFunkce += 1

        Loop Until strZnak <> " "

        ' A sign may be folded into the following number here, which changes strZnak to the digit
        ' so it falls into the number case.
        UpravProZnamenko(strZnak, strFormula, UkazatelFunkce, strTypZnam)

        Select Case strZnak
            Case CSTR("("), "("
                TypKousku = 1
            ' EndChar is tested before ")", so a comma ends an argument when EndChar is ",", while
            ' ")" still counts as an end.
            Case EndChar
                TypKousku = 2
            Case ")"
                TypKousku = 2
            Case "+", "-", "*", "/", "^"
                TypKousku = 3
            Case "0" To "9", "."
                TypKousku = 4
                Cislo(strZnak, strFormula, strTypZnam, UkazatelFunkce, EofNum, ErrNum, EndChar)
            Case "A" To "Z"
                TypKousku = 5
                Identifikator(strZnak, strFormula, UkazatelFunkce)
            Case "@"
                TypKousku = 6
                Identifikator(strZnak, strFormula, UkazatelFunkce)
            Case "&"
                TypKousku = 7
                Identifikator(strZnak, strFormula, UkazatelFunkce)
            Case "~"
                TypKousku = 8
                Identifikator(strZnak, strFormula, UkazatelFunkce)
            Case "#"
                TypKousku = 9
                Identifikator(strZnak, strFormula, UkazatelFunkce)
            Case Else
                ErrNum = -2
        End Select
        KousekVyrazu = strZnak

    End Function

    ''' <summary>
    ''' The stack is 1-based. STN is incremented before the bounds check, so on overflow (-3) STN
    ''' stays one past the last slot.
    ''' </summary>
    Private Sub PushNum(ByVal Hodnota As Double, ByRef ErrNum As Integer)

        STN += 1
        If STN > UBound(StackNum) Then
            ErrNum = -3
        Else
            StackNum(STN) = Hodnota
        End If

    End Sub

    ''' <summary>
    ''' On an empty stack this returns 0 and leaves STN at 0.
    ''' </summary>
    Private Function PopNum() As Double

        If STN > 0 Then PopNum = StackNum(STN)
        If STN > 0 Then STN -= 1

    End Function

    Private Sub PushOper(ByVal [Operator] As String, ByRef ErrNum As Integer)

        STO += 1
        If STO > UBound(StackOper) Then
            ErrNum = -3
        Else
            StackOper(STO) = [Operator]
        End If

    End Sub

    ''' <summary>
    ''' On an empty stack STO stays 0 and no operator is returned.
    ''' </summary>
    Private Function PopOper() As String

        If STO > 0 Then PopOper = StackOper(STO)
        If STO > 0 Then STO -= 1

    End Function

    ''' <summary>
    ''' Pops the right operand, then the left one, then the operator, and pushes the result. An
    ''' empty number stack gives -4. With only one number, Op2 is 0 and Stav is 0, so "+" and "-"
    ''' still work ("-5" gives 0 - 5 = -5), but "*", "/" and "^" give -4.
    ''' </summary>
    Private Sub ProvedOperaci(ByRef ErrNum As Integer)

        Dim [Operator] As String, Op1 As Double, Op2 As Double
        Dim Vysledek As Double
        Dim Stav As Integer

        If STN = 0 Then
            ErrNum = -4
            Exit Sub
        End If

        Op1 = PopNum()
        ' Stav is an Integer used as a Boolean, where -1 is True and 0 is False.
        Stav = -1
        If STN = 0 Then Stav = 0
        Op2 = PopNum()
        [Operator] = PopOper()

        On Error GoTo Chyba

        Select Case [Operator]
            Case "+"
                Vysledek = Op2 + Op1
            Case "-"
                Vysledek = Op2 - Op1
            Case "*"
                If Stav Then Vysledek = Op2 * Op1 Else ErrNum = -4
            Case "/"
                If Stav Then Vysledek = Op2 / Op1 Else ErrNum = -4
            Case "^"
                If Stav Then Vysledek = Op2 ^ Op1 Else ErrNum = -4
        End Select
        If ErrNum = noerror Then PushNum(Vysledek, ErrNum)

        Exit Sub
Chyba:
        ' Runtime errors from the arithmetic land here. Error numbers 5, 6 and 11 are returned
        ' negated, and other numbers are returned as they are.
        ErrNum = Err.Number
        If ErrNum = 5 Then ErrNum = -ErrNum
        If ErrNum = 6 Then ErrNum = -ErrNum
        If ErrNum = 11 Then ErrNum = -ErrNum

    End Sub

    ''' <summary>
    ''' Returns True (-1) when Operator1 binds tighter than Operator2, otherwise 0. "^" beats
    ''' everything, while "*" and "/" beat only "+" and "-". For example, ("*", "+") gives -1, and
    ''' both ("*", "/") and ("+", "*") give 0.
    ''' </summary>
    Private Function VyssiPriorita(ByVal Operator1 As String, ByVal Operator2 As String) As Integer

        Select Case Operator1
            Case "^"
                VyssiPriorita = True
            Case "*", "/"
                If Operator2 = "+" Or Operator2 = "-" Then VyssiPriorita = True
            Case Else
        End Select

    End Function

    ''' <summary>
    ''' Does a case-insensitive binary search over Identifikatory(1 to Promennych), which must be
    ''' sorted ascending by upper-cased, right-trimmed Jm. On a match it returns the index and
    ''' writes the stored spelling back into Jmeno. A name outside the first-to-last range, or not
    ''' found, returns 0.
    ''' </summary>
    Private Function HledejIdent(ByRef Jmeno As String, ByVal Identifikatory() As TypIdentifikator) As Integer

        Dim Lo As Integer, Hi As Integer, Med As Integer, strJmeno As String
        Dim strHledane As String

        Lo = 1
        Hi = Promennych
        strHledane = UCase(Jmeno)
        If strHledane <= UCase(RTrim(Identifikatory(Hi).Jm)) And strHledane >= UCase(RTrim(Identifikatory(Lo).Jm)) Then
            If strHledane = UCase(RTrim(Identifikatory(Lo).Jm)) Then
                HledejIdent = Lo
                Jmeno = Identifikatory(Lo).Jm
            Else
                If strHledane = UCase(RTrim(Identifikatory(Hi).Jm)) Then
                    HledejIdent = Hi
                    Jmeno = Identifikatory(Hi).Jm
                Else

                    Do
                        Med = (Hi + Lo) \ 2
                        strJmeno = UCase(RTrim(Identifikatory(Med).Jm))
                        If strHledane < strJmeno Then
                            Hi = Med
                        ElseIf strHledane > strJmeno Then
                            Lo = Med
                        Else
                            HledejIdent = Med
                            Jmeno = Identifikatory(Med).Jm
                            Exit Do
                        End If

                    Loop While Hi - Lo - 1 > 0
                End If
            End If

        End If

    End Function

    ''' <summary>
    ''' Folds a "+" or "-" into the number after it when the sign follows "(", "^", "*" or "/".
    ''' TypZn receives the sign, Identif becomes the digit or point, and Ukazatel moves past it.
    ''' After any other character the sign stays an operator.
    ''' </summary>
    Private Sub UpravProZnamenko(ByRef Identif As String, ByVal strFormula As String, ByRef Ukazatel As Integer, ByRef TypZn As String)

        Dim strIdent As String = ""

        If Identif = "-" Or Identif = "+" Then
            ' Folding needs Ukazatel + 1 to be below DelkaFunkce, so a signed number in the last
            ' characters of the formula is not folded.
            If Ukazatel + 1 < DelkaFunkce Then
                strIdent = UCase(Mid(strFormula, Ukazatel, 1))
                If strIdent = "." Or strIdent Like "[0-9]" Then
                    ' Ukazatel already points past the sign, so Ukazatel - 2 is the character just
                    ' before the sign. A sign at the start of the formula reads itself and is not folded.
                    Select Case UCase(Mid(strFormula, Math.Max(Ukazatel - 2, 1), 1))
                        Case "(", "^", "*", "/"
                            TypZn = Identif
                            Identif = strIdent
                            Ukazatel += 1
                        Case Else
                    End Select
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Reads a number in up to two Cislo2 passes that share Exponent. After the first pass, an end
    ''' of input or an error stops the read. Otherwise Znamenko reads a sign, an end reported there
    ''' becomes -1, and the second pass always uses ")" as its end character whatever EndChar was.
    ''' </summary>
    Sub Cislo(ByRef z As String, ByVal strFormula As String, ByVal TypZnam As String, ByRef UkazatelFunkce As Integer, ByRef EofNum As Integer, ByRef ErrNum As Integer, Optional ByVal EndChar As String = ")")

        EofNum = noerror
        Dim Exponent As Integer = 0

        Cislo2(z, strFormula, TypZnam, UkazatelFunkce, EofNum, Exponent, ErrNum, EndChar)

        If EofNum <> 0 Then Exit Sub
        If ErrNum <> noerror Then Exit Sub
        Znamenko(z, strFormula, UkazatelFunkce, EofNum)
        If EofNum <> noerror Then ErrNum = -1 Else Cislo2(z, strFormula, TypZnam, UkazatelFunkce, EofNum, Exponent, ErrNum, ")")

    End Sub

End Module
End Namespace
