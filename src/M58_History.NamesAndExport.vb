' Builds the tables, name lists and history bookkeeping used to browse and export results, mostly
' driven by a zero-based type index Idx, where Idx + 1 picks the case in VariableList, GetMaxIdx,
' ExportInfo and NameExportSheets. VariableList hands off to the Use*Names routines. These fill a
' name list from slot 1 and an ID map between list rank and position in the source list, and
' ForExport reverses that map in several of them. EnviEBal assembles one node's stream-by-stream
' energy tables from repeated NodeEBal calls. The remaining routines size and align the TypeEX
' export arrays on a common time axis, read stored history dates into DHCR, and delete history
' rows through generated SQL, all over shared module state such as BDT, DHCR, SLV and HDB.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Namespace Torlafen.Net
Partial Module M58_History

    '_________________________________Imbalances

    ''' <summary>
    ''' Fills one row per stream in In2d and Out2D from node energy balances, and puts the column
    ''' totals in the last row of each, which stays reserved for them. Input streams are looked up
    ''' through SN1 and read from NodeOut2D. Output streams are looked up through SN2 and read from
    ''' NodeIn2d. Sum2D gets the node imbalance at the end.
    ''' </summary>
    Public Sub EnviEBal(ByVal NodePos As Integer, ByVal In2d(,) As String, ByVal Out2D(,) As String, _
       ByVal Sum2D(,) As String, ByVal SumMC1() As Double, ByVal SumMC2() As Double, _
       ByVal InputVals As Boolean)

        Dim i As Integer
        Dim ncol As Integer
        Dim n2 As Integer
        Dim Pos As Integer
        Dim NodeN As Integer
        Dim NodeIn2d(,) As String
        Dim NodeOut2D(,) As String
        Dim NodeSum2D(,) As String
        Dim varSTPos As Integer
        Dim varEnPos As Integer
        Dim MaxRow As Integer
        ' SumIn and SumOut keep the node's own totals; the NodeEBal calls for neighbouring nodes
        ' write into SumMC1 and SumMC2 instead, so these stay intact for the totals rows and
        ' NodeEImbal.
        Dim SumIn() As Double, SumOut() As Double

        ' The cursor state saved here is put back by RestoreCursor at the end.
        StoreCursor()
        CursorWait2Current()

        ' The element amounts are summed as numbers, as the node's own balance sums them (the rows
        ' hold rounded texts).
        NodeEBal(NodePos, NodeIn2d, NodeOut2D, NodeSum2D, SumIn, SumOut, InputVals)

        'Add values from all input streams
        MaxRow = UBound(In2d, 1)
        ' All value columns of the totals row are zeroed before any stream row is added.
        For i = 1 To UBound(In2d, 2)
            In2d(MaxRow, i) = "0"
        Next i
        For Pos = 0 To MaxRow - 1
            n2 = GetVectorIdx(1, In2d(Pos, 0), BDT.Strm.ID)
            varEnPos = BDT.SN1(n2)
            ' NodeIn2d and NodeOut2D are overwritten by every NodeEBal call, so the matching
            ' stream row has to be copied before the next stream is handled.
            NodeEBal(varEnPos, NodeIn2d, NodeOut2D, NodeSum2D, SumMC1, SumMC2, InputVals)
            ncol = UBound(NodeOut2D, 2)
            NodeN = GetArrayIdx(0, In2d(Pos, 0), NodeOut2D, 0)
            For i = 1 To ncol
                In2d(Pos, i) = NodeOut2D(NodeN, i)
            Next i
            For i = 1 To ncol
                In2d(MaxRow, i) = CStr(Val(In2d(MaxRow, i)) + Val(NodeOut2D(NodeN, i)))
                In2d(MaxRow, i) = PutDot(In2d(MaxRow, i))
            Next i
        Next Pos
        ' Column i of the table corresponds to SumIn(i - 1), so the final totals row comes from
        ' the node's own numeric balance. If In2d has no stream rows, ncol is still 0 here and
        ' neither this loop nor the zeroing of Out2D below runs.
        For i = 1 To ncol
            ' Only the totals shown are rounded.
            In2d(MaxRow, i) = Round(SumIn(i - 1))
        Next i

        'Now sum values from all output streams
        MaxRow = UBound(Out2D, 1)
        ' At this point ncol still holds the column count read in the input part.
        For i = 1 To ncol
            Out2D(MaxRow, i) = "0"
        Next i
        For Pos = 0 To MaxRow - 1
            n2 = GetVectorIdx(1, Out2D(Pos, 0), BDT.Strm.ID)
            varSTPos = BDT.SN2(n2)
            NodeEBal(varSTPos, NodeIn2d, NodeOut2D, NodeSum2D, SumMC1, SumMC2, InputVals)
            ' From here on ncol is the column count of the neighbour's input table.
            ncol = UBound(NodeIn2d, 2)
            NodeN = GetArrayIdx(0, Out2D(Pos, 0), NodeIn2d, 0)
            For i = 1 To ncol
                Out2D(Pos, i) = NodeIn2d(NodeN, i)
            Next i
            For i = 1 To ncol
                Out2D(MaxRow, i) = CStr(Val(Out2D(MaxRow, i)) + Val(NodeIn2d(NodeN, i)))
                Out2D(MaxRow, i) = PutDot(Out2D(MaxRow, i))
            Next i
        Next Pos
        For i = 1 To ncol
            Out2D(MaxRow, i) = Round(SumOut(i - 1))
        Next i

        'Third calculate the node imbalance
        NodeEImbal(0, SumIn, SumOut, Sum2D)

        RestoreCursor()

    End Sub

    ''' <summary>
    ''' Idx + 1 follows the same type numbering as GetMaxIdx; cases 9 and 10 both list the exchanger
    ''' names, and an Idx outside 0 to 15 leaves QID and QNM untouched.
    ''' </summary>
    Public Sub VariableList(ByVal Idx As Integer, ByRef QID() As Integer, ByRef QNM() As String, _
            Optional ByVal ForExport As Boolean = False)

        Dim SavDHCR As TypeDHCR

        ' DHCR is copied through CloneObj and copied back at the end, so whatever the chosen name
        ' routine does to DHCR is undone for the caller.
        SavDHCR = CType(CloneObj(DHCR), TypeDHCR)

        Select Case Idx + 1
            Case 1
                UseRateNames("MF", QID, QNM, ForExport)
            Case 2
                UseRateNames("", QID, QNM, ForExport)
            Case 3
                UseRateNames("HF", QID, QNM, ForExport)
            Case 4
                UseVarNames(BDT.T.ID, QID, QNM, ForExport)
            Case 5
                UseVarNames(BDT.P.ID, QID, QNM, ForExport)
            Case 6
                UseVarNames(BDT.X.ID, QID, QNM, ForExport)
            Case 7
                UseVarNames(BDT.Eps.ID, QID, QNM, ForExport)
            Case 8
                UseVarNames(BDT.A.ID, QID, QNM, ForExport)
            Case 9
                UseVarNames(BDT.Exch.ID, QID, QNM, ForExport)
            Case 10
                UseVarNames(BDT.Exch.ID, QID, QNM, ForExport)
            Case 11
                UseQminNames2(QID, QNM, ForExport)
            Case 12
                UseGroupNames(QID, QNM, ForExport)
            Case 13
                UseRateNames("M", QID, QNM, ForExport)
            Case 14
                UseRNodeNames(QID, QNM, ForExport)
            Case 15
                UseNodeNames(QID, QNM, ForExport)
            Case 16
                UseMNodeNames(QID, QNM, ForExport)
        End Select

        DHCR = CType(CloneObj(SavDHCR), TypeDHCR)

    End Sub

    ''' <summary>
    ''' VarTP picks streams by their EnS and StS flags: MF takes EnS = 0 and StS = 0, HF takes EnS =
    ''' 1, M takes EnS = 0 and StS = 1, and any other value, such as the empty string, takes every
    ''' stream with EnS = 0.
    ''' </summary>
    Public Sub UseRateNames(ByVal VarTP As String, ByRef ID() As Integer, ByRef SortedNameS() As String, _
            Optional ByVal ForExport As Boolean = False)

        'Select variables of type VarTp
        Dim k As Integer
        Dim IdxA() As Integer = New Integer() {}
        Dim NameS(-1) As String
        Dim Append As Boolean
        Dim n As Integer
        Dim i As Integer

        ReDim ID(0)
        ' NameS is sized for the case where every stream matches and is trimmed to the count n
        ' after the scan; slot 0 stays unused, as in the other 1-based lists.
        ReDim NameS(BDT.Strm.n)

        n = 0

        For k = 1 To BDT.Strm.n
            If VarTP = "MF" Then
                Append = BDT.EnS(k) = 0 And BDT.StS(k) = 0
            ElseIf VarTP = "HF" Then
                Append = (BDT.EnS(k) = 1)
            ElseIf VarTP = "M" Then
                Append = BDT.EnS(k) = 0 And BDT.StS(k) = 1
            Else
                Append = (BDT.EnS(k) = 0)
            End If
            If Append Then
                n = n + 1
                NameS(n) = BDT.Strm.ID(k)
            End If
        Next k

        ReDim Preserve NameS(n)
        ReDim SortedNameS(UBound(NameS))

        ' ID is sized to the stream list so that in export mode it can be indexed by stream
        ' position; with no match it stays all zeros.
        ReDim ID(UBound(BDT.Strm.ID))
        If UBound(NameS) = 0 Then Exit Sub

        ' As the loop below reads it, IdxA(k) gives the NameS slot of the k-th name in sorted
        ' order.
        SortVector(1, NameS, IdxA)

        ' The bound is UBound(NameS) because n is reused inside the loop for the stream position.
        ' Example: streams S3 (EnS = 1), S2 and S1 at positions 1 to 3 with VarTP MF give NameS =
        ' {, S2, S1}; if S1 sorts first, the normal map is ID(1) = 3, ID(2) = 2, and the export
        ' map is ID(3) = 1, ID(2) = 2, ID(1) = 0.
        For k = 1 To UBound(NameS)
            i = IdxA(k)
            SortedNameS(k) = NameS(i)
            n = GetItemPosition(1, SortedNameS(k), BDT.Strm.ID)
            If ForExport Then
                ID(n) = k
            Else
                ID(k) = n
            End If
        Next k

    End Sub

    ''' <summary>
    ''' Ranks every entry of NameX from slot 1 the same way UseRateNames ranks streams, so the ID
    ''' map indexes NameX positions directly; a NameX with only slot 0 yields empty results.
    ''' </summary>
    Public Sub UseVarNames(ByVal NameX() As String, ByRef ID() As Integer, ByRef SortedNameX() As String, _
            Optional ByVal ForExport As Boolean = False)

        Dim k As Integer
        Dim IdxA() As Integer = New Integer() {}
        Dim i As Integer

        ReDim ID(UBound(NameX))
        ReDim SortedNameX(UBound(NameX))
        If UBound(NameX) = 0 Then Exit Sub

        SortVector(1, NameX, IdxA)

        For k = 1 To UBound(NameX)
            i = IdxA(k)
            SortedNameX(k) = NameX(i)
            If ForExport Then
                ID(i) = k
            Else
                ID(k) = i
            End If
        Next k

    End Sub

    ''' <summary>
    ''' Ranks all group IDs exactly as UseVarNames ranks a name array.
    ''' </summary>
    Public Sub UseGroupNames(ByRef ID() As Integer, ByRef SortedNameX() As String, _
            Optional ByVal ForExport As Boolean = False)

        Dim k As Integer
        Dim IdxA() As Integer = New Integer() {}
        Dim i As Integer

        ReDim ID(UBound(BDT.Group.ID))
        ReDim SortedNameX(UBound(BDT.Group.ID))
        If UBound(BDT.Group.ID) = 0 Then Exit Sub

        SortVector(1, BDT.Group.ID, IdxA)

        For k = 1 To UBound(BDT.Group.ID)
            i = IdxA(k)
            SortedNameX(k) = BDT.Group.ID(i)
            If ForExport Then
                ID(i) = k
            Else
                ID(k) = i
            End If
        Next k

    End Sub

    Public Sub UseRNodeNames(ByRef ID() As Integer, ByRef SortedNameS() As String, _
            Optional ByVal ForExport As Boolean = False)

        Dim k As Integer
        Dim IdxA() As Integer = New Integer() {}
        Dim NameS(-1) As String
        Dim n As Integer
        Dim i As Integer

        ReDim ID(0)
        ReDim NameS(BDT.RNode.n)

        For k = 1 To BDT.RNode.n
            ' RNode.Node(k) is used as a node position, so each name is the ID of the node that
            ' entry refers to.
            NameS(k) = BDT.Node.ID(BDT.RNode.Node(k))
        Next k

        ReDim SortedNameS(BDT.RNode.n)
        ReDim ID(BDT.RNode.n)
        If BDT.RNode.n = 0 Then Exit Sub

        SortVector(1, NameS, IdxA)

        For k = 1 To BDT.RNode.n
            i = IdxA(k)
            SortedNameS(k) = NameS(i)
            n = GetItemPosition(1, SortedNameS(k), BDT.Node.ID)
            ' Both branches store the node position at the sorted rank, so ForExport gives the
            ' same map here; ID is sized to RNode.n, not to the node count.
            If ForExport Then
                ID(k) = n
            Else
                ID(k) = n
            End If
        Next k

    End Sub

    Public Sub UseNodeNames(ByRef ID() As Integer, ByRef SortedNameS() As String, _
            Optional ByVal ForExport As Boolean = False)

        Dim k As Integer
        Dim IdxA() As Integer = New Integer() {}
        Dim NameS(-1) As String
        Dim n As Integer
        Dim i As Integer
        Dim klast As Integer

        ReDim ID(0)
        ReDim NameS(BDT.Node.n)

        n = 0
        For k = 1 To BDT.Node.n
            ' klast is passed as 0 for every node, and only nodes for which FirstNonEnStrm returns
            ' a positive value are listed.
            klast = 0
            If FirstNonEnStrm(k, klast) > 0 Then
                n = n + 1
                NameS(n) = BDT.Node.ID(k)
            End If
        Next k

        ReDim Preserve NameS(n)
        ReDim SortedNameS(n)
        ' ID covers every node so that in export mode it can be indexed by node position.
        ReDim ID(BDT.Node.n)
        If UBound(NameS) = 0 Then Exit Sub

        SortVector(1, NameS, IdxA)

        ' VB evaluates the loop end once, so reusing n for the node position inside the loop does
        ' not change the number of passes.
        For k = 1 To n
            i = IdxA(k)
            SortedNameS(k) = NameS(i)
            n = GetVectorIdx(1, SortedNameS(k), BDT.Node.ID)
            If ForExport Then
                ID(n) = k
            Else
                ID(k) = n
            End If
        Next k

        ' SortedNameS is widened to the full node count after ranking; the slots past the listed
        ' nodes hold no name.
        ReDim Preserve SortedNameS(BDT.Node.n)

    End Sub

    Public Sub UseMNodeNames(ByRef ID() As Integer, ByRef SortedNameS() As String, _
            Optional ByVal ForExport As Boolean = False)

        Dim k As Integer
        Dim NameS(-1) As String
        Dim n As Integer
        Dim SavBDT As TypeBDT = New TypeBDT()
        Dim SavSLV As TypeSLV = New TypeSLV
        Dim AutoModeBak As Boolean
        Dim SolveRes As Integer
        Dim SavAutoMode As Boolean

        ' BDT, SLV and the auto mode are saved here and restored at WrapUp on every exit path,
        ' including errors, so the trial solve below leaves them as they were; only G_MNodeList
        ' carries its result forward.
        SavBDT = CType(CloneObj(BDT), TypeBDT)
        SavSLV = CType(CloneObj(SLV), TypeSLV)
        SavAutoMode = TSK.AutoMode

        ReDim ID(0)
        ReDim SortedNameS(0)
        On Error GoTo WrapUp

        ' In this case all variables in imbalances are exported
        CursorWait2Current()

        ' An empty slot 0 marks the imbalance node list as not built yet; once the list is built,
        ' slot 0 holds its count as text and later calls reuse the list.
        If G_MNodeList(0) = "" Then

            BDT.Solved = False
            BDT.BasicSI = False

            ClearOutputArrays()
            CloseStraps()  ' To activate all embedded input variables 
            BasicUnitFactors(BDT.U.Flow, BDT.U.Conc, BDT.U.Temp, BDT.U.Pres, _
                BDT.U.Wetn, BDT.U.Heat, BDT.U.Leng, BDT.U.Dens, BDT.U.Visc, _
                BDT.U.Volu, BDT.U.Spen)
            If Not RunPreprocess() Then GoTo WrapUp
            'Checking stream inventory may not be strictly necessary, as stream
            'Inventory is modified as needed in solver
            BDT.StockFact = GetStockFact(BDT.BalTime1)
            AutoModeBak = TSK.AutoMode
            'We must always check the stream inventory
            TSK.AutoMode = True
            If Not StreamsAdded(0, Nothing, Nothing, Nothing) Then GoTo WrapUp
            TSK.AutoMode = AutoModeBak
            uFactMF *= BDT.StockFact
            uFactHF *= BDT.StockFact
            'To enter new units in system units
            If Not UnitsBDT(True, True) Then GoTo WrapUp
            ' Only one iteration is run, and G_NoSaving is set to True for the duration of Solve;
            ' AutoModeBak is reused to hold its previous value.
            SLV.SQPD = 0
            SLV.IterMax = 1
            SLV.IterTwice = 0
            AutoModeBak = G_NoSaving
            G_NoSaving = True
            SolveRes = Solve(0)
            G_NoSaving = AutoModeBak
            ' A failed solve jumps to WrapUp with slot 0 still empty, so the next call tries
            ' again.
            If SolveRes <> 0 Then GoTo WrapUp
            BDT.Solved = True
            BDT.BasicSI = True
            CloseStraps()  'Fix possible straps that have weak constraint now
            SwapVirtValues()
            ReDim G_MNodeList(0)
            G_MNodeList(0) = ""
            ' With no nodes or no streams, slot 0 stays empty, so the list is rebuilt on every
            ' call.
            If BDT.Node.n > 0 And BDT.Strm.n > 0 Then
                SuspImbalances("", False, G_MNodeList)
                G_MNodeList(0) = UBound(G_MNodeList).ToString
            End If
        End If
        ' Names are taken in list order and empty entries are skipped; unlike the other routines
        ' the names are not sorted, and ID(k) = k.
        ReDim NameS(UBound(G_MNodeList))
        n = 0
        For k = 1 To UBound(G_MNodeList)
            If G_MNodeList(k) <> "" Then
                n = n + 1
                NameS(n) = G_MNodeList(k)
            End If
        Next k

        ReDim Preserve NameS(n)
        ReDim SortedNameS(n)
        ReDim ID(n)
        If n = 0 Then GoTo WrapUp

        For k = 1 To n
            ID(k) = k
            SortedNameS(k) = NameS(k)
        Next k
WrapUp:
        CursorDefault2Current()
        TSK.AutoMode = SavAutoMode
        BDT = CType(CloneObj(SavBDT), TypeBDT)
        SLV = CType(CloneObj(SavSLV), TypeSLV)

    End Sub

    ''' <summary>
    ''' Returns the entry count for each type index used by VariableList, and an Idx outside 0 to 15
    ''' returns 0. Cases 15 and 16 give the full node count, which can exceed the number of nodes
    ''' that UseNodeNames or UseMNodeNames actually list.
    ''' </summary>
    Public Function GetMaxIdx(ByVal Idx As Integer) As Integer

        Select Case Idx + 1
            Case 1
                GetMaxIdx = BDT.Strm.n - BDT.nEnS - BDT.nStS
            Case 2
                GetMaxIdx = BDT.Strm.n - BDT.nEnS
            Case 3
                GetMaxIdx = BDT.nEnS
            Case 4
                GetMaxIdx = BDT.T.n
            Case 5
                GetMaxIdx = BDT.P.n
            Case 6
                GetMaxIdx = BDT.X.n
            Case 7
                GetMaxIdx = BDT.Eps.n
            Case 8
                GetMaxIdx = BDT.A.n
            Case 9
                GetMaxIdx = BDT.Exch.n
            Case 10
                GetMaxIdx = BDT.Exch.n
            Case 11
                GetMaxIdx = GetQminCount()
            Case 12
                GetMaxIdx = BDT.Group.n
            Case 13
                GetMaxIdx = BDT.nStS
            Case 14
                GetMaxIdx = BDT.RNode.n
            Case 15
                GetMaxIdx = BDT.Node.n
            Case 16
                GetMaxIdx = BDT.Node.n
        End Select

    End Function

    ''' <summary>
    ''' Allocates fresh export arrays with time rows 0 to lngTimeSpan and variable columns 0 to
    ''' lngCount, discarding any earlier content.
    ''' </summary>
    Public Sub DimExcArrays(ByVal lngTimeSpan As Integer, ByVal lngCount As Integer, _
        ByRef utpEX As TypeEX)

        ReDim utpEX.DTM1(lngTimeSpan, lngCount)
        ReDim utpEX.ValT(lngTimeSpan)
        ReDim utpEX.ArrM(lngTimeSpan, lngCount)
        ReDim utpEX.ArrR(lngTimeSpan, lngCount)

    End Sub

    Public Sub RedimExcArrays(ByVal lngTimeSpan As Integer, ByVal lngCount As Integer, _
            ByRef utpEX As TypeEX)

        ReDim Preserve utpEX.ValT(lngTimeSpan)
        ' VB's ReDim Preserve can only change the last dimension, and here the first dimension is
        ' time, so the 2-D arrays are resized through the helper routines.
        RedimPreserve2(utpEX.DTM1, lngTimeSpan, lngCount)
        RedimPreserveStr2(utpEX.ArrM, lngTimeSpan, lngCount)
        RedimPreserveStr2(utpEX.ArrR, lngTimeSpan, lngCount)

    End Sub

    Public Sub SynchExcArrays(ByVal InitDate As Date, ByRef utpEX As TypeEX)

        'In case some time has no value for variables in the array, this subroutine
        'eliminates it. Time instants in history are synchronized for all variables. If
        'a variable has no value for a time instant, all columns (quality and value) contain an
        'empty string

        Dim i As Integer, j As Integer
        Dim n As Integer

        Dim VectorIdx As Integer
        Dim CrTime As Integer

        n = 0

        ' ____For all variables_____
        For j = 1 To UBound(utpEX.DTM1, 2)

            ' VectorIdx starts at 0 for each column, so if no row is dated at or after InitDate
            ' the clearing loop below runs zero times.
            VectorIdx = 0

            ' Walking rows from last to first means values only move to rows that have already
            ' been visited, so no unprocessed row is overwritten.
            For i = UBound(utpEX.ValT) To 0 Step -1

                ' ____For all negative time instants, from the last one to the first one_____
                If InitDate <= utpEX.DTM1(i, j) Then
                    ' CrTime is the whole number of minutes since InitDate and is looked up among
                    ' the offsets in ValT. For example, with ValT = {0, 10, 20, 30}, a value in
                    ' row 1 stamped 30 minutes after InitDate is copied to row 3 when GetVectorIdx
                    ' returns 3.
                    CrTime = CInt(DateDiff("n", InitDate, utpEX.DTM1(i, j)))
                    ' ____look for the last no-null value_____
                    VectorIdx = GetVectorIdx(0, CrTime, utpEX.ValT)
                    If VectorIdx >= i Then
                        utpEX.ArrM(VectorIdx, j) = utpEX.ArrM(i, j)
                        utpEX.ArrR(VectorIdx, j) = utpEX.ArrR(i, j)
                        If n < VectorIdx Then n = VectorIdx
                    End If
                End If
            Next i

            ' ____and sets to null all positions after (Steady state)_____
            For i = VectorIdx - 1 To 0 Step -1
                utpEX.ArrM(i, j) = vbNullString
                utpEX.ArrR(i, j) = vbNullString
            Next i

        Next j

        ' n is the highest row any value moved to; ValT is cut to rows 0 to n, while ArrM and ArrR
        ' keep their size.
        If n >= 0 Then
            ReDim Preserve utpEX.ValT(n)
        End If

    End Sub

    Public Sub ExportInfo(ByVal Idx As Integer, ByRef QTP As String, ByRef MUT As String)

        ' This sub receives index to variable type in a form, variable type itself, and measurement unit
        ' A value of *  (instead of blank) is returned in QTP, if measurement units are not required

        With EX

            ' QTP gets a message text and MUT the task unit for the type, and case 12 returns *
            ' for both; an Idx outside 0 to 14 leaves both unchanged.
            Select Case Idx + 1
                Case 1
                    QTP = Msg(187, -1)
                    MUT = GetTaskUnit(tabMFlows, True)
                Case 2
                    QTP = Msg(188, -1)
                    MUT = GetTaskUnit("C", True)
                Case 3
                    QTP = Msg(221, -1)
                    MUT = GetTaskUnit(tabHFlows, True)
                Case 4
                    QTP = Msg(134, -1)
                    MUT = GetTaskUnit("T", True)
                Case 5
                    QTP = Msg(135, -1)
                    MUT = GetTaskUnit("P", True)
                Case 6
                    QTP = Msg(136, -1)
                    MUT = GetTaskUnit("X", True)
                Case 7
                    QTP = Msg(191, -1)
                    MUT = GetTaskUnit(tabRougs, True)
                Case 8
                    QTP = Msg(247, -1)
                    MUT = GetTaskUnit("V", True)
                Case 9
                    QTP = Msg(1583, -1)
                    MUT = GetTaskUnit("HTC", True)
                Case 10
                    QTP = Msg(193, -1)
                    MUT = GetTaskUnit("Q", True)
                Case 11
                    QTP = Msg(1585, -1)
                    MUT = GetTaskUnit(tabQMin, True)
                Case 12
                    QTP = "*"
                    MUT = "*"
                Case 13
                    QTP = Msg(1805, -1)
                    MUT = GetTaskUnit("M", True)
                Case 14
                    QTP = Msg(2019, -1)
                    MUT = GetTaskUnit(tabRExtent, True)
                Case 15
                    QTP = Msg(2080, -1)
                    MUT = GetTaskUnit(tabMFlows, True)
            End Select

            ' NmC of EX is cleared on every call, whatever Idx is.
            .NmC = ""

        End With

    End Sub

    ''' <summary>
    ''' Returns the measured and result sheet names for a type; an empty TabM means the type has
    ''' only a result sheet, and an Idx outside 0 to 14 leaves both unchanged.
    ''' </summary>
    Public Sub NameExportSheets(ByVal Idx As Integer, ByRef TabM As String, ByRef TabR As String)

        ' IDX is a variable type index, with one difference: there is variable Qmin equations
        ' after variable Qmins (IDX = 12)

        Select Case Idx + 1
            Case 1
                TabM = "MF_M" : TabR = "MF_R"
            Case 2
                TabM = "C_M" : TabR = "C_R"
            Case 3
                TabM = "HF_M" : TabR = "HF_R"
            Case 4
                TabM = "T_M" : TabR = "T_R"
            Case 5
                TabM = "P_M" : TabR = "P_R"
            Case 6
                TabM = "X_M" : TabR = "X_R"
            Case 7
                TabM = "EPS_M" : TabR = "EPS_R"
            Case 8
                TabM = "V_M" : TabR = "V_R"
            Case 9
                TabM = "" : TabR = "E_HTC_R"
            Case 10
                TabM = "" : TabR = "E_Q_R"
            Case 11
                TabM = "" : TabR = "QMIN_R"
                'Generic flows
            Case 12
                TabM = "G_M" : TabR = "G_R"
                'Generic measurements
            Case 13
                TabM = "M_M" : TabR = "M_R"
            Case 14
                TabM = "" : TabR = "RE_R"
            Case 15
                TabM = "IMB_M" : TabR = "IMB_R"
        End Select


    End Sub

    Public Sub ReadHistDates()

        Dim k As Integer
        Dim n As Integer
        Dim SQL1 As String = ""
        Dim RecordsAffected As Integer


        ' The DHCR arrays are reset to a single unused slot 0, which is what callers see when the
        ' query returns no rows.
        ReDim DHCR.DT(0)
        ReDim DHCR.TM(0)
        ReDim DHCR.RM(0)

        SQL1 = GetHistDatesSQL()
        HDB.Dst = GetHistSnap(SQL1, RecordsAffected)

        If RecordsAffected > 0 Then

            Dim ResultSet(,) As String = New String(-1, -1) {}

            ReadAllCols(HDB.Dst, ResultSet)

            ' ResultSet rows start at 0 while DHCR entries start at 1, hence the k - 1 below.
            n = ResultSet.GetUpperBound(0) + 1

            ReDim DHCR.TM(n), DHCR.DT(n), DHCR.RM(n)

            For k = 1 To n
                DHCR.TM(k) = CType(ResultSet(k - 1, 0), Date)
                DHCR.RM(k) = ResultSet(k - 1, 1)
                ' When BalStep equals 1440, only the date is shown, followed by a fixed 00:00.
                If BDT.BalStep = 1440 Then
                    DHCR.DT(k) = GetAppDate(DHCR.TM(k)) & " 00:00"
                Else
                    DHCR.DT(k) = GetAppDateTimeShort(DHCR.TM(k), False)
                End If
                ' The remark code maps as follows: -1 gives message 2125, any other value up to 1
                ' gives an empty remark, and anything above 1 gives message 543. For example, 0
                ' and 1 both give an empty remark, as does text that Val reads as 0.
                If Val(PutDot(DHCR.RM(k))) = -1 Then
                    DHCR.RM(k) = Msg(2125, -1)
                ElseIf Val(PutDot(DHCR.RM(k))) <= 1 Then
                    DHCR.RM(k) = ""
                Else
                    DHCR.RM(k) = Msg(543, -1)
                End If
            Next
        End If
        ' The record set is released once it has been read.
        HDB.Dst = Nothing

    End Sub

    Public Sub DelHistTimeStamp(ByVal DTM1 As Date, ByRef Success As Boolean)

        Dim J As Integer
        Dim SQL3 As String
        Dim Tab As String
        Dim HistTabs() As Object = {G_Hist2}

        ' HistTabs holds only G_Hist2 here; Success keeps the result of the last statement run,
        ' which is the one for index 0.
        For J = UBound(HistTabs) To 0 Step -1
            Tab = CStr(HistTabs(J))
            SQL3 = GetDeleteHistTimeSQL(DTM1, HTab(Tab))
            Success = ExecuteDML(HDB.Ole, SQL3, False)
        Next J

    End Sub

    Public Sub DeleteHistVarValue(ByVal QTP As String, ByVal QID As Integer, ByVal QID2 As Integer, ByVal DTM1 As Date)

        'This routine erases all points in history for variables validated in a previous task for submodels

        Dim SQL3 As String

        ' UDE values are left alone. Component and imbalance deletes pass both IDs, and for
        ' reaction extents with QID2 = 0 the single ID moves to the second slot with 0 in the
        ' first; every other type deletes by QID only and ignores QID2.
        Select Case QTP
            Case "UDE"
                Exit Sub
            Case "C"
                SQL3 = GetDeleteHistCompSQL2(QTP, QID, QID2, HTab(G_Hist2), DTM1)
            Case tabRExtent
                If QID2 = 0 Then
                    SQL3 = GetDeleteHistCompSQL2(QTP, 0, QID, HTab(G_Hist2), DTM1)
                Else
                    SQL3 = GetDeleteHistCompSQL2(QTP, QID, QID2, HTab(G_Hist2), DTM1)
                End If
            Case tabImbal
                SQL3 = GetDeleteHistCompSQL2(QTP, QID, QID2, HTab(G_Hist2), DTM1)
            Case Else
                SQL3 = GetDeleteHistVarSQL2(QTP, QID, HTab(G_Hist2), DTM1)
        End Select

        If ExecuteDML(HDB.Ole, SQL3, True) Then
            'This is only used i.e. in Export results to Spreadsheets
            'when variables validated in a previous task are eliminated

        End If

    End Sub

End Module
End Namespace
