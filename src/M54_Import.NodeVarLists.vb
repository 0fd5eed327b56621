' Builds the list of variable IDs linked to a node or an exchanger for a given type code, and
' looks up a variable's import reference and absolute error. NodeVarList and ExchVarList mark each
' referenced index in a scratch integer vector by storing the index in its own slot. CondenseVect
' then packs the marked slots, so duplicates collapse and the indices come out in ascending order.
' The callers map those indices to IDs from BDT and can sort the result with SortAndOrderVector.
' All the lists use slot 0 as unused, so an empty result has upper bound 0.
Namespace Torlafen.Net
Partial Module M54_Import

    ''' <summary>
    ''' Fills Unique from index 1 with the IDs of the VarTP variables tied to node NodePos. An
    ''' unknown code, or an RE or IMB case that fails its check, leaves only slot 0.
    ''' </summary>
    Public Sub NodeVarList(ByVal NodePos As Integer, ByVal VarTP As String, ByRef Unique As String(), Optional ByVal ToSort As Boolean = True)
        Dim i, ISP, ISL, Pos, NodeA As Integer, IVect() As Integer
        ReDim Unique(0), IVect(0)
        Select Case VarTP
            Case "S"
                ' Stream IDs are copied straight from the node's InS entries, with Abs dropping
                ' the sign of each entry. Duplicates are kept, and ISP = -1 skips the condense
                ' step.
                ReDim Unique(BDT.Node.nInS(NodePos))
                For i = 1 To BDT.Node.nInS(NodePos)
                    Pos = Math.Abs(BDT.Node.InS(NodePos, i))
                    Unique(i) = BDT.Strm.ID(Pos)
                Next i
                ISP = -1
            Case "T" : ReDim IVect(BDT.T.n) : ISP = 1
            ' The node's own pressure index is marked first, so it appears even when the node has
            ' no HNode entry.
            Case "P" : ReDim IVect(BDT.P.n) : IVect(BDT.Node.Pres(NodePos)) = BDT.Node.Pres(NodePos) : ISP = 2
            Case "X" : ReDim IVect(BDT.X.n) : ISP = 3
            Case "RE"
                ' RE gives the node's own ID only when GetRNodePos finds an entry for it and that
                ' entry's InvR is not 1.
                NodeA = GetRNodePos(BDT.Node.ID(NodePos))
                If NodeA = 0 Then Exit Sub
                If BDT.RNode.InvR(NodeA) = 1 Then Exit Sub
                ReDim Unique(1)
                Unique(1) = BDT.Node.ID(NodePos)
                ISP = 0
            Case "IMB"
                ' IMB gives the node's own ID only when FirstNonEnStrm returns a nonzero value.
                If FirstNonEnStrm(NodePos, 0) = 0 Then Exit Sub
                ReDim Unique(1)
                Unique(1) = BDT.Node.ID(NodePos)
                ISP = 0
            Case Else
                Exit Sub
        End Select
        If ISP > 0 Then
            ' ISP is the third index of HNode.Func (1 for T, 2 for P, 3 for X). For example,
            ' entries 4, 2, 4 set IVect(2)=2 and IVect(4)=4, which condense to {2,4}. A zero entry
            ' lands in slot 0, which CondenseVect ignores.
            ISL = GetHNodePos(BDT.Node.ID(NodePos))
            If ISL > 0 Then
                For i = 1 To BDT.Node.nInS(NodePos)
                    IVect(BDT.HNode.Func(ISL, i, ISP)) = BDT.HNode.Func(ISL, i, ISP)
                Next i
            End If
            CondenseVect(IVect)
            ReDim Unique(UBound(IVect))
            For i = 1 To UBound(IVect)
                Select Case VarTP
                    Case "T" : Unique(i) = BDT.T.ID(IVect(i))
                    Case "P" : Unique(i) = BDT.P.ID(IVect(i))
                    Case "X" : Unique(i) = BDT.X.ID(IVect(i))
                End Select
            Next i
        End If
        ' Sorting is skipped when ToSort is False or the list is empty.
        If Not ToSort Or UBound(Unique) = 0 Then Exit Sub
        Call SortAndOrderVector(1, Unique)
    End Sub

    ''' <summary>
    ''' Works like NodeVarList, but for exchanger ExchPos. S gives the HS and CS stream IDs, while Q
    ''' and HTC give the exchanger's own ID. T, P and X collect the four HI, HO, CI and CO indices
    ''' of that type.
    ''' </summary>
    Public Sub ExchVarList(ByVal ExchPos As Integer, ByVal VarTP As String, ByRef Unique As String(), Optional ByVal ToSort As Boolean = True)
        Dim i As Integer, ISP As Integer, IVect() As Integer
        ReDim Unique(0), IVect(0)
        Select Case VarTP
            Case "S"
                ReDim Unique(2)
                Unique(1) = BDT.Strm.ID(BDT.Exch.HS(ExchPos))
                Unique(2) = BDT.Strm.ID(BDT.Exch.CS(ExchPos))
                ISP = 0

            Case "Q", "HTC"
                ReDim Unique(1)
                Unique(1) = BDT.Exch.ID(ExchPos)
                ISP = 0
            Case "T" : ReDim IVect(BDT.T.n) : ISP = 1
            Case "P" : ReDim IVect(BDT.P.n) : ISP = 2
            Case "X" : ReDim IVect(BDT.X.n) : ISP = 3
            Case Else
                Exit Sub
        End Select
        If ISP > 0 Then
            ' If HI and CI both hold 3 and HO and CO both hold 5, the list ends as {3,5}.
            IVect(BDT.Exch.HI(ExchPos, ISP)) = BDT.Exch.HI(ExchPos, ISP)
            IVect(BDT.Exch.HO(ExchPos, ISP)) = BDT.Exch.HO(ExchPos, ISP)
            IVect(BDT.Exch.CI(ExchPos, ISP)) = BDT.Exch.CI(ExchPos, ISP)
            IVect(BDT.Exch.CO(ExchPos, ISP)) = BDT.Exch.CO(ExchPos, ISP)
            CondenseVect(IVect)
            ReDim Unique(UBound(IVect))
            For i = 1 To UBound(IVect)
                Select Case VarTP
                    Case "T" : Unique(i) = BDT.T.ID(IVect(i))
                    Case "P" : Unique(i) = BDT.P.ID(IVect(i))
                    Case "X" : Unique(i) = BDT.X.ID(IVect(i))
                End Select
            Next i
        End If
        If Not ToSort Or UBound(Unique) = 0 Then Exit Sub
        Call SortAndOrderVector(1, Unique)
    End Sub

    ''' <summary>
    ''' Moves each positive entry from index 1 onward down to the next free slot, keeping their
    ''' order, then shrinks the array to that count. Slot 0 is never read. For example, {0,0,7,0,2}
    ''' becomes {0,7,2}.
    ''' </summary>
    Public Sub CondenseVect(ByRef intPos() As Integer)
        Dim i As Integer, Count As Integer
        Count = 0
        For i = 1 To UBound(intPos)
            If intPos(i) > 0 Then
                Count += 1
                intPos(Count) = intPos(i)
            End If
        Next i
        ReDim Preserve intPos(Count)
    End Sub


    'Other
    Public Sub AnalImpRef(ByVal VarTP As String, ByVal Idx As Integer, ByVal IdxC As Integer, ByRef strSrcID As String, _
            ByRef strTag As String, ByRef strUnit As String, _
            ByRef strMinVal As String, ByRef strLastVal As String, ByRef strMasterTag As String)

        ' Clears every output, then unpacks the variable's stored import reference into them,
        ' using the variable's unit as the base unit. C takes its unit from GetVarUnit("C", 0) and
        ' finds its reference through BDT.MS(Idx) and component IdxC. E, Q, HTC, NR, RE and IMB
        ' have no stored reference, so they only return the unit.
        Dim strBaseUnit As String
        strSrcID = ""
        strTag = ""
        strUnit = ""
        strMinVal = ""
        strLastVal = ""
        strMasterTag = ""
        strBaseUnit = GetVarUnit(VarTP, Idx)

        Select Case VarTP
            Case "S", "MF", "HF", "M"
                IMP_Unpack(BDT.Strm.ImpRef(Idx), strBaseUnit, strSrcID, strTag, strUnit, strMinVal, strLastVal, strMasterTag, False)
            Case "C"
                strBaseUnit = GetVarUnit("C", 0)
                IMP_Unpack(BDT.C.ImpRef(BDT.MS(Idx), IdxC), strBaseUnit, strSrcID, strTag, strUnit, strMinVal, strLastVal, strMasterTag, False)
            Case "T"
                IMP_Unpack(BDT.T.ImpRef(Idx), strBaseUnit, strSrcID, strTag, strUnit, strMinVal, strLastVal, strMasterTag, False)
            Case "P"
                IMP_Unpack(BDT.P.ImpRef(Idx), strBaseUnit, strSrcID, strTag, strUnit, strMinVal, strLastVal, strMasterTag, False)
            Case "X"
                IMP_Unpack(BDT.X.ImpRef(Idx), strBaseUnit, strSrcID, strTag, strUnit, strMinVal, strLastVal, strMasterTag, False)
            Case "EPS"
                IMP_Unpack(BDT.Eps.ImpRef(Idx), strBaseUnit, strSrcID, strTag, strUnit, strMinVal, strLastVal, strMasterTag, False)
            Case "V"
                IMP_Unpack(BDT.A.ImpRef(Idx), strBaseUnit, strSrcID, strTag, strUnit, strMinVal, strLastVal, strMasterTag, False)
            Case "E", "Q"
                strTag = "" : strUnit = strBaseUnit
            Case "HTC"
                strTag = "" : strUnit = strBaseUnit
            Case "NR", "RE"
                strTag = "" : strUnit = strBaseUnit
            Case "IMB"
                strTag = "" : strUnit = strBaseUnit
            Case Else
        End Select

    End Sub
    ''' <summary>
    ''' Returns the stored absolute error for the types that have one, indexed as in AnalImpRef,
    ''' with C going through BDT.MS(Idx) and Idx2. Every other code, including an unknown one,
    ''' returns 0.
    ''' </summary>
    Public Function GetVarAErr(ByVal VarTP As String, ByVal Idx As Integer, Optional ByVal Idx2 As Integer = 0) As Double
        Select Case VarTP
            Case "S", "MF", "HF", "M" : GetVarAErr = BDT.Strm.AbsErr(Idx)
            Case "C" : GetVarAErr = BDT.C.AbsErr(BDT.MS(Idx), Idx2)
            Case "T" : GetVarAErr = BDT.T.AbsErr(Idx)
            Case "P" : GetVarAErr = BDT.P.AbsErr(Idx)
            Case "X" : GetVarAErr = BDT.X.AbsErr(Idx)
            Case "EPS" : GetVarAErr = BDT.Eps.AbsErr(Idx)
            Case "V" : GetVarAErr = BDT.A.AbsErr(Idx)
            Case "QMIN" : GetVarAErr = 0.0#
            Case "E", "Q" : GetVarAErr = 0.0#
            Case "HTC" : GetVarAErr = 0.0#
            Case "NR", "RE" : GetVarAErr = 0.0#
            Case "IMB" : GetVarAErr = 0.0#
            Case Else : GetVarAErr = 0.0#
        End Select
    End Function

End Module
End Namespace
