' Compares the data set held in BDT, which this code reads as shared state rather than a
' parameter, against an earlier copy passed in as BDT_Old, and reports whether anything differs.
' IsBDTChanged first asks GetChangesInStructure for a list of differences, returned in DiffMess.
' It then checks a fixed sequence of sections: header and units, then the repeated entries of each
' kind, then export settings. It stops at the first mismatch and reports the section and indices
' in ErrMess. Along the way it recomputes several derived counts into BDT and calls IncidStreams,
' so a call changes BDT as well as reading it.
Namespace Torlafen.Net
Partial Module M33_Tests

    '''--------------------------------------------------------------------------------
    ''' <summary>
    '''     Does checks to see If the data of BDT has changed respect to BDT_Old</summary>
    ''' <param name="BDT_Old">    
    '''     Old variable to be compared to BDT</param>
    ''' <param name="ErrMess">    
    '''     Error message to be returned </param>
    ''' <returns>   
    '''     True: if BDT has changed 
    '''     False: if BDT is in its original state Or its data has not changed</returns>
    ''' <history>
    ''' 	[05/28/2003]    Created
    ''' </history>
    '''--------------------------------------------------------------------------------
    Public Function IsBDTChanged(ByVal BDT_Old As TypeBDT,
                            Optional ByRef ErrMess As String = "",
                            Optional ByRef DiffMess As String() = Nothing) As Boolean

        ' DiffMess is cleared on entry and then filled by GetChangesInStructure. Only the path
        ' where every check passes clears it again, so every other return hands the caller that
        ' list, including the early return for BDT_Init.
        DiffMess = Nothing

        Dim lErrMess As String
        Dim g As Integer
        Dim Res As Boolean = True
        Dim s As Integer

        ' Unprefixed names refer to top-level members, while the lists below use prefixes such as
        ' "C.", "Strm." or "Node." for nested members. The combined list reaches only the
        ' GetChangesInStructure call, so it shapes DiffMess but never the Boolean result. BalBas,
        ' nHyS, nEnS, nStS and Node.nHyN are in it, yet they are still compared explicitly further
        ' down.
        Dim IgnoredFields As New List(Of String) From {"nViA", "nViX", "nHyS", "nEnS", "nStS", "BalTime1", "BalBas", "StockFact", "EColor", "NColor", "CColor", "SColor", "Vari", "Solved", "BasicSI", "DelRec"}
        Dim IgnoredFieldsComps As New List(Of String) From {"C.n_Old", "C.DtbPos", "C.DtbTp", "C.MW", "C.MwOK", "C.FHeat", "C.FHeatOK", "C.OutV", "C.AbsErr", "C.MolV"}
        Dim IgnoredFieldsStreams As New List(Of String) From {"Strm.n_Old", "Strm.OutV", "Strm.AbsErr"}
        Dim IgnoredFieldsNodes As New List(Of String) From {"Node.n_Old", "Node.nHyN", "Node.NeN", "RNode.n_OLd", "RNode.RExt"}
        Dim IgnoredFieldsExch As New List(Of String) From {"Exch.n_Old", "Exch.QH", "Exch.QC", "Exch.Q", "Exch.LMTD", "Exch.HTC"}
        Dim IgnoredFieldsMeas As New List(Of String) From {"T.n_Old", "T.OutV", "T.AbsErr", "P.n_Old", "P.OutV", "P.AbsErr", "X.n_Old", "X.OutV", "X.AbsErr", "EPS.n_Old", "EPS.OutV", "EPS.AbsErr", "A.n_Old", "A.OutV", "A.AbsErr"}
        Dim IgnoredFieldsOther As New List(Of String) From {"F.n_OLd", "Com.n_OLd", "Reac.n_OLd", "Group.n_OLd"}
        IgnoredFields.AddRange(IgnoredFieldsComps)
        IgnoredFields.AddRange(IgnoredFieldsStreams)
        IgnoredFields.AddRange(IgnoredFieldsNodes)
        IgnoredFields.AddRange(IgnoredFieldsExch)
        IgnoredFields.AddRange(IgnoredFieldsMeas)
        IgnoredFields.AddRange(IgnoredFieldsOther)

        ' The structural diff runs before any other test, so DiffMess is produced even when the
        ' BDT_Init check below returns at once.
        DiffMess = GetChangesInStructure(BDT, BDT_Old, "", SLV.EpsA, IgnoredFields)

        ' ErrMess is cleared before the early return, so the BDT_Init path always returns it
        ' empty.
        ErrMess = ""

        ' When BDT_Old equals BDT_Init by Equals, the result is False without any field being
        ' compared, and DiffMess keeps what GetChangesInStructure returned.
        If BDT_Old.Equals(BDT_Init) Then
            Return False
        End If

        ' From here the return value stays True, so each Exit Function below reports a change, and
        ' only the final lines set False. ErrMess carries the section label, extended inside loops
        ' with " #" and the indices. For example, a mismatch in C.InV at s = 3 and c = 2 returns
        ' "Streams #3/2".
        IsBDTChanged = True
        ' lErrMess keeps the bare section label so each loop pass can rebuild ErrMess with fresh
        ' indices instead of appending to the previous ones.
        lErrMess = "Header and units"
        ErrMess = lErrMess
        If BDT.Desc <> BDT_Old.Desc Then Exit Function
        If BDT.BalBas <> BDT_Old.BalBas Then Exit Function
        If IsDiffStr(BDT.U.Flow, BDT_Old.U.Flow) Then Exit Function
        If IsDiffStr(BDT.U.Mass, BDT_Old.U.Mass) Then Exit Function
        If IsDiffStr(BDT.U.Mole, BDT_Old.U.Mole) Then Exit Function
        If IsDiffStr(BDT.U.Volu, BDT_Old.U.Volu) Then Exit Function
        If IsDiffStr(BDT.U.Cnt, BDT_Old.U.Cnt) Then Exit Function
        If IsDiffStr(BDT.U.Conc, BDT_Old.U.Conc) Then Exit Function
        If IsDiffStr(BDT.U.Temp, BDT_Old.U.Temp) Then Exit Function
        If IsDiffStr(BDT.U.Heat, BDT_Old.U.Heat) Then Exit Function
        If IsDiffStr(BDT.U.Pres, BDT_Old.U.Pres) Then Exit Function
        If IsDiffStr(BDT.U.Leng, BDT_Old.U.Leng) Then Exit Function
        If IsDiffStr(BDT.U.Dens, BDT_Old.U.Dens) Then Exit Function
        If IsDiffStr(BDT.U.Visc, BDT_Old.U.Visc) Then Exit Function
        If IsDiffStr(BDT.U.Spen, BDT_Old.U.Spen) Then Exit Function
        ' Both AtmPres values are narrowed to Single before subtracting, so differences below
        ' Single precision are gone before IsNonZero sees the result.
        If IsNonZero(CSng(BDT.AtmPres) - CSng(BDT_Old.AtmPres)) Then Exit Function
        If BDT.BalStep <> BDT_Old.BalStep Then Exit Function

        lErrMess = "Streams"
        ErrMess = lErrMess
        ' Both counts must match before the loop, which then indexes BDT and BDT_Old with BDT's
        ' count alone. The same count-first step opens each section below.
        If BDT.Strm.n <> BDT_Old.Strm.n Then Exit Function
        If BDT.C.n <> BDT_Old.C.n Then Exit Function
        For s = 1 To BDT.Strm.n
            ErrMess = lErrMess & " #" & CStr(s)
            If BDT.Strm.ID(s) <> BDT_Old.Strm.ID(s) Then Exit Function
            If BDT.Strm.Desc(s) <> BDT_Old.Strm.Desc(s) Then Exit Function
            If IsDiffStr(BDT.Strm.Tp(s), BDT_Old.Strm.Tp(s)) Then Exit Function
            ' Numeric values go through IsNonZero with 5 as the third argument rather than through
            ' <>. The other IsNonZero calls with 5 below follow the same pattern.
            If IsNonZero(BDT.Strm.InV(s), BDT_Old.Strm.InV(s), 5) Then Exit Function
            If IsNonZero(BDT.Strm.MErr(s), BDT_Old.Strm.MErr(s), 5) Then Exit Function
            If BDT.SN1(s) <> BDT_Old.SN1(s) Then Exit Function
            If BDT.SN2(s) <> BDT_Old.SN2(s) Then Exit Function
            If BDT.MS(s) <> BDT_Old.MS(s) Then Exit Function
            ' Both sides are indexed by BDT.MS(s). The MS equality just above makes that the same
            ' index BDT_Old would use.
            If BDT.ConcBas(BDT.MS(s)) <> BDT_Old.ConcBas(BDT.MS(s)) Then Exit Function 'My 04-02-2008
            If BDT.FlowBas(s) <> BDT_Old.FlowBas(s) Then Exit Function
            If BDT.PrepS(s).UDE <> BDT_Old.PrepS(s).UDE Then Exit Function
            If IsNonZero(BDT.SDiam(s).Val, BDT_Old.SDiam(s).Val, 5) Then Exit Function   '05-11-2007
            If BDT.SModel(s).Var <> BDT_Old.SModel(s).Var Then Exit Function
            If BDT.sTemp(s).Var <> BDT_Old.sTemp(s).Var Then Exit Function
            If BDT.sTemp(s).UDE <> BDT_Old.sTemp(s).UDE Then Exit Function
            If BDT.SPres(s).Var <> BDT_Old.SPres(s).Var Then Exit Function
            If BDT.SPres(s).UDE <> BDT_Old.SPres(s).UDE Then Exit Function
            If BDT.SWetn(s).Var <> Bdt_Old.SWetn(s).Var Then Exit Function
            If BDT.SWetn(s).Ude <> Bdt_Old.SWetn(s).Ude Then Exit Function
            If BDT.SWater(s) <> BDT_Old.SWater(s) Then Exit Function   '04-09-2010
            If BDT.SSteam(s) <> BDT_Old.SSteam(s) Then Exit Function
            If BDT.SDens(s).Var <> BDT_Old.SDens(s).Var Then Exit Function
            If BDT.SDens(s).UDE <> BDT_Old.SDens(s).UDE Then Exit Function
            If BDT.SVisc(s).Var <> BDT_Old.SVisc(s).Var Then Exit Function
            If BDT.SVisc(s).UDE <> BDT_Old.SVisc(s).UDE Then Exit Function
            If BDT.EnS(s) <> BDT_Old.EnS(s) Then Exit Function
            If BDT.HyS(s) <> BDT_Old.HyS(s) Then Exit Function
            If BDT.StS(s) <> BDT_Old.StS(s) Then Exit Function
            If IsDiffStr(BDT.Strm.ImpRef(s), BDT_Old.Strm.ImpRef(s)) Then Exit Function
            If IsDiffStr(BDT.Strm.ExpTag(s), BDT_Old.Strm.ExpTag(s)) Then Exit Function
            If IsDiffStr(BDT.Strm.OrigSet(s), BDT_Old.Strm.OrigSet(s)) Then Exit Function
            If IsDiffStr(BDT.Strm.Comm(s), BDT_Old.Strm.Comm(s)) Then Exit Function
            ' Pump and pipe fields are compared only when HyS(s) is 1, so differences there in
            ' other streams do not count as changes.
            If BDT.HyS(s) = 1 Then 'Hydraulic streams
                If BDT.NPump(s) <> BDT_Old.NPump(s) Then Exit Function
                ' Four pump entries, 0 to 3, are compared per stream, and a mismatch reports
                ' "Streams #s/P", for instance "Streams #2/3".
                For P = 0 To 3
                    ErrMess = lErrMess & " #" & CStr(s) & "/" & CStr(P)
                    If BDT.PPump(s, P) <> BDT_Old.PPump(s, P) Then Exit Function
                Next P
                If IsNonZero(BDT.LPipe(s), BDT_Old.LPipe(s), 5) Then Exit Function
                If IsNonZero(BDT.DPipe(s), BDT_Old.DPipe(s), 5) Then Exit Function
                If BDT.T1Pipe(s) <> BDT_Old.T1Pipe(s) Then Exit Function
                If BDT.T2Pipe(s) <> BDT_Old.T2Pipe(s) Then Exit Function
                If BDT.EpsPipe(s) <> BDT_Old.EpsPipe(s) Then Exit Function
                If BDT.PRPipe(s) <> BDT_Old.PRPipe(s) Then Exit Function
            End If
            If BDT.MS(s) <> BDT_Old.MS(s) Then Exit Function                       'My 05-10-2010
            ' The per-compound values of stream s are examined only when AreCompsBalanced(s)
            ' returns True. Otherwise differences in that stream's C entries are not reported.
            If AreCompsBalanced(s) Then
                For c = 1 To BDT.C.n
                    ErrMess = lErrMess & " #" & CStr(s) & "/" & CStr(c)
                    If IsDiffStr(BDT.C.Tp(s, c), BDT_Old.C.Tp(s, c)) Then Exit Function      '06-06-2011
                    ' Each value is converted to Single and then to text, so two values that round
                    ' to the same Single compare equal. For example, 1.0000000001 and 1.0 both
                    ' become " 1" and count as unchanged.
                    If Str(CSng(BDT.C.InV(s, c))) <> Str(CSng(BDT_Old.C.InV(s, c))) Then Exit Function
                    ' MErr is not compared for entries whose Tp is ValTP.f.
                    If BDT.C.Tp(s, c) <> ValTP.f Then
                        If Str(CSng(BDT.C.MErr(s, c))) <> Str(CSng(BDT_Old.C.MErr(s, c))) Then Exit Function
                    End If
                    If IsDiffStr(BDT.C.ImpRef(s, c), BDT_Old.C.ImpRef(s, c)) Then Exit Function
                    If IsDiffStr(BDT.C.ExpTag(s, c), BDT_Old.C.ExpTag(s, c)) Then Exit Function
                    If IsDiffStr(BDT.C.OrigSet(s, c), BDT_Old.C.OrigSet(s, c)) Then Exit Function
                    If IsDiffStr(BDT.C.Comm(s, c), BDT_Old.C.Comm(s, c)) Then Exit Function
                    If BDT.PrepC(s, c).UDE <> BDT_Old.PrepC(s, c).UDE Then Exit Function
                Next c
            End If
        Next s
        ' The hydraulic stream count is recomputed and stored into BDT before it is compared.
        ' BDT_Old.nHyS is used as stored, so BDT is modified even when the function later reports
        ' no change.
        BDT.nHyS = HydraulicStreamsCount()           '20-07-2007
        If BDT.nHyS <> BDT_Old.nHyS Then Exit Function
        lErrMess = "Compounds"
        ErrMess = lErrMess
        ' No count comparison precedes this loop. It relies on the C.n equality already checked in
        ' the streams section.
        For c = 1 To BDT.C.n
            ErrMess = lErrMess & " #" & CStr(c)
            If IsDiffStr(BDT.C.ID(c), BDT_Old.C.ID(c)) Then Exit Function
            If BDT.C.Desc(c) <> BDT_Old.C.Desc(c) Then Exit Function
            If IsDiffStr(BDT.C.DtbID(c), BDT_Old.C.DtbID(c)) Then Exit Function
            If BDT.C.NEC(c) <> BDT_Old.C.NEC(c) Then Exit Function
            If IsDiffStr(BDT.C.CHL(c), BDT_Old.C.CHL(c)) Then Exit Function  '29-01-2020
            ' Math.Abs lets a negative NEC iterate by its magnitude, so NEC = -3 runs ec from 1 to
            ' 3. NEC = 0 skips the inner checks, after NEC itself has been compared above.
            For ec = 1 To Math.Abs(BDT.C.NEC(c))
                ErrMess = lErrMess & " #" & CStr(c) & "/" & CStr(ec)
                If IsDiffStr(BDT.C.EC(c, ec), BDT_Old.C.EC(c, ec)) Then Exit Function
                If IsDiffStr(BDT.C.ECX(c, ec), BDT_Old.C.ECX(c, ec)) Then Exit Function
            Next ec
        Next c
        lErrMess = "Nodes"
        ErrMess = lErrMess
        If BDT.Node.n <> BDT_Old.Node.n Then Exit Function
        ' This loop starts at index 0, unlike the other sections, so entry 0 of each Node array is
        ' compared as well.
        For n = 0 To BDT.Node.n
            ' The test fires on the very first pass, so a Node.ID array with upper bound 0 skips
            ' every per-node check, including entry 0.
            If UBound(BDT.Node.ID) = 0 Then Exit For
            ErrMess = lErrMess & " #" & CStr(n)
            If BDT.Node.ID(n) <> BDT_Old.Node.ID(n) Then Exit Function
            If BDT.Node.Desc(n) <> BDT_Old.Node.Desc(n) Then Exit Function
            If BDT.Node.HyN(n) <> BDT_Old.Node.HyN(n) Then Exit Function        '20-07-2007
            If BDT.Node.BaN(n) <> BDT_Old.Node.BaN(n) Then Exit Function        '20-07-2007
            ' HyH and Pres are compared only for nodes whose HyN is 1. HyN itself was matched just
            ' above, so both sides take the same branch.
            If BDT.Node.HyN(n) = 1 Then    '20-07-2007
                If IsNonZero(BDT.Node.HyH(n), BDT_Old.Node.HyH(n), 5) Then Exit Function   '05-11-2007
                If BDT.Node.Pres(n) <> BDT_Old.Node.Pres(n) Then Exit Function      '29-01-2020
            End If   '20-07-2007
            If BDT.Node.Pict(n) <> BDT_Old.Node.Pict(n) Then Exit Function
        Next n
        ' As with nHyS, the hydraulic node count is recomputed into BDT.Node.nHyN and compared
        ' with BDT_Old's stored value.
        BDT.Node.nHyN = HydraulicNodesCount()           '29-01-2020
        If BDT.Node.nHyN <> BDT_Old.Node.nHyN Then Exit Function   '29-01-2020
        lErrMess = "Reactions"
        ErrMess = lErrMess
        If BDT.Reac.n <> BDT_Old.Reac.n Then Exit Function
        ' All coefficients are checked in a first pass, and IDs and heats in a second. When both
        ' kinds differ, ErrMess names the coefficient, such as "Reactions #2/5" rather than
        ' "Reactions #2".
        For r = 1 To BDT.Reac.n
            ErrMess = lErrMess & " #" & CStr(r)
            For c = 1 To BDT.C.n
                ErrMess = lErrMess & " #" & CStr(r) & "/" & CStr(c)
                If BDT.Reac.SC(r, c) <> BDT_Old.Reac.SC(r, c) Then Exit Function
                If BDT.Reac.SCA(r, c) <> BDT_Old.Reac.SCA(r, c) Then Exit Function
            Next c
        Next r
        For r = 1 To BDT.Reac.n
            ErrMess = lErrMess & " #" & CStr(r)
            If BDT.Reac.ID(r) <> BDT_Old.Reac.ID(r) Then Exit Function
            If BDT.Reac.Desc(r) <> BDT_Old.Reac.Desc(r) Then Exit Function
            If IsNonZero(BDT.Reac.Heat(r), BDT_Old.Reac.Heat(r), 5) Then Exit Function   '05-11-2007
            If BDT.Reac.HeatA(r) <> BDT_Old.Reac.HeatA(r) Then Exit Function
        Next r

        lErrMess = "Reactors"
        ErrMess = lErrMess
        If BDT.RNode.n <> BDT_Old.RNode.n Then Exit Function
        For rn = 1 To BDT.RNode.n
            ErrMess = lErrMess & " #" & CStr(rn)
            If BDT.RNode.Node(rn) <> BDT_Old.RNode.Node(rn) Then Exit Function    '20-02-2004
            If BDT.RNode.InvR(rn) <> BDT_Old.RNode.InvR(rn) Then Exit Function
            If BDT.RNode.NR(rn) <> BDT_Old.RNode.NR(rn) Then Exit Function
            If BDT.RNode.ReH(rn) <> BDT_Old.RNode.ReH(rn) Then Exit Function
            ' NR(rn) was matched just above, so the inner bound is the same count for both sides.
            For r = 1 To BDT.RNode.NR(rn)
                ErrMess = lErrMess & " #" & CStr(rn) & "/" & CStr(r)
                If BDT.RNode.Reac(rn, r) <> BDT_Old.RNode.Reac(rn, r) Then Exit Function
                If IsDiffStr(BDT.RNode.ExpTagRE(rn, r), BDT_Old.RNode.ExpTagRE(rn, r)) Then Exit Function   '07-02-2011
            Next r
        Next rn
        lErrMess = "Temperatures"
        ErrMess = lErrMess
        If BDT.T.n <> BDT_Old.T.n Then Exit Function
        For t = 1 To BDT.T.n
            ErrMess = lErrMess & " #" & CStr(t)
            If BDT.T.ID(t) <> BDT_Old.T.ID(t) Then Exit Function
            If BDT.T.Desc(t) <> BDT_Old.T.Desc(t) Then Exit Function
            If IsDiffStr(BDT.T.Tp(t), BDT_Old.T.Tp(t)) Then Exit Function   '06-06-2011
            If IsNonZero(BDT.T.InV(t), BDT_Old.T.InV(t), 5) Then Exit Function   '01-07-2014
            If IsNonZero(BDT.T.MErr(t), BDT_Old.T.MErr(t), 5) Then Exit Function  '01-07-2014
            If IsDiffStr(BDT.T.ImpRef(t), BDT_Old.T.ImpRef(t)) Then Exit Function   '06-06-2011
            If IsDiffStr(BDT.T.ExpTag(t), BDT_Old.T.ExpTag(t)) Then Exit Function   '06-06-2011
            If IsDiffStr(BDT.T.OrigSet(t), BDT_Old.T.OrigSet(t)) Then Exit Function
            If IsDiffStr(BDT.T.Comm(t), BDT_Old.T.Comm(t)) Then Exit Function      '06-06-2011
            ' Each section ends with the UDE field of its Prep entry, so a changed link to a
            ' user-defined entry counts as a change.
            If BDT.PrepT(t).UDE <> BDT_Old.PrepT(t).UDE Then Exit Function   'My 13-06-2008 '29-01-2020
        Next t

        lErrMess = "Pressures"
        ErrMess = lErrMess
        If BDT.P.n <> BDT_Old.P.n Then Exit Function
        For p = 1 To BDT.P.n
            ErrMess = lErrMess & " #" & CStr(p)
            If BDT.P.ID(p) <> BDT_Old.P.ID(p) Then Exit Function
            If BDT.P.Desc(p) <> BDT_Old.P.Desc(p) Then Exit Function
            If IsDiffStr(BDT.P.Tp(p), BDT_Old.P.Tp(p)) Then Exit Function   '06-06-2011
            If IsNonZero(BDT.P.InV(p), BDT_Old.P.InV(p), 5) Then Exit Function   '01-07-2014
            If IsNonZero(BDT.P.MErr(p), BDT_Old.P.MErr(p), 5) Then Exit Function   '01-07-2014
            If IsDiffStr(BDT.P.ImpRef(p), BDT_Old.P.ImpRef(p)) Then Exit Function   '06-06-2011
            If IsDiffStr(BDT.P.ExpTag(p), BDT_Old.P.ExpTag(p)) Then Exit Function   '06-06-2011
            If IsDiffStr(BDT.P.OrigSet(p), BDT_Old.P.OrigSet(p)) Then Exit Function
            If IsDiffStr(BDT.P.Comm(p), BDT_Old.P.Comm(p)) Then Exit Function   '06-06-2011
            If BDT.PrepP(p).UDE <> BDT_Old.PrepP(p).UDE Then Exit Function   'My 13-06-2008 '29-01-2020
        Next p
        lErrMess = "Wetnesses"
        ErrMess = lErrMess
        If BDT.X.n <> BDT_Old.X.n Then Exit Function
        ' This section differs from its neighbours: Tp is compared with <> rather than IsDiffStr,
        ' and the text fields further down are compared through UCase.
        For x = 1 To BDT.X.n
            ErrMess = lErrMess & " #" & CStr(x)
            If BDT.X.ID(x) <> BDT_Old.X.ID(x) Then Exit Function
            If BDT.X.Desc(x) <> BDT_Old.X.Desc(x) Then Exit Function
            If BDT.X.Tp(x) <> BDT_Old.X.Tp(x) Then Exit Function   '06-06-2011
            If IsNonZero(BDT.X.InV(x), BDT_Old.X.InV(x), 5) Then Exit Function   '01-07-2014
            If IsNonZero(BDT.X.MErr(x), BDT_Old.X.MErr(x), 5) Then Exit Function   '01-07-2014
            ' Both sides pass through UCase, so an edit that only changes letter case in these
            ' texts is not counted as a change in this section.
            If UCase(BDT.X.ImpRef(x)) <> UCase(BDT_Old.X.ImpRef(x)) Then Exit Function   '06-06-2011
            If UCase(BDT.X.ExpTag(x)) <> UCase(BDT_Old.X.ExpTag(x)) Then Exit Function   '06-06-2011
            If UCase(BDT.X.OrigSet(x)) <> UCase(BDT_Old.X.OrigSet(x)) Then Exit Function
            If UCase(BDT.X.Comm(x)) <> UCase(BDT_Old.X.Comm(x)) Then Exit Function   '06-06-2011
            If BDT.PrepX(x).UDE <> BDT_Old.PrepX(x).UDE Then Exit Function   'My 13-06-2008 '29-01-2020
        Next x
        lErrMess = "Roughnesses"
        ErrMess = lErrMess
        If BDT.Eps.n <> BDT_Old.Eps.n Then Exit Function
        For e = 1 To BDT.Eps.n
            ErrMess = lErrMess & " #" & CStr(e)
            If BDT.Eps.ID(e) <> BDT_Old.Eps.ID(e) Then Exit Function
            If BDT.Eps.Desc(e) <> BDT_Old.Eps.Desc(e) Then Exit Function
            If IsDiffStr(BDT.Eps.Tp(e), BDT_Old.Eps.Tp(e)) Then Exit Function   '06-06-2011
            If IsNonZero(BDT.Eps.InV(e), BDT_Old.Eps.InV(e), 5) Then Exit Function   '01-07-2014
            If IsNonZero(BDT.Eps.MErr(e), BDT_Old.Eps.MErr(e), 5) Then Exit Function   '01-07-2014
            If IsDiffStr(BDT.Eps.ImpRef(e), BDT_Old.Eps.ImpRef(e)) Then Exit Function   '06-06-2011
            If IsDiffStr(BDT.Eps.ExpTag(e), BDT_Old.Eps.ExpTag(e)) Then Exit Function   '06-06-2011
            If IsDiffStr(BDT.Eps.OrigSet(e), BDT_Old.Eps.OrigSet(e)) Then Exit Function '06-06-2011
            If IsDiffStr(BDT.Eps.Comm(e), BDT_Old.Eps.Comm(e)) Then Exit Function   '06-06-2011
            If BDT.PrepEps(e).UDE <> BDT_Old.PrepEps(e).UDE Then Exit Function   'My 13-06-2008 '29-01-2020
        Next e
        lErrMess = "Auxiliaries"
        ErrMess = lErrMess
        If BDT.A.n <> BDT_Old.A.n Then Exit Function
        For a = 1 To BDT.A.n
            ErrMess = lErrMess & " #" & CStr(a)
            If BDT.A.ID(a) <> BDT_Old.A.ID(a) Then Exit Function
            If BDT.A.Desc(a) <> BDT_Old.A.Desc(a) Then Exit Function
            If IsDiffStr(BDT.A.Tp(a), BDT_Old.A.Tp(a)) Then Exit Function   '06-06-2011
            If IsNonZero(BDT.A.InV(a), BDT_Old.A.InV(a), 5) Then Exit Function   '01-07-2014
            If IsNonZero(BDT.A.MErr(a), BDT_Old.A.MErr(a), 5) Then Exit Function   '01-07-2014
            If IsDiffStr(BDT.A.ImpRef(a), BDT_Old.A.ImpRef(a)) Then Exit Function   '06-06-2011
            If IsDiffStr(BDT.A.ExpTag(a), BDT_Old.A.ExpTag(a)) Then Exit Function   '06-06-2011
            If IsDiffStr(BDT.A.OrigSet(a), BDT_Old.A.OrigSet(a)) Then Exit Function '06-06-2011
            If IsDiffStr(BDT.A.Comm(a), BDT_Old.A.Comm(a)) Then Exit Function   '06-06-2011
            If BDT.PrepAux(a).UDE <> BDT_Old.PrepAux(a).UDE Then Exit Function   'My 13-06-2008 '29-01-2020
        Next a

        lErrMess = "Heat functions"
        ErrMess = lErrMess
        If BDT.F.n <> BDT_Old.F.n Then Exit Function
        For f = 1 To BDT.F.n
            ErrMess = lErrMess & " #" & CStr(f)
            If BDT.F.ID(f) <> BDT_Old.F.ID(f) Then Exit Function
            If BDT.F.Desc(f) <> BDT_Old.F.Desc(f) Then Exit Function
            ' Five coefficient slots, 0 to 4, are compared per entry, each with its CoefA
            ' companion.
            For c = 0 To 4
                ErrMess = lErrMess & " #" & CStr(f) & "/" & CStr(c)
                If IsNonZero(BDT.F.Coef(f, c), BDT_Old.F.Coef(f, c), 5) Then Exit Function   '05-11-2007
                If BDT.F.CoefA(f, c) <> BDT_Old.F.CoefA(f, c) Then Exit Function
            Next c
        Next f
        lErrMess = "UDE"
        ErrMess = lErrMess
        If BDT.UDE.n <> BDT_Old.UDE.n Then Exit Function
        For u = 1 To BDT.UDE.n
            ErrMess = lErrMess & " #" & CStr(u)
            If BDT.UDE.ID(u) <> BDT_Old.UDE.ID(u) Then Exit Function
            If BDT.UDE.Desc(u) <> BDT_Old.UDE.Desc(u) Then Exit Function
            If IsDiffStr(BDT.UDE.Body(u), BDT_Old.UDE.Body(u)) Then Exit Function '04-08-2016
            If BDT.UDE.Used(u) <> BDT_Old.UDE.Used(u) Then Exit Function
        Next u
        lErrMess = "Exchangers"
        ErrMess = lErrMess
        If BDT.Exch.n <> BDT_Old.Exch.n Then Exit Function
        For e = 1 To BDT.Exch.n
            ErrMess = lErrMess & " #" & CStr(e)
            If BDT.Exch.ID(e) <> BDT_Old.Exch.ID(e) Then Exit Function
            If BDT.Exch.Desc(e) <> BDT_Old.Exch.Desc(e) Then Exit Function
            If IsNonZero(BDT.Exch.Area(e), BDT_Old.Exch.Area(e), 5) Then Exit Function   '05-11-2007
            If BDT.Exch.Pass(e) <> BDT_Old.Exch.Pass(e) Then Exit Function
            If BDT.Exch.BAL(e) <> BDT_Old.Exch.BAL(e) Then Exit Function
            If BDT.Exch.CS(e) <> BDT_Old.Exch.CS(e) Then Exit Function
            If BDT.Exch.HS(e) <> BDT_Old.Exch.HS(e) Then Exit Function  '13-02-2020
            ' Four slots, 0 to 3, are compared for each of CI, CO, HI and HO, and a mismatch is
            ' reported as "Exchangers #e/i".
            For i = 0 To 3
                ErrMess = lErrMess & " #" & CStr(e) & "/" & CStr(i)
                If BDT.Exch.CI(e, i) <> BDT_Old.Exch.CI(e, i) Then Exit Function
                If BDT.Exch.CO(e, i) <> BDT_Old.Exch.CO(e, i) Then Exit Function
                If BDT.Exch.HI(e, i) <> BDT_Old.Exch.HI(e, i) Then Exit Function
                If BDT.Exch.HO(e, i) <> BDT_Old.Exch.HO(e, i) Then Exit Function
            Next i
        Next e
        ' IncidStreams runs before the energy and stock counts are recomputed into BDT below. Like
        ' nHyS, those counts are written to BDT and compared with BDT_Old's stored values.
        Call IncidStreams()                 '20-07-2007
        ' ErrMess is set directly here, without indices, because each of these two checks compares
        ' a single count.
        ErrMess = "Energy streams"
        BDT.nEnS = EnergyStreamsCount()   '01-02-2020
        If BDT.nEnS <> BDT_Old.nEnS Then Exit Function  '01-02-2020
        ErrMess = "Stocks"
        BDT.nStS = StockStreamsCount(True)   '29-01-2020
        If BDT.nStS <> BDT_Old.nStS Then Exit Function  '29-01-2020
        lErrMess = "Heat nodes"
        ErrMess = lErrMess
        If BDT.HNode.n <> BDT_Old.HNode.n Then Exit Function '14-02-2020
        For n = 1 To BDT.HNode.n
            ErrMess = lErrMess & " #" & CStr(n)
            If BDT.HNode.Node(n) <> BDT_Old.HNode.Node(n) Then Exit Function '14-02-2020
            ' The node index comes from BDT.HNode.Node(n) for both sides, which the equality just
            ' above makes valid for BDT_Old too. Matching nInS counts keep the inner loop bound
            ' shared.
            If BDT.Node.nInS(BDT.HNode.Node(n)) <> BDT_Old.Node.nInS(BDT.HNode.Node(n)) Then Exit Function '14-02-2020
            For ins = 1 To BDT.Node.nInS(BDT.HNode.Node(n))   '05-06-2020
                ErrMess = lErrMess & " #" & CStr(n) & "/" & CStr(ins)
                If BDT.Node.InS(BDT.HNode.Node(n), ins) <> BDT_Old.Node.InS(BDT.HNode.Node(n), ins) Then Exit Function '14-02-2020
                ' InS entries may carry a sign, and Math.Abs turns them into stream indices, so -4
                ' becomes stream 4. This reuses s from the streams section.
                s = Math.Abs(BDT.Node.InS(BDT.HNode.Node(n), ins))
                If BDT.EnS(s) <> BDT_Old.EnS(s) Then Exit Function '14-02-2020
                ' The four Func entries of an incident stream are compared only when its EnS value
                ' is 0, which is already known to be equal on both sides.
                If BDT.EnS(s) = 0 Then
                    If BDT.HNode.Func(n, ins, 0) <> BDT_Old.HNode.Func(n, ins, 0) Then Exit Function
                    If BDT.HNode.Func(n, ins, 1) <> BDT_Old.HNode.Func(n, ins, 1) Then Exit Function
                    If BDT.HNode.Func(n, ins, 2) <> BDT_Old.HNode.Func(n, ins, 2) Then Exit Function
                    If BDT.HNode.Func(n, ins, 3) <> BDT_Old.HNode.Func(n, ins, 3) Then Exit Function
                End If
            Next ins
        Next n
        lErrMess = "Descriptions"
        ErrMess = lErrMess
        If BDT.Com.n <> BDT_Old.Com.n Then Exit Function
        For co = 1 To BDT.Com.n
            ErrMess = lErrMess & " #" & CStr(co)
            If BDT.Com.Txt(co) <> BDT_Old.Com.Txt(co) Then Exit Function
        Next co
        lErrMess = "Groups"
        ErrMess = lErrMess
        If BDT.Group.n <> BDT_Old.Group.n Then Exit Function
        For g = 1 To BDT.Group.n
            ErrMess = lErrMess & " #" & CStr(g)
            If BDT.Group.ID(g) <> BDT_Old.Group.ID(g) Then Exit Function
            ' Each group is compared over all Max.NGM member slots, three entries per slot,
            ' however many slots it actually uses.
            For m = 1 To Max.NGM
                ErrMess = lErrMess & " #" & CStr(g) & "/" & CStr(m)
                If BDT.Group.Memb(g, m, 0) <> BDT_Old.Group.Memb(g, m, 0) Then Exit Function
                If BDT.Group.Memb(g, m, 1) <> BDT_Old.Group.Memb(g, m, 1) Then Exit Function
                If BDT.Group.Memb(g, m, 2) <> BDT_Old.Group.Memb(g, m, 2) Then Exit Function
            Next m
        Next g
        lErrMess = "Yield groups"
        ErrMess = lErrMess
        If BDT.Yield.n <> BDT_Old.Yield.n Then Exit Function
        For y = 1 To BDT.Yield.n
            ErrMess = lErrMess & " #" & CStr(y)
            If BDT.Yield.ID(y) <> BDT_Old.Yield.ID(y) Then Exit Function
            ' Yield groups use the same layout as groups: Max.NGM slots per entry, each with three
            ' Memb values.
            For m = 1 To Max.NGM
                ErrMess = lErrMess & " #" & CStr(y) & "/" & CStr(m)
                If BDT.Yield.Memb(y, m, 0) <> BDT_Old.Yield.Memb(y, m, 0) Then Exit Function
                If BDT.Yield.Memb(y, m, 1) <> BDT_Old.Yield.Memb(y, m, 1) Then Exit Function
                If BDT.Yield.Memb(y, m, 2) <> BDT_Old.Yield.Memb(y, m, 2) Then Exit Function
            Next m
        Next y

        lErrMess = "Export parameters"
        ErrMess = lErrMess
        ' The export settings are single values compared through IsDiffStr, so a mismatch reports
        ' just "Export parameters" without an index.
        If IsDiffStr(BDT.ExpTarget, BDT_Old.ExpTarget) Then Exit Function
        If IsDiffStr(BDT.BalTime2, BDT_Old.BalTime2) Then Exit Function
        If IsDiffStr(BDT.ExpQmin, BDT_Old.ExpQmin) Then Exit Function
        If IsDiffStr(BDT.DayHour1, BDT_Old.DayHour1) Then Exit Function '24 - 02 - 2020

        lErrMess = "Out of export"
        ' The loop bounds come from UBound of BDT's arrays alone, so an array with upper bound -1
        ' gives no passes. ErrMess changes only inside the loops.
        For o = 0 To UBound(BDT.OutOfExp)
            ErrMess = lErrMess & " #" & CStr(o)
            If BDT.OutOfExp(o) <> BDT_Old.OutOfExp(o) Then Exit Function
        Next o
        For o = 0 To UBound(BDT.OutOfExp2)
            ErrMess = lErrMess & " #" & CStr(o)
            If BDT.OutOfExp2(o) <> BDT_Old.OutOfExp2(o) Then Exit Function
        Next o
        ' This point is reached only when every check above passed. ErrMess and the DiffMess list
        ' are both cleared so the caller sees no reported difference alongside False.
        ErrMess = ""
        DiffMess = Nothing
        IsBDTChanged = False                          'My 15-11-2004

    End Function

End Module
End Namespace
