' Extends the solver module with reporting after a solution and with saving and restoring task
' state. GetCovarMatrices builds three n-by-n matrices for the unknown variables from the solver's
' sensitivity rows and variances: the adjusted covariance, the residual covariance and the
' correlation matrix. Each entry is rescaled by per-type unit factors. AnalNormAdjust writes a
' report of suspect measured variables: AnalNormAdjust2 walks one variable type, AnalNormAdjust3
' computes one adjustment, and the rows gathered in Err2D are normalized, sorted and printed.
' RememberTask copies BDT and SLV state into snapshot globals, and RestoreTask copies them back,
' so it relies on RememberTask having run first.
Namespace Torlafen.Net
Partial Module M62_Solver

#Region "ADJUSTMENT COVARIANCE AND CORRELATION MATRICES"
    ''' <summary>
    ''' Outputs are cleared first, so with no unknowns (NX - nNOV &lt;= 0) the caller gets four
    ''' Nothing arrays. Otherwise each matrix is n by n with n = NX - nNOV, and vntVar holds n
    ''' descriptors.
    ''' </summary>
    Public Sub GetCovarMatrices(ByRef vntVar() As String, ByRef vntFX2 As Double(,), ByRef vntFV As Double(,), ByRef vntRV As Double(,))
        Dim i, j, k As Integer
        Dim strTP As String
        Dim VarDesc() As String = New String() {}
        Dim GY(,) As Double = New Double(-1, -1) {}
        Dim GX2(,) As Double = New Double(-1, -1) {}
        Dim AUX1(,) As Double = New Double(-1, -1) {}
        Dim VX(,) As Double = New Double(-1, -1) {}
        Dim RecalcF(,) As Double = New Double(-1, -1) {}
        Dim GYtrans(,) As Double = New Double(-1, -1) {}
        Dim AUX2(,) As Double = New Double(-1, -1) {}
        Dim VY(,) As Double = New Double(-1, -1) {}
        Dim CSbil As Integer

        vntVar = Nothing : vntFX2 = Nothing
        vntFV = Nothing : vntRV = Nothing

        If SLV.NX - SLV.nNOV <= 0 Then Exit Sub

        ReDim vntVar(0) : ReDim vntFX2(0, 0)
        ReDim vntFV(0, 0) : ReDim vntRV(0, 0)

        ' GY has one row per IterX row and one column per unknown. It is filled from GX through
        ' the index table IX, whose rows start after HMY, and a zero index leaves that entry at 0.
        ReDim GY(SLV.IterX - 1, SLV.NX - SLV.nNOV - 1)
        ReDim GX2(SLV.NX - SLV.nNOV - 1, SLV.NX - SLV.nNOV - 1)
        ReDim VarDesc(SLV.NX - SLV.nNOV - 1) : ReDim vntVar(SLV.NX - SLV.nNOV - 1)

        Dim RecF1(SLV.NX - SLV.nNOV - 1) As Double

        For i = 1 To SLV.IterX
            For k = 1 To SLV.NX - SLV.nNOV
                If SLV.IX(SLV.HMY + i, k) Then GY(i - 1, k - 1) = SLV.GX(SLV.IX(SLV.HMY + i, k))
            Next k
        Next i

        ' GX2 is diagonal: each unknown's s value at position iPX(i) divided by a fixed constant,
        ' with all off-diagonal entries left at 0.
        For i = 1 To SLV.NX - SLV.nNOV
            GX2(i - 1, i - 1) = SLV.s(SLV.iPX(i)) / 3.8415999999999997
        Next i

        ' For each unknown k, every variable type is scanned for the item whose type starts with
        ' ValTP.M and whose solver position equals iPX(k). A match sets the descriptor and the
        ' unit factor RecF1(k), and a later match overwrites an earlier one. An unknown with no
        ' match keeps factor 0 and a Nothing descriptor.
        For k = 1 To SLV.NX - SLV.nNOV
            '========== Stream Balance Variables
            For j = 1 To BDT.Strm.n
                strTP = Left(BDT.Strm.Tp(j), 1)
                If strTP = ValTP.M And SLV.iPX(k) = SLV.iHmot(j) Then
                    vntVar(k - 1) = GetItemDesc("S", j, 0)
                    ' EnS = 1 selects uFactHF; otherwise StS = 1 selects uFactM; otherwise uFactMF
                    ' is used.
                    If BDT.EnS(j) = 1 Then
                        RecF1(k - 1) = uFactHF
                    ElseIf BDT.StS(j) = 1 Then
                        RecF1(k - 1) = uFactM
                    Else : RecF1(k - 1) = uFactMF
                    End If
                End If
                ' Component entries are checked only when BilSlo is 1 and the stream's components
                ' are balanced.
                If SLV.BilSlo = 1 Then
                    If AreCompsBalanced(j) Then
                        '========== Component Balance Variables
                        For CSbil = 1 To BDT.C.n
                            strTP = Left(BDT.C.Tp(j, CSbil), 1)
                            If strTP = ValTP.M And SLV.iPX(k) = SLV.iKonc(j, CSbil) Then
                                vntVar(k - 1) = GetItemDesc("C", j, CSbil)
                                RecF1(k - 1) = uFactC
                            End If
                        Next CSbil
                    End If
                End If
            Next j

            '========== Temp Variables
            For j = 1 To BDT.T.n
                strTP = Left(BDT.T.Tp(j), 1)
                If strTP = ValTP.M And SLV.iPX(k) = SLV.iTep(j) Then
                    vntVar(k - 1) = GetItemDesc("T", j, 0)
                    RecF1(k - 1) = uFactT
                End If
            Next j
            '========== Pressure Variables
            For j = 1 To BDT.P.n
                strTP = Left(BDT.P.Tp(j), 1)
                If strTP = ValTP.M And SLV.iPX(k) = SLV.iTlak(j) Then
                    vntVar(k - 1) = GetItemDesc("P", j, 0)
                    RecF1(k - 1) = uFactP
                End If
            Next j
            '========== Vapour Phase Fraction Variables
            For j = 1 To BDT.X.n
                strTP = Left(BDT.X.Tp(j), 1)
                If strTP = ValTP.M And SLV.iPX(k) = SLV.iVlh(j) Then
                    vntVar(k - 1) = GetItemDesc("X", j, 0)
                    RecF1(k - 1) = uFactX
                End If
            Next j
            '========== Level Variables
            For j = 1 To BDT.Eps.n
                strTP = Left(BDT.Eps.Tp(j), 1)
                If strTP = ValTP.M And SLV.iPX(k) = SLV.iEps(j) Then
                    vntVar(k - 1) = GetItemDesc("EPS", j, 0)
                    RecF1(k - 1) = uFactL
                End If
            Next j
            '========== Aux Variables
            For j = 1 To BDT.A.n + BDT.nViA
                strTP = Left(BDT.A.Tp(j), 1)
                If strTP = ValTP.M And SLV.iPX(k) = SLV.iRuz(j) Then
                    vntVar(k - 1) = GetItemDesc("V", j, 0)
                    ' Aux variables get factor 1, so in the product RecF1(i)*RecF1(k) only the
                    ' other variable's factor counts.
                    RecF1(k - 1) = 1
                End If
            Next j
        Next k

        '==================================== CALCULATION OF VARIANCE-COVARIANCE MATRIX ACCORDING TO LAD LSQ - SOLVER
        TransposeMatrix(GY, GYtrans, True)
        ' The chain computes AUX1 = GX2·GYᵀ (n × IterX), AUX2 = GY·GX2 (IterX × n), VY = AUX1·GR
        ' and VX = VY·AUX2 (n × n), then RecalcF = GX2 − VX. GR must therefore be IterX × IterX.
        MultiplyMatrices(GX2, GYtrans, AUX1, True)
        MultiplyMatrices(GY, GX2, AUX2, True)
        MultiplyMatrices(AUX1, SLV.GR, VY, True)
        MultiplyMatrices(VY, AUX2, VX, True)
        SubtractMatrices(GX2, VX, RecalcF, True)

        ReDim vntFX2(UBound(RecalcF, 1), UBound(RecalcF, 2))
        ReDim vntFV(UBound(VX, 1), UBound(VX, 2))
        ReDim vntRV(UBound(VX, 1), UBound(VX, 2))

        For i = 0 To UBound(vntFX2, 1)
            For k = 0 To UBound(vntFX2, 2)
                ' Each entry is rescaled with the product of the two variables' unit factors.
                ' RecalcF and VX are overwritten in place, so the correlation loop below works on
                ' the rescaled VX.
                RecalcF(i, k) = RecalcVAL(RecalcF(i, k), RecF1(i) * RecF1(k), 0, False)
                vntFX2(i, k) = RecalcF(i, k)

                VX(i, k) = RecalcVAL(VX(i, k), RecF1(i) * RecF1(k), 0, False)
                vntFV(i, k) = VX(i, k)
            Next k
        Next i

        '======================================================================================= CORELATION MATRIX RECALCULATION
        For i = 0 To UBound(VX, 1)
            For k = 0 To UBound(VX, 2)
                ' Each covariance is divided by the root of its two diagonal variances. For
                ' example, VX(0,0)=4, VX(1,1)=9 and VX(0,1)=3 give 3/6 = 0.5, and a positive
                ' diagonal entry becomes 1.
                vntRV(i, k) = VX(i, k) / Math.Sqrt((VX(i, i) * VX(k, k)))
            Next k
        Next i
    End Sub

#End Region

    Public Sub NormalizeS()
    End Sub

    ''' <summary>
    ''' Scans only the virtual entries of A, after the first A.n ordinary ones, and decodes each ID
    ''' into a stream and a component. It returns the index of the first entry matching both, or 0
    ''' when none matches.
    ''' </summary>
    Public Function GetVirtConcPos(StrmPos As Integer, CompPos As Integer) As Integer
        Dim i, j, m, n As Integer

        GetVirtConcPos = 0 : j = BDT.A.n + BDT.nViA
        For i = BDT.A.n + 1 To j
            AnalVirtAux(BDT.A.ID(i), m, n)
            If StrmPos = m And CompPos = n Then GetVirtConcPos = i : Exit For
        Next i
    End Function

    Public Sub SwapVirtValues()
        Dim i, j, m, n As Integer

        j = BDT.A.n + BDT.nViA

        ' Each virtual aux entry is decoded into stream m and component n; n = 0 marks a flow
        ' entry, and any other n a concentration entry.
        For i = BDT.A.n + 1 To j
            AnalVirtAux(BDT.A.ID(i), m, n)

            If n = 0 Then
                SwapVirtFlow(i, m)
            Else : SwapVirtConc(i, m, n)
            End If
        Next i
    End Sub

#Region "NORMAL ADJUSTMENT ANALYSIS"

    Public Sub CheckSLV()
        ' Only GC's bound is tested, but GC, GL, GCres and jPY are all grown to iEQ together with
        ' their contents kept. Nothing changes when GC is already large enough.
        If UBound(SLV.GC) < SLV.iEQ Then
            SLV.NEQ = SLV.iEQ
            ReDim Preserve SLV.GC(SLV.NEQ), SLV.GL(SLV.NEQ), SLV.GCres(SLV.NEQ), SLV.jPY(SLV.NEQ)
        End If
    End Sub

    ''' <summary>
    ''' Returns 2 when no variable qualifies, the negated error number when writing fails, and
    ''' otherwise the default 0. Err2D is rebuilt here: column 0 holds the variable code, column 1
    ''' the adjustment value and column 4 a normalized key.
    ''' </summary>
    Public Function AnalNormAdjust(ByVal Soubor As String, ByVal Err2D(,) As String) As Integer
        Dim VarID As String = "", Tp1 As String = "", VarTP As String = ""
        Dim i As Integer, j As Integer, Pos As Integer, CS As Integer
        Dim dAdjust As Double, dMin As Double, dMax As Double
        Dim k, n As Integer, m As Integer
        Dim VarDesc As String, Txt1 As String
        Dim Notes(,) As String

        CursorWait2Current()

        ReDim Err2D(0, 4)
        '.................. vytvoreni noveho souboru
        On Error GoTo Err1

        '============================================ FILE OPENING
        m = FreeFile()
        FileOpen(m, Soubor, OpenMode.Output)

        '============================================ FILE HEADER
        SaveHeader(m, " ")           '1. Header an ImpTime
        SaveImpTime(m, " ")
        PrintUnderlined(m, " " & Msg(2299, -1).ToUpper(), "=")       'NORMAL ADJUSTMENT ANALYSIS
        PrintLine(m, Space(1))

        ' This row bound covers every stream, component, reaction-node, T, P, X, EPS and aux entry
        ' that could be appended.
        k = BDT.Strm.n * (1 + BDT.C.n) + BDT.Reac.n * BDT.RNode.n + BDT.T.n + BDT.P.n + BDT.X.n + BDT.Eps.n + BDT.A.n
        ReDim Err2D(k, Err2D.GetUpperBound(1))

        '============================================ CHECKING SUSPECT VARIABLES
        n = -1
        ' n starts at -1 and every append receives it by reference. Afterwards it is read as the
        ' last filled row of Err2D, so a negative n is taken as no rows.
        AnalNormAdjust2(BDT.Strm.Tp, "S", SLV.iHmot, n, Err2D)

        '============================================ 3. CONTENTS
        For j = 1 To BDT.Strm.n
            ' Components follow the same test as AnalNormAdjust2 but over the two-index C table.
            ' This runs only when BilSlo is nonzero and the stream's components are balanced, and
            ' Exit For stops at the first matching unknown.
            If SLV.BilSlo = 0 Then Exit For
            If Not AreCompsBalanced(j) Then Continue For
            For CS = 1 To BDT.C.n
                Tp1 = Left(BDT.C.Tp(j, CS), 2)
                If Tp1 = ValTP.MC Then
                    For i = 1 To SLV.NX - SLV.nNOV
                        If SLV.iKonc(j, CS) = SLV.iPX(i) Then
                            If AnalNormAdjust3("C", j, CS, dAdjust) Then
                                AnalNormAdjust_Append("C", j, CS, dAdjust, 0, 0, Err2D, n)
                                Exit For
                            End If
                        End If
                    Next i
                End If
            Next CS
        Next j

        AnalNormAdjust2(BDT.T.Tp, "T", SLV.iTep, n, Err2D)
        AnalNormAdjust2(BDT.P.Tp, "P", SLV.iTlak, n, Err2D)
        AnalNormAdjust2(BDT.X.Tp, "X", SLV.iVlh, n, Err2D)
        AnalNormAdjust2(BDT.Eps.Tp, "EPS", SLV.iEps, n, Err2D)
        AnalNormAdjust2(BDT.A.Tp, "V", SLV.iRuz, n, Err2D)

        If n < 0 Then
            PrintLine(m, Space(1) & Msg(2018, -1))      'No Variable estimated with normal adjustment
            AnalGErr_End(m)                         'Error list finish

            CursorDefault2Current()
            AnalNormAdjust = 2
            Exit Function
        End If

        '=========================================================================### ABS VALUES NORMALIZATION
        dMin = 1.0E+12 : dMax = -dMin
        ' dMin starts at 1E+12 and dMax at -1E+12, so the first absolute value replaces both.
        For i = 0 To n ' sets minimum and the maximum default 
            dAdjust = Math.Abs(CDbl(Err2D(i, 1)))
            If dMin > dAdjust Then dMin = dAdjust
            If dMax < dAdjust Then dMax = dAdjust
        Next i

        ' Normalizing is skipped when dMin is not above zero, which leaves column 4 empty. For
        ' example, values 0.002 and 5 give normalized keys 1 and 2500.
        If IsGTZero(dMin) Then
            ' This caps the max/min ratio at 999999999999. Example: max 1E+6 and min 1E-7 give a
            ' ratio of 1E+13, so dMin becomes about 1.000000000001E-6.
            If dMax / dMin > 999999999999.0 Then dMin = dMax / 999999999999.0
            For i = 0 To n
                dAdjust = Math.Abs(CDbl(Err2D(i, 1))) / dMin 'dMin normalizes the values
                Txt1 = FmtNum(Math.Abs(dAdjust), 8, 3, "", 0)
                ' The key is left-padded with zeros to 12 characters, so comparing these strings
                ' orders them like the numbers they hold.
                Err2D(i, 4) = Right(New String("0"c, 12) & Trim(Txt1), 12)
            Next i
        End If

        'sortcamit abychom dali do protokolu vzestupne
        RedimPreserveStr2(Err2D, n, Err2D.GetUpperBound(1))
        SortAndOrderArray(0, Err2D, Err2D.GetUpperBound(1))

        '=============================================================================== PRINT
        PrintLine(m, Space(1) & PutSpaces(UCase(Msg(2299, -1))))
        PrintLine(m, Space(1))
        VarDesc = FmtTxt(Msg(121, -1), 5, True, "", 0) & FmtTxt(Msg(184, -1), 19, True, "", 0) & FmtTxt(Msg(1130, -1), 12, False, "", 0)
        PrintUnderlined(m, Space(1) & VarDesc, "-")

        ' Rows are printed from index n down to 0, so the sorted order appears reversed in the
        ' report.
        For i = n To 0 Step -1
            DemountItemDesc(Err2D(i, 0), VarTP, VarID, Pos)
            PrintLine(m, Err2D(i, 0) & Err2D(i, 1) & "  " & GetVarDesc(VarTP, Pos, 0))     'Variable code, value and description
        Next i

        PrintLine(m, Space(1))
        PrintLine(m, Space(1) & Msg(1532, -1) & " >= " & SLV.SRatio)        'Relative Sigma Ratio
        PrintLine(m, Space(1))
        PrintLine(m, Space(1) & Msg(1038, -1))
        PrintLine(m, Space(2) & FmtTxt(Msg(1130, -1), 12, True, "", 0) & "= " & Msg(1039, -1))      '= Number of Standard deviations from the calculated value 
        PrintLine(m, Space(2 + 12 + 2) & Msg(2300, -1))                                              '... to estimated value

        '.................. print notes about types
        PrintLine(m, Space(1))
        ' Notes is filled by NotesOnTypes, and printing stops at the first row whose first column
        ' is empty.
        Notes = New String(-1, -1) {}
        NotesOnTypes(Err2D, 0, Notes)
        For i = 0 To UBound(Notes, 1)
            If Notes(i, 0) = "" Then Exit For
            PrintLine(m, Space(2) & Notes(i, 0) & Notes(i, 1))
        Next i

        '.................. close error list
        AnalGErr_End(m)

        CursorDefault2Current()
        Exit Function

Err1:
        ' Any runtime error after On Error lands here: the result becomes the negated error
        ' number, a failure line is written and the file is closed.
        AnalNormAdjust = -Err.Number : QuitProcess("AnalNormAdjust")
        PrintLine(m, Space(1) & Msg(1163, -1))      'Error in making report
        PrintLine(m, Space(1))

        '.................. close and end
        FileClose(m)
        CursorDefault2Current()
    End Function

    ''' <summary>
    ''' Handles each item of one type whose type code starts with the two characters ValTP.MC. It
    ''' finds the unknown slot whose iPX equals iVar(j) and appends a row only when AnalNormAdjust3
    ''' accepts it, so each item adds at most one row.
    ''' </summary>
    Public Sub AnalNormAdjust2(ValTP2 As String(), Tp As String, iVar As Integer(), ByRef intRows As Integer, ByRef Err2D(,) As String)
        Dim i As Integer, j As Integer
        Dim Ventil As Double
        Dim m As Integer

        m = GetVarCount(Tp)

        For j = 1 To m
            '.................. testing of suspect variables
            If Left(ValTP2(j), 2) <> ValTP.MC Then Continue For
            For i = 1 To SLV.NX - SLV.nNOV
                If iVar(j) <> SLV.iPX(i) Then Continue For
                If Not AnalNormAdjust3(Tp, j, 0, Ventil) Then Continue For  'correct check of Suspect Variables
                AnalNormAdjust_Append(Tp, j, 0, Ventil, 0, 0, Err2D, intRows)
                Exit For
            Next i
        Next
    End Sub

    Public Function AnalNormAdjust3(VarTP As String, i As Integer, j As Integer, ByRef ValAdj As Double) As Boolean
        Dim Vn As Double, Vr As Double, Vcov As Double, Vvar As Double
        Dim AdjRatio As Double
        Dim Rozptyl As Double
        Dim ZetCrit As Double
        '................. initial values for normal adjustment analysis
        Call SuspectVarParams(VarTP, i, j, Vn, Vr, Vcov, Vvar)

        '((1)).................. testing of input variance
        If IsAdjustability(Vcov, Vvar, AdjRatio) = False Then Return False
        If AdjRatio < SLV.SRatio Then Return False

        '(3).................. normal adjustment
        Rozptyl = SLV.EpsA                         'Variance of error distribution (aktualni vysledky jsou o 3 rady moc velke -- bylo 1D-8) 
        ZetCrit = 1.959964
        ' For example, Vn 10, Vr 9 and EpsA + Vvar = 0.25 give -1.959964·1/0.5 ≈ -3.92. A zero
        ' result is also rejected by the return below.
        ValAdj = -ZetCrit * (Vn - Vr) / Math.Sqrt(Rozptyl + Vvar)

        Return IsNonZero(ValAdj)
    End Function

    ''' <summary>
    ''' Finds the first item of the given type whose UDE index is positive and returns True exactly
    ''' when UDE.Used for that index is 0; later items are never examined. It returns False when no
    ''' item has a UDE or the type is not listed. For V, only the first A.n entries are scanned.
    ''' </summary>
    Public Function IsPrepUsed(VarTP As String) As Boolean
        Dim i As Integer, j As Integer

        Select Case VarTP
            Case "S"
                For i = 1 To BDT.Strm.n         'at least one stream has to have UDE
                    If BDT.PrepS(i).UDE > 0 Then Return BDT.UDE.Used(BDT.PrepS(i).UDE) = 0
                Next i

            Case "C"
                For i = 1 To BDT.Strm.n
                    For j = 1 To BDT.C.n        'at least one component stream has to have UDE
                        If Not AreCompsBalanced(i) Then Continue For
                        If BDT.PrepC(i, j).UDE > 0 Then Return BDT.UDE.Used(BDT.PrepC(i, j).UDE) = 0
                    Next j
                Next i

            Case "T"
                For i = 1 To BDT.T.n
                    If BDT.PrepT(i).UDE > 0 Then Return BDT.UDE.Used(BDT.PrepT(i).UDE) = 0
                Next i

            Case "P"
                For i = 1 To BDT.P.n
                    If BDT.PrepP(i).UDE > 0 Then Return BDT.UDE.Used(BDT.PrepP(i).UDE) = 0
                Next i

            Case "X"
                For i = 1 To BDT.X.n
                    If BDT.PrepX(i).UDE > 0 Then Return BDT.UDE.Used(BDT.PrepX(i).UDE) = 0
                Next i

            Case "EPS"
                For i = 1 To BDT.Eps.n
                    If BDT.PrepEps(i).UDE > 0 Then Return BDT.UDE.Used(BDT.PrepEps(i).UDE) = 0
                Next i

            Case "V"
                For i = 1 To BDT.A.n
                    If BDT.PrepAux(i).UDE > 0 Then Return BDT.UDE.Used(BDT.PrepAux(i).UDE) = 0
                Next i
        End Select

        Return False
    End Function

#End Region

#Region "BASE CASE FUNCTIONS"

    ''' <summary>
    ''' Copies the current state into the snapshot globals through CloneObj, storing BDT twice, as
    ''' BDT_Base and BDT_Start.
    ''' </summary>
    Public Sub RememberTask()
        BDT_Base = CType(CloneObj(BDT), TypeBDT)
        BDT_Start = CType(CloneObj(BDT), TypeBDT)
        BDT_BasePrev = CType(CloneObj(BDT_Prev), TypeBDT)

        BDT_BaseHist = CType(CloneObj(BDT_Hist), TypeBDT)
        BDT_BaseAnal = CType(CloneObj(BDT_Anal), TypeBDT)
        BDT_BaseSolv = CType(CloneObj(BDT_Solv), TypeBDT)

        SLV_Prev = CType(CloneObj(SLV), TypeSLV)
    End Sub

    ''' <summary>
    ''' Reverses RememberTask: BDT comes back from BDT_Start and SLV from SLV_Prev, then
    ''' InitBaseTask runs on the restored state.
    ''' </summary>
    Public Sub RestoreTask()
        BDT = CType(CloneObj(BDT_Start), TypeBDT)
        BDT_Prev = CType(CloneObj(BDT_BasePrev), TypeBDT)

        BDT_Hist = CType(CloneObj(BDT_BaseHist), TypeBDT)
        BDT_Anal = CType(CloneObj(BDT_BaseAnal), TypeBDT)
        BDT_Solv = CType(CloneObj(BDT_BaseSolv), TypeBDT)

        SLV = CType(CloneObj(SLV_Prev), TypeSLV)
        Call InitBaseTask()
    End Sub
#End Region

End Module
End Namespace
