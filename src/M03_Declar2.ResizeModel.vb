' Resizes the model's parallel arrays in place whenever an entity count changes, so that item i
' means the same thing in every array. Each routine covers one kind of entity and changes the
' upper bound of all that entity's arrays across the BDT, GUI and DCS stores. One-dimensional
' arrays use ReDim Preserve directly. Arrays with more than one dimension go through the M82_Libra
' helpers, because plain ReDim Preserve can only change the last bound of such an array. Some
' routines take two counts, and the second count must match the one used for the related entity's
' own arrays.
Namespace Torlafen.Net
Partial Module M03_Declar2
    ''' <summary>
    ''' The bound is an upper index, so nExchs = 5 gives slots 0 to 5, six in all. A smaller value
    ''' than the current bound drops the trailing entries. The stream indices in HI, HO, CI and CO
    ''' get a fixed second bound of 4, and GUI.xCTR, GUI.yCTR and GUI.rCirc resize with the rest so
    ''' each drawn shape stays aligned with its exchanger.
    ''' </summary>
    Public Sub RedimPresExchs(ByVal nExchs As Integer)
        ReDim Preserve BDT.Exch.ID(nExchs)
        ReDim Preserve BDT.Exch.Desc(nExchs)
        ReDim Preserve BDT.Exch.Area(nExchs)
        ReDim Preserve BDT.Exch.Pass(nExchs)
        ReDim Preserve BDT.Exch.QH(nExchs)
        ReDim Preserve BDT.Exch.QC(nExchs)
        ReDim Preserve BDT.Exch.Q(nExchs)
        ReDim Preserve BDT.Exch.HTC(nExchs)
        ReDim Preserve BDT.Exch.LMTD(nExchs)
        ReDim Preserve BDT.Exch.BAL(nExchs)
        ReDim Preserve BDT.Exch.ExpTagHTC(nExchs)
        ReDim Preserve BDT.Exch.ExpTagQ(nExchs)
        ReDim Preserve BDT.Exch.HS(nExchs)
        ReDim Preserve BDT.Exch.CS(nExchs)
        M82_Libra.RedimPreserveInt2(BDT.Exch.HI, nExchs, 4)
        M82_Libra.RedimPreserveInt2(BDT.Exch.HO, nExchs, 4)
        M82_Libra.RedimPreserveInt2(BDT.Exch.CI, nExchs, 4)
        M82_Libra.RedimPreserveInt2(BDT.Exch.CO, nExchs, 4)
        ReDim Preserve GUI.xCTR(nExchs)
        ReDim Preserve GUI.yCTR(nExchs)
        ReDim Preserve GUI.rCirc(nExchs)
    End Sub

    ''' <summary>
    ''' Description text and its GUI.X1D and GUI.Y1D positions share one index, so all three arrays
    ''' must change together.
    ''' </summary>
    Public Sub RedimPresDescs(ByVal nDescs As Integer)
        ReDim Preserve BDT.Com.txt(nDescs)
        ReDim Preserve GUI.X1D(nDescs)
        ReDim Preserve GUI.Y1D(nDescs)
    End Sub

    Public Sub RedimPresUDE(ByVal nUEqs As Integer)
        ReDim Preserve BDT.UDE.ID(nUEqs)
        ReDim Preserve BDT.UDE.Desc(nUEqs)
        ReDim Preserve BDT.UDE.Body(nUEqs)
        ReDim Preserve BDT.UDE.Used(nUEqs)
    End Sub

    ''' <summary>
    ''' Memb keeps Max.NGM and 2 as its fixed inner bounds, and only the group count varies.
    ''' </summary>
    Public Sub RedimPresG(ByVal nGrps As Integer)
        ReDim Preserve BDT.Group.ID(nGrps)
        M82_Libra.RedimPreserveStr3(BDT.Group.Memb, nGrps, Max.NGM, 2)
    End Sub

    Public Sub RedimPresY(ByVal nYlds As Integer)
        ReDim Preserve BDT.Yield.ID(nYlds)
        M82_Libra.RedimPreserveStr3(BDT.Yield.Memb, nYlds, Max.NGM, 2)
    End Sub

    ''' <summary>
    ''' The temperature arrays in BDT.T and DCS resize together with BDT.PrepT, so a value, its type
    ''' and its error stay at the same index.
    ''' </summary>
    Public Sub RedimPresTemps(ByVal nTemps As Integer)
        ReDim Preserve BDT.T.ID(nTemps)
        ReDim Preserve BDT.T.Desc(nTemps)
        ReDim Preserve BDT.T.InV(nTemps)
        ReDim Preserve BDT.T.Tp(nTemps)
        ReDim Preserve BDT.T.MErr(nTemps)
        ReDim Preserve BDT.T.AbsErr(nTemps)
        ReDim Preserve BDT.T.OutV(nTemps)
        ReDim Preserve BDT.T.ImpRef(nTemps)
        ReDim Preserve BDT.T.ExpTag(nTemps)
        ReDim Preserve BDT.T.OrigSet(nTemps)
        ReDim Preserve BDT.T.Comm(nTemps)
        ReDim Preserve DCS.TVal(nTemps)
        ReDim Preserve DCS.TTP(nTemps)
        ReDim Preserve DCS.TERR(nTemps)
        ReDim Preserve BDT.PrepT(nTemps)
    End Sub

    ''' <summary>
    ''' Mirrors RedimPresTemps field for field, but applies to the BDT.X and DCS X arrays.
    ''' </summary>
    Public Sub RedimPresWetness(ByVal nWetn As Integer)
        ReDim Preserve BDT.X.ID(nWetn)
        ReDim Preserve BDT.X.Desc(nWetn)
        ReDim Preserve BDT.X.InV(nWetn)
        ReDim Preserve BDT.X.Tp(nWetn)
        ReDim Preserve BDT.X.MErr(nWetn)
        ReDim Preserve BDT.X.AbsErr(nWetn)
        ReDim Preserve BDT.X.OutV(nWetn)
        ReDim Preserve BDT.X.ImpRef(nWetn)
        ReDim Preserve BDT.X.ExpTag(nWetn)
        ReDim Preserve BDT.X.OrigSet(nWetn)
        ReDim Preserve BDT.X.Comm(nWetn)
        ReDim Preserve DCS.XVAL(nWetn)
        ReDim Preserve DCS.XTP(nWetn)
        ReDim Preserve DCS.XERR(nWetn)
        ReDim Preserve BDT.PrepX(nWetn)
    End Sub

    Public Sub RedimPresFuncs(ByVal nFuncs As Integer)
        ReDim Preserve BDT.F.ID(nFuncs)
        ReDim Preserve BDT.F.Desc(nFuncs)
        M82_Libra.RedimPreserveDbl2(BDT.F.Coef, nFuncs, 4)
        M82_Libra.RedimPreserveInt2(BDT.F.CoefA, nFuncs, 4)
    End Sub

    ''' <summary>
    ''' Node data and its four GUI corner coordinates share one index, so none of them may be
    ''' resized alone.
    ''' </summary>
    Public Sub RedimPresNodes(ByVal nNodes As Integer)
        ReDim Preserve BDT.Node.ID(nNodes)
        ReDim Preserve BDT.Node.Desc(nNodes)
        ReDim Preserve BDT.Node.HyN(nNodes)
        ReDim Preserve BDT.Node.Pres(nNodes)
        ReDim Preserve BDT.Node.BaN(nNodes)
        ReDim Preserve BDT.Node.HyH(nNodes)
        ReDim Preserve BDT.Node.nInS(nNodes)
        ReDim Preserve BDT.Node.Pict(nNodes)
        ReDim Preserve GUI.X1N(nNodes)
        ReDim Preserve GUI.Y1N(nNodes)
        ReDim Preserve GUI.X2N(nNodes)
        ReDim Preserve GUI.Y2N(nNodes)
    End Sub

    ''' <summary>
    ''' Component-only arrays follow nComps. The per-stream arrays below use nStreams as their first
    ''' bound and nComps as their second, so a stream or a component can be added without losing the
    ''' other values.
    ''' </summary>
    Public Sub RedimPresComps(ByVal nStreams As Integer, ByVal nComps As Integer)
        ReDim Preserve BDT.C.ID(nComps)
        ReDim Preserve BDT.C.Desc(nComps)
        ReDim Preserve BDT.C.DtbID(nComps)
        ReDim Preserve BDT.C.DtbPos(nComps)
        ReDim Preserve BDT.C.MW(nComps)
        ReDim Preserve BDT.C.DtbTp(nComps)
        ReDim Preserve BDT.C.FHeat(nComps)
        ReDim Preserve BDT.C.NEC(nComps)
        ReDim Preserve BDT.C.CHL(nComps)
        ' EC and ECX take a second bound of 0 when IsArrayOK fails. An array that passes keeps its
        ' current second bound while its first bound follows nComps.
        If Not IsArrayOK(BDT.C.EC) Then
            M82_Libra.RedimPreserveStr2(BDT.C.EC, nComps, 0)
        Else
            M82_Libra.RedimPreserveStr2(BDT.C.EC, nComps, UBound(BDT.C.EC, 2))
        End If
        If Not IsArrayOK(BDT.C.ECX) Then
            M82_Libra.RedimPreserveStr2(BDT.C.ECX, nComps, 0)
        Else
            M82_Libra.RedimPreserveStr2(BDT.C.ECX, nComps, UBound(BDT.C.ECX, 2))
        End If
        ' For example, with nStreams = 3 and nComps = 2, each of these arrays becomes 4 by 3.
        M82_Libra.RedimPreserveDbl2(BDT.C.InV, nStreams, nComps)
        M82_Libra.RedimPreserveStr2(BDT.C.Tp, nStreams, nComps)
        M82_Libra.RedimPreserveDbl2(BDT.C.MErr, nStreams, nComps)
        M82_Libra.RedimPreserveDbl2(BDT.C.AbsErr, nStreams, nComps)
        M82_Libra.RedimPreserveDbl2(BDT.C.OutV, nStreams, nComps)
        M82_Libra.RedimPreserveStr2(BDT.C.ImpRef, nStreams, nComps)
        M82_Libra.RedimPreserveStr2(BDT.C.ExpTag, nStreams, nComps)
        M82_Libra.RedimPreserveStr2(BDT.C.OrigSet, nStreams, nComps)
        M82_Libra.RedimPreserveStr2(BDT.C.Comm, nStreams, nComps)
        M82_Libra.RedimPreserveStr2(DCS.CVAL, nStreams, nComps)
        M82_Libra.RedimPreserveStr2(DCS.CTp, nStreams, nComps)
        M82_Libra.RedimPreserveDbl2(DCS.CERR, nStreams, nComps)
        M82_Libra.RedimPreservePrepC(BDT.PrepC, nStreams, nComps)
    End Sub

    ''' <summary>
    ''' ByRef lets every resize reach the caller's variable, even if TypeELM is a value type. CName
    ''' follows the components, while Idx, ID and AW follow the elements.
    ''' </summary>
    Public Sub RedimPresElems(ByVal nComps As Integer, ByVal nElems As Integer, ByRef utpELM As TypeELM)
        ReDim Preserve utpELM.CName(nComps)
        ReDim Preserve utpELM.Idx(nElems)
        ReDim Preserve utpELM.ID(nElems)
        ReDim Preserve utpELM.AW(nElems)
        ' Rows are components and columns are elements, so Atom(i, j) pairs CName(i) with ID(j).
        M82_Libra.RedimPreserveDbl2(utpELM.Atom, nComps, nElems)
        M82_Libra.RedimPreserveDbl2(utpELM.Frac, nComps, nElems)
        M82_Libra.RedimPreserveInt2(utpELM.Aux, nComps, nElems)
    End Sub

    ''' <summary>
    ''' The columns of SC and SCA follow the nComps passed in, so they line up with the component
    ''' arrays only when the same count goes to RedimPresComps.
    ''' </summary>
    Public Sub RedimPresReactions(ByVal nReactions As Integer, ByVal nComps As Integer)
        ReDim Preserve BDT.Reac.ID(nReactions)
        ReDim Preserve BDT.Reac.Desc(nReactions)
        ReDim Preserve BDT.Reac.Heat(nReactions)
        ReDim Preserve BDT.Reac.HeatA(nReactions)
        M82_Libra.RedimPreserveDbl2(BDT.Reac.SC, nReactions, nComps)
        M82_Libra.RedimPreserveInt2(BDT.Reac.SCA, nReactions, nComps)
    End Sub

    ''' <summary>
    ''' Rows follow reactors and columns follow reactions, so nReactions should equal the count used
    ''' in RedimPresReactions.
    ''' </summary>
    Public Sub RedimPresRNodes(ByVal nReactors As Integer, ByVal nReactions As Integer)
        ReDim Preserve BDT.RNode.Node(nReactors)
        ReDim Preserve BDT.RNode.InvR(nReactors)
        ReDim Preserve BDT.RNode.NR(nReactors)
        ReDim Preserve BDT.RNode.ReH(nReactors)
        M82_Libra.RedimPreserveInt2(BDT.RNode.Reac, nReactors, nReactions)
        M82_Libra.RedimPreserveDbl2(BDT.RNode.RExt, nReactors, nReactions)
        M82_Libra.RedimPreserveStr2(BDT.RNode.ExpTagRE, nReactors, nReactions)
    End Sub

End Module
End Namespace
