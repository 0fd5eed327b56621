' Adds, removes and renumbers entries in the shared BDT and GUI tables, which keep one parallel
' array per property, all indexed by 1-based position. Additions raise a count, call UpdateArrays,
' then fill the new last row. Deletions first drop history items, then shift each following row
' down by one, fix every index stored elsewhere that pointed past the removed row, and only then
' lower the count and call UpdateArrays. Heat nodes keep four values per in-stream slot in
' BDT.HNode.Func, and these must be shifted or cleared whenever a node's in-stream list changes.
' Helpers also fill a display grid, handle equations and delete task files.
Option Explicit On
Imports System.IO
Imports System.Windows.Forms.DataVisualization.Charting

Namespace Torlafen.Net
Partial Module M05_Common


    '---------------------------------------------------------------------
    Public Sub AddIStream(ByVal NodePos As Integer, ByVal StrmPos As Integer _
                        , ByRef PrevInS(,) As Integer)
        ' Rebuilds a heat node's per-slot Func rows after its in-stream list has changed.
        ' PrevInS(NodePos, ...) holds the node's old in-stream list, and a 0 entry ends it.
        Dim IInS As Integer, SNodePos As Integer, HNodePos As Integer
        Dim II As Integer, JPrevInS As Integer, ActInS As Integer

        ' Nodes that are not heat nodes have no Func rows, so nothing happens for them. Otherwise
        ' HNodePos, as set by IsHeatNode, is the Func row used below.
        If IsHeatNode(NodePos, HNodePos) Then
            IInS = GetIStrmPos(BDT.Strm.ID(StrmPos), NodePos)

            SNodePos = HNodePos
            ' The clone keeps the old slot layout, so every copy below reads pre-change values
            ' even after earlier slots of BDT.HNode have been overwritten.
            Dim TempHNode As TypeHNode = CloneObj(BDT.HNode)
            'copy all Funktions - first shift; second equal to previous

            For ActInS = 1 To BDT.Node.nInS(NodePos)
                ' find the same stream in PreviousNode
                JPrevInS = Math.Abs(BDT.Node.InS(NodePos, ActInS))
                ' Example: old list [5, -7] and new list [5, 9, -7]. Stream 5 copies old slot 1 to
                ' slot 1, and stream 7 copies old slot 2 to slot 3. Stream 9 matches nothing here
                ' and is cleared after the loop. Signs are ignored when matching.
                For II = 1 To UBound(PrevInS, 2)
                    ' first is in still existing, II is previous position in Stream
                    If PrevInS(NodePos, II) = 0 Then Exit For

                    If JPrevInS = Math.Abs(PrevInS(NodePos, II)) Then
                        'equal
                        If BDT.EnS(JPrevInS) = 0 Then

                            BDT.HNode.Func(SNodePos, ActInS, 0) = TempHNode.Func(SNodePos, II, 0)
                            BDT.HNode.Func(SNodePos, ActInS, 1) = TempHNode.Func(SNodePos, II, 1)
                            BDT.HNode.Func(SNodePos, ActInS, 2) = TempHNode.Func(SNodePos, II, 2)
                            BDT.HNode.Func(SNodePos, ActInS, 3) = TempHNode.Func(SNodePos, II, 3)
                        Else
                            ' A stream whose EnS flag is set gets a zeroed slot instead of the old
                            ' values.
                            BDT.HNode.Func(SNodePos, ActInS, 0) = 0
                            BDT.HNode.Func(SNodePos, ActInS, 1) = 0
                            BDT.HNode.Func(SNodePos, ActInS, 2) = 0
                            BDT.HNode.Func(SNodePos, ActInS, 3) = 0
                        End If
                        Exit For
                    End If

                Next II
            Next ActInS
            ' set new input-stream-function to 0, but that was not in prev list
            ActInS = IInS
            ' IInS was looked up before the loop, so the newly added stream's slot is always
            ' cleared, even if the loop wrote to it.
            BDT.HNode.Func(SNodePos, ActInS, 0) = 0
            BDT.HNode.Func(SNodePos, ActInS, 1) = 0
            BDT.HNode.Func(SNodePos, ActInS, 2) = 0
            BDT.HNode.Func(SNodePos, ActInS, 3) = 0
        End If

    End Sub

    '--------------------------------------------------------------------------------
    Public Sub DelStream(ByVal StrmPos As Integer)
        Dim I As Integer, II As Integer
        Dim NodePos As Integer

        ' History is removed while StrmPos still names the stream that is being deleted.
        DelHistoryItem("S", StrmPos, StrmPos)

        'delete In-stream
        NodePos = GetVectorIdx(1, BDT.Node.ID(BDT.SN1(StrmPos)), BDT.Node.ID)
        ' Both end nodes are handled before the arrays shift, because DelIStream looks the stream
        ' up by BDT.Strm.ID(StrmPos). Each node position is found by searching for the node's ID.
        DelIStream(NodePos, StrmPos)

        NodePos = GetVectorIdx(1, BDT.Node.ID(BDT.SN2(StrmPos)), BDT.Node.ID)
        DelIStream(NodePos, StrmPos)
        'renumber

        If BDT.EnS(StrmPos) = 1 Then BDT.nEnS -= 1
        ' The counters are lowered from the deleted stream's own flags before the shift below
        ' overwrites them.
        If BDT.StS(StrmPos) = 1 Then BDT.nStS -= 1
        If BDT.HyS(StrmPos) = 1 Then BDT.nHyS -= 1

        ' Moves every stream-indexed array down one row, from StrmPos up to n-1. The last row
        ' keeps its old copy until BDT.Strm.n is lowered further down.
        For I = StrmPos To BDT.Strm.n - 1
            BDT.Strm.ID(I) = BDT.Strm.ID(I + 1)
            BDT.Strm.Desc(I) = BDT.Strm.Desc(I + 1)
            BDT.Strm.Tp(I) = BDT.Strm.Tp(I + 1)
            BDT.Strm.InV(I) = BDT.Strm.InV(I + 1)
            BDT.Strm.OutV(I) = BDT.Strm.OutV(I + 1)
            BDT.Strm.MErr(I) = BDT.Strm.MErr(I + 1)
            BDT.Strm.AbsErr(I) = BDT.Strm.AbsErr(I + 1)
            BDT.Strm.ImpRef(I) = BDT.Strm.ImpRef(I + 1)
            BDT.Strm.ExpTag(I) = BDT.Strm.ExpTag(I + 1)
            BDT.Strm.OrigSet(I) = BDT.Strm.OrigSet(I + 1)
            BDT.Strm.Comm(I) = BDT.Strm.Comm(I + 1)

            BDT.SN2(I) = BDT.SN2(I + 1)
            BDT.SN1(I) = BDT.SN1(I + 1)

            BDT.SModel(I) = BDT.SModel(I + 1)

            BDT.sTemp(I) = BDT.sTemp(I + 1)
            BDT.SPres(I) = BDT.SPres(I + 1)
            BDT.SWetn(I) = BDT.SWetn(I + 1)

            BDT.AsWater(I) = BDT.AsWater(I + 1)
            BDT.SWater(I) = BDT.SWater(I + 1)
            BDT.SSteam(I) = BDT.SSteam(I + 1)

            BDT.SDiam(I) = BDT.SDiam(I + 1)
            BDT.SDens(I) = BDT.SDens(I + 1)
            BDT.SVisc(I) = BDT.SVisc(I + 1)

            BDT.PrepS(I) = BDT.PrepS(I + 1)
            BDT.ConcBas(I) = BDT.ConcBas(I + 1)
            BDT.FlowBas(I) = BDT.FlowBas(I + 1)
            ' The PrepC rows include index 0, while the BDT.C arrays below start at 1.
            For II = 0 To BDT.C.n
                BDT.PrepC(I, II) = BDT.PrepC(I + 1, II)
            Next
            BDT.EnS(I) = BDT.EnS(I + 1)
            BDT.StS(I) = BDT.StS(I + 1)
            BDT.HyS(I) = BDT.HyS(I + 1)

            BDT.NPump(I) = BDT.NPump(I + 1)
            For II = 0 To 3
                BDT.PPump(I, II) = BDT.PPump(I + 1, II)
            Next

            BDT.LPipe(I) = BDT.LPipe(I + 1)
            BDT.DPipe(I) = BDT.DPipe(I + 1)
            BDT.PRPipe(I) = BDT.PRPipe(I + 1)
            BDT.EpsPipe(I) = BDT.EpsPipe(I + 1)
            BDT.T1Pipe(I) = BDT.T1Pipe(I + 1)
            BDT.T2Pipe(I) = BDT.T2Pipe(I + 1)

            ' Component data is shifted whenever at least one component exists.
            If BDT.C.n >= 1 Then
                For II = 1 To BDT.C.n
                    BDT.C.Tp(I, II) = BDT.C.Tp(I + 1, II)
                    BDT.C.InV(I, II) = BDT.C.InV(I + 1, II)
                    BDT.C.OutV(I, II) = BDT.C.OutV(I + 1, II)
                    BDT.C.MErr(I, II) = BDT.C.MErr(I + 1, II)
                    BDT.C.AbsErr(I, II) = BDT.C.AbsErr(I + 1, II)
                    BDT.C.ImpRef(I, II) = BDT.C.ImpRef(I + 1, II)
                    BDT.C.ExpTag(I, II) = BDT.C.ExpTag(I + 1, II)
                    BDT.C.OrigSet(I, II) = BDT.C.OrigSet(I + 1, II)
                    BDT.C.Comm(I, II) = BDT.C.Comm(I + 1, II)
                Next
            End If

            ' Only the points of row I+1, counted by its own PPL value, are copied. PPL(I) itself
            ' is overwritten afterwards, so the loop bound still reads the successor's count.
            For II = 1 To GUI.PPL(I + 1)
                GUI.X1F(I, II) = GUI.X1F(I + 1, II)
                GUI.Y1F(I, II) = GUI.Y1F(I + 1, II)
                GUI.X2F(I, II) = GUI.X2F(I + 1, II)
                GUI.Y2F(I, II) = GUI.Y2F(I + 1, II)
            Next

            BDT.SColor(I) = BDT.SColor(I + 1)
            GUI.PPL(I) = GUI.PPL(I + 1)
            GUI.SDir(I) = GUI.SDir(I + 1)
            GUI.X1S(I) = GUI.X1S(I + 1)
            GUI.Y1S(I) = GUI.Y1S(I + 1)
        Next I

        For I = 1 To StrmPos - 1      '4.5.39-4
            If BDT.MS(I) <> I Then
                If BDT.MS(I) > StrmPos Then BDT.MS(I) -= 1
            End If
        Next

        For I = StrmPos To BDT.Strm.n - 1
            ' Rows from StrmPos on take their successor's value. A self-reference stays a
            ' self-reference, and any reference past StrmPos drops by one. Example: deleting
            ' stream 3 turns MS(5)=4 into MS(4)=3, and MS(4)=4 into MS(3)=3.
            If BDT.MS(I + 1) = I + 1 Then BDT.MS(I) = I Else _
                If BDT.MS(I + 1) > StrmPos Then BDT.MS(I) = BDT.MS(I + 1) - 1 Else _
                    BDT.MS(I) = BDT.MS(I + 1)
        Next

        CountDependentStreams()

        For I = 1 To BDT.Exch.n
            ' Exchanger stream references past the deleted stream move down by one, so they keep
            ' naming the same streams.
            If BDT.Exch.CS(I) > StrmPos Then BDT.Exch.CS(I) -= 1
            If BDT.Exch.HS(I) > StrmPos Then BDT.Exch.HS(I) -= 1
        Next I

        For I = 1 To BDT.UDE.n
            ' Stream indices inside the equation texts are rewritten by UpdateIndexesUDE.
            BDT.UDE.Body(I) = UpdateIndexesUDE(BDT.UDE.Body(I), "S", StrmPos, 0)
        Next

        For I = 1 To BDT.Group.n
            ' Each group is updated twice: once as a stream list, and once with the position as
            ' text under the "C" kind.
            UpdateIndicesGrp(I, "S", "", "", StrmPos)
            UpdateIndicesGrp(I, "C", Trim(StrmPos.ToString), "", StrmPos)
        Next

        UpdateIndicesImpRef("S", StrmPos, 0)
        ' The count drops only after every reference has been remapped, and UpdateArrays then runs
        ' against the new count.
        BDT.Strm.n -= 1
        UpdateArrays()
        IncidStreams()              '4.5.25-0
        TSK.TaskChanged = True
        ErrBeep()

    End Sub


    '--------------------------------------------------------
    Public Sub DelIStream(ByVal NodePos As Integer, ByVal StrmPos As Integer)
        Dim I As Integer, II As Integer
        Dim SNodePos As Integer

        ' SNodePos, as set by IsHeatNode, is the Func row. Nodes that are not heat nodes carry no
        ' Func rows.
        If IsHeatNode(NodePos, SNodePos) = False Then Exit Sub

        ' II is the stream's 1-based slot in the node's in-stream list, and 0 means it is absent.
        II = GetIStrmPos(BDT.Strm.ID(StrmPos), NodePos)
        If II = 0 Then Exit Sub 'stream not in node

        'delete In-stream
        '   move all In-streams to one position lower
        For I = II To BDT.Node.nInS(NodePos) - 1

            BDT.HNode.Func(SNodePos, I, 0) = BDT.HNode.Func(SNodePos, I + 1, 0)
            BDT.HNode.Func(SNodePos, I, 1) = BDT.HNode.Func(SNodePos, I + 1, 1)
            BDT.HNode.Func(SNodePos, I, 2) = BDT.HNode.Func(SNodePos, I + 1, 2)
            BDT.HNode.Func(SNodePos, I, 3) = BDT.HNode.Func(SNodePos, I + 1, 3)
        Next I

        ' empty the last position
        I = BDT.Node.nInS(NodePos)
        BDT.HNode.Func(SNodePos, I, 0) = 0
        BDT.HNode.Func(SNodePos, I, 1) = 0
        BDT.HNode.Func(SNodePos, I, 2) = 0 'numeric value
        BDT.HNode.Func(SNodePos, I, 3) = 0 'related stream

    End Sub


    ' R-Nodes   R-Nodes    R-Nodes   R-Nodes    R-Nodes 


    '---------------------------------------------------------------------
    Public Sub AddRNode(ByVal NodePos As Integer, ByRef RNodePos As Integer)

        ' Counts first, then UpdateArrays, so that the new last index exists before it is written.
        ' The new position is returned through RNodePos.
        BDT.RNode.n = BDT.RNode.n + 1
        UpdateArrays()

        BDT.RNode.Node(BDT.RNode.n) = NodePos
        BDT.RNode.InvR(BDT.RNode.n) = 0
        BDT.RNode.NR(BDT.RNode.n) = 0
        BDT.RNode.ReH(BDT.RNode.n) = 0
        RNodePos = BDT.RNode.n

    End Sub

    ''' <summary>
    ''' Appends ReacPos after the current last reaction. NR serves as both the count and the index
    ''' of the last entry.
    ''' </summary>
    Public Sub AddRNodeReac(ByVal RNodePos As Integer, ByVal ReacPos As Integer)
        BDT.RNode.NR(RNodePos) += 1
        BDT.RNode.Reac(RNodePos, BDT.RNode.NR(RNodePos)) = ReacPos
    End Sub

    '---------------------------------------------------------------------
    Public Sub DelRNodeReac(ByVal RNodePos As Integer, ByVal NReacPos As Integer)
        ' Removes the NReacPos-th reaction of a reactor node. When none remain, the whole reactor
        ' node is removed.
        Dim I As Integer, NodePos As Integer, ReacPos As Integer

        'empty reactor cannot have reactions
        If BDT.RNode.InvR(RNodePos) = 1 Then Exit Sub

        NodePos = BDT.RNode.Node(RNodePos)
        ReacPos = BDT.RNode.Reac(RNodePos, NReacPos)
        ' History is dropped using the node and reaction positions, read before the list shifts.
        DelHistoryItem("NR", NodePos, ReacPos)

        For I = NReacPos To BDT.RNode.NR(RNodePos) - 1
            BDT.RNode.Reac(RNodePos, I) = BDT.RNode.Reac(RNodePos, I + 1)
        Next I
        ' The freed last entry is cleared before the count drops, so no stale reaction stays
        ' beyond NR.
        BDT.RNode.Reac(RNodePos, BDT.RNode.NR(RNodePos)) = 0
        BDT.RNode.NR(RNodePos) -= 1

        ' DelRNode takes the node position, not the reactor row.
        If BDT.RNode.NR(RNodePos) < 1 Then DelRNode(NodePos)

    End Sub


    '---------------------------------------------------------------------------
    Public Sub NStrms_CurrArray(ByVal NodePos As Integer, ByRef Array2D(,) As String)
        ' Fills a 10-column grid for a node. Column 0 holds the signed stream ID, columns 1-4 the
        ' IDs of the four Func entries, and columns 5-9 the matching descriptions.
        Dim I As Integer, ActInS As Integer, ISgn As Integer
        Dim HNodePos As Integer

        ' Every early exit leaves a single empty row.
        ReDim Array2D(0, 9)

        If BDT.Strm.n = 0 Then Exit Sub
        If BDT.Node.n = 0 Then Exit Sub
        If NodePos = 0 Then Exit Sub
        If NodePos > BDT.Node.n Then Exit Sub

        'NodePos (number of Nodes) <> 0
        If IsHeatNode(NodePos, HNodePos) Then
        End If

        ' The array starts with one row per stream, which bounds the row count. It is trimmed to
        ' the rows actually filled at the end.
        ReDim Array2D(BDT.Strm.n - 1, 9)
        I = -1
        For ActInS = 1 To BDT.Node.nInS(NodePos)
            ISgn = Math.Sign(BDT.Node.InS(NodePos, ActInS))
            If BDT.EnS(Math.Abs(BDT.Node.InS(NodePos, ActInS))) = 0 Then
                I += 1
                ' The sign of the InS entry picks the prefix, for example -7 gives "o" followed by
                ' stream 7's ID.
                Array2D(I, 0) = AddSignToStream(Math.Abs(BDT.Node.InS(NodePos, ActInS)), ISgn)
                Array2D(I, 5) = BDT.Strm.Desc(Math.Abs(BDT.Node.InS(NodePos, ActInS)))
                ' When HNodePos stays 0, only columns 0 and 5 are filled.
                If HNodePos > 0 Then
                    ' A negative Func(…, 0) selects an IHF2 entry by its magnitude, while zero or
                    ' a positive value indexes BDT.F.
                    If BDT.HNode.Func(HNodePos, ActInS, 0) < 0 Then
                        Array2D(I, 1) = IHF2.ID(-BDT.HNode.Func(HNodePos, ActInS, 0))
                        Array2D(I, 6) = IHF2.Desc(-BDT.HNode.Func(HNodePos, ActInS, 0))
                    Else
                        Array2D(I, 1) = BDT.F.ID(BDT.HNode.Func(HNodePos, ActInS, 0))
                        Array2D(I, 6) = BDT.F.Desc(BDT.HNode.Func(HNodePos, ActInS, 0))
                    End If
                    Array2D(I, 2) = BDT.T.ID(BDT.HNode.Func(HNodePos, ActInS, 1))
                    Array2D(I, 3) = BDT.P.ID(BDT.HNode.Func(HNodePos, ActInS, 2))
                    Array2D(I, 4) = BDT.X.ID(BDT.HNode.Func(HNodePos, ActInS, 3))

                    Array2D(I, 7) = BDT.T.Desc(BDT.HNode.Func(HNodePos, ActInS, 1))
                    Array2D(I, 8) = BDT.P.Desc(BDT.HNode.Func(HNodePos, ActInS, 2))
                    Array2D(I, 9) = BDT.X.Desc(BDT.HNode.Func(HNodePos, ActInS, 3))
                End If
            End If
        Next ActInS
        ' With no rows filled, the grid is reset to one empty row. Otherwise it is cut to I+1
        ' rows, and the column count is kept.
        If I < 0 Then ReDim Array2D(0, 9) Else _
            RedimPreserveStr2(Array2D, I, UBound(Array2D, 2))

    End Sub


    ''' <summary>
    ''' Prefixes the stream ID with "i" for a positive sign and "o" for a negative one. A sign of 0
    ''' returns "".
    ''' </summary>
    Public Function AddSignToStream(ByVal StrmPos As Integer, ByVal iSgn As Integer) As String
        Dim InStr As String, OutS As String

        AddSignToStream = ""
        InStr = ""
        OutS = ""
        InStr = "i"
        OutS = "o"

        If iSgn > 0 Then AddSignToStream = InStr & BDT.Strm.ID(StrmPos)
        If iSgn < 0 Then AddSignToStream = OutS & BDT.Strm.ID(StrmPos)

    End Function

    ' H-Function-Override Functions   H-Function-Override Functions

    '---------------------------------------------------------------------
    Public Sub AddHNode(ByVal NodePos As Integer, ByRef HNodePos As Integer)

        ' Follows the same grow-then-fill order as AddRNode. Only the node link is set here, and
        ' the Func rows are left to the callers.
        BDT.HNode.n = BDT.HNode.n + 1
        UpdateArrays()
        BDT.HNode.Node(BDT.HNode.n) = NodePos
        HNodePos = BDT.HNode.n

    End Sub


    ''' <summary>
    ''' For each in-stream slot with EnS = 0, clears Func entries 1-3 that the selected IHF2 entry
    ''' does not use. An entry counts as used when its Coef flag equals 1.
    ''' </summary>
    Public Sub CleanFTPX_Hnode(ByVal HNodePos As Integer)
        Dim I As Integer, FNo As Integer, ActInS As Integer

        If HNodePos < 1 Then Exit Sub
        For I = 1 To BDT.Node.nInS(BDT.HNode.Node(HNodePos))
            ActInS = Math.Abs(BDT.Node.InS(BDT.HNode.Node(HNodePos), I))
            If BDT.EnS(ActInS) = 0 Then
                ' FNo is nonzero only for a negative Func entry 0. Visual Basic's And evaluates
                ' both sides, so Coef(0, …) is read even when FNo is 0.
                If BDT.HNode.Func(HNodePos, I, 0) < 0 Then FNo = -BDT.HNode.Func(HNodePos, I, 0) Else FNo = 0
                If FNo <> 0 And CInt(IHF2.Coef(FNo, 1)) <> 1 Then BDT.HNode.Func(HNodePos, I, 1) = 0
                If CInt(IHF2.Coef(FNo, 2)) <> 1 Then BDT.HNode.Func(HNodePos, I, 2) = 0
                ' Entry 3 survives if either Coef column 3 or column 4 is 1.
                If CInt(IHF2.Coef(FNo, 3)) <> 1 And CInt(IHF2.Coef(FNo, 4)) <> 1 Then BDT.HNode.Func(HNodePos, I, 3) = 0
            End If
        Next I

    End Sub


    ''' <summary>
    ''' Applies the same clearing rule as CleanFTPX_Hnode to each of the four tuples CI, CO, HI and
    ''' HO of one exchanger.
    ''' </summary>
    Public Sub CleanFTPX_Exch(ByVal ExchPos As Integer)
        Dim FNo As Integer

        If BDT.Exch.CI(ExchPos, 0) < 0 Then FNo = -BDT.Exch.CI(ExchPos, 0) Else FNo = 0
        If FNo <> 0 And CInt(IHF2.Coef(FNo, 1)) <> 1 Then BDT.Exch.CI(ExchPos, 1) = 0
        If CInt(IHF2.Coef(FNo, 2)) <> 1 Then BDT.Exch.CI(ExchPos, 2) = 0
        If CInt(IHF2.Coef(FNo, 3)) <> 1 And CInt(IHF2.Coef(FNo, 4)) <> 1 Then BDT.Exch.CI(ExchPos, 3) = 0

        If BDT.Exch.CO(ExchPos, 0) < 0 Then FNo = -BDT.Exch.CO(ExchPos, 0) Else FNo = 0
        If FNo <> 0 And CInt(IHF2.Coef(FNo, 1)) <> 1 Then BDT.Exch.CO(ExchPos, 1) = 0
        If CInt(IHF2.Coef(FNo, 2)) <> 1 Then BDT.Exch.CO(ExchPos, 2) = 0
        If CInt(IHF2.Coef(FNo, 3)) <> 1 And CInt(IHF2.Coef(FNo, 4)) <> 1 Then BDT.Exch.CO(ExchPos, 3) = 0

        If BDT.Exch.HI(ExchPos, 0) < 0 Then FNo = -BDT.Exch.HI(ExchPos, 0) Else FNo = 0
        If FNo <> 0 And CInt(IHF2.Coef(FNo, 1)) <> 1 Then BDT.Exch.HI(ExchPos, 1) = 0
        If CInt(IHF2.Coef(FNo, 2)) <> 1 Then BDT.Exch.HI(ExchPos, 2) = 0
        If CInt(IHF2.Coef(FNo, 3)) <> 1 And CInt(IHF2.Coef(FNo, 4)) <> 1 Then BDT.Exch.HI(ExchPos, 3) = 0

        If BDT.Exch.HO(ExchPos, 0) < 0 Then FNo = -BDT.Exch.HO(ExchPos, 0) Else FNo = 0
        If FNo <> 0 And CInt(IHF2.Coef(FNo, 1)) <> 1 Then BDT.Exch.HO(ExchPos, 1) = 0
        If CInt(IHF2.Coef(FNo, 2)) <> 1 Then BDT.Exch.HO(ExchPos, 2) = 0
        If CInt(IHF2.Coef(FNo, 3)) <> 1 And CInt(IHF2.Coef(FNo, 4)) <> 1 Then BDT.Exch.HO(ExchPos, 3) = 0

    End Sub


    Public Function CheckStateToInteger(ByVal chs As CheckState) As Integer
        ' The default of 2 is also returned for Indeterminate, after a beep.
        CheckStateToInteger = 2
        Select Case chs
            Case CheckState.Checked : CheckStateToInteger = 1
            Case CheckState.Unchecked : CheckStateToInteger = 0
            Case CheckState.Indeterminate
                ErrBeep()
        End Select
    End Function


    '-------------------------------------------------------------------------
    Sub AddEquation(ByVal strName As String, ByVal strDesc As String, ByVal strCode As String, ByVal intInUse As Integer, _
                    ByRef EqPos As Integer)

        ' EqPos stays 0 when the name or code is blank, or when IsLimitReached refuses another
        ' entry. Callers can test for this.
        EqPos = 0
        strName = strName.Trim() : If strName = "" Then Exit Sub
        strCode = strCode.Trim() : If strCode = "" Then Exit Sub

        ' The limit check comes before the count is raised, so a refused add changes nothing.
        If IsLimitReached("UE", 1) Then Exit Sub
        BDT.UDE.n += 1
        UpdateArrays()
        EqPos = BDT.UDE.n
        BDT.UDE.ID(EqPos) = strName
        BDT.UDE.Desc(EqPos) = strDesc
        ' The name and code are stored trimmed, while the description is stored as given.
        BDT.UDE.Body(EqPos) = strCode
        BDT.UDE.Used(EqPos) = intInUse

    End Sub


    '--------------------------------------------------------
    Public Sub UpdateEquation(ByVal strName As String, ByVal strDesc As String, ByVal strCode As String, ByVal intInUse As Integer, _
                              ByRef EqPos As Integer)

        strName = strName.Trim() : If strName = "" Then Exit Sub
        ' Finds the equation by its trimmed name. If none is found, EqPos returns that lookup
        ' result and nothing is written. A blank name leaves EqPos unchanged.
        EqPos = GetVectorIdx(1, strName, BDT.UDE.ID)
        If EqPos <= 0 Then Exit Sub

        'updating BDT.UDE
        BDT.UDE.ID(EqPos) = strName
        BDT.UDE.Desc(EqPos) = strDesc
        BDT.UDE.Body(EqPos) = strCode
        BDT.UDE.Used(EqPos) = intInUse

    End Sub


    '-----------------------------------------------------------------------
    Sub RenameEquation(ByVal PrevID As String, ByVal NewID As String)

        Dim EqPos As Integer
        PrevID = PrevID.Trim() : If PrevID = "" Then Exit Sub
        ' Only PrevID is trimmed for the lookup, and NewID is stored exactly as passed.
        EqPos = GetVectorIdx(1, PrevID, BDT.UDE.ID)
        If EqPos < 1 Then Exit Sub

        BDT.UDE.ID(EqPos) = NewID

    End Sub


    '--------------------------------------------------------
    Public Sub DelEquation(ByVal EqPos As Integer)
        Dim I As Integer
        Dim StrmPos As Integer

        ' History is dropped while EqPos still names the equation being deleted.
        DelHistoryItem("UDE", EqPos, 0)
        'renumber
        For I = EqPos + 1 To BDT.UDE.n
            BDT.UDE.ID(I - 1) = BDT.UDE.ID(I)
            BDT.UDE.Desc(I - 1) = BDT.UDE.Desc(I)
            BDT.UDE.Body(I - 1) = BDT.UDE.Body(I)
            BDT.UDE.Used(I - 1) = BDT.UDE.Used(I)
        Next I

        ' UDE references greater than EqPos drop by one, so they keep their equations. Example:
        ' deleting 3 of 5 turns references 4 and 5 into 3 and 4, while a reference equal to 3 is
        ' left as it is.
        For StrmPos = 1 To BDT.Strm.n
            If BDT.SDens(StrmPos).UDE > EqPos Then BDT.SDens(StrmPos).UDE -= 1
            If BDT.SVisc(StrmPos).UDE > EqPos Then BDT.SVisc(StrmPos).UDE -= 1
            If BDT.PrepS(StrmPos).UDE > EqPos Then BDT.PrepS(StrmPos).UDE -= 1
            For I = 1 To BDT.C.n
                If BDT.PrepC(StrmPos, I).UDE > EqPos Then BDT.PrepC(StrmPos, I).UDE -= 1
            Next
        Next StrmPos

        'delete in all tasks
        For I = 1 To BDT.T.n
            If BDT.PrepT(I).UDE > EqPos Then BDT.PrepT(I).UDE -= 1 'section 5.d
        Next I
        For I = 1 To BDT.P.n
            If BDT.PrepP(I).UDE > EqPos Then BDT.PrepP(I).UDE -= 1
        Next I
        For I = 1 To BDT.X.n
            If BDT.PrepX(I).UDE > EqPos Then BDT.PrepX(I).UDE -= 1
        Next I
        For I = 1 To BDT.Eps.n
            If BDT.PrepEps(I).UDE > EqPos Then BDT.PrepEps(I).UDE -= 1
        Next I

        For I = 1 To BDT.A.n
            If BDT.PrepAux(I).UDE > EqPos Then BDT.PrepAux(I).UDE -= 1
        Next I

        ' Section 5.d -- up to here
        BDT.UDE.n -= 1
        UpdateArrays()
        ErrBeep()
    End Sub

    ''' <summary>
    ''' Deletes every file named JustName with any extension in ThePath. ThePath is concatenated
    ''' directly, so it must end with a separator.
    ''' </summary>
    Public Sub Task_Kill(ByVal ThePath As String, ByVal JustName As String)

        KillMoreFiles(ThePath, JustName & ".*")
        ' Only a name without "@" also removes the "@"-suffixed files that share its name (@V, @W,
        ' @MC and @S).
        If InStr(JustName, "@") = 0 Then
            KillMoreFiles(ThePath, JustName & "@V*.*")
            KillFile(ThePath & JustName & "@W" & ".ACCDB")
            KillFile(ThePath & JustName & "@MC.*")
            KillMoreFiles(ThePath, JustName & "@S*.*")
        End If

    End Sub

End Module
End Namespace
