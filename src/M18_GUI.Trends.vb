' Builds and opens trend charts for a stream, node or heat exchanger, and computes screen
' rectangles for frames drawn around diagram items. ShowTrend checks the session and time interval
' and resets the shared chart settings in GRP. One of the three builders then fills the shared tag
' array TR, and frmChart opens modally afterwards, so the builders must run after that reset and
' before the dialog. Each builder grows TR one slot at a time, keeps GRP.TagCount equal to the
' number of slots, and passes each slot to Trend_FillG2 with a type code and an index. The
' position routines share one world-to-screen mapping: subtract the zoom origin ZM.X1/ZM.Y1, then
' multiply by ZM.FactX/ZM.FactY.
Option Strict Off
Option Explicit On

Namespace Torlafen.Net
Partial Module M18_GUI
	
    ''' <summary>
    ''' Opens the trend chart for the item at Index, and strVarTP picks the builder: "N" for a node,
    ''' "E" for an exchanger, "S" for a stream. An Index of 0 returns at once. Any other code in
    ''' strVarTP adds no tags, but the dialog still opens.
    ''' </summary>
    Public Sub ShowTrend(ByVal strVarTP As String, ByVal Index As Integer)
        Dim ISt As Date
        Dim IED As Date
        Dim frm As frmChart
        Dim Res As DialogResult
        If Index = 0 Then Exit Sub
        ' When DelRec has entries past slot 0, the task must be saved first, and nothing opens if
        ' IsTaskSaved reports false.
        If UBound(BDT.DelRec) > 0 Then If IsTaskSaved() = False Then Exit Sub
        ' IsTItervalDefined fills ISt and IED, and the chart is not shown without a defined
        ' interval.
        If IsTItervalDefined(ISt, IED) = False Then Exit Sub
        Span_DefPos(ISt, IED)
        ' GRP is replaced by a copy of GRP_Init so that settings from an earlier chart do not
        ' carry over. ShowTrendNode and ShowTrendExch continue counting from the TagCount this
        ' copy holds.
        GRP = CloneObj(GRP_Init)
        GRP.QLimit = 0
        GRP.ChartCount = GetMaxChartCount
        GRP.Pos = 1
        HST.TpIdx = 0
        ' The chart's last date is the end of the interval.
        GRP.LastDate = IED
        SetDates(SPN.XUnit, GRP.LastDate, 0, GRP.ZeroDate, Nothing, IED)
        ' Tags are built only when OMode is 1500. In any other mode the dialog opens with the
        ' reset GRP and whatever TR already holds.
        If WorkMode.OMode = 1500 Then
            Select Case strVarTP
                Case "N" : ShowTrendNode(Index)
                Case "E" : ShowTrendExch(Index)
                Case "S" : ShowTrendStrm(Index)
            End Select
        End If
        frm = New frmChart()
        ' The modal dialog blocks until it is closed, and the form is disposed right after. Res is
        ' not examined.
        Res = frm.ShowDialog()
        frm.Dispose()
SUB_EXIT:
        Exit Sub
    End Sub
    
    ''' <summary>
    ''' Fills TR for one stream. Slot 0 is the stream itself, followed by optional tags for
    ''' components, temperature, pressure, wetness, water, pipe and fluid properties, and a closing
    ''' QMIN tag. Each addition raises GRP.TagCount, ReDims TR with Preserve to TagCount - 1, then
    ''' fills slot TagCount - 1, so UBound(TR) always equals TagCount - 1.
    ''' </summary>
    Public Sub ShowTrendStrm(ByVal StrmPos As Integer)
        Dim CPos As Integer
        Dim TPos As Integer
        Dim GTPos As Integer
        GRP.Name = Msg(132, -1) & " " & BDT.Strm.ID(StrmPos)
        GRP.TagCount = 1
        ' Starts a new TR with exactly one slot, which drops any earlier tags.
        ReDim TR(GRP.TagCount - 1)
        Trend_FillG2("S", 0, StrmPos, 0)
        ' Component tags are added only when AreCompsBalanced is true. The slot passed is CPos,
        ' which matches TagCount - 1 because the count starts at 1: for component 1 the count
        ' becomes 2 and the slot is 1.
        If AreCompsBalanced(StrmPos) = True Then
            For CPos = 1 To BDT.C.n
                GRP.TagCount = GRP.TagCount + 1
                ReDim Preserve TR(GRP.TagCount - 1)
                GTPos = CPos
                Trend_FillG2("C", CPos, StrmPos, GTPos)
            Next
        End If
        ' Each optional quantity is added only when its variable index is positive.
        If BDT.sTemp(StrmPos).Var > 0 Then
            GRP.TagCount = GRP.TagCount + 1
            ReDim Preserve TR(GRP.TagCount - 1)
            Trend_FillG2("T", GRP.TagCount - 1, BDT.sTemp(StrmPos).Var, 0)
        End If
        If BDT.SPres(StrmPos).Var > 0 Then
            GRP.TagCount = GRP.TagCount + 1
            ReDim Preserve TR(GRP.TagCount - 1)
            Trend_FillG2("P", GRP.TagCount - 1, BDT.SPres(StrmPos).Var, 0)
        End If
        If BDT.SWetn(StrmPos).Var > 0 Then
            GRP.TagCount = GRP.TagCount + 1
            ReDim Preserve TR(GRP.TagCount - 1)
            Trend_FillG2("X", GRP.TagCount - 1, BDT.SWetn(StrmPos).Var, 0)
        End If
        ' Water also uses type code "X", so it gives a second X tag next to wetness.
        If BDT.SWater(StrmPos) > 0 Then
            GRP.TagCount = GRP.TagCount + 1
            ReDim Preserve TR(GRP.TagCount - 1)
            Trend_FillG2("X", GRP.TagCount - 1, BDT.SWater(StrmPos), 0)
        End If
        ' Streams with HyS > 0 always add five tags: T1Pipe, T2Pipe, the Node.Pres variables of
        ' SN1 and SN2, and EpsPipe. Density and viscosity follow only if they are defined, and
        ' both use code "V".
        If BDT.HyS(StrmPos) > 0 Then
            GRP.TagCount = GRP.TagCount + 1
            ReDim Preserve TR(GRP.TagCount - 1)
            Trend_FillG2("T", GRP.TagCount - 1, BDT.T1Pipe(StrmPos), 0)
            GRP.TagCount = GRP.TagCount + 1
            ReDim Preserve TR(GRP.TagCount - 1)
            Trend_FillG2("T", GRP.TagCount - 1, BDT.T2Pipe(StrmPos), 0)
            GRP.TagCount = GRP.TagCount + 1
            ReDim Preserve TR(GRP.TagCount - 1)
            TPos = BDT.SN1(StrmPos)
            Trend_FillG2("P", GRP.TagCount - 1, BDT.Node.Pres(TPos), 0)
            GRP.TagCount = GRP.TagCount + 1
            ReDim Preserve TR(GRP.TagCount - 1)
            TPos = BDT.SN2(StrmPos)
            Trend_FillG2("P", GRP.TagCount - 1, BDT.Node.Pres(TPos), 0)
            GRP.TagCount = GRP.TagCount + 1
            ReDim Preserve TR(GRP.TagCount - 1)
            Trend_FillG2("EPS", GRP.TagCount - 1, BDT.EpsPipe(StrmPos), 0)
            If BDT.SDens(StrmPos).Var > 0 Then
                GRP.TagCount = GRP.TagCount + 1
                ReDim Preserve TR(GRP.TagCount - 1)
                Trend_FillG2("V", GRP.TagCount - 1, BDT.SDens(StrmPos).Var, 0)
            End If
            If BDT.SVisc(StrmPos).Var > 0 Then
                GRP.TagCount = GRP.TagCount + 1
                ReDim Preserve TR(GRP.TagCount - 1)
                Trend_FillG2("V", GRP.TagCount - 1, BDT.SVisc(StrmPos).Var, 0)
            End If
        End If
        ' A stream with no optional data still yields two tags: the stream in slot 0 and QMIN in
        ' slot 1.
        GRP.TagCount = GRP.TagCount + 1
        ReDim Preserve TR(GRP.TagCount - 1)
        Trend_FillG2("QMIN", GRP.TagCount - 1, 1, 0)
SUB_EXIT:
        Exit Sub
    End Sub
    
    ''' <summary>
    ''' Fills TR for a node in this order: one stream tag per inlet, the distinct T, P and X
    ''' variables of the inlets for heat nodes, the node pressure for hydraulic nodes, one tag per
    ''' reaction for reaction nodes, and finally QMIN and IMB.
    ''' </summary>
    Public Sub ShowTrendNode(ByVal NodePos As Integer)
        Dim RPos As Integer
        Dim StrmPos As Integer
        Dim NodeTyp As Integer
        Dim VPos As Integer
        Dim UOP As Integer
        GRP.Name = Msg(50, -1) & " " & BDT.Node.ID(NodePos)
        ' TR is reset to one slot but GRP.TagCount is not, so slot numbers continue from the count
        ' copied from GRP_Init.
        ReDim TR(0)
        For UOP = 1 To BDT.Node.nInS(NodePos)
            ' Entries in InS may be signed, and Math.Abs yields the stream position whatever the
            ' sign.
            StrmPos = Math.Abs(BDT.Node.InS(NodePos, UOP))
            GRP.TagCount = GRP.TagCount + 1
            ReDim Preserve TR(GRP.TagCount - 1)
            VPos = StrmPos
            Trend_FillG2("S", GRP.TagCount - 1, VPos, 0)
        Next
        ' NodeTyp, as it stands after IsHeatNode, selects the row of HNode.Func. Column 1 gives a
        ' temperature variable, column 2 a pressure variable and column 3 an X variable.
        If IsHeatNode(NodePos, NodeTyp) = True Then
            Dim TFlag() As Integer
            ' TFlag covers temperature numbers 0..T.n, and a nonzero entry marks a variable
            ' already added, so two inlets sharing variable 4 give one tag. Because VB's And does
            ' not short-circuit, TFlag(0) is read even when Func is 0, and that slot exists.
            ReDim TFlag(BDT.T.n)
            For UOP = 1 To BDT.Node.nInS(NodePos)
                StrmPos = Math.Abs(BDT.Node.InS(NodePos, UOP))
                ' Inlets with a nonzero EnS entry are skipped in all three passes.
                If BDT.EnS(StrmPos) = 0 Then
                    If BDT.HNode.Func(NodeTyp, UOP, 1) > 0 And TFlag(BDT.HNode.Func(NodeTyp, UOP, 1)) = 0 Then
                        GRP.TagCount = GRP.TagCount + 1
                        ReDim Preserve TR(GRP.TagCount - 1)
                        ' The variable ID goes back through GetVarPos to get the position passed
                        ' to Trend_FillG2.
                        VPos = GetVarPos("T", BDT.T.ID(BDT.HNode.Func(NodeTyp, UOP, 1)), "")
                        Trend_FillG2("T", GRP.TagCount - 1, VPos, 0)
                        TFlag(BDT.HNode.Func(NodeTyp, UOP, 1)) = BDT.HNode.Func(NodeTyp, UOP, 1)
                    End If
                End If
            Next
            Dim PFlag() As Integer
            ' The pressure pass uses the same duplicate filter as TFlag.
            ReDim PFlag(BDT.P.n)
            For UOP = 1 To BDT.Node.nInS(NodePos)
                StrmPos = Math.Abs(BDT.Node.InS(NodePos, UOP))
                If BDT.EnS(StrmPos) = 0 Then
                    If BDT.HNode.Func(NodeTyp, UOP, 2) > 0 And PFlag(BDT.HNode.Func(NodeTyp, UOP, 2)) = 0 Then
                        GRP.TagCount = GRP.TagCount + 1
                        ReDim Preserve TR(GRP.TagCount - 1)
                        VPos = GetVarPos("P", BDT.P.ID(BDT.HNode.Func(NodeTyp, UOP, 2)), "")
                        Trend_FillG2("P", GRP.TagCount - 1, VPos, 0)
                        PFlag(BDT.HNode.Func(NodeTyp, UOP, 2)) = BDT.HNode.Func(NodeTyp, UOP, 2)
                    End If
                End If
            Next
            Dim XFlag() As Integer
            ' The X pass uses the same duplicate filter again.
            ReDim XFlag(BDT.X.n)
            For UOP = 1 To BDT.Node.nInS(NodePos)
                StrmPos = Math.Abs(BDT.Node.InS(NodePos, UOP))
                If BDT.EnS(StrmPos) = 0 Then
                    If BDT.HNode.Func(NodeTyp, UOP, 3) > 0 And XFlag(BDT.HNode.Func(NodeTyp, UOP, 3)) = 0 Then
                        GRP.TagCount = GRP.TagCount + 1
                        ReDim Preserve TR(GRP.TagCount - 1)
                        VPos = GetVarPos("X", BDT.X.ID(BDT.HNode.Func(NodeTyp, UOP, 3)), "")
                        Trend_FillG2("X", GRP.TagCount - 1, VPos, 0)
                        XFlag(BDT.HNode.Func(NodeTyp, UOP, 3)) = BDT.HNode.Func(NodeTyp, UOP, 3)
                    End If
                End If
            Next
        End If
        If BDT.Node.HyN(NodePos) > 0 Then
            GRP.TagCount = GRP.TagCount + 1
            ReDim Preserve TR(GRP.TagCount - 1)
            Trend_FillG2("P", GRP.TagCount - 1, BDT.Node.Pres(NodePos), 0)
        End If
        ' NodeTyp is reused here as set by IsReacNode. Each reaction listed in RNode.Reac gives
        ' one "RE" tag carrying the node and the reaction number.
        If IsReacNode(NodePos, NodeTyp) = True Then
            For RPos = 1 To BDT.RNode.NR(NodeTyp)
                GRP.TagCount = GRP.TagCount + 1
                ReDim Preserve TR(GRP.TagCount - 1)
                Trend_FillG2("RE", GRP.TagCount - 1, NodePos, BDT.RNode.Reac(NodeTyp, RPos))
            Next
        End If
        ' Two slots are added at once. For example, a TagCount of 5 becomes 7, with QMIN in slot 5
        ' and IMB for this node in slot 6.
        GRP.TagCount = GRP.TagCount + 1 + 1
        ReDim Preserve TR(GRP.TagCount - 1)
        Trend_FillG2("QMIN", GRP.TagCount - 2, 1, 0)
        Trend_FillG2("IMB", GRP.TagCount - 1, NodePos, 1)
SUB_EXIT:
        Exit Sub
    End Sub
    
    ''' <summary>
    ''' Fills TR for a heat exchanger in this order: the Q and HTC tags, the hot stream HS and the
    ''' cold stream CS, the distinct inlet and outlet T, P and X variables of both sides, and QMIN.
    ''' </summary>
    Public Sub ShowTrendExch(ByVal ExchPos As Integer)
        Dim VPos, ICPos, InS, SIdx As Integer
        Dim HCPos As Integer
        Dim StCh() As Integer
        Dim ChStrip() As Integer
        Dim TCh() As Integer
        Dim PCh() As Integer
        Dim XCh() As Integer
        GRP.Name = Msg(542, -1) & " " & BDT.Exch.ID(ExchPos)
        ' StCh fixes the order with the hot side first, so the variable tags run hot inlet, hot
        ' outlet, cold inlet, cold outlet.
        StCh = {BDT.Exch.HS(ExchPos), BDT.Exch.CS(ExchPos)}
        ReDim TR(0)
        GRP.TagCount = GRP.TagCount + 1
        ReDim Preserve TR(GRP.TagCount - 1)
        Trend_FillG2("Q", GRP.TagCount - 1, ExchPos, 0)
        GRP.TagCount = GRP.TagCount + 1
        ReDim Preserve TR(GRP.TagCount - 1)
        Trend_FillG2("HTC", GRP.TagCount - 1, ExchPos, 0)
        For ICPos = 0 To UBound(StCh)
            InS = StCh(ICPos)
            GRP.TagCount = GRP.TagCount + 1
            ReDim Preserve TR(GRP.TagCount - 1)
            SIdx = InS
            Trend_FillG2("S", GRP.TagCount - 1, SIdx, 0)
        Next
        ' TCh marks temperature numbers already added, so a variable shared by two ends gives one
        ' tag, and TCh(0) exists for the non-short-circuit And below.
        ReDim TCh(BDT.T.n)
        For ICPos = 0 To UBound(StCh)
            InS = StCh(ICPos)
            ' HCPos 1 reads the inlet arrays HI/CI and HCPos 2 reads the outlet arrays HO/CO.
            ' Their second index selects 1 for temperature, 2 for pressure or 3 for X.
            For HCPos = 1 To 2
                Dim IsInlet = (HCPos = 1)
                If IsInlet Then
                    ' The side is chosen by comparing with HS. If both sides name the same stream,
                    ' the hot arrays are read twice and the flag array drops the repeats.
                    If InS = BDT.Exch.HS(ExchPos) Then
                        ChStrip = {BDT.Exch.HI(ExchPos, 1)}
                    Else
                        ChStrip = {BDT.Exch.CI(ExchPos, 1)}
                    End If
                Else
                    If InS = BDT.Exch.HS(ExchPos) Then
                        ChStrip = {BDT.Exch.HO(ExchPos, 1)}
                    Else
                        ChStrip = {BDT.Exch.CO(ExchPos, 1)}
                    End If
                End If
                If ChStrip(0) > 0 And TCh(ChStrip(0)) = 0 Then
                    GRP.TagCount = GRP.TagCount + 1
                    ReDim Preserve TR(GRP.TagCount - 1)
                    VPos = GetVarPos("T", BDT.T.ID(ChStrip(0)), "")
                    VPos = ChStrip(0)
                    Trend_FillG2("T", GRP.TagCount - 1, VPos, 0)
                    TCh(ChStrip(0)) = ChStrip(0)
                End If
            Next
        Next
        ' The pressure pass has the same shape, using column 2 and the flag array PCh.
        ReDim PCh(BDT.P.n)
        For ICPos = 0 To UBound(StCh)
            InS = StCh(ICPos)
            For HCPos = 1 To 2
                Dim IsInlet = (HCPos = 1)
                If IsInlet Then
                    If InS = BDT.Exch.HS(ExchPos) Then
                        ChStrip = {BDT.Exch.HI(ExchPos, 2)}
                    Else
                        ChStrip = {BDT.Exch.CI(ExchPos, 2)}
                    End If
                Else
                    If InS = BDT.Exch.HS(ExchPos) Then
                        ChStrip = {BDT.Exch.HO(ExchPos, 2)}
                    Else
                        ChStrip = {BDT.Exch.CO(ExchPos, 2)}
                    End If
                End If
                If ChStrip(0) > 0 And PCh(ChStrip(0)) = 0 Then
                    GRP.TagCount = GRP.TagCount + 1
                    ReDim Preserve TR(GRP.TagCount - 1)
                    VPos = ChStrip(0)
                    Trend_FillG2("P", GRP.TagCount - 1, VPos, 0)
                    PCh(ChStrip(0)) = ChStrip(0)
                End If
            Next
        Next
        ' The X pass uses column 3 and the flag array XCh.
        ReDim XCh(BDT.X.n)
        For ICPos = 0 To UBound(StCh)
            InS = StCh(ICPos)
            For HCPos = 1 To 2
                Dim IsInlet = (HCPos = 1)
                If IsInlet Then
                    If InS = BDT.Exch.HS(ExchPos) Then
                        ChStrip = {BDT.Exch.HI(ExchPos, 3)}
                    Else
                        ChStrip = {BDT.Exch.CI(ExchPos, 3)}
                    End If
                Else
                    If InS = BDT.Exch.HS(ExchPos) Then
                        ChStrip = {BDT.Exch.HO(ExchPos, 3)}
                    Else
                        ChStrip = {BDT.Exch.CO(ExchPos, 3)}
                    End If
                End If
                If ChStrip(0) > 0 And XCh(ChStrip(0)) = 0 Then
                    GRP.TagCount = GRP.TagCount + 1
                    ReDim Preserve TR(GRP.TagCount - 1)
                    VPos = ChStrip(0)
                    Trend_FillG2("X", GRP.TagCount - 1, VPos, 0)
                    XCh(ChStrip(0)) = ChStrip(0)
                End If
            Next
        Next
        GRP.TagCount = GRP.TagCount + 1
        ReDim Preserve TR(GRP.TagCount - 1)
        Trend_FillG2("QMIN", GRP.TagCount - 1, 1, 0)
SUB_EXIT:
        Exit Sub
    End Sub
    
    ''' <summary>
    ''' Returns the screen rectangle of a comment text, inset by Strip. The anchor is mapped to
    ''' screen, and StringPosition reports the corner LX, LY of the horizontal text. The anchor is
    ''' treated as the text center, so twice its distance to that corner gives the full width and
    ''' height.
    ''' </summary>
    Public Sub DescFramePosition(ByVal DescPos As Integer, ByVal Strip As Integer, ByRef X1 As Single, ByRef Y1 As Single, ByRef X2 As Single, ByRef Y2 As Single)
        Dim Angle As Single
        Dim TH As Single
        Dim LX As Single
        Dim LY As Single
        Dim Wd As Single
        Dim Ht As Single
        Angle = 0
        ' Comments are measured at twice the font size DRW.FCom.
        TH = GetStrmFSize(2 * DRW.FCom)
        X1 = CDbl(GUI.X1D(DescPos) - ZM.X1) * ZM.FactX
        Y1 = CDbl(GUI.Y1D(DescPos) - ZM.Y1) * ZM.FactY
        StringPosition(BDT.Com.Txt(DescPos), TH, Angle, X1, Y1, X1, Y1, LX, LY)
        ' For example, an anchor X1 of 120 with an LX of 80 gives a Wd of 80, then X1 becomes 80
        ' and X2 becomes 160.
        Wd = 2 * (X1 - LX)
        Ht = 2 * (Y1 - LY)
        X1 = CSng(X1 - (Wd / 2))
        Y1 = CSng(Y1 - (Ht / 2))
        X2 = CSng(X1 + Wd)
        Y2 = CSng(Y1 + Ht)
        ' Each edge moves inward by Strip/2 times the zoom factor. With Strip 10 and FactX 1, the
        ' box above becomes 85 to 155.
        X1 = CSng(X1 + (Strip / 2) * ZM.FactX)
        Y1 = CSng(Y1 + (Strip / 2) * ZM.FactY)
        X2 = CSng(X2 - (Strip / 2) * ZM.FactX)
        Y2 = CSng(Y2 - (Strip / 2) * ZM.FactY)
    End Sub
    
    ''' <summary>
    ''' Maps the stored image rectangle to screen with the shared transform. Option Strict Off lets
    ''' the Double results go into the Single parameters.
    ''' </summary>
    Public Sub ImagePosition(ByRef X1 As Single, ByRef Y1 As Single, ByRef X2 As Single, ByRef Y2 As Single)
        X1 = CDbl(GUI.X1I - ZM.X1) * ZM.FactX
        Y1 = CDbl(GUI.Y1I - ZM.Y1) * ZM.FactY
        X2 = CDbl(GUI.X2I - ZM.X1) * ZM.FactX
        Y2 = CDbl(GUI.Y2I - ZM.Y1) * ZM.FactY
    End Sub
    
    ''' <summary>
    ''' Insets by Strip in world units before scaling, while the text frames inset by Strip/2 after
    ''' scaling. For example, an X1N of 10 and an X2N of 50 with Strip 2, ZM.X1 0 and FactX 2 give
    ''' an X1 of 24 and an X2 of 96.
    ''' </summary>
    Public Sub NodeFramePosition(ByVal NodePos As Integer, ByVal Strip As Integer, ByRef X1 As Single, ByRef Y1 As Single, ByRef X2 As Single, ByRef Y2 As Single)
        X1 = CDbl(GUI.X1N(NodePos) + Strip - ZM.X1) * ZM.FactX
        Y1 = CDbl(GUI.Y1N(NodePos) + Strip - ZM.Y1) * ZM.FactY
        X2 = CDbl(GUI.X2N(NodePos) - Strip - ZM.X1) * ZM.FactX
        Y2 = CDbl(GUI.Y2N(NodePos) - Strip - ZM.Y1) * ZM.FactY
    End Sub
    
    ''' <summary>
    ''' Uses the same computation as DescFramePosition, measured on the stream ID at the undoubled
    ''' font size DRW.FStrm.
    ''' </summary>
    Public Sub StrmFramePosition(ByVal StrmPos As Integer, ByVal Strip As Integer, ByRef X1 As Single, ByRef Y1 As Single, ByRef X2 As Single, ByRef Y2 As Single)
        Dim Angle As Single
        Dim TH As Single
        Dim LX As Single
        Dim LY As Single
        Dim Wd As Single
        Dim Ht As Single
        Angle = 0
        TH = GetStrmFSize(DRW.FStrm)
        X1 = CDbl(GUI.X1S(StrmPos) - ZM.X1) * ZM.FactX
        Y1 = CDbl(GUI.Y1S(StrmPos) - ZM.Y1) * ZM.FactY
        StringPosition(BDT.Strm.ID(StrmPos), TH, Angle, X1, Y1, X1, Y1, LX, LY)
        Wd = 2 * (X1 - LX)
        Ht = 2 * (Y1 - LY)
        X1 = CSng(X1 - (Wd / 2))
        Y1 = CSng(Y1 - (Ht / 2))
        X2 = CSng(X1 + Wd)
        Y2 = CSng(Y1 + Ht)
        X1 = CSng(X1 + (Strip / 2) * ZM.FactX)
        Y1 = CSng(Y1 + (Strip / 2) * ZM.FactY)
        X2 = CSng(X2 - (Strip / 2) * ZM.FactX)
        Y2 = CSng(Y2 - (Strip / 2) * ZM.FactY)
    End Sub
    
End Module
End Namespace
