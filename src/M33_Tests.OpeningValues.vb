Namespace Torlafen.Net
Partial Module M33_Tests

    ''' <summary>Define previous values to put as missing values in Opening File</summary>
    ''' <param name="mm">Counter of previous missing values (Input/Output)</param>
    ''' <param name="TagT">Final (UnSolved) Tag for T (Output)</param>
    ''' <param name="TagP">Final (UnSolved) Tag for P (Output)</param>
    ''' <param name="TagX">Final (UnSolved) Tag for X (Output)</param>
    ''' <param name="TagAux">Final (UnSolved) Tag for Auxiliary variable (Output)</param>
    Sub DefOpeningStream(ByVal Mode As Integer, ByVal StrmPos As Integer, ByVal ValNeeded As Boolean, ByVal vntMVal() As String, ByRef mm As Integer, ByRef ToConfirm As Boolean, ByRef TagT As String, ByRef TagP As String, ByRef TagX As String, Optional ByRef TagAux As String = "")
        ' Each stream property that has a variable (position > 0) is switched to its "&PZ"
        ' counterpart; properties with position 0 are left as they are.
        Dim iPos As Integer, iPosPZ As Integer
        TagT = ""
        TagP = ""
        TagX = ""
        TagAux = ""

        ' State variables
        iPos = BDT.sTemp(StrmPos).Var
        If iPos > 0 Then
            iPosPZ = GetVarPos("T", BDT.T.ID(iPos) + "&PZ", "")
            If iPosPZ = 0 Then
                ' mm counts only variables created now; an already existing "&PZ" variable is
                ' reused without counting.
                mm = mm + 1
                If Mode < 2 Then
                    DefPrevTemp(Mode, iPos, ValNeeded, iPosPZ, Nothing, ToConfirm)
                    ' Tags are filled only below Mode 2; in Mode 2 they stay empty.
                    TagT = BDT.T.ID(iPosPZ)
                Else
                    ' In Mode 2 the value text is vntMVal(mm) after the increment, so vntMVal
                    ' needs one entry per newly created variable, in the order T, P, wetness,
                    ' water, auxiliary; with mm starting at 0, index 0 is never read. A short
                    ' array throws here.
                    DefPrevTemp(2, iPos, ValNeeded, iPosPZ, vntMVal(mm), ToConfirm)
                End If
            End If
            ' The stream now points at the previous-period variable, whether it was just created
            ' or already existed.
            BDT.sTemp(StrmPos).Var = iPosPZ
        End If

        iPos = BDT.SPres(StrmPos).Var
        If iPos > 0 Then
            iPosPZ = GetVarPos("P", BDT.P.ID(iPos) + "&PZ", "")
            If iPosPZ = 0 Then
                mm = mm + 1
                If Mode < 2 Then
                    DefPrevPres(Mode, iPos, ValNeeded, iPosPZ, Nothing, ToConfirm)
                    TagP = BDT.P.ID(iPosPZ)
                Else
                    DefPrevPres(2, iPos, ValNeeded, iPosPZ, vntMVal(mm), ToConfirm)
                End If
            End If
            BDT.SPres(StrmPos).Var = iPosPZ
        End If

        iPos = BDT.SWetn(StrmPos).Var
        If iPos > 0 Then
            iPosPZ = GetVarPos("X", BDT.X.ID(iPos) + "&PZ", "")
            If iPosPZ = 0 Then
                mm = mm + 1
                If Mode < 2 Then
                    DefPrevWetn(Mode, iPos, ValNeeded, iPosPZ, Nothing, ToConfirm)
                    TagX = BDT.X.ID(iPosPZ)
                Else
                    DefPrevWetn(2, iPos, ValNeeded, iPosPZ, vntMVal(mm), ToConfirm)
                End If
            End If
            BDT.SWetn(StrmPos).Var = iPosPZ
        End If

        iPos = BDT.SWater(StrmPos)
        If iPos > 0 Then
            iPosPZ = GetVarPos("X", BDT.X.ID(iPos) + "&PZ", "")
            If iPosPZ = 0 Then
                mm = mm + 1
                If Mode < 2 Then
                    DefPrevWetn(Mode, iPos, ValNeeded, iPosPZ, Nothing, ToConfirm)
                    ' Wetness and water both write TagX, so when both create a variable TagX holds
                    ' the water tag.
                    TagX = BDT.X.ID(iPosPZ)
                Else
                    DefPrevWetn(2, iPos, ValNeeded, iPosPZ, vntMVal(mm), ToConfirm)
                End If
            End If
            BDT.SWater(StrmPos) = iPosPZ
        End If
        iPos = BDT.SDens(StrmPos).Var
        If iPos > 0 Then
            ' Density is kept as an auxiliary variable: type "V" with IDs from BDT.A.
            iPosPZ = GetVarPos("V", BDT.A.ID(iPos) + "&PZ", "")
            If iPosPZ = 0 Then
                mm = mm + 1
                If Mode < 2 Then
                    DefPrevAux(Mode, iPos, ValNeeded, iPosPZ, Nothing, ToConfirm)
                    TagAux = BDT.A.ID(iPosPZ)
                Else
                    DefPrevAux(2, iPos, ValNeeded, iPosPZ, vntMVal(mm), ToConfirm)
                End If
            End If
            BDT.SDens(StrmPos).Var = iPosPZ
        End If

    End Sub

    ''' <summary>Define previous values of heat streams to put as missing values in Opening File</summary>
    ''' <param name="mm">Counter of previous missing values (Input/Output)</param>
    ''' <param name="TagT">Final (UnSolved) Tag for T (Output)</param>
    ''' <param name="TagP">Final (UnSolved) Tag for P (Output)</param>
    ''' <param name="TagX">Final (UnSolved) Tag for X (Output)</param>
    Sub DefOpeningHNode(ByVal Mode As Integer, ByVal StrmPos As Integer, ByVal NodePos As Integer, ByVal ValNeeded As Boolean, ByVal vntMVal() As String, ByRef mm As Integer, ByRef ToConfirm As Boolean, ByRef TagT As String, ByRef TagP As String, ByRef TagX As String)
        Dim iPos As Integer, iPosPZ As Integer, iHPos As Integer, iHPos2 As Integer, iInPos As Integer
        TagT = ""
        TagP = ""
        TagX = ""

        ' Heat Stream
        If Not IsHeatNode(NodePos, iHPos) Then Exit Sub
        ' Outputs follow the inputs in the second index of Func: with 2 inputs the output entry is
        ' 3.
        iInPos = GetIStrmPos(BDT.Strm.ID(StrmPos), NodePos) 'input position
        iHPos2 = BDT.Node.nInS(NodePos) + 1 'Output position

        ' Take properties
        BDT.HNode.Func(iHPos, iHPos2, 0) = BDT.HNode.Func(iHPos, iInPos, 0)
        BDT.HNode.Func(iHPos, iHPos2, 1) = BDT.HNode.Func(iHPos, iInPos, 1)
        BDT.HNode.Func(iHPos, iHPos2, 2) = BDT.HNode.Func(iHPos, iInPos, 2)
        BDT.HNode.Func(iHPos, iHPos2, 3) = BDT.HNode.Func(iHPos, iInPos, 3)
        ' Temperature
        iPos = BDT.HNode.Func(iHPos, iInPos, 1)
        If iPos > 0 Then
            iPosPZ = GetVarPos("T", BDT.T.ID(iPos) + "&PZ", "")
            If iPosPZ = 0 Then
                mm = mm + 1
                If Mode < 2 Then
                    DefPrevTemp(Mode, iPos, ValNeeded, iPosPZ, Nothing, ToConfirm)
                    TagT = BDT.T.ID(iPosPZ)
                Else
                    DefPrevTemp(2, iPos, ValNeeded, iPosPZ, vntMVal(mm), ToConfirm)
                End If
            End If
            BDT.HNode.Func(iHPos, iHPos2, 1) = iPosPZ
        End If

        ' Pressure
        iPos = BDT.HNode.Func(iHPos, iInPos, 2)
        If iPos > 0 Then
            iPosPZ = GetVarPos("P", BDT.P.ID(iPos) + "&PZ", "")
            If iPosPZ = 0 Then
                mm = mm + 1
                If Mode < 2 Then
                    DefPrevPres(Mode, iPos, ValNeeded, iPosPZ, Nothing, ToConfirm)
                    TagP = BDT.P.ID(iPosPZ)
                Else
                    DefPrevPres(2, iPos, ValNeeded, iPosPZ, vntMVal(mm), ToConfirm)
                End If
            End If
            BDT.HNode.Func(iHPos, iHPos2, 2) = iPosPZ
        End If

        ' Wetness
        iPos = BDT.HNode.Func(iHPos, iInPos, 3)
        If iPos > 0 Then
            iPosPZ = GetVarPos("X", BDT.X.ID(iPos) + "&PZ", "")
            If iPosPZ = 0 Then
                mm = mm + 1
                If Mode < 2 Then
                    DefPrevWetn(Mode, iPos, ValNeeded, iPosPZ, Nothing, ToConfirm)
                    TagX = BDT.X.ID(iPosPZ)
                Else
                    DefPrevWetn(2, iPos, ValNeeded, iPosPZ, vntMVal(mm), ToConfirm)
                End If
            End If
            BDT.HNode.Func(iHPos, iHPos2, 3) = iPosPZ
        End If

    End Sub

    ''' <summary>Take all Stream Parameters for Stream StrmPos to Stream StrmPos2</summary>
    ''' <remarks>All variables including Compositions and Prep are Ok (NO PZ variables here)</remarks>
    Sub TakeStrmParams(ByVal StrmPos As Integer, ByVal StrmPos2 As Integer)
        Dim c As Integer

        BDT.Strm.ID(StrmPos2) = BDT.Strm.ID(StrmPos)
        BDT.Strm.Desc(StrmPos2) = BDT.Strm.Desc(StrmPos)
        BDT.Strm.Tp(StrmPos2) = BDT.Strm.Tp(StrmPos)
        BDT.Strm.InV(StrmPos2) = BDT.Strm.InV(StrmPos)
        BDT.Strm.OutV(StrmPos2) = BDT.Strm.OutV(StrmPos)
        BDT.Strm.MErr(StrmPos2) = BDT.Strm.MErr(StrmPos)
        BDT.Strm.AbsErr(StrmPos2) = BDT.Strm.AbsErr(StrmPos)
        BDT.Strm.ImpRef(StrmPos2) = BDT.Strm.ImpRef(StrmPos)
        BDT.Strm.ExpTag(StrmPos2) = BDT.Strm.ExpTag(StrmPos)
        BDT.Strm.OrigSet(StrmPos2) = BDT.Strm.OrigSet(StrmPos)
        BDT.Strm.Comm(StrmPos2) = BDT.Strm.Comm(StrmPos)
        BDT.SModel(StrmPos2) = BDT.SModel(StrmPos)

        BDT.sTemp(StrmPos2) = BDT.sTemp(StrmPos)
        BDT.SPres(StrmPos2) = BDT.SPres(StrmPos)
        BDT.SWetn(StrmPos2) = BDT.SWetn(StrmPos)
        BDT.SWater(StrmPos2) = BDT.SWater(StrmPos)
        BDT.SSteam(StrmPos2) = BDT.SSteam(StrmPos)
        BDT.AsWater(StrmPos2) = BDT.AsWater(StrmPos)

        BDT.SDiam(StrmPos2) = BDT.SDiam(StrmPos)
        BDT.SDens(StrmPos2) = BDT.SDens(StrmPos)
        BDT.SVisc(StrmPos2) = BDT.SVisc(StrmPos)
        BDT.PrepS(StrmPos2) = BDT.PrepS(StrmPos)
        BDT.FlowBas(StrmPos2) = BDT.FlowBas(StrmPos)
        ' ConcBas is copied only when StrmPos2 is its own master stream, and then from the master
        ' of StrmPos.
        If StrmPos2 = BDT.MS(StrmPos2) Then BDT.ConcBas(StrmPos2) = BDT.ConcBas(BDT.MS(StrmPos))
        BDT.EnS(StrmPos2) = BDT.EnS(StrmPos)
        BDT.StS(StrmPos2) = BDT.StS(StrmPos)
        BDT.HyS(StrmPos2) = BDT.HyS(StrmPos)
        BDT.NPump(StrmPos2) = BDT.NPump(StrmPos)
        ' PPump holds four values per stream, indices 0 to 3.
        For c = 0 To 3
            BDT.PPump(StrmPos2, c) = BDT.PPump(StrmPos, c)
        Next c
        BDT.LPipe(StrmPos2) = BDT.LPipe(StrmPos)
        BDT.DPipe(StrmPos2) = BDT.DPipe(StrmPos)
        BDT.PRPipe(StrmPos2) = BDT.PRPipe(StrmPos)
        BDT.EpsPipe(StrmPos2) = BDT.EpsPipe(StrmPos)
        BDT.T1Pipe(StrmPos2) = BDT.T1Pipe(StrmPos)
        BDT.T2Pipe(StrmPos2) = BDT.T2Pipe(StrmPos)

    End Sub

    ''' <summary>Take all Stream Parameters for Stream StrmPos to Stream StrmPos2 for compound CompPos</summary>
    Sub TakeStrmCParams(ByVal StrmPos As Integer, ByVal StrmPos2 As Integer, ByVal CompPos As Integer)
        Dim c As Integer, iPos As Integer

        ' Values are read from the master stream of StrmPos2.
        iPos = BDT.MS(StrmPos2)
        c = CompPos
        BDT.C.Tp(StrmPos2, c) = BDT.C.Tp(iPos, c)
        BDT.C.InV(StrmPos2, c) = BDT.C.InV(iPos, c)
        BDT.C.OutV(StrmPos2, c) = BDT.C.OutV(iPos, c)
        BDT.C.MErr(StrmPos2, c) = BDT.C.MErr(iPos, c)
        BDT.C.AbsErr(StrmPos2, c) = BDT.C.AbsErr(iPos, c)
        BDT.C.ImpRef(StrmPos2, c) = BDT.C.ImpRef(iPos, c)
        BDT.C.Comm(StrmPos2, c) = BDT.C.Comm(iPos, c)
        BDT.C.ExpTag(StrmPos2, c) = BDT.C.ExpTag(iPos, c)
        BDT.C.OrigSet(StrmPos2, c) = BDT.C.OrigSet(iPos, c)
        ' PrepC is copied for every compound 1 to C.n, not only CompPos; c is reused as the loop
        ' index.
        For c = 1 To BDT.C.n
            BDT.PrepC(StrmPos2, c) = BDT.PrepC(iPos, c)
        Next c

    End Sub

    ''' <summary>Define previous values to put as missing values in Opening File</summary>
    ''' <remarks>Defines a special temp. variable as the previous of the current one at 2 Time points legth</remarks>
    Sub DefPrevTemp(ByVal Mode As Integer, ByVal VarPos As Integer, ByVal ValNeeded As Boolean, ByRef VarPosPZ As Integer, ByVal vntVal As String, ByRef ToConfirm As Boolean)
        Dim iPos As Integer, iPosPZ As Integer, sSystem As String = "", Found As Boolean
        iPos = VarPos
        VarPosPZ = GetVarPos("T", BDT.T.ID(iPos) + "&PZ", "")
        ' An existing "&PZ" variable is reused, so repeated calls never add a second one for the
        ' same tag.
        If VarPosPZ > 0 Then Exit Sub

        ' The count is raised and UpdateArrays called before anything is written at the new index
        ' iPosPZ; keep this order.
        BDT.T.n = BDT.T.n + 1
        UpdateArrays()
        iPosPZ = BDT.T.n
        BDT.T.ID(iPosPZ) = BDT.T.ID(iPos)
        BDT.T.Desc(iPosPZ) = BDT.T.Desc(iPos)
        BDT.T.Tp(iPosPZ) = BDT.T.Tp(iPos)
        BDT.T.MErr(iPosPZ) = BDT.T.MErr(iPos)
        BDT.T.AbsErr(iPosPZ) = BDT.T.AbsErr(iPos)
        BDT.T.ImpRef(iPosPZ) = BDT.T.ImpRef(iPos)
        BDT.T.ExpTag(iPosPZ) = ""
        BDT.T.OrigSet(iPosPZ) = ""
        BDT.T.Comm(iPosPZ) = ""
        BDT.PrepT(iPosPZ) = BDT.PrepT(iPos)

        ' Val Needed
        Dim Val As Double
        If Mode = 2 Then
            ' Blank or missing text becomes 8.0E+29 before conversion; text that is not a number
            ' makes CDbl throw. Found stays False in this mode, so nothing is appended to the
            ' missing-value grid.
            If IsNothing(vntVal) Or Trim(vntVal & "") = "" Then vntVal = (8.0E+29).ToString
            Val = CDbl(vntVal)
        ElseIf ValNeeded Then 'Check in File only if needed
            Val = GetOpeningValue("T", iPos, 0, BDT.BalTime1, sSystem, BDT.T.Tp(iPosPZ), BDT.T.MErr(iPosPZ), Found, 0)
            If Found Then
                ToConfirm = True
            End If
        Else
            ' Without a file lookup the previous value is the current input value of the source
            ' variable, and nothing is listed to confirm.
            Val = BDT.T.InV(iPos)
            Found = False
        End If
        ' Put in Table
        BDT.T.Tp(iPosPZ) = ValTP.f
        BDT.T.MErr(iPosPZ) = 0
        BDT.T.AbsErr(iPosPZ) = 0
        BDT.T.InV(iPosPZ) = Val
        BDT.T.OutV(iPosPZ) = 0
        BDT.T.ImpRef(iPosPZ) = sSystem
        If Found Then
            ' The new row still carries the plain tag when it is appended; the "&PZ" suffix is
            ' added afterwards, so moving the rename above this call changes what the call sees.
            AppendMissValue("T", iPosPZ, 0, Grid2D)
            ' Column 2 of the last Grid2D row gets the system, which relies on the row just
            ' appended being the last one.
            Grid2D(UBound(Grid2D), 2) = sSystem
        End If

        BDT.T.ID(iPosPZ) = BDT.T.ID(iPos) + "&PZ"
        ' The temporary ImpRef of sSystem is replaced by the source's ImpRef here, so the system
        ' found in the opening file is kept only in the missing-value grid row.
        BDT.T.ImpRef(iPosPZ) = BDT.T.ImpRef(iPos)

        VarPosPZ = iPosPZ

    End Sub

    ''' <summary>Define previous values to put as missing values in Opening File</summary>
    ''' <remarks>Defines a special pressure variable as the previous of the current one at 2 Time points legth</remarks>
    Sub DefPrevPres(ByVal Mode As Integer, ByVal VarPos As Integer, ByVal ValNeeded As Boolean, ByRef VarPosPZ As Integer, ByVal vntVal As String, ByRef ToConfirm As Boolean)
        Dim iPos As Integer, iPosPZ As Integer
        Dim sSystem As String = "", Found As Boolean
        iPos = VarPos
        VarPosPZ = GetVarPos("P", BDT.P.ID(iPos) + "&PZ", "")
        If VarPosPZ > 0 Then Exit Sub

        BDT.P.n = BDT.P.n + 1
        UpdateArrays()
        iPosPZ = BDT.P.n
        BDT.P.ID(iPosPZ) = BDT.P.ID(iPos)
        BDT.P.Desc(iPosPZ) = BDT.P.Desc(iPos)
        BDT.P.Tp(iPosPZ) = BDT.P.Tp(iPos)
        BDT.P.MErr(iPosPZ) = BDT.P.MErr(iPos)
        BDT.P.AbsErr(iPosPZ) = BDT.P.AbsErr(iPos)
        BDT.P.ImpRef(iPosPZ) = BDT.P.ImpRef(iPos)
        BDT.P.ExpTag(iPosPZ) = ""
        BDT.P.OrigSet(iPosPZ) = ""
        BDT.P.Comm(iPosPZ) = ""
        BDT.PrepP(iPosPZ) = BDT.PrepP(iPos)

        ' Val Needed
        Dim Val As Double
        If Mode = 2 Then
            If IsNothing(vntVal) Or Trim(vntVal & "") = "" Then vntVal = (8.0E+29).ToString
            Val = CDbl(vntVal)
        ElseIf ValNeeded Then 'Check in File only if needed
            Val = GetOpeningValue("P", iPos, 0, BDT.BalTime1, sSystem, BDT.P.Tp(iPosPZ), BDT.P.MErr(iPosPZ), Found, 0)
            If Found Then
                ToConfirm = True
            End If
        Else
            Val = BDT.P.InV(iPos)
            Found = False
        End If

        BDT.P.Tp(iPosPZ) = ValTP.f
        BDT.P.MErr(iPosPZ) = 0
        BDT.P.AbsErr(iPosPZ) = 0
        BDT.P.InV(iPosPZ) = Val
        BDT.P.OutV(iPosPZ) = 0
        BDT.P.ImpRef(iPosPZ) = sSystem
        If Found Then
            AppendMissValue("P", iPosPZ, 0, Grid2D)
            Grid2D(UBound(Grid2D), 2) = sSystem
        End If

        BDT.P.ID(iPosPZ) = BDT.P.ID(iPos) + "&PZ"
        BDT.P.ImpRef(iPosPZ) = BDT.P.ImpRef(iPos)

        VarPosPZ = iPosPZ

    End Sub

    ''' <summary>Define previous values to put as missing values in Opening File</summary>
    ''' <remarks>Defines a special moisture variable as the previous of the current one at 2 Time points legth</remarks>
    Sub DefPrevWetn(ByVal Mode As Integer, ByVal VarPos As Integer, ByVal ValNeeded As Boolean, ByRef VarPosPZ As Integer, ByVal vntVal As String, ByRef ToConfirm As Boolean)
        Dim iPos As Integer, iPosPZ As Integer
        Dim sSystem As String = "", Found As Boolean
        iPos = VarPos
        VarPosPZ = GetVarPos("X", BDT.X.ID(iPos) + "&PZ", "")
        If VarPosPZ > 0 Then Exit Sub

        BDT.X.n = BDT.X.n + 1
        UpdateArrays()
        iPosPZ = BDT.X.n
        BDT.X.ID(iPosPZ) = BDT.X.ID(iPos)
        BDT.X.Desc(iPosPZ) = BDT.X.Desc(iPos)
        BDT.X.Tp(iPosPZ) = BDT.X.Tp(iPos)
        BDT.X.MErr(iPosPZ) = BDT.X.MErr(iPos)
        BDT.X.AbsErr(iPosPZ) = BDT.X.AbsErr(iPos)
        BDT.X.ImpRef(iPosPZ) = BDT.X.ImpRef(iPos)
        BDT.X.ExpTag(iPosPZ) = ""
        BDT.X.OrigSet(iPosPZ) = ""
        BDT.X.Comm(iPosPZ) = ""
        BDT.PrepX(iPosPZ) = BDT.PrepX(iPos)

        ' Val Needed
        Dim Val As Double
        If Mode = 2 Then
            If IsNothing(vntVal) Or Trim(vntVal & "") = "" Then vntVal = (8.0E+29).ToString
            Val = CDbl(vntVal)
        ElseIf ValNeeded Then 'Check in File only if needed
            Val = GetOpeningValue("X", iPos, 0, BDT.BalTime1, sSystem, BDT.X.Tp(iPosPZ), BDT.X.MErr(iPosPZ), Found, 0)
            If Found Then
                ToConfirm = True
            End If
        Else
            Val = BDT.X.InV(iPos)
            Found = False
        End If

        BDT.X.Tp(iPosPZ) = ValTP.f
        BDT.X.MErr(iPosPZ) = 0
        BDT.X.AbsErr(iPosPZ) = 0
        BDT.X.InV(iPosPZ) = Val
        BDT.X.OutV(iPosPZ) = 0
        BDT.X.ImpRef(iPosPZ) = sSystem
        If Found Then
            AppendMissValue("X", iPosPZ, 0, Grid2D)
            Grid2D(UBound(Grid2D), 2) = sSystem
        End If

        BDT.X.ID(iPosPZ) = BDT.X.ID(iPos) + "&PZ"
        BDT.X.ImpRef(iPosPZ) = BDT.X.ImpRef(iPos)

        VarPosPZ = iPosPZ

    End Sub

    ''' <summary>Define previous values to put as missing values in Opening File</summary>
    ''' <remarks>Defines a special auxiliary variable as the previous of the current one at 2 Time points legth</remarks>
    Sub DefPrevAux(ByVal Mode As Integer, ByVal VarPos As Integer, ByVal ValNeeded As Boolean, ByRef VarPosPZ As Integer, ByVal vntVal As String, ByRef ToConfirm As Boolean)
        Dim iPos As Integer, iPosPZ As Integer
        Dim sSystem As String = "", Found As Boolean
        iPos = VarPos
        VarPosPZ = GetVarPos("V", BDT.A.ID(iPos) + "&PZ", "")
        If VarPosPZ > 0 Then Exit Sub

        BDT.A.n = BDT.A.n + 1
        UpdateArrays()
        iPosPZ = BDT.A.n
        BDT.A.ID(iPosPZ) = BDT.A.ID(iPos)
        BDT.A.Desc(iPosPZ) = BDT.A.Desc(iPos)
        BDT.A.Tp(iPosPZ) = BDT.A.Tp(iPos)
        BDT.A.MErr(iPosPZ) = BDT.A.MErr(iPos)
        BDT.A.AbsErr(iPosPZ) = BDT.A.AbsErr(iPos)
        BDT.A.ImpRef(iPosPZ) = BDT.A.ImpRef(iPos)
        BDT.A.ExpTag(iPosPZ) = ""
        BDT.A.OrigSet(iPosPZ) = ""
        BDT.A.Comm(iPosPZ) = ""
        BDT.PrepAux(iPosPZ) = BDT.PrepAux(iPos)

        ' Val Needed
        Dim Val As Double
        If Mode = 2 Then
            If IsNothing(vntVal) Or Trim(vntVal & "") = "" Then vntVal = (8.0E+29).ToString
            Val = CDbl(vntVal)
        ElseIf ValNeeded Then 'Check in File only if needed
            Val = GetOpeningValue("V", iPos, 0, BDT.BalTime1, sSystem, BDT.A.Tp(iPosPZ), BDT.A.MErr(iPosPZ), Found, 0)
            If Found Then
                ToConfirm = True
            End If
        Else
            Val = BDT.A.InV(iPos)
            Found = False
        End If

        BDT.A.Tp(iPosPZ) = ValTP.f
        BDT.A.MErr(iPosPZ) = 0
        BDT.A.AbsErr(iPosPZ) = 0
        BDT.A.InV(iPosPZ) = Val
        BDT.A.OutV(iPosPZ) = 0
        BDT.A.ImpRef(iPosPZ) = sSystem
        If Found Then
            AppendMissValue("A", iPosPZ, 0, Grid2D)
            Grid2D(UBound(Grid2D), 2) = sSystem
        End If

        BDT.A.ID(iPosPZ) = BDT.A.ID(iPos) + "&PZ"
        BDT.A.ImpRef(iPosPZ) = BDT.A.ImpRef(iPos)

        VarPosPZ = iPosPZ

    End Sub

    ''' <summary>Returns true if Stream StrmPos with Compound CompPos calls to an UDE</summary>
    Function IsSConcInUDE(ByVal UDEPos As Integer, ByVal StrmPos As Integer, ByVal CompPos As Integer) As Boolean
        Dim sStrmTag As String

        ' The tag uses positions, e.g. stream 3 and compound 2 give "[C<3:2>]", so renumbering
        ' streams or compounds changes the match; the comparison is case-sensitive.
        sStrmTag = "[C<" & StrmPos & ":" & CompPos & ">]"
        IsSConcInUDE = (InStr(1, BDT.UDE.Body(UDEPos), sStrmTag, CompareMethod.Binary) > 0)

    End Function

    ''' <summary>Returns true (or false) if Node NodePos is a next entrance to a splitter</summary>
    Function IsSplitter(ByVal NodePos As Integer, ByRef MCount As Integer) As Boolean
        Dim c As Integer, c2 As Integer, m As Integer, k As Integer, count As Integer, StrmNum As Integer
        Dim iFlow As Integer, l As Integer, NMax As Integer

        ' IsSplitter is set to its final value only after the last step, so any exception caught
        ' below returns False.
        IsSplitter = False
        ' A node with BaN = 0 begins or ends a branch and is never a splitter.
        If BDT.Node.BaN(NodePos) = 0 Then Exit Function 'NodePos is Begining or End (of a branch), so return false
        k = FirstNonEnStrm(NodePos, 0)
        If k = 0 Then Exit Function 'All streams have been reviewed, so return false

        ' Proceed
        Dim vntAux() As Integer, iPosTO As Integer
        ' EnS is used as scratch marking here; the saved copy is restored in Finally, even after
        ' an exception.
        ReDim vntAux(0)
        CopyVect(BDT.EnS, vntAux)

        Try
            ' Study
            StrmNum = BDT.Node.nInS(NodePos)
            m = 0
            For c = 1 To StrmNum
                k = FirstNonEnStrm(NodePos, m)
                ' k positive to merge and the others to the next one
                l = Math.Sign(BDT.Node.InS(NodePos, k))
                If m = 0 Then Exit For
                For c2 = k + 1 To StrmNum
                    k = Math.Abs(BDT.Node.InS(NodePos, c2))
                    iFlow = Math.Sign(BDT.Node.InS(NodePos, c2))
                    If BDT.EnS(k) <> 0 Then
                        'it has already been located : do nothing
                    ElseIf BDT.MS(m) <> BDT.MS(k) Then 'only compare with those that has the same master stream
                        'it has to be ignored: set as previously located
                    ElseIf l = iFlow Then
                        BDT.EnS(k) = 1
                    End If
                Next c2
            Next c

            'Second step: search ratios
            iPosTO = 0
            For c = 1 To StrmNum
                k = FirstNonEnStrm(NodePos, m)
                ' m positive to split and the others are the dividings (ratios)
                l = Math.Sign(BDT.Node.InS(NodePos, k))
                If m = 0 Then Exit For
                For c2 = k + 1 To StrmNum
                    k = Math.Abs(BDT.Node.InS(NodePos, c2))
                    iFlow = Math.Sign(BDT.Node.InS(NodePos, c2))
                    If BDT.EnS(k) <> 0 Then
                        'it has already been located : do nothing
                    ElseIf BDT.MS(m) <> BDT.MS(k) Then 'only compare with those that has the same master stream
                        'it has to be ignored: set as previously located
                    Else
                        BDT.EnS(m) = 1 'to avoid more searches for this main stream
                        BDT.EnS(k) = 1
                        iPosTO = iPosTO + 1
                        If l = iFlow Then
                            ErrBeep()
                        End If
                    End If
                Next c2
            Next c

            NMax = StrmNum
            For c = 1 To NMax
                k = Math.Abs(BDT.Node.InS(NodePos, c)) 'search 'Master'
                If BDT.EnS(k) = 0 Then
                    StrmNum = 0
                    Exit For
                End If
            Next c
            ' The node counts as a splitter only when no unmarked stream is left.
            count = CountNonEnStrm(NodePos)
            IsSplitter = (count = 0)
        Catch ex As Exception
            Dim Msg = ex.Message

        Finally
            CopyVect(vntAux, BDT.EnS)
            ' MCount is written only when the result is True; otherwise the caller's value is
            ' kept.
            If IsSplitter Then MCount = CountMasterStreams(NodePos)
        End Try

    End Function

End Module
End Namespace
