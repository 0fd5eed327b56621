' Holds the solver's shared module-level state and the helpers that reset it, map stream flags to
' variable-type symbols, parse virtual variable IDs and test whether a solved variable is suspect.
' InitSolverVariables shrinks the SLV workspace and the element and property tables, then calls
' PruneFchVariables, which closes the FCH connection and rebuilds per-component values in BDT.C
' from the cached FCH.Comp rows. The Is*Suspect functions briefly replace SLV.SRatio with a fixed
' threshold, run a test and put the caller's value back. SuspectVar reads its inputs through
' SuspectVarParams, using the SLV index arrays, so those arrays must already be filled by a solve.
Imports System.Runtime.InteropServices

Namespace Torlafen.Net
Partial Module M62_Solver

    Public uFactMF As Double
    Public uFactHF As Double
    Public uFactTM As Double
    Public uFactM As Double
    Public uFactH As Double
    Public uFactV As Double
    Public uFactSE As Double
    Public uFactC As Double
    Public uFactT As Double
    Public uRefT As Double
    Public uFactP As Double
    Public uRefP As Double
    Public uFactX As Double
    Public uFactL As Double
    Public uFactD As Double
    Public uFactDV As Double

    Public SPOS() As Integer
    Public RF As TypeRF
    Public RF_Vari As TypeRF
    Public RF_Auto As TypeRF
    Public RF_Init As TypeRF

    Public Dtm As TypeDTM
    Public DtmMC As TypeDTM


    ''' <summary>
    ''' Created as instances at declaration, so members can be assigned at once; InitSolverVariables
    ''' resets only SLV, not SLV_Prev or SLV_Init.
    ''' </summary>
    Public SLV As TypeSLV = New TypeSLV
    Public SLV_Prev As TypeSLV = New TypeSLV
    Public SLV_Init As TypeSLV = New TypeSLV

    Public CE As TypeCE = New TypeCE
    Public CE_Init As TypeCE = New TypeCE

    ''' <summary>
    ''' Zeroes every SLV counter and result, then shrinks each SLV array to a single slot (0 or
    ''' 0,0). ReDim without Preserve drops the old contents, so sizes from an earlier task cannot
    ''' leak into the next one.
    ''' </summary>
    Public Sub InitSolverVariables()

        SLV.QX = 0.0
        SLV.QY = 0.0
        SLV.QEQ = 0.0
        SLV.QMIN = 0.0
        SLV.ChiKrit = 0.0
        SLV.SRatio = 0.0
        SLV.NEQ = 0
        SLV.NX = 0
        SLV.NY = 0
        SLV.KGX = 0
        SLV.KGY = 0
        SLV.HMY = 0
        SLV.nNOV = 0
        SLV.nSP = 0
        SLV.IterX = 0
        SLV.IT = 0
        SLV.PrevIT = 0
        SLV.IterLimit = 0
        SLV.TimeLimit = 0
        SLV.TaskSolved = 0
        SLV.TooMuchIter = 0
        SLV.SQPRuns = 0
        SLV.iEQ = 0
        SLV.NNBil = 0

        ' Loops in this module index from 1, so the one remaining slot 0 holds no live data.
        ReDim SLV.iHmot(0)
        ReDim SLV.iKonc(0, 0)
        ReDim SLV.iTep(0)
        ReDim SLV.iTlak(0)
        ReDim SLV.iVlh(0)
        ReDim SLV.iEps(0)
        ReDim SLV.iRuz(0)
        ReDim SLV.IRPOS(0, 0)
        ReDim SLV.RExt(0, 0)
        ReDim SLV.IY(0, 0)
        ReDim SLV.IX(0, 0)
        ReDim SLV.GX(0)
        ReDim SLV.GY(0)
        ReDim SLV.GR(0, 0)
        ReDim SLV.GRS(0)
        ReDim SLV.iPX(0)
        ReDim SLV.iPY(0)
        ReDim SLV.jPY(0)
        ReDim SLV.iGX(0)
        ReDim SLV.iGY(0)
        ReDim SLV.GC(0)
        ReDim SLV.GCres(0)
        ReDim SLV.iSP(0)
        ReDim SLV.s(0)
        ReDim SLV.SV(0)
        ReDim SLV.SY(0)
        ReDim SLV.Y(0)
        ReDim SLV.Ypuv(0)
        ReDim SLV.GL(0)
        ReDim SLV.GV(0)
        ReDim SLV.GVpuv(0)
        ReDim SLV.xPlus(0)
        ReDim SLV.xVyr(0)
        ReDim SLV.VK(0)
        ReDim SLV.GL1(0)

        RedimAPI(0, Api)
        RedimCRT(0, CRT)
        RedimTHP(0, THP)

        ELM.n = 0
        ReDim ELM.ID(0)
        ReDim ELM.Idx(0)
        ReDim ELM.AW(0)
        ReDim ELM.Atom(0, 0)
        ReDim ELM.Frac(0, 0)
        ReDim ELM.Aux(0, 0)

        ' Both OK flags are cleared together with the tables, and PruneFchVariables clears them
        ' again on its rebuild path.
        BDT.C.MwOK = 0
        BDT.C.FHeatOK = 0

        FG.Known = 0
        ReDim G_ElemsFixed(0)

        PruneFchVariables()

    End Sub

    ''' <summary>
    ''' Closes and disposes the FCH connection. With no components or no cached table it resets
    ''' every cache array to one slot; otherwise it rebuilds the BDT.C arrays from the FCH.Comp
    ''' rows, matched by the ID in column 1.
    ''' </summary>
    Public Sub PruneFchVariables()
        Dim e As Integer
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim IsCompFixed As Boolean

        FCH.Open = 0

        If FCH.Dbs IsNot Nothing Then
            If FCH.Dbs.State = ConnectionState.Open Then
                FCH.Dbs.Close()
            End If
            FCH.Dbs.Dispose()
        End If

        ' Or evaluates both sides. Either condition alone sends control to the full reset.
        If BDT.C.n = 0 Or FCH.Comp Is Nothing Then
            ReDim FCH.Comp(0, 4)
            ReDim FCH.vaMixC(0)
            ReDim FCH.vaElmC(0)
            ReDim FCH.vaElmM(0)
            ReDim FCH.vvTHP(0)
            ReDim FCH.vvCRT(0)

        Else
            BDT.C.MwOK = 0
            BDT.C.FHeatOK = 0
            ' ReDim without Preserve zeroes these arrays, so a component with no matching row
            ' keeps 0 for MW, DtbTp and DtbPos.
            ReDim BDT.C.MW(BDT.C.n)
            ReDim BDT.C.DtbTp(BDT.C.n)
            ReDim BDT.C.DtbPos(BDT.C.n)
            ReDim BDT.C.FHeat(BDT.C.n)

            ' Each component starts at 8.0 * 10 ^ 29 and keeps that value unless a matching row
            ' supplies one; the same value is written back when a row is removed.
            For i = 1 To BDT.C.n
                BDT.C.FHeat(i) = 8.0 * 10 ^ 29
            Next

            ' e is the last row index of FCH.Comp. Row 0 is never visited, so e = 0 means there
            ' are no data rows, and the derived arrays are cleared.
            e = UBound(FCH.Comp, 1)
            If e = 0 Then
                ReDim FCH.vaMixC(0)
                ReDim FCH.vaElmC(0)
                ReDim FCH.vaElmM(0)
                ReDim FCH.vvTHP(0)
                ReDim FCH.vvCRT(0)
            End If
            ' Walks backwards so that deleting row k with DelRowsArray2D cannot shift rows that
            ' are still to be visited.
            For k = e To 1 Step -1
                ' Row columns: 0 position, 1 ID, 2 type, 3 MW, 4 FHeat. Val turns non-numeric text
                ' into 0.
                i = GetItemPosition(1, FCH.Comp(k, 1), BDT.C.DtbID)
                If i > 0 Then
                    BDT.C.DtbPos(i) = Val(FCH.Comp(k, 0))
                    BDT.C.DtbTp(i) = Val(FCH.Comp(k, 2))
                    BDT.C.MW(i) = Val(FCH.Comp(k, 3))
                    BDT.C.FHeat(i) = Val(FCH.Comp(k, 4))
                    ' For Steam, column 4 of the Water row is used when such a row exists;
                    ' otherwise the default set just above stays.
                    If BDT.C.DtbID(i) = "Steam" Then
                        BDT.C.FHeat(i) = 8.0 * 10 ^ 29
                        j = M82_Libra.GetMatrixRowIdx(1, "Water", FCH.Comp, 1)
                        If j > 0 Then
                            BDT.C.FHeat(i) = Val(FCH.Comp(j, 4))
                        End If
                    End If
                    ' Only rows with a nonzero type can be removed. A row is deleted when
                    ' IsNonFixedElem returns True or when SLV.IT is 0, and the component's MW and
                    ' FHeat go back to their defaults.
                    If Not BDT.C.DtbTp(i) = 0 Then
                        IsCompFixed = IsNonFixedElem(i, 0, Nothing, Nothing, Nothing)

                        If IsCompFixed OrElse SLV.IT = 0 Then
                            DelRowsArray2D(FCH.Comp, k, 1)
                            BDT.C.MW(i) = 0
                            BDT.C.FHeat(i) = 8.0 * 10 ^ 29
                            BDT.C.MwOK = 0
                            ' The vaElmC entry at the component's position i, not row k, is
                            ' cleared only when the ID in column 1 of its last row equals this
                            ' component's ID.
                            If FCH.vaElmC.GetUpperBound(0) > 0 Then
                                If Not FCH.vaElmC(i) Is Nothing Then
                                    With FCH.vaElmC(i)
                                        If BDT.C.DtbID(i) = .GetValue(.GetUpperBound(0), 1) Then
                                            FCH.vaElmC(i) = Nothing
                                        End If
                                    End With
                                End If
                            End If
                        End If
                    End If
                End If
            Next

        End If

    End Sub

    ''' <summary>
    ''' A lighter reset than InitSolverVariables: it leaves SLV, ELM.Frac, ELM.Aux and the
    ''' fixed-element list untouched, and ends with CloseFCH.
    ''' </summary>
    Public Sub InitFchVariables()
        BDT.C.MwOK = 0
        BDT.C.FHeatOK = 0


        RedimAPI(0, Api)
        RedimCRT(0, CRT)
        RedimTHP(0, THP)

        ELM.n = 0
        ReDim ELM.ID(0)
        ReDim ELM.Idx(0)
        ReDim ELM.AW(0)
        ReDim ELM.Atom(0, 0)

        CloseFCH()

    End Sub


    ''' <summary>
    ''' EnS is checked first, so a stream flagged both ways gets HF. With StS = 1 it gets M;
    ''' otherwise MF. With no streams the result is "".
    ''' </summary>
    Public Function GetStrmSymbol(StrmPos As Integer) As String
        GetStrmSymbol = ""
        If BDT.Strm.n > 0 Then
            If BDT.EnS(StrmPos) = 1 Then
                GetStrmSymbol = VarTP.HF
            ElseIf BDT.StS(StrmPos) = 1 Then
                GetStrmSymbol = VarTP.M
            Else
                GetStrmSymbol = VarTP.MF
            End If
        End If
    End Function

    ''' <summary>
    ''' Maps a numeric basis to a literal: 0 and 2 give "MF", 1 gives "HF", 3 gives "M". Any other
    ''' code, or no streams, gives "".
    ''' </summary>
    Public Function GetStrmSymbol2(StrmBas As Integer) As String
        GetStrmSymbol2 = ""
        If BDT.Strm.n > 0 Then
            Select Case StrmBas
                Case 0
                    GetStrmSymbol2 = "MF"
                Case 1
                    GetStrmSymbol2 = "HF"
                Case 2
                    GetStrmSymbol2 = "MF"
                Case 3
                    GetStrmSymbol2 = "M"
            End Select
        End If
    End Function

    ''' <summary>
    ''' The parameter is uppercased before matching, so "hf" returns True. It is ByVal and shadows
    ''' the module-level VarTP, so the caller's string is unchanged.
    ''' </summary>
    Public Function IsVarStream(VarTP As String) As Boolean

        VarTP = VarTP.ToUpper

        Select Case VarTP
            Case "S", "MF", "HF", "M"
                IsVarStream = True
            Case Else
                IsVarStream = False
        End Select

    End Function

    ''' <summary>
    ''' False for a single component, for a stream whose MS entry points to another stream and for a
    ''' stream with EnS = 1.
    ''' </summary>
    Public Function AreCompsBalanced(StrmPos As Integer) As Boolean

        ' true if concentrations are calculated as difference of components

        If BDT.C.n = 1 Then Return False
        If Not BDT.MS(StrmPos) = StrmPos Then Return False
        If BDT.EnS(StrmPos) = 1 Then Return False

        Return True

    End Function

    ''' <summary>
    ''' Same tests as AreCompsBalanced without the single-component check, so with one component
    ''' this can be True while AreCompsBalanced is False.
    ''' </summary>
    Public Function AreConcsNeeded(StrmPos As Integer) As Boolean

        ' true if stream concs are necessary even if streams are balanced

        If Not BDT.MS(StrmPos) = StrmPos Then Return False
        If BDT.EnS(StrmPos) = 1 Then Return False

        Return True

    End Function

    Public Sub AnalVirtAux(VarID As String, ByRef StrmPos As Integer, ByRef CompPos As Integer)
        Dim s As String
        Dim ss As String
        Dim sp As Integer

        s = ""
        ss = ""

        s = GetSubstring(VarID, "[", "<", 0, 0)
        ss = GetSubstring(VarID, "<", ">", 0, 0)


        ' The text between "<" and ">" is "stream:component". For "3:2", StrmPos = 3 and CompPos =
        ' 2; for "5", StrmPos = 5 and CompPos = 0.
        sp = InStr(ss, ":")
        If sp = 0 Then
            StrmPos = Val(ss)
            CompPos = 0
        Else
            StrmPos = Val(Left(ss, sp - 1))
            CompPos = Val(Mid(ss, sp + 1))
        End If

    End Sub

    Public Sub AnalVirtWetn(VarID As String, ByRef WetnPos As Integer)

        Dim s As String
        Dim ss As String

        WetnPos = 0
        s = GetSubstring(VarID, "[", "<", 0, 0)

        ' WetnPos stays 0 unless there is text between "[" and "<". When there is, "<4>" gives
        ' WetnPos = 4.
        If String.IsNullOrEmpty(s) Then
            Exit Sub
        End If

        ss = GetSubstring(VarID, "<", ">", 0, 0)
        WetnPos = Val(ss)

    End Sub

    Public Function IsNodeSuspect(NodePos As Integer) As Boolean
        Dim SRatioSuspect As Double
        Dim SRatioUser As Double

        ' IsVarSuspect reads SLV.SRatio, so the user's ratio is swapped out only for this call and
        ' restored right after it.
        SRatioSuspect = 0.95                                        ' upper limit for the suspect zone
        SRatioUser = SLV.SRatio
        SLV.SRatio = SRatioSuspect

        IsNodeSuspect = IsVarSuspect(M01_Struc.T_NODE, NodePos, 0)
        SLV.SRatio = SRatioUser

    End Function

    Public Function IsExchSuspect(ExchPos As Integer) As Boolean
        Dim SRatioSuspect As Double
        Dim SRatioUser As Double

        SRatioSuspect = 0.95                                        ' upper limit for the suspect zone
        SRatioUser = SLV.SRatio
        SLV.SRatio = SRatioSuspect

        IsExchSuspect = IsVarSuspect(M01_Struc.T_EXCH, ExchPos, 0)
        SLV.SRatio = SRatioUser

    End Function

    ''' <summary>
    ''' Returns False when the task is unsolved or when QMIN does not exceed ChiKrit. Otherwise it
    ''' tests only streams whose type starts with ValTP.MC and whose solver index appears among the
    ''' first NX - nNOV entries of iPX.
    ''' </summary>
    Public Function IsStrmSuspect(StrmPos As Integer) As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim ValTPAdj As String
        Dim SRatioSuspect As Double
        Dim SRatioUser As Double

        If Not BDT.Solved Then
            Return False
        End If

        If IsLEZero(SLV.QMIN - SLV.ChiKrit) Then
            Return False
        End If

        On Error GoTo ErrExit

        SRatioSuspect = 0.05                                        ' upper limit for the suspect zone
        SRatioUser = SLV.SRatio
        SLV.SRatio = SRatioSuspect

        i = StrmPos

        ' The unit conversion switched on here is switched off again on both exit paths: the early
        ' True return and the ErrExit label.
        ApplyUnits_Strm(i, True, False)

        ValTPAdj = Left(BDT.Strm.Tp(i), 2)

        If ValTPAdj = ValTP.MC Then
            For j = 1 To SLV.NX - SLV.nNOV
                If SLV.iHmot(i) = SLV.iPX(j) Then
                    If SuspectVar("S", i, 0) Then
                        ApplyUnits_Strm(i, False, False)
                        SLV.SRatio = SRatioUser
                        Return True
                    End If
                End If
            Next
        End If

        ' Control falls into ErrExit on purpose, so restoring SRatio and the units is shared by
        ' the normal path and the error path.
        IsStrmSuspect = 0
        GoTo ErrExit

ErrExit:
        SLV.SRatio = SRatioUser
        i = StrmPos
        ApplyUnits_Strm(i, False, False)

        ' Both branches end with the function result False here.
        If Err.Number Then
            Exit Function
        End If

    End Function

    ''' <summary>
    ''' Flags a variable when its standardized deviation from VarCritValue exceeds 1 in magnitude,
    ''' IsAdjustability passes and its coefficient reaches SLV.SRatio. The caller's SRatio therefore
    ''' sets the threshold: 0.95 for nodes and exchangers, 0.05 for streams.
    ''' </summary>
    Public Function SuspectVar(VarTP As String, i As Integer, j As Integer, Optional ByRef ValAdj As Double = 0.0, Optional ByRef ValThrAbs As Double = 0.0, Optional ByRef ValThrRel As Double = 0.0) As Boolean
        Dim dblVal As Double
        Dim dblDisp As Double
        Dim dblDispC As Double
        Dim dblValC As Double
        Dim dblDVel As Double
        Dim coef As Double

        ' Test of variance suspiciousness
        ' i is position of variable in its database table
        ' j is position of component where necessary (stream conc, mixt conc, element aux)
        ' VarTP ... variable type: S, MF, HF, M (streams), V(olume), P(ressure), T(emperature), X, C(onc), EPS
        ' ValAdj ... optimal value by which the given variable should be adjusted
        ' ValThrAbs...threshold abs value of the adjustment within which the optimal value is presumed
        ' ValThrRel...threshold relative value of the adjustment (as % of value)

        SuspectVarParams(VarTP,
                        i,
                        j,
                        dblVal,
                        dblValC,
                        dblDisp,
                        dblDispC)

        dblDVel = VarCritValue(dblVal, dblValC, dblDispC)
        If Math.Abs(dblDVel) <= 1.0 Then
            Return False
        End If
        If Not IsAdjustability(dblDisp, dblDispC, coef) Then
            Return False
        End If
        If coef < SLV.SRatio Then
            Return False
        End If

        ' From here dblDisp holds the DispRatio result, which the absolute threshold below uses
        ' instead of the raw dispersion.
        dblDisp = DispRatio(dblDisp, dblDispC)

        ' A zero calculated value is replaced by SLV.EpsA so the relative threshold never divides
        ' by zero.
        If IsEQZero(dblValC) Then
            dblValC = SLV.EpsA
        End If

        ' coef is reused here: it held IsAdjustability's output and now becomes a fixed
        ' multiplier. Example: dblDVel = 2 gives ValAdj = -3.919928; QMIN - IterX = 9 and dblDisp
        ' = 0.5 give ValThrAbs = 1.5, and with dblValC = 30, ValThrRel = 5.
        coef = 1.959964
        ValAdj = -coef * dblDVel
        ValThrAbs = Math.Sqrt(SLV.QMIN - SLV.IterX) * dblDisp
        ValThrRel = ValThrAbs / dblValC * 100

        ' Caps ValThrRel at 999999999999 when dblValC is tiny, such as SLV.EpsA.
        If ValThrRel > 999999999999.0# Then
            ValThrRel = 999999999999.0#
        End If

        Return True

    End Function

    ''' <summary>
    ''' Each case reads the measured value (InV) and the calculated value (OutV) from the matching
    ''' BDT table, and both dispersions from SLV.s and SLV.SV at that variable's solver index.
    ''' Matching is case-sensitive, only "C" uses j, and an unknown type leaves all four outputs at
    ''' 0.
    ''' </summary>
    Public Sub SuspectVarParams(VarTP As String,
                                i As Integer,
                                j As Integer,
                                ByRef dblVal As Double,
                                ByRef dblValC As Double,
                                ByRef dblDisp As Double,
                                ByRef dblDispC As Double)

        dblVal = 0.0
        dblValC = 0.0
        dblDisp = 0.0
        dblDispC = 0.0

        Select Case VarTP
            Case "S", "MF", "HF", "M"
                dblVal = BDT.Strm.InV(i)
                dblValC = BDT.Strm.OutV(i)
                dblDisp = SLV.s(SLV.iHmot(i))
                dblDispC = SLV.SV(SLV.iHmot(i))
            Case "C"
                dblVal = BDT.C.InV(i, j)
                dblValC = BDT.C.OutV(i, j)
                dblDisp = SLV.s(SLV.iKonc(i, j))
                dblDispC = SLV.SV(SLV.iKonc(i, j))
            Case "T"
                dblVal = BDT.T.InV(i)
                dblValC = BDT.T.OutV(i)
                dblDisp = SLV.s(SLV.iTep(i))
                dblDispC = SLV.SV(SLV.iTep(i))
            Case "P"
                dblVal = BDT.P.InV(i)
                dblValC = BDT.P.OutV(i)
                dblDisp = SLV.s(SLV.iTlak(i))
                dblDispC = SLV.SV(SLV.iTlak(i))
            Case "X"
                dblVal = BDT.X.InV(i)
                dblValC = BDT.X.OutV(i)
                dblDisp = SLV.s(SLV.iVlh(i))
                dblDispC = SLV.SV(SLV.iVlh(i))
            Case "EPS"
                dblVal = BDT.Eps.InV(i)
                dblValC = BDT.Eps.OutV(i)
                dblDisp = SLV.s(SLV.iEps(i))
                dblDispC = SLV.SV(SLV.iEps(i))
            Case "V"
                dblVal = BDT.A.InV(i)
                dblValC = BDT.A.OutV(i)
                dblDisp = SLV.s(SLV.iRuz(i))
                dblDispC = SLV.SV(SLV.iRuz(i))
            Case Else
                Exit Sub
        End Select

    End Sub


End Module
End Namespace
