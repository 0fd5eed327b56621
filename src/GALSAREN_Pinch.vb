Imports Torlafen.Net.M02_Declar
Imports Torlafen.Net.M05_Common
Imports Torlafen.Net.M62_Solver
Imports Torlafen.Net.M82_Libra

Namespace Torlafen.Net
Partial Module GALSAREN_Pinch
    'Pinch analysis subroutines

    Public Const G_PINCH As String = "PINCH"

    ''' <summary>
    ''' Zero5 bounds the upper-limit test in StartPinch, and Zero4 is the match tolerance in
    ''' LocalizePinch.
    ''' </summary>
    Public Const Zero5 As Double = 0.00001
    Public Const Zero4 As Double = 0.0001
    Public Const xlXYScatterSmooth = 72                'Whether to connect the ordered points with a smooth or straight line.
    Public Const xlXYScatterSmoothNoMarkers = 73       'Whether to connect the ordered points with a smooth or straight line.
    Public Const xlColumns = 2
    Public Const xlCategory = 1
    Public Const xlSeries = 3
    Public Const xlValue = 2                           'Values axis.
    Public Const xlCategoryScale = 2
    Public Const xlPrimary = 1                         'Primary axis group.
    Public Const msoFalse As Integer = 0
    Public Const msoTrue As Integer = -1
    Public Const msoScaleFromTopLeft As Integer = 0
    Public Const xlCenter = -4108                      'Center.
    Public Const AKZ0 As String = ""                   'Empty text.
    Public Const msoConnectorStraight = 1              'Straight line.
    Public Const msoArrowheadNone = 1                  'No arrowhead.
    Public Const msoShapeStylePreset2 = 2
    Public Const msoArrowheadOpen = 3                  'Open arrowhead.
    Public Const msoArrowheadTriangle = 2              'Triangular arrowhead.
    Public Const msoShapeOval = 9                      'Oval shape.
    Public Const msoShapeFlowchartAlternateProcess = 62

    Public Const msoConnectionStraight = 1             'Straight-line style.
    Public Const msoConnectionElbow = 2                'Elbow-style connection.
    Public Const msoConnectionCurve = 3                'Curved-line style.
    Public Const msoConnectionTypeMixed = -2           'Corresponds to a combination of two types.

    Public Const msoLineSolid = 1
    Public Const msoLineDash = 4
    Public Const msoLineDashDot = 5
    Public Const msoLineDashDotDot = 6
    Public Const msoLineLongDash = 7
    Public Const msoLineLongDashDot = 8
    Public Const msoLine = 9
    Public Const msoLineStylePreset17 = 10017

    Public Const msoTextEffect1 = 0                    'Effect 1 from the theme.

    Private L_nZet As Integer
    Private L_yShift As Single
    Private L_yShifts() As Single

    Sub StartPinch(ByVal dblDeltaT As Double, ByVal Exch2D(,) As String)

        Dim nPinchCurve As Integer
        Dim bTargPinch, bLimitPinch As Boolean
        Dim ForGrid2D(,), UnderStr2D(,), CrossStr2D(,), AboveStr2D(,), NetGrid(,) As String
        Dim nPinch, i, nRow12, nHR, iHC1, iHC2, iCC1, iCC2 As Integer
        Dim dblT, SumHC, SumCC, Tmin, Tmn12, hR_Target, Tmin2 As Double
        Dim CornerCurve(), HR(), eCC(), FlowRateHs(), FlowRateCs(), CumHR() As Double
        Dim CumHR_Target(,) As Double
        Dim thPinch(), tcPinch(), enthPinch() As Double
        Dim StrmOrder() As String
        Dim nIter As Integer

        ' An empty first cell means there is nothing to analyse.
        If Exch2D(0, 0) = "" Then Exit Sub

        Dim strPinch As String = "pinch"
        ' At most two passes. The first may replace dblDeltaT and the second recomputes with it. A
        ' case found on the second pass still changes dblDeltaT and strPinch, but nothing is
        ' recomputed.
        For nIter = 0 To 1      'Is necessary to check whether the anchor point is characterized by a (right) closed curve and goes up to or down from threshold and upper limit
            nHR = -1
            nRow12 = UBound(Exch2D, 1)
            ' Two corner temperatures per row, at indices 0 to 2 * nRow12 + 1.
            ReDim CornerCurve(2 * nRow12 + 1)
            For i = 0 To nRow12
                If Exch2D(i, 1) = "HS" Then
                    ' Hot temperatures are shifted down and cold ones up by half dblDeltaT. For
                    ' example, dblDeltaT = 10 turns a hot 150 into 145 and a cold 20 into 25.
                    dblT = -dblDeltaT / 2
                Else
                    dblT = dblDeltaT / 2
                End If
                nHR += 1
                CornerCurve(nHR) = Val(Exch2D(i, 4)) + dblT
                nHR += 1
                CornerCurve(nHR) = Val(Exch2D(i, 5)) + dblT
            Next
            ReDim Preserve CornerCurve(nHR)
            ReDim StrmOrder(nHR)
            If M66_Calc.VectorsOrdered(StrmOrder, CornerCurve, 0) Then
                ' Walks downward so deleting a duplicate does not shift entries not yet compared.
                For i = nHR To 1 Step -1
                    If IsEQZero(CornerCurve(i) - CornerCurve(i - 1)) Then DelItemsVect(CornerCurve, i, 1)
                Next
            End If
            nHR = UBound(CornerCurve, 1)
            ReDim HR(nHR), eCC(nHR), CumHR(nHR), FlowRateHs(nHR), FlowRateCs(nHR)

            'Reduce coerent streams
            ReduceStreams("HS", Exch2D)
            ReduceStreams("CS", Exch2D)

            'Perform Heat Cascade
            HeatCascade(dblDeltaT, Exch2D, nHR, CornerCurve, iHC1, iHC2, SumHC, HR, iCC1, iCC2, SumCC, eCC, CumHR)
            HeatCurves(nHR, CornerCurve, iHC1, iHC2, SumHC, HR, iCC1, iCC2, SumCC, eCC, CumHR, nPinchCurve)
            bTargPinch = IsThreshhold(dblDeltaT, CornerCurve, HR, eCC, Tmn12, hR_Target, CumHR_Target)

            ' For example, dblDeltaT = 10 with corners 85 (hot) and 90 (cold) gives 85 + 5 - (90 -
            ' 5) = 5, so the upper-limit case holds.
            Tmin2 = CornerCurve(iHC2) + dblDeltaT / 2 - (CornerCurve(iCC1) - dblDeltaT / 2)            'pinch in the Upper Limit
            ' Compared in Single so Double rounding noise below Zero5 does not trigger the
            ' upper-limit case.
            bLimitPinch = CSng(dblDeltaT - Tmin2) > Zero5

            ' The upper limit takes precedence over the threshold.
            If bLimitPinch Then bTargPinch = False

            If Not bTargPinch And Not bLimitPinch Then Exit For

            If bTargPinch Then
                ' The next pass runs with dblDeltaT just below the threshold value Tmn12.
                dblDeltaT = Tmn12 - M62_Solver.SLV.EpsA
                strPinch = "threshold"

            ElseIf bLimitPinch Then
                ' The next pass runs with dblDeltaT just above Tmin2.
                dblDeltaT = Tmin2 + M62_Solver.SLV.EpsA
                strPinch = "upper limit"
            End If
        Next

        If CSng(dblDeltaT) < -0.00001 Then strPinch = "unfeasible"

        ' bTargPinch reflects the last pass only.
        Tmin = IIf(bTargPinch, Tmn12, dblDeltaT)

        LocalizePinch(Tmin, CumHR_Target, nPinch, thPinch, tcPinch, enthPinch)          'records temperatures and pinch enthalpies

        PrepareGrid(Exch2D, 1, thPinch, tcPinch, ForGrid2D, UnderStr2D, CrossStr2D, AboveStr2D)

        NetworkGrid(ForGrid2D, 1, thPinch, tcPinch, UnderStr2D, CrossStr2D, AboveStr2D, NetGrid)

        PinchToExcel(strPinch, Tmin, CornerCurve, HR, eCC, CumHR, CumHR_Target, 1, thPinch, tcPinch, ForGrid2D, NetGrid)

    End Sub

    Sub ReduceStreams(ByVal SType As String, ByRef Exch2D(,) As String)
        ' Enclose all exchanges through a stream within a symbol '>'

        Dim ii, jj, nn, nRow, nRowStart, nRowEnd As Integer
        Dim ExchStr, iLeft, jLeft, ExchanSpace, Exch1 As String

        ' Any type other than HS or CS leaves Exch2D unchanged.
        If SType = "HS" Then
        ElseIf SType = "CS" Then
        Else
            Exit Sub
        End If

        Dim hh As Integer = UBound(Exch2D, 1)
        Dim kk As Integer = UBound(Exch2D, 2)

        nn = -1
        Dim Streams2D(hh, kk) As String
        ' Streams2D is sized like all of Exch2D, then trimmed to the nn + 1 rows of this type.
        For ii = 0 To hh Step 1
            If Exch2D(ii, 1) = SType Then
                nn += 1
                For jj = 0 To kk
                    Streams2D(nn, jj) = Exch2D(ii, jj)
                Next
            End If
        Next

        If nn > -1 Then                                            ' if any, reduce the exchanges from the stream that has been established
            RedimPreserveStr2(Streams2D, nn, kk)
            If ArrayOrdered(4, Streams2D, Streams2D) Then
            End If
        Else
            Exit Sub
        End If

        Do
            ' Declared inside the loop, so each pass starts from an empty matrix. Row ii stores
            ' the two parts of its exchange label at columns ii and ii + 1, so Selected2d(ii - 1,
            ' ii) and Selected2d(ii, ii) compare neighbouring parts of adjacent rows.
            Dim Selected2d(nn, nn + 1) As String
            If SType = "HS" Then
                For ii = nn To 0 Step -1
                    ExchStr = Streams2D(ii, 2)
                    SplitExchName(ExchStr, iLeft, jLeft)
                    Selected2d(ii, ii) = jLeft
                    Selected2d(ii, ii + 1) = iLeft
                Next

                nRowStart = -1
                For ii = nn To 1 Step -1
                    If Selected2d(ii - 1, ii) = "" Then Continue For
                    ' A hot chain links rows where a row's iLeft equals the next row's jLeft. Only
                    ' the first unbroken run found scanning down from nn is merged per pass, and
                    ' the Do loop repeats until no run is left.
                    If Selected2d(ii - 1, ii) = Selected2d(ii, ii) Then
                        If nRowStart < 0 Then
                            nRowStart = ii
                            jLeft = Selected2d(ii, ii + 1)
                        End If
                        nRowEnd = ii
                        Exch1 = Selected2d(ii - 1, ii - 1)
                    Else
                        If nRowStart > -1 Then Exit For
                    End If
                Next
                If nRowStart < 0 Or Exch1 = "" Then Exit Do

                ' For example, nRowStart = 4 and nRowEnd = 2 give three | and rewrite rows 1 to 4
                ' with the same merged label.
                ExchanSpace = New String("|", nRowStart - nRowEnd + 1)
                ExchStr = jLeft + ExchanSpace + Exch1              'Calculate the hot stream

                For ii = nRowStart To nRowEnd - 1 Step -1
                    Streams2D(ii, 2) = ExchStr
                Next

            ElseIf SType = "CS" Then
                For jj = 0 To nn
                    ExchStr = Streams2D(jj, 2)
                    SplitExchName(ExchStr, iLeft, jLeft)
                    Selected2d(jj, jj) = iLeft
                    Selected2d(jj, jj + 1) = jLeft
                Next
                nRowStart = -1
                For jj = 1 To nn                                   'it's reversed
                    If Selected2d(jj - 1, jj) = "" Then Continue For
                    ' Cold streams chain the other way, where a row's jLeft must equal the next
                    ' row's iLeft, scanning up from 1.
                    If Selected2d(jj - 1, jj) = Selected2d(jj, jj) Then
                        If nRowStart < 0 Then
                            nRowStart = jj
                            iLeft = Selected2d(jj - 1, jj - 1)
                        End If
                        nRowEnd = jj
                        Exch1 = Selected2d(jj - 0, jj + 1)
                    Else
                        If nRowStart > -1 Then Exit For
                    End If
                Next
                If nRowStart < 0 Or Exch1 = "" Then Exit Do

                ' For example, nRowStart = 2 and nRowEnd = 4 give three | and rewrite rows 1 to 4.
                ExchanSpace = New String("|", nRowEnd - nRowStart + 1)

                ExchStr = iLeft + ExchanSpace + Exch1              'Calculate the cold stream

                For jj = nRowStart - 1 To nRowEnd
                    Streams2D(jj, 2) = ExchStr
                Next
            End If

            nRowStart = -1
        Loop

        For ii = 0 To nn
            ExchanSpace = Streams2D(ii, 0)
            ExchStr = Streams2D(ii, 2)

            ' The same column-0 label can occur on rows of either type, so the first match is
            ' tried and, if it has the other type, the last one.
            nRow = GetRowIdx(0, ExchanSpace, Exch2D, 0)                        ' identifies the string from which I have to rewrite the entire stream
            If Exch2D(nRow, 1) <> SType Then nRow = GetRowLastIdx(0, ExchanSpace, Exch2D, 0)

            If nRow > -1 And Exch2D(nRow, 1) = SType Then
                ' | marks merged links only while merging and becomes > when written back to
                ' Exch2D.
                ExchStr = ReplaceCode(ExchStr, "|", ">")
                Exch2D(nRow, 2) = ExchStr
            End If

        Next
    End Sub

    Sub LocalizePinch(ByVal Tmin As Double, ByVal Df(,) As Double, ByRef nP As Integer, ByRef tpHS() As Double, ByRef tpCS() As Double, ByRef pEnth() As Double)
        ' ---------------------------------------
        ' Returns the number of anchor points detected in the grid and establishes the respective temperature values of the two curves of the same enthalpy.
        ' The arrays TPhs and TPcs are dimensioned here.
        ' IN:       Tmin              : Minimum temperature measured on the hot curve
        '           Df() :
        ' IN\OUT:   nP                :
        '           TPhs()            : Array containing the values of the Measured temperature on the hot curve in the anchor nodes
        '           TPcs()            : Array containing the values of the Measured temperature on the cold curve in the anchor nodes
        '           PEnth()           : Enthalpy value at the anchor points
        ' ---------------------------------------

        Dim irc, k, ic, ip01 As Integer
        Dim pdif As Single
        Dim FDifE() As Single
        Dim FDiff(,) As Single

        nP = 0
        ReDim tpHS(0), tpCS(0), pEnth(0)

        ic = UBound(Df, 1)
        ReDim FDifE(ic), FDiff(ic, 3)                                  'where FDifE() is consisten with FDff() in the anchor nodes.

        irc = -1
        For ip01 = 0 To ic
            ' Rows whose column-3 difference is within Zero4 of zero are dropped before the
            ' minimum is searched.
            If Math.Abs(Df(ip01, 3)) > Zero4 Then
                irc += 1
                ' Values are narrowed to Single, so the comparisons below work to about seven
                ' significant digits.
                FDiff(irc, 0) = CSng(Df(ip01, 0))
                FDiff(irc, 1) = CSng(Df(ip01, 1))
                FDiff(irc, 2) = CSng(Df(ip01, 2))
                FDiff(irc, 3) = CSng(Df(ip01, 3))
                FDifE(irc) = FDiff(irc, 3)
            End If
        Next

        If irc > -1 Then
            ReDim Preserve FDifE(irc)
            RedimPreserveSng2(FDiff, irc, 3)
        End If

        pdif = GetVectMin(0, FDifE, k)
        ' If GetVectMin returns k = 0, nP stays 0 and the output arrays keep one zero element.
        If k = 0 Then Exit Sub

        ic = irc
        irc = -1

        For ip01 = 0 To ic
            Dim x As Single = Math.Abs(pdif - FDifE(ip01))

            ' Every row within Zero4 of the minimum is kept, so ties yield several pinch points,
            ' counted in nP. For example, 5.00002 and 5.00008 with minimum 5.00002 both qualify.
            If x < Zero4 Then
                irc += 1
                ReDim Preserve tpHS(irc), tpCS(irc), pEnth(irc)
                ' Column 1 is the hot temperature, column 2 the cold one and column 0 the
                ' enthalpy.
                tpHS(irc) = FDiff(ip01, 1)
                tpCS(irc) = FDiff(ip01, 2)
                pEnth(irc) = FDiff(ip01, 0)
                nP = irc + 1
            End If
        Next
    End Sub

    Sub NetworkGrid(ByVal ForGrid2D(,) As String, ByVal PinchNum As Integer, ByVal tpHS() As Double, ByVal tpCS() As Double, ByVal Under2D(,) As String, ByVal Cross2D(,) As String, ByVal Above2D(,) As String, ByRef NetGrid(,) As String)
        ' ---------------------------------------
        ' Having established the anchor points, it creates the matrix containing the network to be designed at the specific pinch
        ' OUT:      NetGrid(,)
        ' ---------------------------------------

        ReDim NetGrid(0, 0)

        Dim iExch As Integer
        Dim nCols As Integer = UBound(ForGrid2D, 1)
        Dim nRows As Integer = UBound(ForGrid2D, 2)
        Dim nExchAbove As Integer = CountExchs(Above2D)
        Dim nExchCross As Integer = CountExchs(Cross2D)
        Dim nExchUnder As Integer = CountExchs(Under2D)
        Dim iRow12, jLabel, jCol, iRow, jRow, jEnth, jEnvir, nColsAdd, nRows4 As Integer
        Dim nExchHS, nExchCS, nRowHS, nRowCs, nColSup, nCols4, nGridExch, nGridCross As Integer
        Dim zcros, ycros As Single
        Dim xsup, ysup, zsup, xcros, EntBal12, QAcross As Double
        Dim bFound As Boolean
        Dim StrmID, dblExchUnd, dblExch, transfLabel As String
        Dim ListHS(), ListCS() As String
        Dim Hot(nCols, nRows), Cold(nCols, nRows) As String
        Dim GridHS(,), GridCS(,) As String

        PrepareArrays(ForGrid2D, Hot, Cold, ListHS, ListCS)                                    ' cleared of currents utilities != from “PINCH”

        'Start from the hot currents
        nCols = 1 + BDT.Strm.n
        nRows = 3
        ' In GridHS and GridCS the first index selects the stream row, with 0 as the header, and
        ' the second the grid column. Only the last dimension can grow under ReDim Preserve, which
        ' is why columns are appended there.
        ReDim GridHS(nCols, nRows)                                                                  ' part of the grid above the pinch
        PrepareGridHS(ForGrid2D, Hot, ListHS, nRowHS, GridHS)                                       'extrapolate the hot streams

        nColSup = 0
        nExchHS = 0
        For iRow = 0 To UBound(ListHS)

            ' With no exchange above or across the pinch, the hot part gets no exchange columns.
            If (nExchAbove = 0 And nExchCross = 0) Then
                Exit For                                            'Check for the Pinch presence
            End If

            ' A single empty entry means there are no hot streams.
            If (UBound(ListHS) = 0 And ListHS(0) = "") Then                             'check if the pinch exists
                Exit For
            End If

            StrmID = ListHS(iRow)                                  'reads an extreme hot flow from those extrapolated from the previous subroutine

            HotstreamAbove(StrmID, iRow, nCols, Hot, Above2D, Cross2D, nExchHS, GridHS)
        Next

        ' Columns 0 to 3 hold headers, so the marker goes right after the last above-pinch
        ' exchange. For example, two exchanges in columns 4 and 5 put PINCH in column 6.
        nColSup = 3 + nExchHS + 1

        ReDim Preserve GridHS(nCols, nColSup)

        For iRow = 0 To UBound(ListHS)

            ' The marker is written before the Exit For test, so it appears even when nothing
            ' crosses the pinch, as long as ListHS has an element.
            GridHS(0, nColSup) = G_PINCH
            If nExchCross = 0 Then Exit For

            StrmID = ListHS(iRow)
            HotstreamCross(StrmID, iRow, nColSup, nCols, Hot, Above2D, Cross2D, nExchHS, GridHS)
        Next

        nExchHS = nColSup - 3

        For iRow = 0 To UBound(ListHS)
            If nExchUnder = 0 And nExchCross = 0 Then Exit For
            StrmID = ListHS(iRow)
            HotstreamUnder(StrmID, iRow, nCols, Hot, Cross2D, Under2D, nExchHS, GridHS)
        Next

        ReDim GridCS(nCols, nRows)    'part of the grid below the pinch
        nExchCS = 0
        Call PrepareGridCS(ForGrid2D, Cold, ListCS, nRowCs, GridCS)

        nExchCS = 0 ' l'ho spostato all'inizio nel sub precedente
        For iRow = 0 To UBound(ListCS)

            StrmID = ListCS(iRow)

            iRow12 = GetRowIdx(0, StrmID, Cold, 4)
            jLabel = GetRowLastIdx(0, StrmID, Cold, 4)
            For jRow = jLabel To iRow12 Step -1

                If Cold(jRow, 4) = StrmID Then            ' if a cold flow is found under the pinch

                    transfLabel = Cold(jRow, 0)               ' label of the exchange off Cold Stream
                    jCol = GetRowIdx(0, transfLabel, Above2D, 0)      ' row in the Exchanges above the pinch
                    If jCol < 0 Then
                        jCol = GetRowIdx(0, transfLabel, Cross2D, 0)
                        If jCol > -1 Then
                            zcros = CSng(Val(Cross2D(jCol, 4)))
                            ycros = CSng(Val(Cross2D(jCol, 3)))
                            ' Crossing exchanges are split by which of columns 3 and 4 is zero.
                            ' Column 4 nonzero with column 3 zero counts as above the pinch, both
                            ' nonzero as across it, and column 4 zero with column 3 nonzero as below
                            ' it.
                            If Not (zcros <> 0 And ycros = 0) Then jCol = -1
                        End If
                    End If

                    If jCol > -1 Then                                 ' if the Exchange exists !!:  its exchanges are stored in GridCS
                        nExchCS += 1
                        ReDim Preserve GridCS(nCols, 3 + nExchCS)
                        SplitExchName(Cold(jRow, 0), dblExchUnd, dblExch)
                        transfLabel = dblExchUnd                ' cold stream
                        transfLabel = dblExchUnd
                        ' For an exchange with the environment, the hot stream label is used.
                        If dblExchUnd = "ENVIRON" Then transfLabel = dblExch ' hot stream

                        GridCS(0, 3 + nExchCS) = transfLabel

                        GridCS(iRow + 1, 3 + nExchCS) = transfLabel

                        jEnvir = -1
                        ' When the hot grid has an exchange with ENVIRON in this same column, a
                        ' blank column is inserted in GridCS there, and the counter moves on so
                        ' the cold exchange shifts one column right.
                        If 3 + nExchCS <= UBound(GridHS, 2) Then
                            If GridHS(0, 3 + nExchCS) <> G_PINCH Then
                                jEnvir = GetRowIdx(0, GridHS(0, 3 + nExchCS) & ">ENVIRON", Hot, 0) ' genericos "Existing exchanges" with "ENVIRON"?
                            End If
                            If jEnvir > -1 Then
                                ReDim Preserve GridCS(nCols, 3 + nExchCS)
                                Call InsColsArray2D(GridCS, 3 + nExchCS, 1)
                                nExchCS = nExchCS + 1
                            End If
                        End If

                    End If
                End If
            Next

        Next

        nCols4 = 3 + nExchCS + 1
        ReDim Preserve GridCS(nCols, nCols4)
        For iRow = 0 To UBound(ListCS)
            GridCS(0, nCols4) = G_PINCH
            If nExchCross = 0 Then Exit For
            StrmID = ListCS(iRow)

            iRow12 = GetRowIdx(0, StrmID, Cold, 4)
            jLabel = GetRowLastIdx(0, StrmID, Cold, 4)
            For jRow = jLabel To iRow12 Step -1
                If Cold(jRow, 4) = StrmID Then               ' if a cold flow is found under the pinch
                    jCol = GetRowIdx(0, Cold(jRow, 0), Cross2D, 0)   'Exchanges on cold current above the pinch through the pinch

                    If jCol > -1 Then
                        zcros = CSng(Val(Cross2D(jCol, 4)))
                        ycros = CSng(Val(Cross2D(jCol, 3)))
                        If Not (zcros <> 0 And ycros <> 0) Then jCol = -1
                    End If

                    If jCol > -1 Then
                        SplitExchName(Cold(jRow, 0), transfLabel, "")
                        GridCS(1 + iRow, nCols4) = transfLabel
                    End If
                End If
            Next
        Next

        ' Starts one short of the marker offset, so with the write at 3 + nExchCS + 1 the first
        ' below-pinch column is nCols4 + 1. For example, nCols4 = 6 gives column 7.
        nExchCS = nCols4 - 1 - 3
        For iRow = 0 To UBound(ListCS)
            If nExchUnder = 0 And nExchCross = 0 Then Exit For
            StrmID = ListCS(iRow)

            iRow12 = GetRowIdx(0, StrmID, Cold, 4)        ' return the row at which the Stream is, in the array with the Exchanges lying and crossing the pinch

            jLabel = GetRowLastIdx(0, StrmID, Cold, 4)    'last row of stream with Exchanges lying and crossing the pinch

            For jRow = jLabel To iRow12 Step -1
                If Cold(jRow, 4) = StrmID Then ' if a cold flow is found under the pinch
                    'and not above the pinch

                    jCol = GetRowIdx(0, Cold(jRow, 0), Cross2D, 0)   'Exchanges on cold current above the pinch through the pinch

                    If jCol > -1 Then
                        zcros = CSng(Val(Cross2D(jCol, 4)))
                        ycros = CSng(Val(Cross2D(jCol, 3)))
                        If Not (zcros = 0 And ycros <> 0) Then jCol = -1
                    End If

                    If jCol < 0 Then
                        jCol = GetRowIdx(0, Cold(jRow, 0), Under2D, 0)      'Exchanges on cold current below the pinch

                    End If

                    If jCol > -1 Then
                        nExchCS += 1
                        ReDim Preserve GridCS(nCols, 3 + nExchCS + 1)
                        SplitExchName(Cold(jRow, 0), transfLabel, "")
                        GridCS(0, 3 + nExchCS + 1) = transfLabel
                        GridCS(1 + iRow, 3 + nExchCS + 1) = transfLabel
                    End If

                End If
            Next
        Next

        ' GridHS keeps nRowHS + 3 rows before four are inserted at 1, so its stream rows become 5
        ' to nRowHS + 4, as read below. GridCS keeps nRowCs + 4 so the three summary rows Q, Q
        ' Across and EXCH fit after the streams.
        RedimPreserveStr2(GridHS, nRowHS + 3, UBound(GridHS, 2))
        RedimPreserveStr2(GridCS, nRowCs + 4, UBound(GridCS, 2))

        ' Pads the side with fewer columns so the PINCH marker sits at the same column index in
        ' both grids before they are merged. For example, nColSup = 6 and nCols4 = 8 insert two
        ' columns at 6 in GridHS, moving its marker to 8.
        If nColSup = nCols4 Then
        ElseIf nColSup < nCols4 Then
            nColsAdd = nCols4 - nColSup
            InsColsArray2D(GridHS, nColSup, nColsAdd)
            nColSup = nColSup + nColsAdd
        ElseIf nColSup > nCols4 Then
            nColsAdd = nColSup - nCols4
            InsColsArray2D(GridCS, nCols4, nColsAdd)
            nCols4 = nCols4 + nColsAdd
        End If

        nCols = UBound(GridCS, 1)
        nRows = UBound(GridCS, 2)

        ReDim Preserve Cross2D(UBound(Cross2D, 1), UBound(Cross2D, 2) + 1)
        ' Cross2D is a ByVal array, so ReDim Preserve builds a new local array. The extra column 5
        ' holds each crossing exchange's across-pinch duty, never reaches the caller and is
        ' dropped again at the end.
        For iExch = 0 To UBound(Cross2D, 1)                                              'Check for the Pinch presence
            xsup = Val(Cross2D(iExch, 1))
            ysup = Val(Cross2D(iExch, 2))
            zsup = Val(Cross2D(iExch, 3))
            xcros = Val(Cross2D(iExch, 4))

            If IsEQZero(xsup) Then
                Cross2D(iExch, 5) = Str(zsup)
            ElseIf IsEQZero(ysup) Then
                Cross2D(iExch, 5) = Str(xcros)
            ElseIf IsEQZero(zsup) Then
                Cross2D(iExch, 5) = Str(xsup)
            ElseIf IsEQZero(xcros) Then
                Cross2D(iExch, 5) = Str(ysup)
            Else
                Cross2D(iExch, 5) = Str(Math.Abs(xcros - ysup))
                Cross2D(iExch, 5) = Str(Math.Abs(xsup - zsup))

            End If
        Next

        nRows4 = 4
        InsRowsArray2D(GridHS, 1, nRows4)                               'insert four rows at the beginning of the array
        nCols = UBound(GridHS, 1)
        nRows = UBound(GridHS, 2)

        GridHS(2, 0) = "HS"
        GridHS(2, 1) = "Q " & GetTaskUnit("Q", True)

        GridHS(3, 0) = "HS"                                             'Enthalpy hot currents
        GridHS(3, 1) = "Q Across"
        For jEnth = 4 To nRows
            EntBal12 = 0.0
            QAcross = 0.0
            For iExch = 1 + nRows4 To nRowHS + nRows4
                If GridHS(iExch, jEnth) <> "" Then
                    nGridExch = GetRowIdx(0, GridHS(iExch, jEnth), ForGrid2D, 0)

                    ' Environment exchanges are stored as label>ENVIRON on the hot side and
                    ' ENVIRON>label on the cold side, so a bare label that is not found is
                    ' retried in that form.
                    If nGridExch < 0 Then                                                 'Exchange in the form of Environ + HS :2024
                        nGridExch = GetRowIdx(0, GridHS(iExch, jEnth) & ">ENVIRON", ForGrid2D, 0)
                    End If

                    If nGridExch > -1 Then
                        ' EntBal12 accumulates over all streams in this column, so the Q row ends
                        ' up holding the column total. For example, 120 and 80 give 200.
                        EntBal12 += Val(ForGrid2D(nGridExch, 7))
                        GridHS(2, jEnth) = Str(EntBal12)

                        nGridCross = GetRowIdx(0, GridHS(iExch, jEnth), Cross2D, 0)
                        If nGridCross > -1 Then
                            QAcross += Val(Cross2D(nGridCross, 5))           'sommatoria entalpie backward nei vari iExch per ottenere un unico record delle entalpie cumulate backward
                            GridHS(3, jEnth) = Str(QAcross)                        'entalpie backward
                        End If
                    End If
                End If
            Next
        Next

        nCols = UBound(GridCS, 1)                                      ' pour les courants froids
        nRows = UBound(GridCS, 2)

        GridCS(nCols - 2, 0) = "CS"
        GridCS(nCols - 2, 1) = "Q " & GetTaskUnit("Q", True)
        GridCS(nCols - 1, 0) = "CS"
        GridCS(nCols - 1, 1) = "Q Across"
        GridCS(nCols - 0, 0) = "EXCH"
        GridCS(nCols - 0, 1) = ""
        For jEnth = 4 To nRows
            EntBal12 = 0.0
            QAcross = 0.0

            For iExch = 1 To nRowCs
                If GridCS(iExch, jEnth) <> "" Then
                    nGridExch = GetRowIdx(0, GridCS(iExch, jEnth), ForGrid2D, 0)

                    If nGridExch < 0 Then                                                    ' Exchange in the form of Environ + HS :2024
                        nGridExch = GetRowIdx(0, "ENVIRON>" & GridCS(iExch, jEnth), ForGrid2D, 0)
                    End If

                    If nGridExch > -1 Then
                        EntBal12 += Val(ForGrid2D(nGridExch, 7))
                        GridCS(nCols - 2, jEnth) = Str(EntBal12)

                        nGridCross = GetRowIdx(0, GridCS(iExch, jEnth), Cross2D, 0)
                        If nGridCross > -1 Then
                            QAcross += Val(Cross2D(nGridCross, 5))           ' total cumulative backward balances in various exchanges to obtain enthalpies
                            GridCS(nCols - 1, jEnth) = Str(QAcross)                ' entalpie backward
                        End If
                    End If
                End If
            Next

            ' Copies the header label into the EXCH row because row 0 is deleted below and the
            ' labels must survive in the merged grid.
            GridCS(nCols - 0, jEnth) = GridCS(0, jEnth)                               'Fa confluire la tabella nella colonna con i diagrammi
        Next

        DelArrayRows(GridCS, 0, 1)
        NetGrid = MergeMatrices(GridHS, GridCS, bFound)
        InsColsArray2D(NetGrid, 4, 1)

        For jEnth = 4 To UBound(NetGrid, 2) Step 1                                     'elimina celle vuote in pre-intestazione: riempi di spazio
            ' Chr(160) is a non-breaking space, so these header cells are no longer empty strings.
            If NetGrid(0, jEnth) = "" Then NetGrid(0, jEnth) = New String(Chr(160), 6)
        Next
        ReDim Preserve Cross2D(UBound(Cross2D, 1), UBound(Cross2D, 2) - 1)
    End Sub

    Sub ColdstreamAbove(ByVal StrmID As String, ByVal j As Integer, ByVal i2 As Integer, Cold(,) As String, Above2D(,) As String, ByVal Cross2D(,) As String, ByRef nExchCS As Integer, ByRef GridCS(,) As String)
        Dim i, i12, nEx As Integer
        Dim ycros, zcros As Single
        Dim ids, idu, TransfLabel As String

        i = GetRowIdx(0, StrmID, Cold, 4)       'identify the rows of Cold_2D () matrix relating to the cold stream whose label == StreamID
        i12 = GetRowLastIdx(0, StrmID, Cold, 4)
        ' The For bounds are fixed on entry, so reusing i as the lookup result below does not
        ' change the rows scanned.
        For nEx = i12 To i Step -1
            If Cold(nEx, 4) = StrmID Then
                TransfLabel = Cold(nEx, 0)      'set the exchange label
                i = GetRowIdx(0, TransfLabel, Above2D, 0) 'Labels of exchanges "above" the pin
                If i < 0 Then
                    i = GetRowIdx(0, TransfLabel, Cross2D, 0)
                    If i > -1 Then
                        zcros = CSng(Val(Cross2D(i, 4)))
                        ycros = CSng(Val(Cross2D(i, 3)))
                        ' A crossing exchange counts as above the pinch only when column 4 is
                        ' nonzero and column 3 zero.
                        If Not (zcros <> 0 And ycros = 0) Then i = -1
                    End If
                End If

                If i > -1 Then                  'if "above" tag exists, set the exchange label
                    nExchCS = nExchCS + 1
                    ReDim Preserve GridCS(i2, 3 + nExchCS)
                    SplitExchName(TransfLabel, ids, idu) 'split the exchange
                    TransfLabel = ids
                    ' For an exchange with the environment, the label of the other side is shown.
                    If ids = "ENVIRON" Then TransfLabel = idu

                    GridCS(0, 3 + nExchCS) = TransfLabel
                    GridCS(j + 1, 3 + nExchCS) = TransfLabel    'cold flow in all rows with the specific exchange

                End If
            End If
        Next

    End Sub

End Module
End Namespace
