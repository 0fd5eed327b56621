' Resizes groups of parallel arrays held in shared module state (BDT, DCS, GUI, src, SF) while
' keeping their existing contents. Each Sub takes a new upper bound and applies it to every array
' in one group: the P, Eps and A item tables, node tables, GUI coordinate tables and data sources.
' Arrays in a group are indexed together, so they must all get the same bound. A new field added
' to a group needs its own line here, or its index range falls out of step.
Namespace Torlafen.Net
Partial Module M03_Declar2

    ''' <summary>
    ''' An upper bound of nPress gives nPress+1 slots (0..nPress), and a smaller bound drops
    ''' trailing entries. DCS.PVal, PTP, PERR and BDT.PrepP get the same bound as BDT.P, so index i
    ''' names the same item in every one of them.
    ''' </summary>
    Public Sub RedimPresPress(ByVal nPress As Integer)
        ReDim Preserve BDT.P.ID(nPress)
        ReDim Preserve BDT.P.Desc(nPress)
        ReDim Preserve BDT.P.Tp(nPress)
        ReDim Preserve BDT.P.MErr(nPress)
        ReDim Preserve BDT.P.AbsErr(nPress)
        ReDim Preserve BDT.P.InV(nPress)
        ReDim Preserve BDT.P.OutV(nPress)
        ReDim Preserve BDT.P.ImpRef(nPress)
        ReDim Preserve BDT.P.ExpTag(nPress)
        ReDim Preserve BDT.P.OrigSet(nPress)
        ReDim Preserve BDT.P.Comm(nPress)
        ReDim Preserve DCS.PVal(nPress)
        ReDim Preserve DCS.PTP(nPress)
        ReDim Preserve DCS.PERR(nPress)
        ReDim Preserve BDT.PrepP(nPress)
    End Sub

    Public Sub RedimPresEps(ByVal nEps As Integer)
        ReDim Preserve BDT.Eps.ID(nEps)
        ReDim Preserve BDT.Eps.Desc(nEps)
        ReDim Preserve BDT.Eps.Tp(nEps)
        ReDim Preserve BDT.Eps.MErr(nEps)
        ReDim Preserve BDT.Eps.AbsErr(nEps)
        ReDim Preserve BDT.Eps.InV(nEps)
        ReDim Preserve BDT.Eps.OutV(nEps)
        ReDim Preserve BDT.Eps.ImpRef(nEps)
        ReDim Preserve BDT.Eps.ExpTag(nEps)
        ReDim Preserve BDT.Eps.OrigSet(nEps)
        ReDim Preserve BDT.Eps.Comm(nEps)

        ' These DCS arrays are kept parallel with BDT.Eps in the same way as the P group.
        ReDim Preserve DCS.EpsVAL(nEps)
        ReDim Preserve DCS.EpsTP(nEps)
        ReDim Preserve DCS.EpsERR(nEps)
        ReDim Preserve BDT.PrepEps(nEps)
    End Sub

    Public Sub RedimPresAux(ByVal NV As Integer)
        ReDim Preserve BDT.A.ID(NV)
        ReDim Preserve BDT.A.Desc(NV)
        ReDim Preserve BDT.A.Tp(NV)
        ReDim Preserve BDT.A.MErr(NV)
        ReDim Preserve BDT.A.AbsErr(NV)
        ReDim Preserve BDT.A.InV(NV)
        ReDim Preserve BDT.A.OutV(NV)
        ReDim Preserve BDT.A.ImpRef(NV)
        ReDim Preserve BDT.A.ExpTag(NV)
        ReDim Preserve BDT.A.OrigSet(NV)
        ReDim Preserve BDT.A.Comm(NV)
        ' The A group has no DCS counterpart, so only BDT.PrepAux is resized alongside it.
        ReDim Preserve BDT.PrepAux(NV)
    End Sub

    Public Sub RedimPresHNodes1(ByVal nHNodes As Integer)
        ' When the count is 0, a plain ReDim first discards the old contents, so the Preserve
        ' below leaves a single freshly reset slot.
        If nHNodes = 0 Then ReDim BDT.HNode.Node(0)
        ReDim Preserve BDT.HNode.Node(nHNodes)
    End Sub

    Public Sub RedimPresHNodes2(ByVal nHNodes As Integer, ByVal nStrms As Integer)
        Dim NP As Integer
        NP = 4
        ' The third bound is fixed at NP = 4, giving five slots. If either count is zero, the
        ' array is first reset to bounds (0, 0, 4) and then passed with the new bounds to
        ' RedimPreserveInt3.
        If nHNodes = 0 OrElse nStrms = 0 Then ReDim BDT.HNode.Func(0, 0, NP)
        RedimPreserveInt3(BDT.HNode.Func, nHNodes, nStrms, NP)
    End Sub

    Public Sub RedimPresIncid(ByVal nStreams As Integer, ByVal nNodes As Integer)
        ' The helper receives nodes first and streams second, the reverse of this Sub's parameter
        ' order.
        RedimPreserveInt2(BDT.Node.InS, nNodes, nStreams)
    End Sub

    Public Sub RedimPresGUI(ByVal IncidMax As Integer, ByVal FractMax As Integer)
        ' The first dimensions come from Max.NN and Max.NS, not from the arguments. Only the
        ' second dimensions follow IncidMax and FractMax.
        RedimPreserveInt2(BDT.Node.NeN, Max.NN, IncidMax)
        RedimPreserveInt2(GUI.X1F, Max.NS, FractMax)
        RedimPreserveInt2(GUI.Y1F, Max.NS, FractMax)
        RedimPreserveInt2(GUI.X2F, Max.NS, FractMax)
        RedimPreserveInt2(GUI.Y2F, Max.NS, FractMax)
        ' SF is shared by both uses, so its bound is taken from GetMaxInt over FractMax and
        ' IncidMax.
        ReDim Preserve SF(GetMaxInt({FractMax, IncidMax}))
    End Sub

    Public Sub RedimPresSources(ByVal nSrcs As Integer)

        ' Every src array gets bound nSrcs, so index i describes one source across all of them,
        ' including its connection objects and failure flags.
        ReDim Preserve src.ID(nSrcs)
        ReDim Preserve src.Cnn(nSrcs)
        ReDim Preserve src.SRV(nSrcs)
        ReDim Preserve src.USR(nSrcs)
        ReDim Preserve src.PSW(nSrcs)
        ReDim Preserve src.VTAB(nSrcs)
        ReDim Preserve src.TCOL(nSrcs)
        ReDim Preserve src.DCOL(nSrcs)
        ReDim Preserve src.VCOL(nSrcs)
        ReDim Preserve src.UKCOL(nSrcs)
        ReDim Preserve src.QCOL(nSrcs)
        ReDim Preserve src.QVAL(nSrcs)
        ReDim Preserve src.TTAB(nSrcs)
        ReDim Preserve src.TCOLT(nSrcs)
        ReDim Preserve src.UKCOLT(nSrcs)
        ReDim Preserve src.UCOLT(nSrcs)
        ReDim Preserve src.UTAB(nSrcs)
        ReDim Preserve src.UKCOLU(nSrcs)
        ReDim Preserve src.UCOLU(nSrcs)
        ReDim Preserve src.TTP(nSrcs)
        ReDim Preserve src.DTP(nSrcs)
        ReDim Preserve src.VTP(nSrcs)
        ReDim Preserve src.QTP(nSrcs)
        ReDim Preserve src.src(nSrcs)
        ReDim Preserve src.FMT(nSrcs)
        ReDim Preserve src.BASIS(nSrcs)
        ReDim Preserve src.STAMP(nSrcs)
        ReDim Preserve src.TStep(nSrcs)
        ReDim Preserve src.Ole(nSrcs)
        ReDim Preserve src.Ora(nSrcs)
        ReDim Preserve src.Obj(nSrcs)
        ReDim Preserve src.OleFailed(nSrcs)
        ReDim Preserve src.OraFailed(nSrcs)
        ReDim Preserve src.ds(nSrcs)
        ReDim Preserve src.dsf(nSrcs)
        ReDim Preserve src.rf(nSrcs)
        ReDim Preserve src.SQLite(nSrcs)
    End Sub


End Module
End Namespace
