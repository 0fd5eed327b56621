' Pinch-analysis steps working on shared arrays and a string grid. HeatCascade turns the stream
' table into cumulative hot and cold enthalpy columns over the intervals of tTI. OverlappingCurves
' or NonOverlappingCurves then shift one curve against the other, fill eSurp and return QH, QC and
' a type code. PinchToExcel writes the curves, driving forces and network grid to a workbook,
' through Excel interop when G_Bits is 32 or through EPPlus otherwise. The other routines edit
' NetGrid in place (headers in row 0, stream rows and exchanger columns from index 5); because
' columns get inserted and deleted, each routine looks up the G_PINCH column again.
Imports System.IO
Imports Excel = Microsoft.Office.Interop.Excel

Namespace Torlafen.Net
Partial Module GALSAREN_Pinch

    ''' <summary>
    ''' Raises the cold curve by the largest hot-minus-cold gap over iCC1..iHC2, sets cells outside
    ''' each curve's index range to 8.0E+29, and stores the difference between the curves in eSurp.
    ''' QH and QC are the gaps at the top and bottom ends, and Typ records which of them is zero;
    ''' tTI, SumHC and SumCC are not read.
    ''' </summary>
    Sub OverlappingCurves(nTI As Integer, tTI() As Double,
        ByRef iHC1 As Integer, ByRef iHC2 As Integer, ByRef QH As Double, ByRef SumHC As Double, ByRef eHC() As Double,
        ByRef iCC1 As Integer, ByRef iCC2 As Integer, ByRef QC As Double, ByRef SumCC As Double, ByRef eCC() As Double,
        ByRef eSurp() As Double, ByRef Typ As Integer)

        Dim j As Integer
        Dim DeltaMin As Single

        ' DeltaMin ends up as the maximum, not the minimum, of eHC - eCC, compared in Single
        ' precision. For example, gaps of 5, 12 and 8 give 12; after the shift the curves touch
        ' where the gap was 12, and the other gaps become 7 and 4.
        DeltaMin = eHC(iCC1) - eCC(iCC1)
        For j = iCC1 + 1 To iHC2
            If DeltaMin < CSng(eHC(j) - eCC(j)) Then DeltaMin = eHC(j) - eCC(j)
        Next j
        ' The shift runs before the blanking so that blanked cells hold exactly 8.0E+29; eSurp is
        ' computed only where neither curve is blanked.
        For j = 0 To nTI
            eCC(j) += DeltaMin
            eSurp(j) = 8.0E+29
            If j < iCC1 Or j > iCC2 Then eCC(j) = 8.0E+29
            If j < iHC1 Or j > iHC2 Then eHC(j) = 8.0E+29
            If IsValMissing(eHC(j)) Then Continue For
            If IsValMissing(eCC(j)) Then Continue For
            eSurp(j) = eCC(j) - eHC(j)
        Next j
        QH = eCC(iCC2) - eHC(iHC2)
        QC = eCC(iCC1) - eHC(iHC1)
        ' Above the shorter curve eSurp is still unset, so it is measured against that curve's top
        ' value: eHC(iHC2) when the cold curve reaches higher, and eCC(iCC2) when the hot curve
        ' does.
        If iCC2 > iHC2 Then
            For j = iCC2 To iHC2 + 1 Step -1
                If IsValMissing(eSurp(j)) Then eSurp(j) = eCC(j) - eHC(iHC2)
            Next j
        ElseIf iCC2 < iHC2 Then
            For j = iHC2 To iCC2 + 1 Step -1
                If IsValMissing(eSurp(j)) Then eSurp(j) = eCC(iCC2) - eHC(j)
            Next j
        End If
        ' Below the overlap the same is done with the bottom value of the curve that starts at the
        ' higher index, filling only the cells where that curve is blanked.
        If iCC1 > iHC1 Then
            For j = iHC1 To iCC1 - 1
                If IsValMissing(eCC(j)) Then eSurp(j) = eCC(iCC1) - eHC(j)
            Next j
        ElseIf iCC1 < iHC1 Then
            For j = iCC1 To iHC1 - 1
                If IsValMissing(eHC(j)) Then eSurp(j) = eCC(j) - eHC(iHC1)
            Next j
        End If
        ' 30 is the general case; 31 means QH and QC are both zero, 32 means only QH is zero, and
        ' 33 means only QC is zero.
        Typ = 30
        If IsEQZero(QH) And IsEQZero(QC) Then
            Typ = 31
        ElseIf IsEQZero(QH) Then
            Typ = 32
        ElseIf IsEQZero(QC) Then
            Typ = 33
        End If
    End Sub
    ''' <summary>
    ''' Handles index ranges that do not meet: the whole cold range lies above the hot one (Typ 10),
    ''' or the whole hot range lies above the cold one (Typ 20). If the ranges overlap, neither
    ''' branch runs, and QH, QC, Typ and the arrays keep their incoming values. An end index of -1,
    ''' as HeatCascade leaves it when a side has no duty, skips reading that end value.
    ''' </summary>
    Sub NonOverlappingCurves(nTI As Integer, tTI() As Double,
        ByRef iHC1 As Integer, ByRef iHC2 As Integer, ByRef QH As Double, ByRef SumHC As Double, ByRef eHC() As Double,
        ByRef iCC1 As Integer, ByRef iCC2 As Integer, ByRef QC As Double, ByRef SumCC As Double, ByRef eCC() As Double,
        ByRef eSurp() As Double, ByRef Typ As Integer)

        Dim j As Integer

        If iCC1 > iHC2 Then                     'CC above HC
            If iHC2 < 0 Then
            Else
                QC = eHC(iHC2)
            End If
            QH = eCC(iCC2)                      'result overlapping area
            For j = 0 To nTI
                ' The test sits inside the loop, so when SumHC is zero or below, no array is
                ' touched, eSurp included.
                If IsGTZero(SumHC) Then
                    eCC(j) += SumHC
                    eSurp(j) = 8.0E+29
                    If j < iCC1 Or j > iCC2 Then eCC(j) = 8.0E+29
                    If j < iHC1 Or j > iHC2 Then eHC(j) = 8.0E+29
                End If
            Next j
            Typ = 10
        ElseIf iCC2 < iHC1 Then                 'HC above CC
            If iCC2 < 0 Then
            Else
                QH = eCC(iCC2)                  'result overlapping area
            End If
            QC = eHC(iHC2)
            For j = 0 To nTI
                If IsGTZero(QC) Then
                    eHC(j) += QC
                    eSurp(j) = 8.0E+29
                    If j < iCC1 Or j > iCC2 Then eCC(j) = 8.0E+29
                    If j < iHC1 Or j > iHC2 Then eHC(j) = 8.0E+29
                End If
            Next j
            Typ = 20
        End If
    End Sub
    ''' <summary>
    ''' Exch2D column 1 marks a row HS or CS, columns 4 and 5 hold its temperatures and column 6 its
    ''' duty. Hot temperatures are lowered and cold ones raised by half of dblDelta. Each interval
    ''' from tTI(j) to tTI(j+1) then receives, at index j + 1, the share of each stream whose
    ''' shifted range covers the interval's midpoint Th. The index outputs mark the lowest and
    ''' highest interval bounds that got any heat, or stay -1.
    ''' </summary>
    Sub HeatCascade(dblDelta As Double, Exch2D(,) As String, nTI As Integer, tTI() As Double,
        ByRef iHC1 As Integer, ByRef iHC2 As Integer, ByRef SumHC As Double, ByRef eHC() As Double,
        ByRef iCC1 As Integer, ByRef iCC2 As Integer, ByRef SumCC As Double, ByRef eCC() As Double,
        ByRef eSurp() As Double)

        Dim i As Integer
        Dim j As Integer

        Dim Tl As Double
        Dim Tk As Double
        Dim Th As Double
        Dim deltaT As Double
        Dim Q As Double
        Dim Qpart As Double
        Dim ExchLength As Integer
        ' Preliminary data

        ExchLength = UBound(Exch2D, 1)
        iHC1 = -1
        iHC2 = -1
        deltaT = dblDelta / 2
        SumHC = 0.0

        'Heat Cascade
        For j = nTI - 1 To 0 Step -1
            Th = (tTI(j + 1) + tTI(j)) / 2
            For i = 0 To ExchLength
                If Exch2D(i, 1) = "HS" Then
                    Q = Val(Exch2D(i, 6))
                    Tl = Val(Exch2D(i, 4)) - deltaT             'for hot stream
                    Tk = Val(Exch2D(i, 5)) - deltaT
                    Qpart = 0.0
                    If IsNonZero(Q) Then
                        ' A hot stream counts only where the midpoint is at or below its shifted
                        ' column-4 temperature. When both temperatures are equal, the whole duty
                        ' goes to every such interval.
                        If Th <= Tl Then          'interval falls into heating bound of stream
                            If IsEQZero(Tl - Tk) Then
                                'isothermal heating
                                Qpart = Q
                            ElseIf (Th > Tk) Then
                                ' Linear share of the duty: with Q = 100, Tl = 200 and Tk = 100,
                                ' the interval from 150 to 170 gets 100 * 20 / 100 = 20.
                                Qpart = Q * (tTI(j + 1) - tTI(j)) / (Tl - Tk)
                            ElseIf j = 0 Then
                                If IsEQZero(Tl - tTI(j)) Then
                                    Qpart = Q
                                End If
                            End If
                        End If
                        ' Values are added with +=, so eHC and eCC must arrive zeroed and with nTI
                        ' + 1 entries, since j + 1 reaches nTI.
                        eHC(j + 1) += Qpart
                        SumHC += Qpart
                        If IsNonZero(Qpart) Then
                            ' Because j falls, iHC1 ends at the lowest contributing interval,
                            ' while iHC2 keeps the upper bound of the first, highest one found.
                            iHC1 = j
                            If iHC2 < 0 Then iHC2 = j + 1
                        End If
                    End If
                End If
            Next i
        Next j

        'Cold cascade
        iCC1 = -1
        iCC2 = -1
        deltaT = dblDelta / 2
        SumCC = 0.0
        ' The cold cascade mirrors the hot one, walking upward, so iCC2 ends at the highest
        ' contributing bound and iCC1 keeps the lowest.
        For j = 0 To nTI - 1
            Th = (tTI(j + 1) + tTI(j)) / 2
            For i = 0 To ExchLength
                If Exch2D(i, 1) = "CS" Then
                    Q = Val(Exch2D(i, 6))
                    Tl = Val(Exch2D(i, 4)) + deltaT                 'for cold stream
                    Tk = Val(Exch2D(i, 5)) + deltaT
                    Qpart = 0.0
                    If IsNonZero(Q) Then
                        If Th >= Tl Then          'interval falls into heating bound of stream
                            If IsEQZero(Tl - Tk) Then
                                'isothermal heating
                                Qpart = Q
                            ElseIf (Th < Tk) Then
                                Qpart = Q * (tTI(j + 1) - tTI(j)) / (Tk - Tl)
                            ElseIf j = nTI - 1 Then
                                If IsEQZero(Tl - tTI(j)) Then
                                    Qpart = Q
                                End If
                            End If
                        End If
                        eCC(j + 1) += Qpart
                        SumCC += Qpart
                        If IsNonZero(Qpart) Then
                            iCC2 = j + 1
                            If iCC1 < 0 Then iCC1 = j
                        End If
                    End If
                End If
            Next i
        Next j
        ' Converts per-interval heat into running totals from index 0; for example, shares of 0,
        ' 20 and 30 become 0, 20 and 50. Entry 0 is never filled above, so it keeps whatever the
        ' caller passed.
        For j = 1 To nTI
            eHC(j) += eHC(j - 1)
            eCC(j) += eCC(j - 1)
            eSurp(j) = eCC(j) - eHC(j)
        Next j
    End Sub
    ''' <summary>
    ''' Builds four tables (grid, grand composite curve, driving forces, composite curves) in one
    ''' order shared by the title, sheet, header, format and table arrays, then exports them. Each
    ''' table goes transposed to the table writer and in its original orientation to the grid or
    ''' chart writer. An EPPlus failure only beeps.
    ''' </summary>
    Sub PinchToExcel(TminType As String, Tmin As Double, tTI() As Double, eHC() As Double, eCC() As Double, eSurp() As Double,
        Df(,) As Double, PinchNum As Integer, tpHS() As Double, tpCS() As Double,
        ForGrid2D(,) As String, NetGrid(,) As String)

        Const CCOMPOSITE_Text As String = "Composite Curves"
        Const GRAND_COMPOSITE_Text As String = "Grand Composite Curve"
        Const DRIVING_Text As String = "Driving forces"
        Const GRIDDIAGRAM_Text As String = "Grid diagram"

        Dim i As Integer
        Dim NM As Integer

        Dim Tp_HS As Double
        Dim Tp_CS As Double
        Dim Title As String
        Dim SheetName As String

        ' Use TargetsToExcel as following:
        ' 1. Grid diagram
        ' 2. Composite Curves: tHC; HC; tCC; CC
        ' 3. Grand Composite Curve: tTI; eSURP
        ' 4. Driving Forces: delT; enth

        ' Table Titles
        NM = 4
        Dim Headers1(NM) As String
        Dim Formats1(NM) As String

        Headers1(1) = "tHC" : Formats1(1) = "0.000"
        Headers1(2) = "HC" : Formats1(2) = "0.000000"
        Headers1(3) = "tCC" : Formats1(3) = "0.000"
        Headers1(4) = "CC" : Formats1(4) = "0.000000"

        ' Data to Targets
        Dim CompositeArray(,) As String
        GetCCs(Tmin, tTI, eHC, eCC, CompositeArray)
        Dim CompositeTransp(,) As String = GetTranspArray(CompositeArray)
        Dim CC2D(,) As String = CompositeArray


        NM = 2
        Dim Header2(NM), Format2(NM) As String

        Header2(1) = "tTI" : Format2(1) = "0.000"
        Header2(2) = "eSURP" : Format2(2) = "0.000000"

        NM = UBound(tTI)
        ' Missing surplus values are not written, so those cells stay empty.
        Dim GrandCompArray(NM, 1) As String
        For i = 0 To NM
            GrandCompArray(i, 0) = tTI(i)
            If IsValMissing(Val(eSurp(i))) = False Then GrandCompArray(i, 1) = eSurp(i)
        Next i
        Dim GrandCompTransp(,) As String = GetTranspArray(GrandCompArray)
        Dim GCC2D(,) As String = GrandCompArray


        NM = 2
        Dim Header3(NM), Format3(NM) As String

        Header3(1) = "DelT" : Format3(1) = "0.000"
        Header3(2) = "Enth" : Format3(2) = "0.000000"

        NM = UBound(Df)                  ' no need NTZ index for table
        Dim DrivForces(NM, 1) As String
        For i = 0 To NM
            DrivForces(i, 0) = Df(i, 3)  'deltaT
            DrivForces(i, 1) = Df(i, 0)  'Enthalpie
        Next i

        Dim DrivForcesTransp(,) As String = GetTranspArray(DrivForces)
        Dim DF2D(,) As String = DrivForces

        ' Grid diagram
        Dim GridCount As Integer = UBound(NetGrid, 2)
        ' Header4 is 1-based like the other header arrays. A NetGrid whose second dimension has
        ' UBound 9 gives entries 1 to 10 from its row 0, and then the first four are replaced. No
        ' Format4 entry is set.
        Dim Header4(GridCount + 1), Format4(GridCount + 1) As String

        For i = 0 To GridCount
            Header4(i + 1) = NetGrid(0, i)
        Next i
        Header4(1) = "Type"
        Header4(2) = "Stream"
        Header4(3) = "T " & GetTaskUnit("T", True)
        Header4(4) = Header4(3)
        Dim Grid2D(,) As String
        CopyMatr(NetGrid, Grid2D)
        Dim GridTransp(,) As String = GetTranspArray(Grid2D)
        Dim Grid2DCopy(,) As String = Grid2D

        Dim aTargets() As String = {
                                    GRIDDIAGRAM_Text,
                                    GRAND_COMPOSITE_Text,
                                    DRIVING_Text,
                                    CCOMPOSITE_Text
                                   }
        Dim aSheetNames() As String = {
                                    "NG",           'sheet NG
                                    "GCC",
                                    "DF",
                                    "CC"            'sheet CC
                                   }

        ' These arrays run parallel to aTargets and aSheetNames. Index 0 must stay the grid,
        ' because both export loops treat i = 0 differently.
        Dim Header()() As String = {Header4, Header2, Header3, Headers1}
        Dim Format()() As String = {Format4, Format2, Format3, Formats1}
        Dim Table2D()(,) As String = {GridTransp, GrandCompTransp, DrivForcesTransp, CompositeTransp}
        Dim Table2DCopy()(,) As String = {Grid2DCopy, GCC2D, DF2D, CC2D}
        For i = 0 To UBound(aTargets)
            ' Str adds a leading space, so a Tmin of 10 appears as "min dT =  10", followed by the
            ' temperature unit.
            aTargets(i) = UCase(aTargets(i)) & "  (" & TminType & ": min dT = "
            aTargets(i) &= (Str(CSng(Tmin)) & " " & GetTaskUnit("T", False) & " )")
        Next i
        ' XLS or XLSX
        If G_Bits <> 32 AndAlso G_EPPlus = False Then
            ErrBeep()
            Exit Sub
        End If
        PrepareExcelPath("PRINT")
        G_Exc.FullNameXLSX = Path.Combine(G_Exc.PathXLS, G_Exc.JustNameXLS & ".XLSX")
        If IsReportKilled(Nothing, ".XLSX") = False Then ErrBeep()
        ' The path is set again after IsReportKilled, so the writers use it whatever that call
        ' did; a false result only beeps.
        G_Exc.FullNameXLSX = Path.Combine(G_Exc.PathXLS, G_Exc.JustNameXLS & ".XLSX")
        If G_Bits = 32 Then
            Dim xlApp As Excel.Application = Nothing
            TargetsToExcel(Nothing, aTargets, aSheetNames, Header, Format, Table2D, xlApp)
            For i = 0 To UBound(aSheetNames)
                Title = aTargets(i)
                SheetName = aSheetNames(i)
                If i = 0 Then
                    ' PinchNum counts from 1, so pinch n reads index n - 1.
                    Tp_HS = tpHS(PinchNum - 1)
                    Tp_CS = tpCS(PinchNum - 1)
                    GridToExcel(xlApp, Title, SheetName, Tp_HS, Tp_CS, ForGrid2D, NetGrid)
                Else
                    ChartsToExcel(xlApp, Title, SheetName, Table2DCopy(i), 9, 30)
                End If
            Next i
            ' The interop path shows and saves the workbook only after all sheets are written, and
            ' it returns before the EPPlus code.
            xlApp.Application.Visible = True
            xlApp.Application.ScreenUpdating = True
            xlApp.Application.ActiveWorkbook.Save()
            Exit Sub
        End If
        If IsEPPlusClosed(G_Exc.FullNameXLSX, True) = False Then Exit Sub
        Try
            L_nZet = 0
            L_yShifts = {0.0F, -0.5F, 0.5F, 0.0F, -2.0F, 2.0F}
            L_yShift = L_yShifts(0)
            Using xLS = New OfficeOpenXml.ExcelPackage(New FileInfo(G_Exc.FullNameXLSX))
                ClearExcelPackage(xLS)
                TargetsToEPPlus(Nothing, aTargets, aSheetNames, Header, Format, Table2D, xLS)
                For i = 0 To UBound(aSheetNames)
                    Title = aTargets(i)
                    SheetName = aSheetNames(i)
                    If i = 0 Then
                        Tp_HS = tpHS(PinchNum - 1)
                        Tp_CS = tpCS(PinchNum - 1)
                        GridToEPPlus(xLS, Title, SheetName, Tp_HS, Tp_CS, ForGrid2D, NetGrid)
                    Else
                        ChartsToEPPlus(xLS, Title, SheetName, Table2DCopy(i))
                    End If
                Next i
                xLS.Save()
                ' Running two collections around the finalizer wait lets released objects be
                ' finalized before the viewer opens the file.
                GC.Collect()
                GC.WaitForPendingFinalizers()
                GC.Collect()
                StartExcelViewer(G_Exc.FullNameXLSX, ".XLSX")
            End Using
        Catch ex As Exception
            ErrBeep()
        End Try
    End Sub
    ''' <summary>
    ''' Swaps exchanger labels for stream-side names taken from ForGrid2D column 0, matched with the
    ''' pattern label&gt;*. In the pinch column, each stream row (5 to jRow - 4) gets the hot or
    ''' cold part according to its column-0 type. For each exchanger column with a two-part name, a
    ''' last-row cell that holds the hot part without a second part is renamed to the cold part.
    ''' </summary>
    Sub ExchNodesNames(ForGrid2D(,) As String, ByRef NetGrid(,) As String)

        Dim i As Integer
        Dim j As Integer
        Dim n As Integer

        Dim jRow As Integer
        Dim jCol As Integer
        Dim idx As Integer

        Dim Left As String
        Dim HS As String
        Dim CS As String
        Dim Header As String

        jCol = GetColIdx(5, G_PINCH, NetGrid, 0)
        'Exch ILs
        jRow = UBound(NetGrid, 1)
        n = UBound(NetGrid, 2)
        For i = 5 To jRow - 4
            Header = NetGrid(i, jCol)
            If Header = "" Then Continue For
            idx = GetArrayIdx_Like(0, Header & ">*", ForGrid2D, 0)
            If idx > -1 Then
                SplitExchName(ForGrid2D(idx, 0), HS, CS)
                If CS = "" Then CS = HS             'One-stage, both names are equal
                If NetGrid(i, 0) = "HS" Then        'HOT stream
                    NetGrid(i, jCol) = HS
                ElseIf NetGrid(i, 0) = "CS" Then    'COLD stream
                    NetGrid(i, jCol) = CS
                End If
            End If
        Next i

        ' Common Exch ILs
        For j = 5 To n
            Header = NetGrid(0, j)
            ' jCol is reused, first as a ForGrid2D row and then as a NetGrid column; the pinch
            ' column is not needed past this point.
            jCol = GetArrayIdx_Like(0, Header & ">*", ForGrid2D, 0)
            If jCol > -1 Then
                SplitExchName(ForGrid2D(jCol, 0), HS, CS)
                ' Common Exch
                If CS <> "" Then
                    jCol = GetColIdx(5, HS, NetGrid, jRow)
                    If jCol >= 5 Then                                 'If found hot stream in common first row
                        Left = NetGrid(jRow, jCol)
                        Header = ""
                        SplitExchName(Left, Header, HS)
                        If HS = "" Then NetGrid(jRow, jCol) = CS      'replace hot stream name with common exch name
                    End If
                End If
            End If
        Next j
    End Sub
    ''' <summary>
    ''' Adds two columns, titling the last one Sum, and fills duty rows from Address: column 12 is
    ''' the label matched against grid cells, 13 the duty and 14 the temperature difference. Hot
    ''' rows feed grid rows 2 and 3, cold rows feed rows jRow - 2 and jRow - 1, and each stream
    ''' row's total goes into Sum. Entries marked P (column 10 for hot, 11 for cold) also sum into
    ''' the pinch column if that cell is empty.
    ''' </summary>
    Sub SumNetGridDuty(nHot As Integer, nCold As Integer, Address(,) As String, ByRef NetGrid(,) As String)

        Dim i As Integer
        Dim jRow As Integer
        Dim j As Integer
        Dim jCol As Integer
        Dim B As Integer
        Dim N As Integer

        Dim Q As Double
        Dim Qb As Double
        Dim Qa As Double
        Dim DT_COL As Double
        Dim Header As String

        jCol = GetColIdx(5, G_PINCH, NetGrid, 0)
        jRow = UBound(NetGrid, 1)
        ' Column N - 1 is created but left unwritten; the loops stop at N - 2, the former last
        ' column.
        N = UBound(NetGrid, 2) + 2
        ReDim Preserve NetGrid(jRow, N)
        Dim arSum(jRow) As Double                       'summarized duty and deltaT for all columns
        NetGrid(0, N) = "Sum"
        ' 1 of 4: hot part of grid
        Qb = 0.0                                    'bare heating duty
        Qa = 0.0                                    'additional heating duty
        For i = 5 To 5 + (nHot - 1)             'rows from first stream [HS-1] to last stream
            For j = 5 To N - 2                  'columns from first exch for HS-1 to results column
                Header = NetGrid(i, j)
                If Header = "" Then Continue For
                B = GetRowIdx(0, Header, Address, 12)
                If B > -1 Then
                    Q = Val(Address(B, 13))    'Duty in [MWatt] or other thermal units
                    DT_COL = Val(Address(B, 14))  'Delta T of stream
                    arSum(2) += Q
                    arSum(3) += DT_COL
                    If j <> jCol Then
                        ' Str puts a leading space before non-negative numbers, so 3.5 is stored
                        ' as " 3.5"; a row-3 value already present is never overwritten.
                        NetGrid(2, j) = Str(Q)       '2nd row - that mean enthalpy
                        If Math.Abs(DT_COL) > Zero5 Then
                            If NetGrid(3, j) = "" Then NetGrid(3, j) = Str(DT_COL)   '3rd row - that mean DeltaT of stream
                        End If
                    End If
                    arSum(i) += Q                   'adding in row of stream of exch under column J
                    If Address(B, 10) = "P" Then    'processes P stream
                        Qb += Q                     'bare Q
                        Qa += DT_COL                'additional Q in result column
                    End If
                End If
            Next j
        Next i
        If NetGrid(2, jCol) = "" Then
            NetGrid(2, jCol) = Str(Qb)
            If Math.Abs(DT_COL) > Zero5 Then NetGrid(3, jCol) = Str(Qa)            'adding in extra column for PI result under processes
        End If
        ' 2 of 4: cold part of grid
        Qb = 0.0
        Qa = 0.0
        ' VB evaluates the For bounds once, so reusing B below as the Address row does not move
        ' this loop, which covers nCold + 1 rows.
        B = jRow - 4 - nCold                        'Index of row of first cold stream [CS-1]
        For i = B To jRow - 4
            For j = 5 To N - 2
                Header = NetGrid(i, j)
                If Header = "" Then Continue For
                B = GetRowIdx(0, Header, Address, 12)
                If B > -1 Then
                    Q = Val(Address(B, 13))      'QPI fixed
                    DT_COL = Val(Address(B, 14)) 'deltaT of stream
                    'cold stream part
                    arSum(jRow - 1) += DT_COL               '(n - 1) - row for deltaT stream
                    If j <> jCol Then                       'fill in result column for values of enthalpy and deltaT
                        NetGrid(jRow - 2, j) = Str(Q)       '(n - 2) - row for enth
                        If Math.Abs(DT_COL) > Zero5 Then
                            If NetGrid(jRow - 1, j) = "" Then NetGrid(jRow - 1, j) = Str(DT_COL)
                        End If
                    End If
                    'process part
                    arSum(jRow - 2) += Q                    '(n - 2) - row for enth
                    arSum(i - 0) += Q                       'first [CS-1]-row for enth
                    If Address(B, 11) = "P" Then    'processes P stream, Q fields is fixed [MWatt]
                        Qb += Q
                        Qa += DT_COL
                    End If
                End If
            Next j
        Next i
        If NetGrid(jRow - 2, jCol) = "" Then
            NetGrid(jRow - 2, jCol) = Str(Qb)
            If Math.Abs(DT_COL) > Zero5 Then NetGrid(jRow - 1, jCol) = Str(Qa)            'adding in extra column for PI result under processes
        End If
        ' 3 of 4: Fill in the Sum column values
        For i = 0 To jRow
            ' Only sums above Zero5 in magnitude are written; the four duty and temperature rows
            ' follow and are written even when zero. For example, hot-row duties of 3.5 and 1.5
            ' give " 5".
            If Math.Abs(arSum(i)) > Zero5 Then NetGrid(i, N) = Str(arSum(i))
        Next i
        NetGrid(2, N) = Str(arSum(2))
        NetGrid(3, N) = Str(arSum(3))
        NetGrid(jRow - 2, N) = Str(arSum(jRow - 2))
        NetGrid(jRow - 1, N) = Str(arSum(jRow - 1))
    End Sub
    ''' <summary>
    ''' Deletes exchanger columns with no entry in any hot or cold stream row, first right of the
    ''' pinch column and then left of it; blnChanged reports whether the column count fell.
    ''' </summary>
    Sub CompactNetGrid(nHot As Integer, nCold As Integer, ByRef NetGrid(,) As String, ByRef blnChanged As Boolean)

        Dim j As Integer
        Dim jCol As Integer
        Dim NL As Integer
        Dim NM As Integer

        Dim ExchHS As String = ""
        Dim ExchCS As String = ""

        blnChanged = False
        NM = UBound(NetGrid, 1)
        NL = UBound(NetGrid, 2)
        jCol = GetColIdx(5, G_PINCH, NetGrid, 0)
        ' Going right to left means a deletion never shifts a column still to be checked.
        ' Deletions on the right also leave jCol, used by the left pass, where it was.
        For j = NL To jCol + 1 Step -1 'Initial = UBound(NetGrid, 2) - Index of Column=Sum, n - the last Column
            PairOfGridExch(NetGrid, nHot, nCold, j, ExchHS, ExchCS, False)
            If ExchHS = "" And ExchCS = "" Then DelArrayCols(NetGrid, j, 1)
        Next j
        For j = jCol - 1 To 5 Step -1
            PairOfGridExch(NetGrid, nHot, nCold, j, ExchHS, ExchCS, False)
            If ExchHS = "" And ExchCS = "" Then DelArrayCols(NetGrid, j, 1)
        Next j
        blnChanged = NL > UBound(NetGrid, 2)
    End Sub
    ''' <summary>
    ''' Repeats split passes over both sides of the pinch until one inserts nothing, at most 20
    ''' passes. After a pass that changed something, the last column and the pinch column are looked
    ''' up again. blnChanged reports whether the grid ends up wider than it started.
    ''' </summary>
    Sub BreakImproperPairs(nHot As Integer, nCold As Integer, ByRef NetGrid(,) As String, ByRef blnChanged As Boolean)

        Dim i As Integer
        Dim NL As Integer
        Dim NM As Integer
        Dim jCol As Integer
        Dim jColTarg As Integer
        Dim NLInit As Integer

        Dim blnAdded_RS As Boolean
        Dim blnAdded_LS As Boolean
        Dim blnAdded As Boolean

        Dim ExchHS As String = ""
        Dim ExchCS As String = ""

        blnChanged = False
        NM = UBound(NetGrid, 1)
        NL = UBound(NetGrid, 2)
        i = 0
        jColTarg = GetColIdx(5, G_PINCH, NetGrid, 0)
        NLInit = NL
        Do While i < 20
            i += 1
            blnAdded_RS = False
            blnAdded_LS = False
            'Break improper pairs and exchanges from Result column to the right FirstILs
            For jCol = NL To jColTarg + 1 Step -1
                PairOfGridExch(NetGrid, nHot, nCold, jCol, ExchHS, ExchCS, True, blnAdded)
                blnAdded_RS = blnAdded_RS Or blnAdded
            Next jCol
            'Break improper pairs and exchanges from Result column to the left
            For jCol = jColTarg - 1 To 5 Step -1
                PairOfGridExch(NetGrid, nHot, nCold, jCol, ExchHS, ExchCS, True, blnAdded)
                blnAdded_LS = blnAdded_LS Or blnAdded
            Next jCol
            blnChanged = blnAdded_RS Or blnAdded_LS
            If blnChanged Then
                NL = UBound(NetGrid, 2)
                jColTarg = GetColIdx(5, G_PINCH, NetGrid, 0)
            Else
                Exit Do
            End If
        Loop
        blnChanged = NLInit < UBound(NetGrid, 2)
    End Sub
    ''' <summary>
    ''' Returns the first non-empty hot-row cell as ExchHS and the first non-empty cold-row cell as
    ''' ExchCS; both stay empty for jCol out of range or for the pinch column. If both are found and
    ''' differ, and blnBreakImproper is set, a column is inserted at jCol and rows are redistributed
    ''' from the saved TempCol. blnChanged is true only if the width changed.
    ''' </summary>
    Sub PairOfGridExch(ByRef NetGrid(,) As String, nHot As Integer, nCold As Integer, jCol As Integer,
        ByRef ExchHS As String, ByRef ExchCS As String, blnBreakImproper As Boolean, Optional ByRef blnChanged As Boolean = False)

        blnChanged = False
        ExchHS = ""
        ExchCS = ""
        Dim i As Integer
        Dim NM As Integer
        Dim NL As Integer
        Dim PinchCol As Integer
        Dim j As Integer
        Dim j1 As Integer
        Dim j2 As Integer

        Dim TempCol() As String

        NM = UBound(NetGrid, 1)
        NL = UBound(NetGrid, 2)
        PinchCol = GetColIdx(5, G_PINCH, NetGrid, 0)

        If jCol > NL Then Exit Sub
        If jCol < 5 Then Exit Sub
        If jCol = PinchCol Then Exit Sub

        MatColToVect(NetGrid, jCol, TempCol)
        For i = 5 To 5 + nHot - 1
            If TempCol(i) <> "" Then
                ExchHS = TempCol(i)
                Exit For
            End If
        Next i
        For i = NM - 4 - nCold To NM - 4
            If TempCol(i) <> "" Then
                ExchCS = TempCol(i)
                Exit For
            End If
        Next i
        If ExchHS = "" Or ExchCS = "" Then Exit Sub
        ' The same label in both halves means both ends share the column, so nothing is split.
        If ExchHS = ExchCS Then 'FORWARD Hot stream is same as COLD Hot stream
            Exit Sub
        End If
        'Split improper pair
        If blnBreakImproper Then
            'Break pair (Col-X, checked Col) improper (HS to left or HC to right)
            InsColsArray2D(NetGrid, jCol, 1)
            ' The larger stream group picks the rows to move. With nHot = 3 and nCold = 2, rows 0
            ' to 7 (headers plus hot rows 5 to 7) go to column jCol, and the same rows of jCol + 1
            ' are cleared.
            If nHot >= nCold Then
                j1 = 0
                j2 = 5 + nHot - 1
            Else
                j1 = NM - 5 - nCold + 1
                j2 = NM - 5
            End If
            For j = j1 To j2
                NetGrid(j, jCol + 0) = TempCol(j)
                NetGrid(j, jCol + 1) = ""
            Next j
        End If
        blnChanged = (NL <> UBound(NetGrid, 2)) 'just inserted new col
    End Sub
    ''' <summary>
    ''' Puts the exchangers of each hot stream in the order of falling inlet temperature along its
    ''' row, each side of the PINCH column on its own. blnChanged tells whether an exchanger moved.
    ''' </summary>
    Sub ReorderExchHS(ForGrid2D(,) As String, ByRef NetGrid(,) As String, ByRef blnChanged As Boolean)
        ReorderExchs("HS", ForGrid2D, NetGrid, blnChanged)
    End Sub
    ''' <summary>
    ''' As ReorderExchHS, for the cold streams by their outlet temperatures.
    ''' </summary>
    Sub ReorderExchCS(ForGrid2D(,) As String, ByRef NetGrid(,) As String, ByRef blnChanged As Boolean)
        ReorderExchs("CS", ForGrid2D, NetGrid, blnChanged)
    End Sub
    ''' <summary>
    ''' Side selects the stream rows and the ForGrid2D temperature column (9 for HS, 8 for CS). On
    ''' each side of the pinch, the occupied cells of a row keep their positions and only the labels
    ''' are dealt out again.
    ''' </summary>
    Private Sub ReorderExchs(Side As String, ForGrid2D(,) As String, ByRef NetGrid(,) As String, ByRef blnChanged As Boolean)
        Dim PinchCol As Integer = GetColIdx(5, G_PINCH, NetGrid, 0)
        Dim NM As Integer = UBound(NetGrid, 1)
        Dim NL As Integer = UBound(NetGrid, 2)
        blnChanged = False
        For i As Integer = 5 To NM - 4
            If NetGrid(i, 0) <> Side OrElse NetGrid(i, 1) = "" Then Continue For
            For Each Part As Integer() In {New Integer() {5, PinchCol - 1}, New Integer() {PinchCol + 1, NL}}
                Dim Cols As New List(Of Integer)
                Dim Temps As New List(Of KeyValuePair(Of Double, String))
                For j As Integer = Part(0) To Part(1)
                    Dim ExchID As String = NetGrid(i, j)
                    If ExchID = "" OrElse j = PinchCol Then Continue For
                    Dim idx As Integer = GetRowIdx(0, ExchID, ForGrid2D, 0)
                    ' The lookup tries an exact match first, then the hot part (label>*) or cold
                    ' part (*>label) of a two-part name; an unmatched label sorts with temperature
                    ' 0.
                    If idx < 0 Then idx = GetArrayIdx_Like(0, If(Side = "HS", ExchID & ">*", "*>" & ExchID), ForGrid2D, 0)
                    Dim T As Double = If(idx > -1, Val(ForGrid2D(idx, If(Side = "HS", 9, 8))), 0)
                    Cols.Add(j)
                    Temps.Add(New KeyValuePair(Of Double, String)(T, ExchID))
                Next j
                ' OrderByDescending is stable, so ties keep their left-to-right order and do not
                ' set blnChanged. Labels in columns 6 and 9 with temperatures 120 and 180 swap
                ' places.
                Dim Sorted = Temps.OrderByDescending(Function(kv) kv.Key).ToList()
                For k As Integer = 0 To Cols.Count - 1
                    If NetGrid(i, Cols(k)) <> Sorted(k).Value Then
                        NetGrid(i, Cols(k)) = Sorted(k).Value
                        blnChanged = True
                    End If
                Next k
            Next Part
        Next i
    End Sub
    ''' <summary>
    ''' Moves the cold end of an exchanger into the column of its hot end when that cell is free
    ''' and on the same side of the pinch, so that both ends stand one above the other.
    ''' </summary>
    Sub OrderNetGrid(Address(,) As String, nHot As Integer, nCold As Integer, ByRef NetGrid(,) As String, ByRef blnChanged As Boolean)
        Dim PinchCol As Integer = GetColIdx(5, G_PINCH, NetGrid, 0)
        blnChanged = False
        For B As Integer = 0 To UBound(Address, 1)
            ' Only E rows with a non-zero column 9 count. Columns 5 to 8 give the row that must be
            ' hot, the target column, the row of the cell to move and its current column.
            If Address(B, 0) <> "E" OrElse Val(Address(B, 9)) = 0 Then Continue For
            Dim i As Integer = CInt(Val(Address(B, 5))), j As Integer = CInt(Val(Address(B, 6)))
            Dim k As Integer = CInt(Val(Address(B, 7))), ExchCol As Integer = CInt(Val(Address(B, 8)))
            If NetGrid(i, 0) <> "HS" Then Continue For
            ' The move needs the column-12 label still in its current cell and an empty target, so
            ' a repeated run changes nothing; moves across the pinch are skipped.
            If NetGrid(k, ExchCol) <> Address(B, 12) OrElse NetGrid(k, j) <> "" Then Continue For
            If WhereExchLies(j, PinchCol) <> WhereExchLies(ExchCol, PinchCol) Then Continue For
            NetGrid(k, j) = NetGrid(k, ExchCol)
            NetGrid(k, ExchCol) = ""
            blnChanged = True
        Next B
    End Sub
End Module
End Namespace
