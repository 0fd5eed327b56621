' Evaluates an infix formula string and leaves its value on the module's number stack, using a
' separate operator stack with a precedence check before each push. KousekVyrazu supplies one
' token at a time, and InterpretFormula calls itself for each opening parenthesis, sharing the
' Zavorky counter. Function tokens read their arguments through ArgumentFound, which evaluates
' each argument onto the number stack; the code then pops the argument, usually treats it as a
' variable index, and calls a property routine. Unit conversion of arguments and results depends
' on the shared flags L_ArgsToBasic and L_VarsToBasic. The position pointer and the negative
' ErrNum codes are passed ByRef, so the caller resumes where this call stopped or aborts on the
' code.
Imports System.Math

Namespace Torlafen.Net
Partial Module M66_Calc

    ''' <summary>
    ''' Returns nothing itself: the evaluated value is pushed on the number stack, and
    ''' UkazatelFunkce is left just past the consumed text. Each case that reads arguments moves the
    ''' pointer through ArgumentFound and often steps it back by one before the next argument.
    ''' Changing that stepping shifts where the next argument begins. ErrNum is 0 on success. A
    ''' nonzero code makes the routine return at once, without draining the operator stack.
    ''' </summary>
    Private Sub InterpretFormula(ByRef strFormula As String, ByVal Identifikatory() As TypIdentifikator,
                                 ByRef UkazatelFunkce As Integer, ByRef ErrNum As Integer, Optional ByVal EndChar As String = ")")
        ' ----------------------------------------------------------------------------------------------------------------------
        ' -------- modul.procedura, ktera interpretuje podretezec stredniku (ulohovy vztah nebo vztah pro vypocet vlastnosti latky)
        ' - pouzita procedura KousekVyrazu
        ' -- vstupem jsou
        ' strFormula     ... analyzovany vyraz
        ' Identifikatory ... pole identifikatoru
        ' UkazatelFunkce ... ukazatel na pozici ve formuli, odkud se ma pokracovat v analyze
        ' EndChar        ... ukoncovaci znak ("," nebo "}")
        ' -- ve strFormula je ukoncovaci znak EndChar
        ' -- pri volani z ProvedOperaci se predpoklada EndChar="}", takze na konci
        ' -- se uz nemaze zavorka (u predefinovanych funkci v KrokZpet) 2.5.98
        ' -- vystupem jsou
        ' UkazatelFunkce ... ukazatel na pozici, kde skoncil analyzovany podretezec
        ' ErrNum .......... chyb. kod (0 ... BEZ chyby)
        ' ----------------------------------------------------------------------------------------------------------------------
        Dim TD, TL As Integer
        ' B is the value pushed once after the inner function Select in case 5, whether it is set
        ' directly or through a ByRef helper. C carries the extra leading component argument of
        ' GETH2 and is 0 for GETH.
        Dim A, B, C As Double
        Dim Polozka, Nazev As String
        Dim Pozice As Integer
        ' Variable indices popped from the number stack and handed to GetVarValue. When TIN is -3,
        ' a VarNumX above zero sends GETH to GetStrmEnthX instead of GetStrmEnth.
        Dim VarNum, VarNumX As Integer
        Dim KomU, KomR As Integer
        ' TIN is the medium selector passed to the property routines, taken from the first GETH
        ' argument or fixed by the GETSP/GETST branches. POR holds popped variable or pipe
        ' indices.
        Dim TIN As Integer, POR As Integer

        ' Holds the BDT concentration entry that the GETH branch overwrites, so it can be written
        ' back after the enthalpy call.
        Dim Tin0 As Integer

        Dim OK As Boolean
        Dim W, T0, P0, X0, E0, TK As Double
        ' Set ByRef by the property routines, or from IsValMissing. True means the computed B is
        ' not usable and the branch reports -5.
        Dim WCor As Boolean
        Dim ArgFound As Boolean
        ' LK is the position of a named identifier, and 0 means not found. SP receives the raw
        ' popped GETSP argument before it is converted into the integer POR.
        Dim LK As Integer, SP As Double
        ' One character at the pointer, used after the second GETWD3/GETWE3 argument to see
        ' whether the call closed with ")".
        Dim LL As String
        ' Vector index and unit name used to convert a P-table result back into task units.
        Dim VEC As Integer, JED As String

        ' --- obsluha lokalnich chyb
        On Error GoTo ErrorHandler

        ' One token per pass. The loop ends when the pointer passes DelkaFunkce, or earlier when
        ' case 2 jumps to KonecCteni. The "<=" allows a final terminator character at the very end
        ' of the text.
        Do

            '--------- cte se dalsi operand
            Polozka = KousekVyrazu(strFormula, UkazatelFunkce, TD, ErrNum, EndChar)
            ' A tokenizer error aborts without reducing the stacks, so the caller must treat their
            ' contents as invalid.
            If ErrNum <> 0 Then Exit Sub

            ' The token type comes from KousekVyrazu: 1 opening parenthesis, 2 closing or end
            ' character, 3 operator, 4 number, 5 named function or variable, 6 to 9 the prefixed
            ' table functions P, D, V and T#.
            Select Case TD

                Case 1
                    '--------- otevrena zavorka
                    Zavorky = Zavorky + 1
                    ' The "(" on the operator stack is the barrier that stops the recursive call's
                    ' drain loop. The recursive call also pops it at its end, so after the return
                    ' the bracketed value sits on the number stack as one operand.
                    PushOper("(", ErrNum)
                    If ErrNum <> 0 Then Exit Sub
                    ' The inner call always ends at ")", whatever this call's own EndChar is, and
                    ' it advances the shared pointer past the bracket.
                    InterpretFormula(strFormula, Identifikatory,
                                     UkazatelFunkce, ErrNum, ")")
                    If ErrNum <> 0 Then Exit Sub

                Case 2
                    ' --------- uzavrena zavorka
                    If EndChar = ")" Then Zavorky = Zavorky - 1
                    GoTo KonecCteni

                Case 3
                    '--------- operator
                    While Not (StackOper(STO) = "(" Or CBool(VyssiPriorita(Polozka, StackOper(STO))))
                        ProvedOperaci(ErrNum)
                        If ErrNum <> 0 Then Exit Sub
                    End While
                    ' The incoming operator waits on the stack until a later operator or the final
                    ' drain applies it.
                    PushOper(Polozka, ErrNum)
                    If ErrNum <> 0 Then Exit Sub

                Case 4
                    '--------- cislo
                    If IsAppDbl(Polozka, A) Then
                        PushNum(A, ErrNum)
                        If ErrNum <> 0 Then Exit Sub
                    Else
                        If Trim(Polozka) = "" Then
                            ErrNum = -7
                        Else
                            ErrNum = -1
                        End If
                        Exit Sub
                    End If

                Case 5
                    '--------- identifikator funkce
                    Select Case UCase(Polozka)
                        ' Single-argument functions read their argument up to ")" and pop it from
                        ' the number stack. If ArgumentFound fails, B is not assigned in that
                        ' branch.
                        Case "ABS" ' absolutni hodnota
                            If ArgumentFound(strFormula, Identifikatory, UkazatelFunkce, TD, ErrNum, ")") Then
                                A = PopNum() : B = Abs(A)
                            End If

                        Case "SQR", "SQRT" ' druha mocnina
                            If ArgumentFound(strFormula, Identifikatory, UkazatelFunkce, TD, ErrNum, ")") Then
                                A = PopNum()
                                ' A negative argument sets -5 and leaves B unassigned. The push
                                ' below still runs, and its ErrNum check ends the call.
                                If A >= 0 Then B = Sqrt(A) Else ErrNum = -5
                            End If

                        ' Returns -1, 0 or 1, e.g. SGN(-2.5) gives -1 and SGN(0) gives 0.
                        Case "SGN" ' jak v Mathcadu (1, 0 nebo -1)
                            If ArgumentFound(strFormula, Identifikatory, UkazatelFunkce, TD, ErrNum, ")") Then
                                A = PopNum() : B = Sign(A)
                            End If

                        Case "EXP"
                            If ArgumentFound(strFormula, Identifikatory, UkazatelFunkce, TD, ErrNum, ")") Then
                                A = PopNum() : B = Exp(A)
                            End If

                        Case "LN"
                            If ArgumentFound(strFormula, Identifikatory, UkazatelFunkce, TD, ErrNum, ")") Then
                                A = PopNum()
                                If A > 0 Then B = Log(A) Else ErrNum = -5
                            End If

                        Case "LOG", "LOG10"
                            If ArgumentFound(strFormula, Identifikatory, UkazatelFunkce, TD, ErrNum, ")") Then
                                A = PopNum()
                                ' Base-10 logarithm as a ratio of natural logs, e.g. LOG(1000) =
                                ' ln 1000 / ln 10 = 3.
                                If A > 0 Then B = Log(A) / Log(10) Else ErrNum = -5
                            End If

                        ' Argument layout: GETH(TIN, T) when TIN > 0, otherwise GETH(TIN, T, P,
                        ' X), and GETH2 puts a component number before these. Each argument is
                        ' read up to ",". After each one is popped, the pointer is stepped back
                        ' one character before the next read. T, P and X arguments are variable
                        ' indices, not values.
                        Case "GETH", "GETH2"
                            OK = False : C = 0
                            If UCase(Polozka) = "GETH2" Then
                                ' --- jen v Getdens, GetEntro
                                ArgFound = ArgumentFound(strFormula, Identifikatory, UkazatelFunkce, TD, ErrNum, ",")
                                If ArgFound Then
                                    C = PopNum() : UkazatelFunkce = UkazatelFunkce - 1
                                End If
                            End If
                            ArgFound = ArgumentFound(strFormula, Identifikatory, UkazatelFunkce, TD, ErrNum, ",")
                            If ArgFound Then
                                ' TIN is Integer, so the popped Double is rounded on assignment,
                                ' e.g. 2.5 becomes 2 under VB's banker's rounding.
                                A = PopNum() : TIN = A : UkazatelFunkce = UkazatelFunkce - 1
                                ArgFound = ArgumentFound(strFormula, Identifikatory, UkazatelFunkce, TD, ErrNum, ",")
                                If ArgFound Then
                                    VarNum = PopNum()
                                    ' GetVarValue reads input or output values of temperature
                                    ' variable VarNum, depending on L_InputVals.
                                    T0 = GetVarValue("T", VarNum, 0, L_InputVals)
                                    ' --- prepocet jednotky 22.5.2006
                                    If L_ArgsToBasic Then
                                        T0 = RecalcVAL(T0, uFactT, uRefT, True)
                                    End If
                                    ' For a positive TIN only temperature matters: component,
                                    ' pressure and quality are passed as 0.
                                    If TIN > 0 Then
                                        ' --- pracuje se s water statii
                                        B = GetStrmEnth(0, TIN, T0, 0, 0, WCor, L_InputVals, L_ArgsToBasic)
                                        If Not WCor Then
                                            If L_VarsToBasic = False Then
                                                ' The enthalpy comes back in J/KG and is converted
                                                ' to task units unless results are kept in basic
                                                ' units.
                                                B = RecalcToTaskUnits("SE", "J/KG", B, 0)
                                            End If
                                            OK = True
                                        Else
                                            B = 0 : ErrNum = -5
                                        End If
                                    Else
                                        ' From here the argument list continues with P and then X,
                                        ' so the pointer is stepped back again before each read.
                                        UkazatelFunkce = UkazatelFunkce - 1
                                        ArgFound = ArgumentFound(strFormula, Identifikatory, UkazatelFunkce, TD, ErrNum, ",")
                                        If ArgFound Then
                                            VarNum = PopNum()
                                            P0 = GetVarValue("P", VarNum, 0, L_InputVals)
                                            If L_ArgsToBasic Then
                                                P0 = RecalcVAL(P0, uFactP, uRefP, True)
                                            End If
                                            ' --- kdyz je tlak nedefinovany, pouzije se 1 atm
                                            If TIN = -8 Then
                                                If VarNum = 0 Or IsEQZero(P0) Then P0 = 101325
                                            End If
                                            UkazatelFunkce = UkazatelFunkce - 1
                                            ArgFound = ArgumentFound(strFormula, Identifikatory, UkazatelFunkce, TD, ErrNum, ",")
                                            If ArgFound Then
                                                VarNumX = PopNum()
                                                ' --- ziskani kvality
                                                X0 = GetVarValue("X", VarNumX, 0, L_InputVals)
                                                If L_ArgsToBasic Then
                                                    X0 = RecalcVAL(X0, uFactX, 0, True)
                                                End If
                                                ' --- dosazeni parametru do BDT a zruseni nastaveni koncentraci - zamereni na latku (15.12.2015)
                                                KomR = C
                                                ' On output values, the component's entry in
                                                ' BDT.ConcBas is temporarily replaced with
                                                ' BDT.BalBas and later restored from Tin0. The
                                                ' enthalpy call therefore sees the altered
                                                ' concentration.
                                                If Not L_InputVals Then
                                                    Tin0 = BDT.ConcBas(BDT.MS(KomR))
                                                    BDT.ConcBas(BDT.MS(KomR)) = BDT.BalBas
                                                End If
                                                ' Only TIN = -3 with a quality variable given takes
                                                ' the separate GetStrmEnthX path. TIN = -3 without
                                                ' X, and every other TIN, use GetStrmEnth.
                                                If TIN = -3 And VarNumX > 0 Then
                                                    ' --- water-near free
                                                    ' --- 17.12.2008 (WaterFree vzdy zvlast, aby se nekomlikoval kod)
                                                    B = GetStrmEnthX(KomR, TIN, T0, P0, X0, WCor, L_InputVals, L_ArgsToBasic)
                                                Else
                                                    ' --- water standard
                                                    B = GetStrmEnth(KomR, TIN, T0, P0, X0, WCor, L_InputVals, L_ArgsToBasic)
                                                End If
                                                ' --- navrat BDT do poloze pred zmenami 15.12.2015
                                                If Not L_InputVals Then
                                                    BDT.ConcBas(BDT.MS(KomR)) = Tin0
                                                End If
                                                If Not WCor Then
                                                    If L_VarsToBasic = False Then
                                                        B = RecalcToTaskUnits("SE", "J/KG", B, 0)
                                                    End If
                                                    OK = True
                                                Else
                                                    B = 0 : ErrNum = -5
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            ' Every path that does not reach OK = True ends here with -5,
                            ' including a failed argument read. This overwrites any other code
                            ' ArgumentFound may have set.
                            If Not OK Then ErrNum = -5

                        ' GETSP(Tvar) reads one temperature. GETSPB(E, Tvar) uses its first
                        ' argument as E0 with TIN -16. GETSP2(pipe) averages the temperatures at
                        ' BDT.T1Pipe and BDT.T2Pipe of that pipe, e.g. 300 and 320 give T0 = 310.
                        Case "GETSP", "GETSP2", "GETSPB"
                            OK = False
                            If ArgumentFound(strFormula, Identifikatory, UkazatelFunkce, TD, ErrNum, ",") Then
                                E0 = 0 : TIN = -2 ' TIN je pouzita v AllStreamWater
                                ' The argument is kept in SP and rounded into POR. POR is an index
                                ' in every variant, and in GETSPB it also becomes E0.
                                SP = PopNum() : POR = SP
                                If UCase(Polozka) = "GETSP" Then
                                    T0 = GetVarValue("T", POR, 0, L_InputVals)
                                ElseIf UCase(Polozka) = "GETSPB" Then
                                    E0 = POR : TIN = -16   'water free
                                    UkazatelFunkce = UkazatelFunkce - 1
                                    ArgFound = ArgumentFound(strFormula, Identifikatory, UkazatelFunkce, TD, ErrNum, ",")
                                    If ArgFound Then
                                        POR = PopNum() : T0 = GetVarValue("T", POR, 0, L_InputVals)
                                    End If
                                Else
                                    T0 = GetVarValue("T", BDT.T1Pipe(POR), 0, L_InputVals)
                                    TK = GetVarValue("T", BDT.T2Pipe(POR), 0, L_InputVals)
                                    T0 = (T0 + TK) / 2
                                End If
                                ' --- prepocet jednotky 22.5.2006
                                If L_ArgsToBasic Then
                                    T0 = RecalcVAL(T0, uFactT, uRefT, True)
                                End If

                                ' GetSP returns a pressure in Pa, which is converted to task units
                                ' below unless results stay in basic units.
                                B = GetSP(E0, TIN, T0, WCor, L_InputVals, 0)
                                If Not WCor Then
                                    If L_VarsToBasic = False Then
                                        B = RecalcToTaskUnits("P", "PA", B, 0)
                                    End If
                                    OK = True
                                Else
                                    B = 0 : ErrNum = -5
                                End If
                            End If
                            If Not OK Then ErrNum = -5

                        ' Same shape as GETSP with a pressure argument: GETST(Pvar), or GETSTB(E,
                        ' Pvar) with TIN -16. The resulting temperature comes back in K.
                        Case "GETST", "GETSTB"
                            OK = False
                            If ArgumentFound(strFormula, Identifikatory, UkazatelFunkce, TD, ErrNum, ",") Then
                                E0 = 0 : TIN = -1
                                TL = PopNum()
                                If UCase(Polozka) = "GETST" Then
                                    P0 = GetVarValue("P", TL, 0, L_InputVals)
                                ElseIf UCase(Polozka) = "GETSTB" Then
                                    E0 = TL : TIN = -16   'water free
                                    UkazatelFunkce = UkazatelFunkce - 1
                                    ArgFound = ArgumentFound(strFormula, Identifikatory, UkazatelFunkce, TD, ErrNum, ",")
                                    If ArgFound Then
                                        TL = PopNum() : P0 = GetVarValue("P", TL, 0, L_InputVals)
                                    End If
                                End If
                                ' --- prepocet jednotky 22.5.2006
                                If L_ArgsToBasic Then
                                    P0 = RecalcVAL(P0, uFactP, uRefP, True)
                                End If
                                B = GetST(E0, TIN, P0, WCor, L_InputVals, 0)
                                If Not WCor Then
                                    If L_VarsToBasic = False Then
                                        B = RecalcToTaskUnits("T", "K", B, 0)
                                    End If
                                    OK = True
                                Else
                                    B = 0 : ErrNum = -5
                                End If
                            End If
                            If Not OK Then ErrNum = -5

                        Case "GETTEQ", "GETPEQ" ' teploty a tlaky v reakcnich ekvilibriich
                            ' The equilibrium, density and entropy helpers parse their own
                            ' arguments and return B ByRef for the common push below.
                            InterpretEquiPoint(strFormula, Polozka, Identifikatory, UkazatelFunkce, TD, B, ErrNum)

                        Case "GETD"
                            InterpretDens(strFormula, Identifikatory, UkazatelFunkce, TD, B, ErrNum)

                        Case "GETD2"
                            InterpretDens2(strFormula, Identifikatory, UkazatelFunkce, TD, B, ErrNum)

                        ' The last digit of the name is the mode, e.g. "GETWD3" gives Pozice 3,
                        ' which is passed as -3 to GetDensWaterX. The first argument is P in mode
                        ' 1 and T otherwise. The second is X in modes 1 and 2 and P in modes 3 to
                        ' 5. Only mode 3 accepts an optional third X argument.
                        Case "GETWD1", "GETWD2", "GETWD3", "GETWD4", "GETWD5"
                            OK = False : Pozice = Val(Microsoft.VisualBasic.Right$(Polozka, 1))
                            ArgFound = ArgumentFound(strFormula, Identifikatory, UkazatelFunkce, TD, ErrNum, ",")
                            If ArgFound Then
                                POR = PopNum() : UkazatelFunkce = UkazatelFunkce - 1
                                If Pozice = 1 Then
                                    P0 = GetVarValue("P", POR, 0, L_InputVals)
                                    ' --- prepocet jednotky 22.5.2006
                                    If L_ArgsToBasic Then
                                        P0 = RecalcVAL(P0, uFactP, uRefP, True)
                                    End If
                                Else ' GETWD2, GETWD3, GETWD4, GETWD5
                                    T0 = GetVarValue("T", POR, 0, L_InputVals)
                                    ' --- prepocet jednotky 22.5.2006
                                    If L_ArgsToBasic Then
                                        T0 = RecalcVAL(T0, uFactT, uRefT, True)
                                    End If
                                End If

                                ArgFound = ArgumentFound(strFormula, Identifikatory, UkazatelFunkce, TD, ErrNum, ",")  ' modifikovano 19.7.2011
                                If ArgFound Then
                                    ' Only mode 3 steps back here, so that LL below reads the
                                    ' character that closed the second argument.
                                    POR = PopNum() : If Pozice = 3 Then UkazatelFunkce = UkazatelFunkce - 1
                                    If Pozice <= 2 Then
                                        ' --- WD1, WD2
                                        X0 = GetVarValue("X", POR, 0, L_InputVals)
                                        ' --- prepocet jednotky 22.5.2006
                                        If L_ArgsToBasic Then
                                            X0 = RecalcVAL(X0, uFactX, 0, True)
                                        End If
                                    Else
                                        ' --- WD3-5
                                        P0 = GetVarValue("P", POR, 0, L_InputVals)
                                        ' --- prepocet jednotky 22.5.2006
                                        If L_ArgsToBasic Then
                                            P0 = RecalcVAL(P0, uFactP, uRefP, True)
                                        End If
                                    End If
                                    LL = Mid$(strFormula, UkazatelFunkce, 1)
                                    ' Modes 3 to 5 start from zero quality. Mode 3 may replace it
                                    ' from the optional third argument.
                                    If Pozice > 2 Then X0 = 0
                                    ' --- posun ukazatelFce pokud koncila zavorka (ok jen 18.11.1998)
                                    If Pozice = 3 And LL = ")" Then UkazatelFunkce = UkazatelFunkce + 1

                                    ' --- volitelne chybejici argumenty (jen WD3)
                                    If Pozice = 3 And LL <> ")" Then
                                        ArgFound = ArgumentFound(strFormula, Identifikatory, UkazatelFunkce, TD, ErrNum, ",")
                                        If ArgFound Then
                                            POR = PopNum()
                                            ' A third argument of 0 steps the pointer back once
                                            ' more, and X0 is then looked up with index 0.
                                            If POR = 0 Then UkazatelFunkce = UkazatelFunkce - 1
                                            X0 = GetVarValue("X", POR, 0, L_InputVals)
                                            ' --- prepocet jednotky 22.5.2006
                                            If L_ArgsToBasic Then
                                                X0 = RecalcVAL(X0, uFactX, 0, True)
                                            End If
                                        End If
                                    End If

                                    B = GetDensWaterX(-Pozice, T0, P0, X0, 0, WCor)
                                    If Not WCor Then
                                        If L_VarsToBasic = False Then
                                            ' The density comes back in kg/m^3 and is converted to
                                            ' the task's density unit BDT.U.Dens.
                                            B = RecalcD("KG/M^3", BDT.U.Dens, B)
                                        End If
                                        OK = True
                                    End If
                                End If
                            End If
                            ' In a single-line If, both statements after Then are conditional, so
                            ' a failed branch pushes 0 with error -5.
                            If Not OK Then B = 0 : ErrNum = -5

                        Case "GETE"
                            InterpretEntro(strFormula, Identifikatory, UkazatelFunkce, TD, B, ErrNum)

                        ' Same argument layout and pointer handling as GETWD1 to GETWD5, but the
                        ' value comes from GetEntroWaterX. The result is converted from the basic
                        ' CP unit to a unit built from BDT.U.Spen and BDT.U.Temp.
                        Case "GETWE1", "GETWE2", "GETWE3", "GETWE4", "GETWE5"
                            OK = False : Pozice = Val(Microsoft.VisualBasic.Right$(Polozka, 1))
                            ArgFound = ArgumentFound(strFormula, Identifikatory, UkazatelFunkce, TD, ErrNum, ",")
                            If ArgFound Then
                                POR = PopNum() : UkazatelFunkce = UkazatelFunkce - 1
                                If Pozice = 1 Then
                                    P0 = GetVarValue("P", POR, 0, L_InputVals)
                                    ' --- prepocet jednotky 22.5.2006
                                    If L_ArgsToBasic Then
                                        P0 = RecalcVAL(P0, uFactP, uRefP, True)
                                    End If
                                Else ' GETWE2, GETWE3, GETWE4, GETWE5
                                    T0 = GetVarValue("T", POR, 0, L_InputVals)
                                    ' --- prepocet jednotky 22.5.2006
                                    If L_ArgsToBasic Then
                                        T0 = RecalcVAL(T0, uFactT, uRefT, True)
                                    End If
                                End If

                                ArgFound = ArgumentFound(strFormula, Identifikatory, UkazatelFunkce, TD, ErrNum, ",")  ' modifikovano 19.7.2011
                                If ArgFound Then
                                    POR = PopNum() : If Pozice = 3 Then UkazatelFunkce = UkazatelFunkce - 1
                                    If Pozice <= 2 Then
                                        ' --- WE1, WE2
                                        X0 = GetVarValue("X", POR, 0, L_InputVals)
                                        ' --- prepocet jednotky 22.5.2006
                                        If L_ArgsToBasic Then
                                            X0 = RecalcVAL(X0, uFactX, 0, True)
                                        End If
                                    Else
                                        ' --- WE3-5
                                        P0 = GetVarValue("P", POR, 0, L_InputVals)
                                        ' --- prepocet jednotky 22.5.2006
                                        If L_ArgsToBasic Then
                                            P0 = RecalcVAL(P0, uFactP, uRefP, True)
                                        End If
                                    End If
                                    LL = Mid$(strFormula, UkazatelFunkce, 1)
                                    If Pozice > 2 Then X0 = 0
                                    ' --- posun ukazatelFce pokud koncila zavorka (ok jen 18.11.1998)
                                    If Pozice = 3 And LL = ")" Then UkazatelFunkce = UkazatelFunkce + 1

                                    ' --- volitelne chybejici argumenty (jen pokud je Pozice=3 = P,T,X)
                                    If Pozice = 3 And LL <> ")" Then
                                        ArgFound = ArgumentFound(strFormula, Identifikatory, UkazatelFunkce, TD, ErrNum, ",")
                                        If ArgFound Then
                                            POR = PopNum()
                                            If POR = 0 Then UkazatelFunkce = UkazatelFunkce - 1
                                            X0 = GetVarValue("X", POR, 0, L_InputVals)
                                            ' --- prepocet jednotky 22.5.2006
                                            If L_ArgsToBasic Then
                                                X0 = RecalcVAL(X0, uFactX, 0, True)
                                            End If
                                        End If
                                    End If

                                    ' --- vypocet a kontrola entropie
                                    B = GetEntroWaterX(-Pozice, T0, P0, X0, WCor)
                                    If Not WCor Then
                                        If L_VarsToBasic = False Then
                                            B = RecalcCP(BaseUnit("CP"), GetSHeatUnit(BDT.U.Spen, BDT.U.Temp), B)
                                        End If
                                        OK = True
                                    End If
                                End If
                            End If
                            If Not OK Then B = 0 : ErrNum = -5

                        Case "GETMW"
                            OK = False
                            ArgFound = ArgumentFound(strFormula, Identifikatory, UkazatelFunkce, TD, ErrNum, ",")  ' modifikovano 19.7.2011
                            If ArgFound Then
                                ' POR selects a stream. Its temperature and pressure come through
                                ' the variable numbers stored in BDT.sTemp and BDT.SPres, from
                                ' input or output values.
                                POR = PopNum()
                                If L_InputVals Then
                                    T0 = BDT.T.InV(BDT.sTemp(POR).Var) : P0 = BDT.P.InV(BDT.SPres(POR).Var)
                                Else
                                    T0 = BDT.T.OutV(BDT.sTemp(POR).Var) : P0 = BDT.P.OutV(BDT.SPres(POR).Var)
                                End If
                                ' --- prepocet jednotky 22.5.2006
                                If L_VarsToBasic Then
                                    T0 = RecalcVAL(T0, uFactT, uRefT, True)
                                    P0 = RecalcVAL(P0, uFactP, uRefP, True)
                                End If
                                B = GetStrmMW(POR, T0, P0, WCor, L_InputVals, L_VarsToBasic)
                                If Not WCor Then OK = True
                            End If
                            If Not OK Then B = 0 : ErrNum = -5

                        Case Else
                            ' A name that is not a function is a variable: -9 if no variables
                            ' exist or the name is not found. HledejIdent returns 0 for a missing
                            ' name.
                            If Promennych = 0 Then ErrNum = -9 : Exit Sub
                            ' --- nalezeni polohy volane promenne
                            LK = HledejIdent(Polozka, Identifikatory)
                            ' --- pri neexistujicim identifik. konec interpretace
                            If LK = 0 Then ErrNum = -9 : Exit Sub
                            ' --- hodnota existujici promenne
                            B = Identifikatory(LK).Hod

                    End Select
                    ' The single push for all case-5 branches. A branch that set ErrNum still
                    ' pushes, and this check then ends the call.
                    PushNum(B, ErrNum)
                    If ErrNum <> 0 Then Exit Sub

                ' "P" plus a name: the name after the first character is looked up in TPar for the
                ' volume given by the argument. The output unit comes from TPar.UnitY at the index
                ' GetVectorIdx finds.
                Case 6
                    ' --------- funkce P.....
                    OK = False
                    ArgFound = ArgumentFound(strFormula, Identifikatory, UkazatelFunkce, TD, ErrNum, ",")  ' modifikovano 19.7.2011
                    If ArgFound Then
                        POR = PopNum()
                        W = GetVarValue("V", POR, 0, L_InputVals)             ' objem
                        Nazev = Mid(Polozka, 2)                               ' nazev parametru
                        B = GetStrapValue(TPar, Nazev, "TANK", "TANK2", W)    ' hodnota parametru
                        ' IsValMissing marks a table lookup with no value, which is reported as -5
                        ' with 0 pushed.
                        WCor = IsValMissing(B) ' B = vmiss
                        If Not WCor Then
                            ' --- prepocet navratove hodnoty jednotky 22.5.2006
                            If L_VarsToBasic = False Then
                                VEC = GetVectorIdx(0, Nazev, TPar.ID)
                                JED = TPar.UnitY(VEC)
                                B = RecalcAuxValue(0, B, JED, False)
                            End If
                            OK = True
                        End If
                    End If
                    If Not OK Then B = 0 : ErrNum = -5
                    PushNum(B, ErrNum)
                    If ErrNum <> 0 Then Exit Sub

                ' "D" plus a name: a density from DPar at the argument's temperature, converted
                ' from KG/M^3 to BDT.U.Dens.
                Case 7
                    ' --------- funkce D.....
                    OK = False
                    ArgFound = ArgumentFound(strFormula, Identifikatory, UkazatelFunkce, TD, ErrNum, ",")  ' modifikovano 19.7.2011
                    If ArgFound Then
                        POR = PopNum()
                        T0 = GetVarValue("T", POR, 0, L_InputVals)
                        ' --- prepocet jednotky 22.5.2006
                        If L_ArgsToBasic Then
                            T0 = RecalcVAL(T0, uFactT, uRefT, True)
                        End If
                        Nazev = Mid(Polozka, 2)                               ' nazev parametru
                        B = GetStrapValue(DPar, Nazev, "DENS", "DENS2", T0)   ' hodnota parametru
                        WCor = IsValMissing(B) ' B = vmiss
                        If Not WCor Then
                            ' --- prepocet navratove hodnoty jednotky 22.5.2006
                            If L_VarsToBasic = False Then
                                B = RecalcD("KG/M^3", BDT.U.Dens, B)
                            End If
                            OK = True
                        End If
                    End If
                    If Not OK Then B = 0 : ErrNum = -5
                    PushNum(B, ErrNum)
                    If ErrNum <> 0 Then Exit Sub

                ' "V" plus a name: a viscosity from DVPar at the argument's temperature, converted
                ' from PAS to BDT.U.Visc.
                Case 8
                    ' --------- funkce V.....
                    OK = False
                    ArgFound = ArgumentFound(strFormula, Identifikatory, UkazatelFunkce, TD, ErrNum, ",")  ' modifikovano 19.7.2011
                    If ArgFound Then
                        POR = PopNum()
                        T0 = GetVarValue("T", POR, 0, L_InputVals)
                        ' --- prepocet jednotky 22.5.2006
                        If L_ArgsToBasic Then
                            T0 = RecalcVAL(T0, uFactT, uRefT, True)
                        End If
                        Nazev = Mid(Polozka, 2)                               ' nazev parametru
                        B = GetStrapValue(DVPar, Nazev, "VISC", "VISC2", T0)  ' hodnota parametru
                        WCor = IsValMissing(B) ' B = vmiss
                        If Not WCor Then
                            ' --- prepocet navratove hodnoty jednotky 22.5.2006
                            If L_VarsToBasic = False Then
                                B = RecalcDV("PAS", BDT.U.Visc, B)
                            End If
                            OK = True
                        End If
                    End If
                    If Not OK Then B = 0 : ErrNum = -5
                    PushNum(B, ErrNum)
                    If ErrNum <> 0 Then Exit Sub

                ' "T#" plus a name: TableProperty reads the named table at the popped index KomU
                ' and sets ErrNum itself. If no argument was found, B keeps whatever it last held.
                Case 9
                    ' --------- funkce T#.....
                    If ArgumentFound(strFormula, Identifikatory, UkazatelFunkce, TD, ErrNum, ",") Then  ' modifikovano 19.7.2011
                        ' 18.11.2006: oprava chybne funkcionality nacitani dat z tabulek pomoci vstupnich velicin
                        ' - len byl na zacatku TableProperty volan s hodnotou KomU=0
                        ' - takze nebylo mozne provadet vypocty se vstupnimi promennymi!
                        ' - posunuto i na zacatek (z vnitrku Case)
                        KomU = PopNum()

                        Nazev = Mid(Polozka, 2)
                        B = TableProperty("#", Nazev, 0, KomU, 0, WCor, ErrNum)
                    End If
                    PushNum(B, ErrNum)
                    If ErrNum <> 0 Then Exit Sub

            End Select

        Loop While UkazatelFunkce <= DelkaFunkce '<= kvuli EndChar=vbcr u prikazu

' The drain applies the remaining operators down to this call's "(" barrier, or until STO reaches
' 0. For "(2+3)", the inner call reads 2, + and 3, then at ")" applies + and pops the "(", leaving
' 5.
KonecCteni:
        ' --- vyprazdneni stacku operatoru
        While Not (StackOper(STO) = "(" Or STO = 0)
            ProvedOperaci(ErrNum)
            If ErrNum <> 0 Then Exit Sub
        End While
        ' Only calls ended by ")" pop the "(" that case 1 pushed for them. Polozka just receives
        ' the discarded entry.
        If EndChar = ")" Then Polozka = PopOper()
        Exit Sub

        '--------- Osetreni chyb ---------
ErrorHandler:
        ' VB runtime errors 5 (invalid procedure call), 6 (overflow) and 11 (division by zero)
        ' become -5, -6 and -11. Every other error number is returned positive.
        ErrNum = Err.Number
        If ErrNum = 5 Then ErrNum = -ErrNum
        If ErrNum = 6 Then ErrNum = -ErrNum
        If ErrNum = 11 Then ErrNum = -ErrNum

    End Sub

End Module
End Namespace
