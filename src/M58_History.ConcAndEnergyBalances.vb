' Builds a node's balance tables for the history views. Each table has one row per stream, holding
' its mass flow and component amounts, with a totals row last, and a summary table holds the Out −
' In imbalance. NodeCBal2 does the core work: it fills the inlet and outlet grids and the numeric
' total vectors. NodeCImbal, NodeEBal2 and the environment balances all use those totals. NodeEBal
' runs NodeCBal2 unrounded, rewrites both grids as element amounts with NodeEBal2, then calls
' NodeEImbal. NodeCBal2 reads and changes the shared BDT, but it snapshots BDT first and writes
' the snapshot back at the end.
Namespace Torlafen.Net
Partial Module M58_History

    ''' <summary>
    ''' Each row is one stream: column 0 holds its ID, column 1 its mass flow in BDT.U.Flow units,
    ''' and column 1+Con the amount of component Con. The last row holds totals labelled Msg(446).
    ''' SumMC1 and SumMC2 hold the same totals as Doubles, with index 0 for mass flow and index Con
    ''' for component Con. With blnRound False the cells hold Str text, so callers can read them
    ''' back with Val.
    ''' </summary>
    Sub NodeCBal2(ByVal NodePos As Integer, ByVal InputVals As Boolean, ByVal blnRound As Boolean, ByRef In2d As String(,), ByRef Out2D As String(,), ByRef Sum2D As String(,), ByRef SumMC1() As Double, ByRef SumMC2() As Double)

        Dim dbl1 As Double, dbl2 As Double
        Dim dbl3 As Double, dbl4 As Double
        Dim dbl5 As Double, dbl6 As Double
        Dim dbl7 As Double, dblKIn2Kf As Double
        Dim dbl8 As Double, dblKIn2Kf2 As Double
        Dim CError As Boolean
        Dim str1 As String
        Dim Inlets() As String, Outlets() As String
        Dim n As Integer, idx As Integer, Idx2 As Integer
        Dim Inl As Integer, Outl As Integer
        Dim UsrUnit As String
        Dim OpenBas As Integer, bas As Integer, SavBas As Integer
        Dim Con As Integer, RNodePos As Integer
        Dim BDTcopy As TypeBDT

        ' A node with no inlets or outlets still returns a one-row grid. These ReDims also zero
        ' the total vectors before the sums below add to them.
        ReDim Inlets(0)
        ReDim In2d(0, 1 + BDT.C.n)
        ReDim Out2D(0, UBound(In2d, 2))
        ReDim Sum2D(1, UBound(In2d, 2))
        ReDim SumMC1(UBound(In2d, 2))
        ReDim SumMC2(UBound(In2d, 2))

        On Error GoTo Finished
        ' The work below can change BDT, for instance by swapping a flow basis. This clone is
        ' written back at Finished, including when an error jumps there.
        BDTcopy = CType(CloneObj(BDT), TypeBDT)

        RNodePos = GetHNodePos(BDT.Node.ID(NodePos))
        Con = GetRNodePos(BDT.Node.ID(NodePos))

        If Not InputVals Then
            ' TakeVirtResults runs only for computed values and only when BDT_Solv.nViA is
            ' positive. Whatever it changes in BDT is undone at Finished.
            If BDT_Solv.nViA > 0 Then Call TakeVirtResults(True)
        End If

        Call FindInlets(NodePos, Inlets)

        Call SortAndOrderVector(0, Inlets)
        ' An empty first entry means the node has no inlets, and In2d stays the one-row grid set
        ' above.
        If Inlets(0) <> "" Then

            n = 1 + UBound(Inlets)
            ReDim In2d(n, 1 + BDT.C.n)
            ' Row n, one past the last inlet, is the totals row.
            In2d(n, 0) = Msg(446, -1)

            For Inl = 0 To n - 1

                idx = GetVectorIdx(1, Inlets(Inl), BDT.Strm.ID)
                Idx2 = GetIStrmPos(Inlets(Inl), NodePos)
                bas = BDT.FlowBas(idx)

                In2d(Inl, 0) = Inlets(Inl)

                ' A stream with a nonzero EnS flag gets no values. Its ID is blanked and its row
                ' is removed after the loop.
                If BDT.EnS(idx) = 0 Then
                    Call CalcFlowCor(idx, dblKIn2Kf, CError, InputVals, True)
                    ' A zero correction factor is treated as 1, so the stream's flow is not wiped
                    ' out.
                    If IsEQZero(dblKIn2Kf) Then dblKIn2Kf = 1#

                    dbl1 = GetStrmFlow(idx, InputVals)
                    UsrUnit = GetStreamUnit(tabMFlows, bas, False)
                    ' The flow is converted to kg/s from the stream's own basis unit and
                    ' corrected, then recast into the task's flow unit.
                    dbl1 = GetKgPerSec(UsrUnit, dbl1, 0) * dblKIn2Kf

                    dbl1 = RecalcMF(BaseUnit(tabMFlows), BDT.U.Flow, dbl1)

                    dbl3 = dbl1
                    In2d(Inl, 1) = IIf(blnRound, Round(dbl3), Str(dbl3))
                    SumMC1(0) = SumMC1(0) + dbl3

                    For Con = 1 To BDT.C.n
                        dbl2 = GetVarValue("C", BDT.MS(idx), Con, InputVals) 'C/M*
                        dbl2 = GetFraction(BDT.U.Conc, dbl2, 1)
                        Call CalcConcCor(idx, Con, dbl4, dbl8, CError, InputVals, True)
                        ' Amount = flow × (fraction × factor + offset). For example, flow 50,
                        ' fraction 0.2, factor 1 and offset 0 give 10.
                        dbl3 = dbl1 * (dbl2 * dbl4 + dbl8)     'C/CM

                        In2d(Inl, 1 + Con) = IIf(blnRound, Round(dbl3), Str(dbl3))
                        SumMC1(Con) = SumMC1(Con) + dbl3
                    Next Con
                Else
                    Inlets(Inl) = ""
                End If
            Next Inl

            ' Rows are removed from the bottom up, so the indexes still to be checked do not
            ' shift. Each removal moves the totals row up by one, and n follows it.
            For Inl = UBound(Inlets) To 0 Step -1
                If Inlets(Inl) = "" Then
                    DelArrayRows(In2d, Inl, 1)
                    DelVectorItems(Inlets, Inl, 1)
                    n = n - 1
                End If
            Next Inl

            ' The totals are written after pruning, into the row that now sits at index n.
            For Con = 0 To BDT.C.n
                In2d(n, 1 + Con) = IIf(blnRound, Round(SumMC1(Con)), Str(SumMC1(Con)))
            Next Con

        End If

        Call FindOutlets(NodePos, Outlets)

        Call SortAndOrderVector(0, Outlets)
        If Outlets(0) <> "" Then

            n = 1 + UBound(Outlets)
            ReDim Out2D(0 To n, 0 To 1 + BDT.C.n)
            Out2D(n, 0) = Msg(446, -1)

            For Outl = 0 To UBound(Outlets)

                idx = GetVectorIdx(1, Outlets(Outl), BDT.Strm.ID)
                Idx2 = GetIStrmPos(Outlets(Outl), NodePos)
                bas = BDT.FlowBas(idx)

                Out2D(Outl, 0) = Outlets(Outl)

                If BDT.EnS(idx) = 0 Then

                    ' dbl5 is the stock factor for BalTime1. Stock outlets are divided by it to
                    ' turn a holdup change into a rate.
                    dbl5 = GetStockFact(BDT.BalTime1)

                    Call CalcFlowCor(idx, dblKIn2Kf, CError, InputVals, True)
                    If IsEQZero(dblKIn2Kf) Then dblKIn2Kf = 1#

                    dbl6 = GetStrmFlow(idx, InputVals)

                    If BDT.StS(idx) = 0 Then ' STREAM IS NOT A STOCK

                        UsrUnit = GetStreamUnit(tabMFlows, bas, False)
                        dbl6 = GetKgPerSec(UsrUnit, dbl6, 0) * dblKIn2Kf

                        dbl6 = RecalcMF(BaseUnit(tabMFlows), BDT.U.Flow, dbl6)

                        dbl3 = dbl6
                        Out2D(Outl, 1) = IIf(blnRound, Round(dbl3), Str(dbl3))
                        SumMC2(0) = SumMC2(0) + dbl3

                        For Con = 1 To BDT.C.n

                            dbl7 = GetVarValue("C", BDT.MS(idx), Con, InputVals) 'C/M*
                            dbl7 = GetFraction(BDT.U.Conc, dbl7, 1)
                            Call CalcConcCor(idx, Con, dbl4, dbl8, CError, InputVals, True)
                            dbl3 = dbl6 * (dbl7 * dbl4 + dbl8)     'C/CM

                            Out2D(Outl, 1 + Con) = IIf(blnRound, Round(dbl3), Str(dbl3))
                            SumMC2(Con) = SumMC2(Con) + dbl3
                        Next Con

                    Else ' OUTLET STREAM IS A STOCK, WE MUST COMPUTE CHANGES IN HOLDUP
                        ' With a stock factor of zero or less nothing is computed. The row keeps
                        ' only its ID, stays in the grid with empty cells and adds nothing to the
                        ' totals.
                        If IsGTZero(dbl5) Then

                            str1 = BDT.BalTime1
                            UsrUnit = GetStreamUnit("M", bas, False)
                            ' The current holdup in kg, corrected with the stream's own factor.
                            dbl6 = GetKg(UsrUnit, dbl6, 0) * dblKIn2Kf

                            ' OpenBas receives the flow basis of the opening value, which can
                            ' differ from the stream's own basis.
                            dbl1 = GetOpeningValue("M", idx, 0, str1, "", "", 0, False, OpenBas)

                            ' The correction factor for the opening value is computed with FlowBas
                            ' swapped to OpenBas for this one call, and the stream's basis is put
                            ' back right after. Leaving it swapped would change every later use of
                            ' this stream.
                            SavBas = BDT.FlowBas(idx)
                            BDT.FlowBas(idx) = OpenBas
                            Call CalcFlowCor(idx, dblKIn2Kf2, CError, InputVals, True)
                            If IsEQZero(dblKIn2Kf2) Then dblKIn2Kf2 = 1#
                            BDT.FlowBas(idx) = SavBas

                            UsrUnit = GetStreamUnit("M", OpenBas, False)
                            dbl1 = GetKg(UsrUnit, dbl1, 0) * dblKIn2Kf2

                            UsrUnit = BaseUnit(tabMFlows)
                            ' Rate = (current − opening) / dbl5. For example, 1200 kg now, 1000 kg
                            ' at opening and a factor of 100 give 2, which is then recast to task
                            ' units.
                            dbl3 = RecalcToTaskUnits(tabMFlows, UsrUnit, (dbl6 - dbl1) / dbl5, 0)

                            Out2D(Outl, 1) = IIf(blnRound, Round(dbl3), Str(dbl3))
                            SumMC2(0) = SumMC2(0) + dbl3

                            For Con = 1 To BDT.C.n
                                dbl7 = GetVarValue("C", BDT.MS(idx), Con, InputVals)
                                dbl7 = GetFraction(BDT.U.Conc, dbl7, 1)
                                dbl2 = GetOpeningValue("C", BDT.MS(idx), Con, str1, "", "", 0, False, 0)
                                dbl2 = GetFraction(BDT.U.Conc, dbl2, 1)
                                Call CalcConcCor(idx, Con, dbl4, dbl8, CError, InputVals, True)
                                ' The current and opening amounts use their own fractions but
                                ' share the same factor and offset.
                                dbl3 = dbl6 * (dbl7 * dbl4 + dbl8) - dbl1 * (dbl2 * dbl4 + dbl8)
                                dbl3 = RecalcToTaskUnits(tabMFlows, UsrUnit, dbl3 / dbl5, 0)
                                Out2D(Outl, 1 + Con) = IIf(blnRound, Round(dbl3), Str(dbl3))
                                SumMC2(Con) = SumMC2(Con) + dbl3
                            Next Con
                        End If
                    End If
                Else
                    Outlets(Outl) = ""
                End If
            Next Outl

            For Outl = UBound(Outlets) To 0 Step -1
                If Outlets(Outl) = "" Then
                    DelArrayRows(Out2D, Outl, 1)
                    DelVectorItems(Outlets, Outl, 1)
                    n = n - 1
                End If
            Next Outl

            For Con = 0 To BDT.C.n
                Out2D(n, 1 + Con) = IIf(blnRound, Round(SumMC2(Con)), Str(SumMC2(Con)))
            Next Con

        End If

' Reached on a normal end and on error alike. The component types, molecular weights and MwOK flag
' are copied into the snapshot so they survive the restore; every other change to BDT is dropped.
Finished:

        CopyVect(BDT.C.DtbTp, BDTcopy.C.DtbTp)
        CopyVect(BDT.C.MW, BDTcopy.C.MW)
        BDTcopy.C.MwOK = BDT.C.MwOK
        BDT = CType(CloneObj(BDTcopy), TypeBDT)

    End Sub
    ''' <summary>
    ''' Row 0 holds Out − In per column. Row 1 holds 200 × (Out − In) / (In + Out), the difference
    ''' measured against the mean of the two sides. For example, In 100 and Out 110 give 10 and 200
    ''' × 10 / 210 ≈ 9.5, shown rounded with a percent sign. A positive RNodePos picks the label
    ''' "Out - In"; otherwise Msg(2003) is used.
    ''' </summary>
    Sub NodeCImbal(ByVal RNodePos As Integer, ByVal SumMC1() As Double, ByVal SumMC2() As Double, ByRef Sum2D As String(,))

        Dim n As Integer
        Dim dbl1 As Double

        Sum2D(0, 0) = Msg(2003, -1)
        If RNodePos > 0 Then Sum2D(0, 0) = "Out - In"
        Sum2D(1, 0) = ""
        For n = 0 To BDT.C.n
            dbl1 = SumMC2(n) - SumMC1(n)
            Sum2D(0, 1 + n) = Round(dbl1)
            Sum2D(1, 1 + n) = ""
            ' With both sides nonzero, the percentage is shown unless it rounds to 0. With only
            ' one side nonzero, 100% is shown. With both sides zero, the cell stays blank.
            If IsNonZero(SumMC1(n)) And IsNonZero(SumMC2(n)) Then
                dbl1 = 200 * dbl1 / (SumMC1(n) + SumMC2(n))
                Sum2D(1, 1 + n) = Round(dbl1)
                If Sum2D(1, 1 + n) = "0" Then
                    Sum2D(1, 1 + n) = ""
                Else
                    Sum2D(1, 1 + n) = Sum2D(1, 1 + n) & "%"
                    ' Row 1 gets its label only once some column shows a percentage.
                    Sum2D(1, 0) = Sum2D(0, 0)
                End If
            ElseIf IsNonZero(SumMC1(n) + SumMC2(n)) Then
                Sum2D(1, 1 + n) = "100%"
                Sum2D(1, 0) = Sum2D(0, 0)
            End If
        Next n

        ' If no column shows a percentage, the summary is cut to its first row.
        If Sum2D(1, 0) = "" Then
            Call RedimPreserveStr2(Sum2D, 0, UBound(Sum2D, 2))
        End If

    End Sub
    ''' <summary>
    ''' The component grids from NodeCBal2 are rewritten in place as element grids, and SumMC1 and
    ''' SumMC2 are replaced by element totals before NodeEImbal builds the summary.
    ''' </summary>
    Sub NodeEBal(ByVal NodePos As Integer, ByRef In2d As String(,), ByRef Out2D As String(,), ByRef Sum2D As String(,), ByRef SumMC1() As Double, ByRef SumMC2() As Double, ByVal InputVals As Boolean)

        Dim n As Integer

        On Error GoTo Finished

        ' The call is unrounded so that NodeEBal2 can read the cells back with Val without losing
        ' precision.
        Call NodeCBal2(NodePos, InputVals, False, In2d, Out2D, Sum2D, SumMC1, SumMC2)

        Dim strVarTP As String
        strVarTP = PAR.VarTP

        ' ProvideELM runs with PAR.VarTP set to RNODE when BDT is unsolved or input values are
        ' wanted. The saved setting is put back right after.
        If Not BDT.Solved Or InputVals Then PAR.VarTP = "RNODE"

        Call ProvideELM(n)

        PAR.VarTP = strVarTP

        Call NodeEBal2(InputVals, In2d, SumMC1)
        Call NodeEBal2(InputVals, Out2D, SumMC2)

        ' n is reused for the node position. NodeEImbal checks only whether it is positive, to
        ' choose the label.
        n = GetRNodePos(BDT.Node.ID(NodePos))
        Call NodeEImbal(n, SumMC1, SumMC2, Sum2D)

Finished:

        ' Any error lands here and only beeps; the grids keep whatever was filled before it.
        If Err.Number Then ErrBeep()

    End Sub
    ''' <summary>
    ''' Converts one component grid, with totals last, into an element grid in place. Column 1
    ''' becomes the sum over all elements, and column 1+e the amount of element e, found from the
    ''' component amounts times ELM.Frac(component, element).
    ''' </summary>
    Sub NodeEBal2(ByVal InputVals As Boolean, ByRef Arr2D As String(,), ByRef SumMC1() As Double)

        Dim Element As Integer, Conc As Integer
        Dim Idx As Integer, Idx2 As Integer
        Dim row As Integer, col As Integer, Str As String
        Dim NewRow As Integer, NewCol As Integer
        Dim Sum As Double, Frac As Double
        Dim ConvFact As Double
        Dim MoleWgt As Double
        Dim Arr(,) As Double, stgArr(,) As Double
        Dim Unit As String, MassUnit As String

        ' The cells are parsed into numbers, and column 0 is replaced by the stream's index in
        ' BDT.Strm.ID.
        NewRow = UBound(Arr2D, 1)
        NewCol = UBound(Arr2D, 2)

        ReDim Arr(NewRow, NewCol)

        For row = 0 To NewRow
            Str = Arr2D(row, 0)
            Idx = GetVectorIdx(1, Str, BDT.Strm.ID)
            Arr(row, 0) = Idx
            For col = 1 To NewCol
                Arr(row, col) = Val(Arr2D(row, col))
            Next col
        Next row

        NewCol = 1 + ELM.n
        ReDim stgArr(NewRow, NewCol)

        ConvFact = 1#
        ' On molar basis, ConvFact is what RecalcM gives for 1 of the flow's mass unit in KMOL. On
        ' mass basis it stays 1.
        If BDT.BalBas = 1 Then ' KMoles
            MassUnit = GetMassUnit(BDT.U.Flow, Unit)
            ConvFact = RecalcM(MassUnit, "KMOL", 1#)
        End If

        ' The totals row at NewRow is skipped; its element cells are built up from the stream rows
        ' instead.
        For row = 0 To NewRow - 1

            Idx = Arr(row, 0)
            stgArr(row, 0) = Idx

            Select Case BDT.BalBas
                Case 0  ' Mass

                ' Each component amount is multiplied by its molecular weight before the element
                ' fractions are applied, and rows with zero flow are left unchanged. The mean
                ' molecular weight put into column 1 here is overwritten later by the element sum.
                Case 1  ' Molar
                    MoleWgt = 0#
                    For Conc = 1 To BDT.C.n
                        Idx2 = Conc
                        If IsNonZero(Arr(row, 1)) Then
                            Frac = Arr(row, 1 + Idx2) / Arr(row, 1)
                            MoleWgt = MoleWgt + Frac * BDT.C.MW(Idx2)
                            Arr(row, 1 + Idx2) = Arr(row, 1 + Idx2) * BDT.C.MW(Idx2)
                        End If
                    Next Conc
                    stgArr(row, 1) = Arr(row, 1) * MoleWgt * ConvFact
            End Select

            Sum = 0#
            For Element = 1 To ELM.n
                Idx2 = Element
                Frac = 0#
                For Conc = 1 To BDT.C.n
                    ' On mass basis, component amounts 10 and 5 with element fractions 0.4 and 0.2
                    ' give 10 × 0.4 + 5 × 0.2 = 5 for that element.
                    Frac = Frac + Arr(row, 1 + Conc) * ELM.Frac(Conc, Idx2)
                Next Conc
                Frac = Frac * ConvFact
                stgArr(row, 1 + Idx2) = Frac
                stgArr(NewRow, 1 + Idx2) = stgArr(NewRow, 1 + Idx2) + Frac
                Sum = Sum + Frac
            Next Element
            stgArr(row, 1) = Sum
            stgArr(NewRow, 1) = stgArr(NewRow, 1) + Sum

        Next row

        ' ReDim Preserve can change only the last dimension. Shrinking to one column keeps the
        ' stream IDs and drops the component cells; the grid then widens to the element columns.
        ReDim Preserve Arr2D(NewRow, 0)
        ReDim Preserve Arr2D(NewRow, NewCol)

        For row = 0 To NewRow
            For col = 1 To NewCol
                Arr2D(row, col) = Round(stgArr(row, col))
            Next col
        Next row

        ' SumMC1 now takes the totals row: index 0 holds the sum over elements and index e holds
        ' element e. Its last index stays 0.
        ReDim SumMC1(NewCol)
        For col = 1 To NewCol
            SumMC1(col - 1) = stgArr(NewRow, col)
        Next col

    End Sub

    ''' <summary>
    ''' Builds the same summary as NodeCImbal, but over the element columns, and sizes Sum2D here
    ''' from SumMC1.
    ''' </summary>
    Sub NodeEImbal(ByVal RNodePos As Integer, ByVal SumMC1() As Double, ByVal SumMC2() As Double, ByRef Sum2D As String(,))

        Dim n As Integer
        Dim col As Integer
        Dim dbl1 As Double

        ReDim Sum2D(1, UBound(SumMC1))

        Sum2D(0, 0) = Msg(2003, -1)
        If RNodePos > 0 Then Sum2D(0, 0) = "Out - In"
        Sum2D(1, 0) = ""
        For n = 0 To ELM.n
            col = 1 + n
            dbl1 = SumMC2(n) - SumMC1(n)
            Sum2D(0, col) = Round(dbl1)
            Sum2D(1, col) = ""
            If IsNonZero(SumMC1(n)) And IsNonZero(SumMC2(n)) Then
                dbl1 = 200 * dbl1 / (SumMC1(n) + SumMC2(n))
                Sum2D(1, col) = Round(dbl1)
                If Sum2D(1, col) = "0" Then
                    Sum2D(1, col) = ""
                Else
                    Sum2D(1, col) = Sum2D(1, col) & "%"
                    Sum2D(1, 0) = Sum2D(0, 0)
                End If
            ElseIf IsNonZero(SumMC1(n) + SumMC2(n)) Then
                Sum2D(1, col) = "100%"
                Sum2D(1, 0) = Sum2D(0, 0)
            End If
        Next n

        If Sum2D(1, 0) = "" Then
            Call RedimPreserveStr2(Sum2D, 0, UBound(Sum2D, 2))
        End If

    End Sub

    ''' <summary>
    ''' Each inlet row is copied from the outlet grid of the node in BDT.SN1 for that stream. Each
    ''' outlet row is copied from the inlet grid of the node in BDT.SN2. The caller sizes In2d and
    ''' Out2D with the totals row last.
    ''' </summary>
    Sub EnviBal(ByVal NodePos As Integer, ByVal InputVals As Boolean, ByRef In2d As String(,), ByRef Out2D As String(,), ByRef Sum2D As String(,), ByRef AbsImbal As Double, ByRef RelImbal As Double)

        Dim n As Integer
        Dim Col As Integer
        Dim Row As Integer
        Dim RngRow As Integer
        Dim Idx As Integer, IdxN As Integer

        Dim dblIn As Double, dblOut As Double

        Dim In2dA(,) As String, Out2DA(,) As String, Sum2DA(,) As String
        Dim Flow As Double, Flow2 As Double
        Dim MSum1 As Double, MSum2 As Double
        Dim SumIn() As Double, SumOut() As Double

        ' DoEvents lets pending UI work run before the wait cursor is set. The cursor is restored
        ' at the end.
        Windows.Forms.Application.DoEvents()
        StoreCursor()
        CursorWait2Current()

        RngRow = UBound(In2d, 1)

        ' Only columns 1 and 2 are totalled. They start as the text 0, and each row's value is
        ' added through Val and written back with PutDot.
        For Col = 1 To 2
            In2d(RngRow, Col) = "0"
        Next Col

        For Row = 0 To RngRow - 1

            IdxN = GetVectorIdx(1, In2d(Row, 0), BDT.Strm.ID)
            Idx = BDT.SN1(IdxN)

            Call NodeBal(Idx, InputVals, In2dA, Out2DA, Sum2DA, Flow, Flow2)
            n = UBound(Out2DA, 2)
            ' The stream's own row is found by ID in the neighbour node's outlet grid.
            IdxN = GetArrayIdx(0, In2d(Row, 0), Out2DA, 0)

            For Col = 1 To n
                In2d(Row, Col) = Out2DA(IdxN, Col)
            Next Col

            For Col = 1 To 2
                In2d(RngRow, Col) = Val(In2d(RngRow, Col)) + Val(Out2DA(IdxN, Col))
                In2d(RngRow, Col) = PutDot(In2d(RngRow, Col))
            Next Col

        Next Row

        RngRow = UBound(Out2D, 1)

        For Col = 1 To 2
            Out2D(RngRow, Col) = "0"
        Next Col

        For Row = 0 To RngRow - 1
            IdxN = GetVectorIdx(1, Out2D(Row, 0), BDT.Strm.ID)
            Idx = BDT.SN2(IdxN)
            Call NodeBal(Idx, InputVals, In2dA, Out2DA, Sum2DA, Flow, Flow2)
            n = UBound(In2dA, 2)
            IdxN = GetArrayIdx(0, Out2D(Row, 0), In2dA, 0)
            For Col = 1 To n
                Out2D(Row, Col) = In2dA(IdxN, Col)
            Next Col

            For Col = 1 To 2
                Out2D(RngRow, Col) = Val(Out2D(RngRow, Col)) + Val(In2dA(IdxN, Col))
                Out2D(RngRow, Col) = PutDot(Out2D(RngRow, Col))
            Next Col
        Next Row

        ' The flows are summed as numbers, as the node's own balance sums them (the rows hold
        ' rounded texts); only the totals shown are rounded.
        Call NodeCBal2(NodePos, InputVals, False, In2dA, Out2DA, Sum2DA, SumIn, SumOut)
        n = UBound(In2d, 1)
        MSum1 = SumIn(0)
        MSum2 = SumOut(0)
        ' The column 1 totals come from this node's numeric sums, while the column 2 totals keep
        ' the sums built from the neighbour rows. NodeImbal receives both pairs.
        dblIn = Val(In2d(n, 2))
        dblOut = Val(Out2D(RngRow, 2))
        In2d(n, 1) = Round(MSum1)
        In2d(n, 2) = Round(dblIn)
        Out2D(RngRow, 1) = Round(MSum2)
        Out2D(RngRow, 2) = Round(dblOut)
        Call NodeImbal(0, MSum1, MSum2, dblIn, dblOut, AbsImbal, RelImbal, Sum2D)

        RestoreCursor()

    End Sub
    ''' <summary>
    ''' Component version of EnviBal. In2d and Out2D are passed ByVal, but arrays are references, so
    ''' the rows written here reach the caller's grids.
    ''' </summary>
    Sub EnviCBal(ByVal NodePos As Integer, ByVal In2d As String(,), ByVal Out2D As String(,), ByRef Sum2D As String(,), ByVal InputVals As Boolean)

        Dim n As Integer
        Dim Col As Integer
        Dim Row As Integer
        Dim RngRow As Integer
        Dim Idx As Integer, IdxN As Integer
        Dim NCo As Integer
        Dim In2dA(,) As String, Out2DA(,) As String, Sum2DA(,) As String
        Dim dblIn(), dblOut() As Double

        StoreCursor()
        CursorWait2Current()

        ' The amounts are summed as numbers, as the node's own balance sums them (the rows hold
        ' rounded texts); only the totals shown are rounded. Sum2D is sized anew for both rows.
        Call NodeCBal2(NodePos, InputVals, False, In2dA, Out2DA, Sum2D, dblIn, dblOut)
        RngRow = UBound(In2d, 1)
        For Col = 1 To NCo
            In2d(RngRow, Col) = "0"
        Next Col

        For Row = 0 To RngRow - 1
            IdxN = GetVectorIdx(1, In2d(Row, 0), BDT.Strm.ID)
            Idx = BDT.SN1(IdxN)
            Call NodeCBal(Idx, In2dA, Out2DA, Sum2DA, InputVals)
            NCo = UBound(Out2DA, 2)
            IdxN = GetArrayIdx(0, In2d(Row, 0), Out2DA, 0)
            For Col = 1 To NCo
                In2d(Row, Col) = Out2DA(IdxN, Col)
            Next Col
            For Col = 1 To NCo
                In2d(RngRow, Col) = Val(In2d(RngRow, Col)) + Val(Out2DA(IdxN, Col))
                In2d(RngRow, Col) = PutDot(In2d(RngRow, Col))
            Next Col
        Next Row
        ' Column Col matches total index Col − 1: column 1 is the mass flow and column 1+Con is
        ' component Con. These numeric sums replace the text sums built in the loop.
        For Col = 1 To NCo
            In2d(RngRow, Col) = Round(dblIn(Col - 1))
        Next Col

        n = RngRow
        RngRow = UBound(Out2D, 1)
        For Col = 1 To NCo
            Out2D(RngRow, Col) = "0"
        Next Col
        For Row = 0 To RngRow - 1
            IdxN = GetVectorIdx(1, Out2D(Row, 0), BDT.Strm.ID)
            Idx = BDT.SN2(IdxN)
            Call NodeCBal(Idx, In2dA, Out2DA, Sum2DA, InputVals)
            NCo = UBound(In2dA, 2)
            IdxN = GetArrayIdx(0, Out2D(Row, 0), In2dA, 0)
            For Col = 1 To NCo
                Out2D(Row, Col) = In2dA(IdxN, Col)
            Next Col
            For Col = 1 To NCo
                Out2D(RngRow, Col) = Val(Out2D(RngRow, Col)) + Val(In2dA(IdxN, Col))
                Out2D(RngRow, Col) = PutDot(Out2D(RngRow, Col))
            Next Col
        Next Row
        For Col = 1 To NCo
            Out2D(RngRow, Col) = Round(dblOut(Col - 1))
        Next Col

        ' An RNodePos of 0 selects the Msg(2003) label.
        Call NodeCImbal(0, dblIn, dblOut, Sum2D)

        RestoreCursor()

    End Sub

End Module
End Namespace
