Namespace Torlafen.Net
Partial Module GALSAREN_Pinch
    ''' <summary>
    ''' The hot curve is shifted up by half of dblDeltaT and the cold curve down by half. For
    ''' example, tTI = 100 with dblDeltaT = 10 gives 105 in column 0 and 95 in column 2. eHC and eCC
    ''' need at least as many entries as tTI.
    ''' </summary>
    Public Sub GetCCs(ByVal dblDeltaT As Double, ByVal tTI() As Double, ByVal eHC() As Double,
                  ByVal eCC() As Double, ByRef MatrixCC(,) As String)
        'called by CalcArrayCOQP, to build array representing CC (for backward compatibility)
        Dim j%
        Dim jj% = UBound(tTI)
        ReDim MatrixCC(jj, 3)
        For j = 0 To jj
            MatrixCC(j, 0) = tTI(j) + dblDeltaT / 2
            ' A missing heat value leaves the cell as Nothing, while the temperature columns are
            ' always filled.
            If Not IsValMissing(Val(eHC(j))) Then MatrixCC(j, 1) = eHC(j)
            MatrixCC(j, 2) = tTI(j) - dblDeltaT / 2
            If Not IsValMissing(Val(eCC(j))) Then MatrixCC(j, 3) = eCC(j)
        Next
    End Sub

    Public Sub ListOfProperExchangers(ByRef Array2D(,) As String)
        'called by CalcArrayCOLP
        'lists all enthalpy exchangers
        Dim j%, jj%
        Dim HExch%, HHS%, CCS%
        Dim dblQ$
        Dim dblsth#, dblctc#, dblthin#, dblthout#, dbltcin#, dbltcout#
        ' Each exchanger takes two rows (hot side, then cold side), so 2*n+1 rows leaves one spare
        ' row that is trimmed below.
        ReDim Array2D(2 * BDT.Exch.n, 6)
        jj = -1
        For j = 1 To BDT.Exch.n
            HExch = j
            HHS = BDT.Exch.HS(j)
            CCS = BDT.Exch.CS(j)
            'add data for hot side
            jj += 1
            Array2D(jj, 0) = BDT.Exch.ID(HExch)
            ' Str puts a leading space before non-negative numbers, so these cells are not
            ' trimmed.
            dblQ = Str(BDT.Exch.Q(j))
            ParamsHE2(j, "HI", Not BDT.Solved, 0, dblthin, 0, 0, 0, 0)
            ParamsHE2(j, "HO", Not BDT.Solved, 0, dblthout, 0, 0, 0, 0)
            Array2D(jj, 1) = "HS"
            Array2D(jj, 2) = If(BDT.Strm.ID(HHS), "")
            dblsth = GetVarValue("S", HHS, 0, Not BDT.Solved)
            Array2D(jj, 3) = Str(dblsth)
            Array2D(jj, 4) = Str(dblthin)
            Array2D(jj, 5) = Str(dblthout)
            Array2D(jj, 6) = dblQ
            'add data for cold side
            jj += 1
            Array2D(jj, 0) = BDT.Exch.ID(HExch)
            ParamsHE2(j, "CI", Not BDT.Solved, 0, dbltcin, 0, 0, 0, 0)
            ParamsHE2(j, "CO", Not BDT.Solved, 0, dbltcout, 0, 0, 0, 0)
            Array2D(jj, 1) = "CS"
            Array2D(jj, 2) = If(BDT.Strm.ID(CCS), "")
            dblctc = GetVarValue("S", CCS, 0, Not BDT.Solved)
            Array2D(jj, 3) = Str(dblctc)
            Array2D(jj, 4) = Str(dbltcin)
            Array2D(jj, 5) = Str(dbltcout)
            Array2D(jj, 6) = If(dblQ, "")
        Next j
        ' With no exchangers the result is a single empty row, which CountExchs reports as 0.
        If jj < 0 Then
            Array2D = New String(0, 6) {}
            Exit Sub
        End If
        RedimPreserveStr2(Array2D, jj, 6)
    End Sub

    Public Sub ListOfExchNodes(ByRef Array2D(,) As String)
        'called by CalcArrayCONE
        'lists all exchanger nodes - exactly 1 enthalpy stream going into node, 2 non-enthalpy going out of the node
        Dim i%, j%, kk%, HHN%, CCNPos%, HRNPos%, I1pos%, I2pos%, RNPosI1%, RNPosI2%
        Dim iStream0%, iStream1%
        Dim oStream0$, iStream0Out$
        Dim dblVarDum#
        Dim ExchFirst$, ExchSecond$
        Dim IsJamesExchNode As Boolean
        Dim HNFunc%, FuncIdx%, VarIds1%(), VarIds2%()
        Dim InletNames$(), OutletNames$()
        Dim ExchNdNames$(0), nJamesExchNd%
        ' One row per node is an upper bound, since only the nodes that pass every test are kept.
        ReDim Array2D(BDT.Node.n, 6)
        j = -1 : nJamesExchNd = -1
        For i = 1 To BDT.HNode.n 'identify all exchanger nodes: all hot mixer nodes
            HHN = BDT.HNode.Node(i)
            BDT.Node.ID(HHN) = BDT.Node.ID(HHN)
            CCNPos = GetHNodePos(BDT.Node.ID(HHN))
            ' A node qualifies only if it has an HNode position, exactly one enthalpy inlet, no
            ' RNode position and exactly two non-enthalpy outlets.
            IsJamesExchNode = True
            If CCNPos = 0 Then IsJamesExchNode = False
            kk = CountEnStrm(HHN) 'count all enthalpy streams going into the hot mixer
            If kk <> 1 Then IsJamesExchNode = False
            HRNPos = GetRNodePos(BDT.Node.ID(HHN))
            If HRNPos > 0 Then IsJamesExchNode = False
            kk = CountNonEnStrm(HHN) 'count all non-enthalpy streams leaving the hot mixer
            If kk <> 2 Then IsJamesExchNode = False
            If IsJamesExchNode Then
                I1pos = FirstEnStrm(HHN, iStream0)
                iStream0Out = BDT.Strm.ID(iStream0)
                oStream0 = CStr(BDT.Strm.OutV(iStream0))
                FindInlets(HHN, InletNames, VarIds1)
                FindOutlets(HHN, OutletNames, VarIds2)
                j += 1
                RNPosI1 = BDT.SN1(iStream0)
                RNPosI2 = BDT.SN2(iStream0)
                ' The row name is source node > sink node of the single enthalpy stream.
                Array2D(j, 0) = BDT.Node.ID(RNPosI1) & ">" & BDT.Node.ID(RNPosI2)
                'cold inlet to the exchanger
                I1pos = GetVectorIdx(0, iStream0Out, InletNames)
                If I1pos >= 0 Then
                    DelVectorItems(InletNames, I1pos, 1)
                    DelVectorItems(VarIds1, I1pos, 1)
                    Array2D(j, 1) = "CS"
                End If
                'hot outlet from the exchanger
                I2pos = GetVectorIdx(0, iStream0Out, OutletNames)
                If I2pos >= 0 Then
                    DelVectorItems(OutletNames, I2pos, 1)
                    DelVectorItems(VarIds2, I2pos, 1)
                    Array2D(j, 1) = "HS"
                End If
                ' Both lists must still hold an entry after the removal, or this index fails.
                Array2D(j, 2) = InletNames(0) & ">" & OutletNames(0)
                Array2D(j, 3) = ""
                If FirstNonEnStrm(HHN, iStream1) > 0 Then
                    Array2D(j, 3) = Str(GetVarValue("S", iStream1, 0, Not BDT.Solved))
                End If
                'look for regular function of the inlet
                HNFunc = VarIds1(0)
                ParamsHN2(CCNPos, HNFunc, Not BDT.Solved, 0, dblVarDum, 0, 0, 0, 0)
                FuncIdx = BDT.HNode.Func(CCNPos, HNFunc, 1)
                Array2D(j, 4) = ""
                If FuncIdx > 0 Then Array2D(j, 4) = Str(dblVarDum)
                'look for regular function of the outlet
                HNFunc = VarIds2(0)
                ParamsHN2(CCNPos, HNFunc, Not BDT.Solved, 0, dblVarDum, 0, 0, 0, 0)
                FuncIdx = BDT.HNode.Func(CCNPos, HNFunc, 1)
                Array2D(j, 5) = ""
                If FuncIdx > 0 Then Array2D(j, 5) = Str(dblVarDum)
                Array2D(j, 6) = Str(oStream0)
                ' If the inlet or outlet value is missing, j is stepped back so the next node
                ' overwrites this row. HS keeps the first part of the name and CS the second, for
                ' the ENVIRON step below.
                If (Array2D(j, 4) = "") Or (Array2D(j, 5) = "") Then
                    'erase the entry
                    'store the exchanger names to ExchNdNames array: for further adjustment/correction
                    nJamesExchNd += 1
                    ReDim Preserve ExchNdNames(nJamesExchNd)
                    SplitExchName(Array2D(j, 0), ExchFirst, ExchSecond)
                    If Array2D(j, 1) = "HS" Then ExchNdNames(nJamesExchNd) = ExchFirst Else If Array2D(j, 1) = "CS" Then ExchNdNames(nJamesExchNd) = ExchSecond
                    j -= 1
                End If
            End If
        Next

        If j < 0 Then
            Array2D = New String(0, 6) {}
            Exit Sub
        End If
        RedimPreserveStr2(Array2D, j, 6)

        'treat the exch. nodes with insufficient data - add word "ENVIRON"
        If nJamesExchNd < 0 Then Exit Sub
        ' The first matching row is renamed for each stored name. If a name is not found, the rest
        ' are left untreated.
        For j = 0 To nJamesExchNd
            I1pos = GetArrayIdx_Like(0, ExchNdNames(j) & ">*", Array2D, 0)
            If I1pos < 0 Then Exit Sub 'bug identified
            SplitExchName(Array2D(I1pos, 0), ExchFirst, ExchSecond)
            Array2D(I1pos, 0) = "ENVIRON>" & ExchSecond
        Next
        For j = 0 To nJamesExchNd
            I2pos = GetArrayIdx_Like(0, "*>" & ExchNdNames(j), Array2D, 0)
            If I2pos < 0 Then Exit Sub 'bug identified
            SplitExchName(Array2D(I2pos, 0), ExchFirst, ExchSecond)
            Array2D(I2pos, 0) = ExchFirst & ">ENVIRON"
        Next

    End Sub

    Public Sub SplitExchName(ByVal OrigName$, ByRef FirstPart$, ByRef SecondPart$)
        'used in ListOfExchNodes
        LineSplitting(OrigName, ">", FirstPart, SecondPart)
    End Sub

    Public Function WhereExchLies(ByVal jCol%, ByVal jPinchCol%) As String
        'called by CalcArrayCOQP
        If jCol < jPinchCol Then
            WhereExchLies = "A"
        ElseIf jCol > jPinchCol Then
            WhereExchLies = "U"
        Else
            WhereExchLies = "P" 'exchanger located exactly at the pinch point
        End If
    End Function


    Public Function CountEnStrm(ByVal NodePos%) As Integer
        'count no. of enthalpy streams
        Dim i%, strIdx%
        CountEnStrm = 0
        For i = 1 To BDT.Node.nInS(NodePos)
            ' Only the stream index is used here; its sign is ignored.
            strIdx = Math.Abs(BDT.Node.InS(NodePos, i))
            If BDT.EnS(strIdx) <> 0 Then CountEnStrm += 1
        Next
    End Function

    Public Function CountExchs(ByVal Exch2D$(,)) As Integer
        'called by CalcArrayCOLP
        If Exch2D(0, 0) <> "" Then CountExchs = UBound(Exch2D) + 1
    End Function


    ''' <summary>
    ''' Rows whose sort-column cell is not numeric are left out of Sorted. With no numeric rows,
    ''' False is returned and Sorted is left unchanged.
    ''' </summary>
    Public Function ArrayOrdered(ByVal ColIdx%, ByVal Orig(,) As String, ByRef Sorted(,) As String) As Boolean
        'one column order source array Orig(,), and saves the result into array Sorted(,)
        'function allows jagged array, i.e. the row of a 2D array can contain strings shorter than alloc space
        'used for data preparation by  CalcArrayCOCC and CalcArrayCONE
        'search the string storing numbers when written data (since when converted - data from the the first char cannot remain "empty")
        Dim OrdOK As Boolean : Dim i%, j%, next_j%
        ArrayOrdered = False
        If IsArrayOK(Orig) = False Then Exit Function
        Dim no_elemts% = UBound(Orig, 1)
        Dim no_col% = UBound(Orig, 2)
        Dim DbOrig(no_elemts) As Double
        Dim StrOrig(no_elemts) As String
        j = -1
        For i = 0 To no_elemts
            If IsAppDbl(Orig(i, ColIdx), DbOrig(i)) = True Then
                j += 1
                ' StrOrig keeps the original row index as text. Compacting DbOrig in place works
                ' because j never exceeds i.
                StrOrig(j) = i
                DbOrig(j) = DbOrig(i)
            End If
        Next i
        no_elemts = j
        If no_elemts < 0 Then Exit Function 'all members were found to be strings - no numerics at all
        ReDim Preserve DbOrig(no_elemts)
        ReDim Preserve StrOrig(no_elemts)
        ' Sorted is resized before the sort. If VectorsOrdered fails, it stays allocated but
        ' empty.
        ReDim Sorted(no_elemts, no_col)
        OrdOK = VectorsOrdered(StrOrig, DbOrig, 0)
        If OrdOK = True Then
            For i = 0 To no_elemts
                j = CInt(Val(StrOrig(i)))
                For next_j = 0 To no_col
                    Sorted(i, next_j) = Orig(j, next_j)
                Next next_j
            Next i
        End If
        ArrayOrdered = OrdOK
    End Function

    Public Function MatrixOrdered(ByVal ColIdx%, ByVal ColType%, ByVal Orig(,) As Double, ByRef Sorted(,) As Double) As Boolean
        'one column order source  Orig(,) matrix, and save the result into array Sorted(,)
        'used for data preparation by CalcArrayCOLP
        Sorted = Nothing
        ' The rows are sorted ascending by column ColIdx through a DataView. On any exception
        ' False is returned, and Sorted may be Nothing or only partly filled.
        Dim no_elemts% = UBound(Orig, 1)
        Dim no_col% = UBound(Orig, 2)
        Dim next_i%, next_j%
        Try
            Dim dt As DataTable = New DataTable("dt")
            For next_j = 0 To no_col
                dt.Columns.Add("Col" & next_j, GetType(Double))
            Next
            For next_i = 0 To no_elemts
                Dim Irow1 As DataRow = dt.NewRow()
                For next_j = 0 To no_col
                    Irow1("Col" & next_j) = Orig(next_i, next_j)
                Next
                dt.Rows.Add(Irow1)
            Next
            Dim DV1 = New DataView(dt)
            DV1.Sort = "Col" & ColIdx & " ASC"
            no_elemts = DV1.Count - 1
            ReDim Sorted(no_elemts, no_col)
            For next_i = 0 To no_elemts
                For next_j = 0 To no_col
                    Sorted(next_i, next_j) = DV1(next_i)(next_j)
                Next
            Next
            dt.Clear()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Sub PrepareArrays(ByVal ForGrid2D$(,), ByRef Hot(,) As String, ByRef Cold(,) As String, ByRef ListHS() As String, ByRef ListCS() As String)
        'used for data preparation by  CalcArrayCOLP
        Dim i%
        'prepare objects containing stream names
        'order original array into array Hot(,)
        ArrayOrdered(2, ForGrid2D, Hot)
        For i = UBound(Hot, 1) To 0 Step -1
            EnhanceVectorU(ListHS, Hot(i, 1))
        Next i
        'order original array into array Cold(,)
        ArrayOrdered(5, ForGrid2D, Cold)
        For i = UBound(Cold, 1) To 0 Step -1
            EnhanceVectorU(ListCS, Cold(i, 4))
        Next i
    End Sub

    Public Sub DrawGridStream(ByVal objExc As Microsoft.Office.Interop.Excel.Application, ByVal Pocatek As String, ByVal konec As String, Optional ByVal RGBcolor As Integer = 0, Optional ByVal LineType As String = "")
        Dim L1#, T1#, L2#, T2#, W1#, H1#, W2#, H2#
        Dim SX1!, SY1!, SX2!, SY2!, O1, o2, oline
        O1 = objExc.ActiveSheet.Range(Pocatek)
        o2 = objExc.ActiveSheet.Range(konec)
        L1 = O1.Left : T1 = O1.Top : W1 = O1.Width : H1 = O1.Height
        L2 = o2.Left : T2 = o2.Top : H2 = o2.Height : W2 = o2.Width
        ' The connector runs between the centres of the two cells. For example, Left 100 and Width
        ' 50 give x = 125.
        SX1 = CSng(L1 + W1 / 2) : SY1 = CSng(T1 + H1 / 2)
        SX2 = CSng(L2 + W2 / 2) : SY2 = CSng(T2 + H2 / 2)
        oline = objExc.ActiveSheet.shapes.AddConnector(1, SX1, SY1, SX2, SY2)
        ' Selecting the connector replaces the user's current selection on the sheet.
        oline.Select()
        With objExc.Selection.ShapeRange.Line
            ' By default the line has no arrowhead at the start and a triangle arrowhead at the
            ' end. "DOUBLE" adds an open arrowhead at the start, and "LINE" removes the end
            ' arrowhead. The match ignores case.
            .BeginArrowheadStyle = 1
            .EndArrowheadStyle = 2
            .Weight = 1.75
            .Transparency = 0.5
            If UCase(LineType) = "DOUBLE" Then
                .BeginArrowheadStyle = 3
            ElseIf UCase(LineType) = "LINE" Then
                .EndArrowheadStyle = 1
            Else
            End If
            ' The default of 0 draws black, and only a negative value gives the orange colour.
            If RGBcolor >= 0 Then
                .ForeColor.RGB = RGBcolor
            Else
                .ForeColor.RGB = RGB(228, 108, 10)
            End If
        End With
    End Sub


End Module
End Namespace
