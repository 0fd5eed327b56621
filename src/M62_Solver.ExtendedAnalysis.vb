Option Explicit On
Option Strict On

Imports System
Imports System.IO
Imports Microsoft.VisualBasic.FileIO


Namespace Torlafen.Net
Partial Module M62_Solver



    ''' <summary>
    ''' Writes the report to Soubor, replacing any existing file, and changes type codes in BDT as
    ''' it goes. Returns 0 when finished or when the analysis cannot be done, a nonzero Solve2 code,
    ''' or a negated error number.
    ''' </summary>
    Public Function AnalSolv(ByVal Soubor As String) As Integer

        Dim i As Integer, j As Integer, e As Integer, f As Integer, g As Integer, k As Integer, intCountM2N As Integer
        Dim terVal As Double, Dllmode As Boolean, strPrint(,) As String
        Dim BothSetsZero As Boolean
        Dim IsImb As Boolean

        Dim SumAbsVal As Double = 0
        Dim DisCret As Double = 0.1

        Dim Val_TP As String = ""

        CursorWait2Current()

        On Error GoTo err_

        f = FreeFile()
        FileOpen(f, Soubor, OpenMode.Output)

        SaveHeader(f, " ")
        SaveImpTime(f, " ")

        PrintUnderlined(f, " " & UCase(Msg(1054)), "=")
        PrintLine(f, " ")
        ' When IterX plus HMY already equals NEQ, only the message and closing lines are written.
        If SLV.IterX + SLV.HMY = SLV.NEQ Then
            PrintLine(f, " " & Msg(1055))
            PrintLine(f, " ")
            PrintLine(f, " " & Msg(1089))
            PrintLine(f, " ")
            GoTo las
        End If

        'solved balancing problems: searching for (eventually fixing) imbalances
        If BDT.Node.n > 0 And BDT.Strm.n > 0 Then
            ' The handle is released before the path goes to FindFixImbalances, then the file is
            ' reopened with Append so the header already written is kept.
            FileClose(f)
            FindFixImbalances(Soubor, IsImb)
            f = FreeFile()
            FileOpen(f, Soubor, OpenMode.Append)
            If IsImb Then PrintLine(f, " ")
        End If 'If BDT.Node.n > 0 And BDT.Strm.n > 0 Then

        'basic units
        If (UnitsBDT(False, False)) Then BDT.BasicSI = False Else ErrBeep()

        'number of changes (imposition, induction, dissolving,
        'induced modification) for all iterations:
        k = SLV.IterX + SLV.HMY
        ' k is taken before the fixed variables are converted and Solve2 is rerun; the later check
        ' requires the rerun to end with HMY equal to this count.
        intCountM2N = 0

        'searching for modified variables (variables have to be fixed for analysis)
        For i = 1 To SLV.IterX
            'change of type in balance (stream variables)
            '(imposed for previous iterations; induced for the current or any succ. iteration)
            AnalSolv2(i, BDT.Strm.Tp, "S", SLV.iHmot, intCountM2N)
            'change of type in balance (concentration variables)
            '(imposed for previous iterations; induced for the current or any succ. iteration)
            For e = 1 To BDT.Strm.n
                'eventually "GoTo" avoiding the search for concentration modified variables
                If SLV.BilSlo = 0 Then Exit For
                If AreCompsBalanced(e) = False Then GoTo nxt_c
                For j = 1 To BDT.C.n
                    ' Only the first type character is kept, clearing any second-character marker
                    ' before the comparison.
                    Val_TP = Left(BDT.C.Tp(e, j), 1)
                    BDT.C.Tp(e, j) = Val_TP
                    If Val_TP <> ValTP.M Then GoTo nxt_j
                    ' Only the variable pivoted in iteration i is switched from M to n;
                    ' intCountM2N counts these switches over all kinds.
                    If SLV.iPX(i) <> SLV.iKonc(e, j) Then GoTo nxt_j

                    BDT.C.Tp(e, j) = ValTP.n
                    intCountM2N += 1

nxt_j:
                Next j
nxt_c:
            Next e
            'change of type in balance (temperature variables)
            '(imposed for previous iterations; induced for the current or any succ. iteration)
            AnalSolv2(i, BDT.T.Tp, "T", SLV.iTep, intCountM2N)
            'change of type in balance (pressure variables)
            '(imposed for previous iterations; induced for the current or any succ. iteration)
            AnalSolv2(i, BDT.P.Tp, "P", SLV.iTlak, intCountM2N)
            'change of type in balance (vapor+liquid variables)
            '(imposed for previous iterations; induced for the current or any succ. iteration)
            AnalSolv2(i, BDT.X.Tp, "X", SLV.iVlh, intCountM2N)
            'change of type in balance (solids variables)
            '(imposed for previous iterations; induced for the current or any succ. iteration)
            AnalSolv2(i, BDT.Eps.Tp, "EPS", SLV.iEps, intCountM2N)
            'change of type in balance (addit. variables)
            '(imposed for previous iterations; induced for the current or any succ. iteration)
            AnalSolv2(i, BDT.A.Tp, "V", SLV.iRuz, intCountM2N)

            'change of type in balance (reaction concentr.)
            '(imposed for previous iterations; induced for the current or any succ. iteration)
            For j = BDT.A.n + 1 To BDT.A.n + BDT.nViA
                Val_TP = Left(BDT.A.Tp(j), 1)
                BDT.A.Tp(j) = Val_TP
                If Val_TP <> ValTP.M Then GoTo nnx_

                'variable was fixed
                If SLV.iPX(i) <> SLV.iRuz(j) Then GoTo nnx_

                'variable was induced:
                BDT.A.Tp(j) = ValTP.n
                intCountM2N += 1

nnx_:
            Next j
        Next i

        'modified variables (variables have to be fixed for analysis)
        e = 0   'fixed variables
        'stream variables
        AnalSolv3(BDT.Strm.Tp, "S", BDT.Strm.InV, BDT.Strm.MErr, e)
        'concentrations variables
        For j = 1 To BDT.Strm.n
            'eventually "GoTo" avoiding the search for concentration modified variables
            If SLV.BilSlo = 0 Then Exit For
            If AreCompsBalanced(j) = False Then GoTo nnxt_c
            For i = 1 To BDT.C.n
                Val_TP = Left(BDT.C.Tp(j, i), 1)
                ' Only f-type concentrations that are nonzero and not 1 become M; the rest keep
                ' their type.
                If Val_TP <> ValTP.f Then GoTo nnxt_j

                'variable was imposed and balanced: change of type has to be made (solution based)
                terVal = BDT_Anal.C.InV(j, i)
                'variable was imposed and non-zero
                If Not IsNonZero(terVal) Then GoTo nnxt_j
                'variable was imposed and induced to calc. and its value is "1" (in UNITS): the type should not be changed for calc.!
                If IsNonZero(terVal - 1) Then
                    BDT.C.Tp(j, i) = ValTP.M
                    ' Tolerance is 10 % of the absolute value, so a concentration of 40 gets MErr
                    ' 4.
                    BDT.C.MErr(j, i) = Math.Abs(BDT.C.InV(j, i)) * DisCret + SumAbsVal
                    e += 1
                End If

nnxt_j:
            Next i
nnxt_c:
        Next j
        'temperature variables
        AnalSolv3(BDT.T.Tp, "T", BDT.T.InV, BDT.T.MErr, e, uFactT)
        'pressure variables
        AnalSolv3(BDT.P.Tp, "P", BDT.P.InV, BDT.P.MErr, e, uFactP)
        'vapor+liquid variables
        AnalSolv3(BDT.X.Tp, "X", BDT.X.InV, BDT.X.MErr, e)
        'solids variables
        AnalSolv3(BDT.Eps.Tp, "EPS", BDT.Eps.InV, BDT.Eps.MErr, e)
        'additional variables (not reaction conc.):
        AnalSolv3(BDT.A.Tp, "V", BDT.A.InV, BDT.A.MErr, e)
        ' With nothing converted to M there is no fixed variable to test, so Solve2 is not run.
        If e = 0 Then
            PrintLine(f, " No fix variables in this task!")
            PrintLine(f, " ")
            PrintLine(f, " " & Msg(1089))
            PrintLine(f, " ")
            GoTo las
        End If

        'units factors
        BasicUnitFactors(BDT.U.Flow, BDT.U.Conc, BDT.U.Temp, BDT.U.Pres, BDT.U.Wetn, BDT.U.Heat, BDT.U.Leng, BDT.U.Dens, BDT.U.Visc, BDT.U.Volu, BDT.U.Spen)
        'factor of stock-bin tank represen. time
        BDT.StockFact = GetStockFact(BDT.BalTime1)
        'basic factors of independ. mass and heat flow rates (from flows to area)
        uFactMF = uFactMF * BDT.StockFact
        uFactHF = uFactHF * BDT.StockFact
        'basic units (for determination of independent variables)
        If Not UnitsBDT(True, True) Then GoTo las
        BDT.BasicSI = True

        'restoration of balance structure (inner - solution based)
        Dllmode = TSK.DLLMode
        TSK.DLLMode = True
        AnalSolv = Solve2(Nothing, 0)
        TSK.DLLMode = Dllmode
        ' A nonzero code from Solve2 becomes the function's result and the report stops there.
        If AnalSolv <> 0 Then GoTo las
        'balance restoration from solution to analysis (outer balance)
        If BDT.Solved Then
            ' After a solved rerun the values are converted back out of SI for the report.
            If UnitsBDT(False, False) Then BDT.BasicSI = False Else ErrBeep()
        End If

        'number of all changes (imposition, induction, dissolving, induced modification) must be the same
        If k <> SLV.HMY Or SLV.IterX = 0 Or SLV.NX <= SLV.nNOV Then
            PrintLine(f, " " & Msg(1057))
            PrintLine(f, " ")
            PrintLine(f, " ")
            PrintLine(f, " " & Msg(1089))
            AnalSolv = 0
            GoTo las
        End If

        '****printing
        ReDim strPrint(BDT.Strm.n * (1 + BDT.C.n) + BDT.Reac.n * BDT.RNode.n + BDT.T.n + BDT.P.n + BDT.X.n + BDT.Eps.n + BDT.A.n, 0)
        ' g is the last filled index, so the first row written is 0.
        g = -1

        PrintLine(f, " ")
        PrintLine(f, " " & Msg(1058))
        PrintLine(f, " ")

        'changes in orientation of balance for STREAM
        PrintUnderlined(f, " " & Msg(1035), "-")
        AnalSolv4(BDT.Strm.Tp, "S", SLV.iHmot, g, strPrint)

        'changes in orientation of balance for COMPONENTS
        For j = 1 To BDT.Strm.n
            'eventually jumping to other block
            If SLV.BilSlo = 0 Then Exit For
            If AreCompsBalanced(j) = False Then GoTo nnnxt_c
            For i = 1 To BDT.C.n
                ' Types were cut to one character before the rerun, so an MC found here was set
                ' after that.
                Val_TP = Left(BDT.C.Tp(j, i), 2)
                If Val_TP <> ValTP.MC Then GoTo nnnxt_j
                For e = 1 To SLV.NX - SLV.nNOV
                    If SLV.iPX(e) <> SLV.iKonc(j, i) Then GoTo nnnnxt_j
                    g += 1
                    strPrint(g, 0) = GetItemDesc("C", j, i)
                    ' Exit For keeps each component to one printed row even if its index matches
                    ' several pivots.
                    Exit For
nnnnxt_j:
                Next e
nnnxt_j:
            Next i
nnnxt_c:
        Next j

        'changes in orientation of balance for TEMPERATURE
        AnalSolv4(BDT.T.Tp, "T", SLV.iTep, g, strPrint)
        'changes in orientation of balance for PRESSURE
        AnalSolv4(BDT.P.Tp, "P", SLV.iTlak, g, strPrint)


        'changes in orientation of balance for COMPOSITION (VAPOR+LIQUID)
        AnalSolv4(BDT.X.Tp, "X", SLV.iVlh, g, strPrint)

        'changes in orientation of balance for SOLIDS
        AnalSolv4(BDT.Eps.Tp, "EPS", SLV.iEps, g, strPrint)

        'changes in orientation of balance for ADDIT. VARIABLES (not reaction conc.)
        AnalSolv4(BDT.A.Tp, "V", SLV.iRuz, g, strPrint)

        'changes in orientation of balance for REACTION CONCENTRATIONS
        For j = BDT.A.n + 1 To BDT.A.n + BDT.nViA
            Val_TP = Left(BDT.A.Tp(j), 2)
            If Val_TP <> ValTP.MC Then GoTo nnnnnxt_j
            For i = 1 To SLV.NX - SLV.nNOV
                If SLV.iPX(i) <> SLV.iRuz(j) Then GoTo nnnnxt_i
                g += 1
                strPrint(g, 0) = GetItemDesc("V", j)
                Exit For
nnnnxt_i:
            Next i
nnnnnxt_j:
        Next j

        If g >= 0 Then   '."Nothing changed..." (at least no induced modifications)
            ' Trims to the g + 1 filled rows so empty slots are neither sorted nor printed.
            RedimPreserveStr2(strPrint, g, 0)
            SortAndOrderArray(0, strPrint, 0)
            For i = 0 To g
                PrintLine(f, "  " & strPrint(i, 0))
            Next i
            PrintLine(f, " ")
            PrintLine(f, " " & Msg(1038)) : Dim types(,) As String = New String(-1, -1) {}
            ' types starts empty and is filled by NotesOnTypes; printing stops at the first blank
            ' entry.
            NotesOnTypes(strPrint, 0, types)
            For i = 0 To UBound(types, 1)
                If types(i, 0) = "" Then Exit For
                PrintLine(f, "  " & types(i, 0) & types(i, 1))
            Next i

            '****
            PrintLine(f, " ")
            PrintUnderlined(f, " " & Msg(1141), "-")
            PrintLine(f, " " & Msg(1059))   '"The mentioned variables are required for the calculation of a fix model balance from the imposed balance."
            'Iterations
            PrintLine(f, " " & Trim(SLV.IterX.ToString) & " " & Msg(1060))
            PrintLine(f, " ")
            PrintLine(f, " " & Msg(1061))

            PrintLine(f, " ")
        Else
            ErrBeep()
        End If

        PrintLine(f, " ")
        PrintLine(f, " " & Msg(1089))
        PrintLine(f, " ")

        AnalSolv = 0


las:

        FileClose(f)

        CursorDefault2Current()
        Exit Function


err_:

        ' Errors return the negated error number, write a closing message and close the file.
        AnalSolv = -Err.Number
        QuitProcess("AnalSolv")
        PrintLine(f, " " & Msg(1163))
        PrintLine(f, " ")

        FileClose(f)

        CursorDefault2Current()

    End Function


    ''' <summary>
    ''' For iteration i, each variable of kind Tp typed M whose solver index iVar(j) equals the
    ''' pivot SLV.iPX(i) becomes n, and intM2N is incremented for it.
    ''' </summary>
    Public Sub AnalSolv2(i As Integer, ByRef ValTP2() As String, Tp As String, ByVal iVar() As Integer, ByRef intM2N As Integer)
        '------------------
        'input: i - calc. iteration serial number as a current vector of fixed variables
        Dim n As Integer
        Dim j As Integer, Val_TP As String

        n = GetVarCount(Tp)
        For j = 1 To n
            'variables was imposed: changes in orientation of balance
            Val_TP = Left(ValTP2(j), 1)
            ' Every variable of this kind is cut to its first type character, whatever its type.
            ValTP2(j) = Val_TP
            If Val_TP <> ValTP.M Then GoTo nxt_j
            If SLV.iPX(i) <> iVar(j) Then GoTo nxt_j            'variable was fixed in calc.in this iteration

            'variable was induced
            ValTP2(j) = ValTP.n
            intM2N += 1

nxt_j:
        Next j

    End Sub


    ''' <summary>
    ''' Converts every f-type variable of kind Tp to M with a tolerance and counts it in intFix.
    ''' </summary>
    Public Sub AnalSolv3(ByRef ValTP2() As String, Tp As String, InV() As Double, MErr() As Double, ByRef intFix As Integer, Optional Fact As Double = 1)

        Dim j As Integer, n As Integer, Val_TP As String, terVal As Double
        Dim SumAbsVal As Double = 0
        Dim DisCret As Double = 0.1

        n = GetVarCount(Tp)
        For j = 1 To n
            Val_TP = Left(ValTP2(j), 1)
            ValTP2(j) = Val_TP
            If Val_TP <> ValTP.f Then GoTo nxt_j

            'variable was imposed and balanced: change of type has to be made (solution based)
            terVal = InV(j)
            Select Case Tp
                Case "T"
                    terVal = GetKelvin(BDT.U.Temp, InV(j), 0, 1)
                Case "P"
                    terVal = GetPascal(BDT.U.Pres, InV(j), 0, 1)
            End Select

            ValTP2(j) = ValTP.M
            ' The tolerance is 10 % of the absolute input value, then divided by Fact; a pressure
            ' of 200 with Fact 2 gets MErr 20 / 2 = 10. Fact stays 1 for kinds needing no unit
            ' scaling.
            MErr(j) = Math.Abs(InV(j)) * DisCret + SumAbsVal
            MErr(j) = MErr(j) / Fact
            intFix += 1

nxt_j:
        Next j

    End Sub


    ''' <summary>
    ''' Appends a description for each MC variable of kind Tp whose index is among pivots 1 to NX -
    ''' nNOV; intRows is the last filled row and strPrint must already be large enough.
    ''' </summary>
    Public Sub AnalSolv4(ByRef ValTP2() As String, Tp As String, ByVal iVar() As Integer, ByRef intRows As Integer, ByRef strPrint(,) As String)

        Dim j As Integer, n As Integer, Val_TP As String
        Dim i As Integer

        n = GetVarCount(Tp)
        For j = 1 To n
            Val_TP = Left(ValTP2(j), 2)
            If Val_TP <> ValTP.MC Then GoTo nxt_j
            For i = 1 To SLV.NX - SLV.nNOV
                If SLV.iPX(i) <> iVar(j) Then GoTo nxt_i
                intRows = intRows + 1
                ' A row is added for each matching pivot position.
                strPrint(intRows, 0) = GetItemDesc(Tp, j)
nxt_i:
            Next i
nxt_j:
        Next j

    End Sub


    ''' <summary>
    ''' Builds H for parameter intParIdx, indexed 1 to NX with element 0 unused; IterX and HMY must
    ''' describe the same solve as GX, GRS and s.
    ''' </summary>
    Public Sub CalcSens(ByVal intParIdx As Integer, ByRef H() As Double)

        Dim IPar As Integer, ii As Integer, jj As Integer, j As Integer, l As Integer, k As Integer
        Dim Pom As Double, Pom2 As Double, i As Integer

        ReDim H(SLV.NX)
        IPar = intParIdx

      ' Start to compute the H vector, which will enter into the computation of the sensitivities
      ' We repeat the calculations on the sensitivity analysis. This computation is to be done
      ' only once for each parameter

      ' the first part of the computation of the derivation of y_j with respect to p_k is the
      ' creation of the vector H,
        For j = 1 To SLV.NX
            ' H(j) starts from the parameter row's entry for column j; ReDim leaves it zero where
            ' IX has no entry for that column.
            If SLV.IX(SLV.iSP(IPar), j) <> 0 Then H(j) = SLV.GX(SLV.IX(SLV.iSP(IPar), j))
            For ii = 1 To SLV.NX
                If SLV.IX(SLV.iSP(IPar), ii) <> 0 Then
                    For k = 1 To SLV.IterX
                        If SLV.IX(SLV.HMY + k, ii) <> 0 Then
                            For l = 1 To SLV.IterX
                                If SLV.IX(SLV.HMY + l, j) <> 0 Then
                                    ' Each term is G(p,ii) * s(iPX(ii)) * G(HMY+k,ii) * GRS(k,l) *
                                    ' G(HMY+l,j), summed over all columns ii and the IterX rows
                                    ' after HMY.
                                    Pom = SLV.GX(SLV.IX(SLV.iSP(IPar), ii)) * SLV.s(SLV.iPX(ii)) * SLV.GX(SLV.IX(SLV.HMY + k, ii))
                                    If l >= k Then
                                        ' GRS holds a symmetric IterX-by-IterX matrix packed by
                                        ' its upper triangle, so entry (k,l) with k <= l sits at k
                                        ' + l(l-1)/2; for k=2, l=3 that is 5. (l-1)*l is always
                                        ' even, so CInt gets an exact whole number.
                                        jj = CInt(k + (l - 1) * l / 2)
                                    Else
                                        ' Same packed index with k and l swapped, since the stored
                                        ' matrix is symmetric.
                                        jj = CInt(l + (k - 1) * k / 2)
                                    End If
                                    Pom2 = SLV.GRS(jj)
                                    Pom = Pom * SLV.GX(SLV.IX(SLV.HMY + l, j)) * Pom2
                                    H(j) = H(j) - Pom
                                End If
                            Next l
                        End If
                    Next k
                End If
            Next ii
        Next j


    End Sub


    Public Sub VarList(ValueTP As String, ByRef nPar As Integer, ByRef ParName(,) As String)

        Dim i As Integer, j As Integer, ID As String, IPar As Integer, UDE As Integer

        ID = ""
        IPar = 0

        ReDim ParName(0, 1)

        ' ValueTP is reduced to its upper-cased first character; type codes are compared as
        ' stored.
        ValueTP = UCase(Left(ValueTP, 1))

        'STREAM variables
        For i = 1 To BDT.Strm.n
            If Left(BDT.Strm.Tp(i), 1) = ValueTP Then
                ID = GetItemDesc("S", i)
                VarList_Redim(IPar, ID, BDT.Strm.Desc(i), ParName)
            End If
            If AreCompsBalanced(i) = False Then GoTo nxt_c
            'CONCENTRATIONS
            For j = 1 To BDT.C.n
                If Left(BDT.C.Tp(i, j), 1) = ValueTP Then
                    ID = GetItemDesc("C", i, j)
                    VarList_Redim(IPar, ID, BDT.C.Desc(j), ParName)
                End If
            Next j
nxt_c:
        Next i

        'REACTION CONCENTRATIONS
        If BDT.Reac.n > 0 Then
            For i = 1 To BDT.RNode.n
                For j = 1 To BDT.RNode.NR(i)
                    ID = GetItemDesc("NR", i, j)
                    VarList_Redim(IPar, ID, BDT.Reac.Desc(BDT.RNode.Reac(i, j)), ParName)
                Next j
            Next i
        End If

        'TEMPERATURES
        For i = 1 To BDT.T.n
            If Left(BDT.T.Tp(i), 1) = ValueTP Then
                ID = GetItemDesc("T", i)
                VarList_Redim(IPar, ID, BDT.T.Desc(i), ParName)
            End If
        Next i

        'PRESSURES
        For i = 1 To BDT.P.n
            If Left(BDT.P.Tp(i), 1) = ValueTP Then
                ID = GetItemDesc("P", i)
                VarList_Redim(IPar, ID, BDT.P.Desc(i), ParName)
            End If
        Next i

        'VAPOR+LIQUID QUALITY
        For i = 1 To BDT.X.n
            If Left(BDT.X.Tp(i), 1) = ValueTP Then
                ID = GetItemDesc("X", i)
                VarList_Redim(IPar, ID, BDT.X.Desc(i), ParName)
            End If
        Next i
        'SOLIDS
        For i = 1 To BDT.Eps.n
            If Left(BDT.Eps.Tp(i), 1) = ValueTP Then
                ID = GetItemDesc("EPS", i)
                VarList_Redim(IPar, ID, BDT.Eps.Desc(i), ParName)
            End If
        Next i

        'ADDITIONAL
        For i = 1 To BDT.A.n
            ' Additional variables whose UDE usage is 3 are left out of the list.
            If BDT.UDE.Used(BDT.PrepAux(i).UDE) = 3 Then Continue For
            If Left(BDT.A.Tp(i), 1) = ValueTP Then
                ID = GetItemDesc("V", i)
                VarList_Redim(IPar, ID, BDT.A.Desc(i), ParName)
            End If
        Next i

        ' Row 0 never holds an item; it receives the count as text. With no items ParName is reset
        ' to one empty row.
        nPar = IPar

        If IPar = 0 Then
            ReDim ParName(0, UBound(ParName, 2))
        Else
            RedimPreserveStr2(ParName, IPar, UBound(ParName, 2))
            ParName(0, 0) = Trim(Str(IPar))
        End If

    End Sub
    Public Sub VarList_Redim(ByRef intCount As Integer, Item As String, ItemDesc As String, ByRef ParName(,) As String)
        intCount += 1
        ' Grows to 100 rows beyond need when full; VarList trims the spare rows at the end.
        If intCount > UBound(ParName, 1) Then RedimPreserveStr2(ParName, intCount + 100, UBound(ParName, 2))
        ' The identifier is padded with one space on each side.
        ParName(intCount, 0) = Space(1) + Item + Space(1)
        ParName(intCount, 1) = ItemDesc
    End Sub


End Module
End Namespace
