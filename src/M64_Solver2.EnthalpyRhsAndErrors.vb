' Helper routines that a solver uses to build energy-balance right-hand sides and to log
' calculation errors. Exchanger-side enthalpy differences from GetEnthDifHS and GetEnthDifCS feed
' GetRhsHS and GetRhsCS, which scale them by stream flow. Node enthalpy, kinetic energy and
' properties feed GetRhsHN and GetRhsHN2, and GetRhsUDE evaluates a user equation body. Failures
' travel through the shared CE record: callers fill its fields, and AppendError formats them with
' ErrorDescription, writes them to a file and clears CE.ErrNum. Several routines temporarily
' change shared BDT state, such as a concentration basis or an inlet temperature, and restore it
' before returning.
Namespace Torlafen.Net
Partial Module M64_Solver2

    'Returns variable name with 'V # N T' decorations
    Public Function GetVarName2(VarName As String, TrgPos As Integer, ValPos As Integer) As String
        ' Builds a decorated name from VarName and the TRG entry chosen by ValPos (0 Msrd, 1 CALC,
        ' 2 AbsErr), joined by the trimmed DELIM2 text. A PREF2 of 0 puts the entry before the
        ' name and any other value puts it after. Example: name "Flow", entry "M", delimiter "_"
        ' and PREF2 1 give "Flow_M". A blank name, a ValPos outside 0 to 2, or an empty entry
        ' returns "".
        Dim strCalc As String, VarName2 As String, Delim As String

        VarName2 = ""
        Delim = ""
        strCalc = ""

        VarName = Trim(VarName)
        If VarName = "" Then
            GetVarName2 = ""
            Exit Function
        End If

        Select Case ValPos 
            Case 0
                strCalc = TRG.Msrd(TrgPos)
            Case 1
                strCalc = TRG.CALC(TrgPos)
            Case 2
                strCalc = TRG.AbsErr(TrgPos)
        End Select

        If strCalc = "" Then
            GetVarName2 = ""
            Exit Function
        End If

        Delim = Trim(TRG.DELIM2(TrgPos))

        If strCalc = "" Then
            VarName2 = VarName
        Else
            If TRG.PREF2(TrgPos) = 0 Then 'postfix
                VarName2 = strCalc & Delim & VarName
            Else
                VarName2 = VarName & Delim & strCalc
            End If
        End If

        GetVarName2 = VarName2

    End Function

    'Returns QTP(QIND, QIND2) for variable specified by K
    Public Sub RetrieveVarType(QTP As String, QIDX As Integer, QIDX2 As Integer, K As Integer, ByRef PrevK As Integer, ByRef vntQTP() As String, ByRef vntQIDX() As String, ByRef vntQIDX2() As String)
        ' Fills zero-based slots PrevK to K-1 of the three parallel arrays with QTP, QIDX and
        ' QIDX2, so variables PrevK+1 through K share one type and index pair. PrevK is then
        ' advanced to K, so the next call continues where this one stopped. A call with K equal to
        ' PrevK does nothing. Example: PrevK 2 and K 5 write slots 2, 3 and 4.
        Dim X1 As Integer

        If K = PrevK Then Exit Sub

        ' Arrays are sized to upper bound K, one more slot than this call writes. ReDim Preserve
        ' below grows them without losing entries from earlier calls.
        If IsArrayOK(vntQTP) = False Then
            ReDim vntQTP(K)
            ReDim vntQIDX(K)
            ReDim vntQIDX2(K)
        End If

        If UBound(vntQTP) < K Then
            ReDim Preserve vntQTP(K)
            ReDim Preserve vntQIDX(K)
            ReDim Preserve vntQIDX2(K)
        End If

        For X1 = PrevK + 1 To K
            vntQTP(X1 - 1) = QTP
            vntQIDX(X1 - 1) = QIDX.ToString()
            vntQIDX2(X1 - 1) = QIDX2.ToString()
        Next X1

        PrevK = K

    End Sub

    'Returns kinetic energy of the stream
    Public Function GetStrmKEn(StrmPos As Integer, ModelPos As Integer, FlowCor As Double, T As Double, P As Double, X As Double, ToBasicSI As Boolean, ByRef Dens As Double, ByRef blnSuccess As Boolean) As Double
        ' Chooses a flow factor F1 and a density by BalBas. Basis 0 uses F1 1 and the stream
        ' density, basis 1 multiplies by the stream molecular weight, basis 2 uses density 1, and
        ' basis 4 returns 0. Stream flow and diameter are optionally converted to kg/s and metres,
        ' scaled, and passed to GetStrmKEn2. A missing MW or density returns 0 with blnSuccess
        ' False. Dens is returned through ByRef for the caller.
        Dim blnMissing As Boolean, vntTemp As Double, KE As Double, vntFlow As Double, vntLeng As Double, F1 As Double

        GetStrmKEn = 0
        Dens = 0
        blnSuccess = False

        F1 = 0
        Select Case BDT.BalBas 
            Case 0
                F1 = 1
                Dens = GetStrmDens(StrmPos, ModelPos, T, P, X, 0, blnMissing)
                If blnMissing = True Then
                    Exit Function
                End If
            Case 1
                F1 = GetStrmMW(StrmPos, T, P, blnMissing, False, False)
                If blnMissing = True Then
                    Exit Function
                End If
                Dens = GetStrmDens(StrmPos, ModelPos, T, P, X, 0, blnMissing)
                If blnMissing = True Then
                    Exit Function
                End If
            Case 2
                Dens = 1
                ErrBeep()
            Case 4
                'not applicable
                GetStrmKEn = 0
                Exit Function
        End Select

        vntFlow = BDT.Strm.OutV(StrmPos)
        vntLeng = GetDiamVal(StrmPos)

        If ToBasicSI = True Then
            Dim vntFlowUnit As String = GetStreamUnit("MF", BDT.FlowBas(StrmPos))
            vntFlow = GetKgPerSec(vntFlowUnit, vntFlow)
            vntLeng = GetMeter(BDT.U.Leng, vntLeng)
        End If


        ' Example: flow 10, FlowCor 1 and StockFact 2 give 5, which is then multiplied by F1
        ' before the kinetic energy is computed.
        vntFlow = vntFlow * FlowCor / BDT.StockFact
        KE = GetStrmKEn2(vntFlow * F1, Dens, vntLeng)
        blnSuccess = True
        GetStrmKEn = KE

    End Function

    ''' <summary>
    ''' Computes velocity V = 4*mFlow/(Rho*pi*D^2) and returns V^2/2. A zero density or diameter
    ''' makes the denominator zero and returns 0. Example: mFlow pi, Rho 1 and D 2 give S = 4pi, V =
    ''' 1 and a result of 0.5.
    ''' </summary>
    Public Function GetStrmKEn2(mFlow As Double, Rho As Double, D As Double) As Double
        Dim V As Double, S As Double, KE As Double

        GetStrmKEn2 = 0

        'cross-section area:
        S = Rho * Math.PI * D ^ 2
        'velocity:
        If IsEQZero(S) Then
            Exit Function
        End If

        V = 4 * mFlow / S
        'kinetic energy:
        KE = V * V / 2
        GetStrmKEn2 = KE
    End Function

    'Returns status value for the whole system
    Function GetStatVal(ByRef QDetail As Integer, ByRef iStat As Integer) As Integer
        ' Combines two checks: a minimum quality indicator of 1 or more counts as poor, and
        ' SLV.TaskSolved tells whether the solver converged. Poor and unsolved give 3, poor only
        ' gives 2, unsolved only gives 1, and otherwise the result is 0. QDetail is set to 0, 64,
        ' 88 or 192 respectively, and iStat is set to 0 in every branch.
        Dim QVal As Integer, QDetail2 As Integer, IterMax As Integer, MinQ As Double, StatVal As Integer

        IterMax = GetIterLimit()
        MinQ = GetMinQ()

        If IsGEZero(MinQ - 1) And SLV.TaskSolved = False Then
            StatVal = 3 'Solver failed to converge and quality indicators are poor
            QDetail = 0
            iStat = 0
        ElseIf IsGEZero(MinQ - 1) Then
            StatVal = 2 'solver converged but quality indicator is poor
            QDetail = 64
            iStat = 0
        ElseIf SLV.TaskSolved = False Then
            StatVal = 1 'failed to converge but quality indicators are OK
            QDetail = 88
            iStat = 0
        Else
            StatVal = 0
            QDetail = 192
            iStat = 0
        End If
        GetStatVal = StatVal

    End Function

    ''' <summary>
    ''' Uses the same two checks as GetStatVal. It returns 0 when both fail, 64 when exactly one
    ''' fails, and 192 when both pass.
    ''' </summary>
    Function GetOPCHDAStatus() As Integer
        Dim MinQ As Double

        MinQ = GetMinQ()
        If IsGEZero(MinQ - 1) And SLV.TaskSolved = False Then
            GetOPCHDAStatus = 0
        ElseIf IsGEZero(MinQ - 1) Then
            GetOPCHDAStatus = 64
        ElseIf SLV.TaskSolved = False Then
            GetOPCHDAStatus = 64
        Else
            GetOPCHDAStatus = 192
        End If

    End Function

    ''' <summary>
    ''' Maps GetStatVal codes to message text. Code 3 joins the texts for codes 1 and 2 with " &amp;
    ''' ", and 0 or any unlisted code gives "".
    ''' </summary>
    Public Function GetStatDesc(StatVal As Integer) As String
        Dim strStatDesc As String

        strStatDesc = ""
        Select Case StatVal
            Case 0
                strStatDesc = ""
            Case 1
                strStatDesc = Msg(1134)
            Case 2
                strStatDesc = Msg(543)
            Case 3
                strStatDesc = Msg(1134) & " & " & Msg(543)
        End Select

        GetStatDesc = strStatDesc

    End Function

    'Returns iteration limit
    Public Function GetIterLimit(Optional ByRef IterCount As Integer = 0) As Integer
        ' Returns SLV.IterMax, doubled when IterTwice is positive; for example, 50 becomes 100.
        ' The optional ByRef IterCount receives the current iteration number SLV.IT.
        Dim vntIterMax As Integer

        vntIterMax = SLV.IterMax
        If SLV.IterTwice > 0 Then vntIterMax = SLV.IterMax * 2
        IterCount = SLV.IT
        GetIterLimit = vntIterMax

    End Function

    ''' <summary>
    ''' Returns the enthalpy of inlet IStrmPos of node HNodePos, using conditions taken from
    ''' ParamsHN. When BDT.EnS(StrmPos) is nonzero, no property call is made: the result is 1,
    ''' CE.ErrNum is cleared and CError stays False.
    ''' </summary>
    Public Function GetEnthHNS(HNodePos As Integer, StrmPos As Integer, IStrmPos As Integer, InputVals As Boolean, ByRef CError As Boolean) As Double
        Dim vntModelPos As Integer, EntroPos As Integer, WetnPos As Integer
        Dim T As Double, P As Double, S As Double, X As Double

        CError = False

        If BDT.EnS(StrmPos) = 0 Then
            ParamsHN(HNodePos, IStrmPos, InputVals, vntModelPos, T, P, X, S, WetnPos, EntroPos)
            ' With EntroPos > 0 the enthalpy comes from pressure and S; otherwise it comes from the
            ' stream model at T and P. Any error makes the result 0.
            If EntroPos > 0 Then
                GetEnthHNS = HPSxN(P, S, CError)
            Else
                GetEnthHNS = GetStrmEnth(StrmPos, vntModelPos, T, P, X, CError)
            End If
            If CError = True Then
                GetEnthHNS = 0
                Exit Function
            End If
        Else
            GetEnthHNS = 1
            CE.ErrNum = 0

        End If

    End Function

    ''' <summary>
    ''' Returns inlet minus outlet enthalpy on the hot side of exchanger ExchPos, plus inlet minus
    ''' outlet kinetic energy. Both ends are evaluated with the stream at BDT.Exch.HS, using
    ''' conditions "HI" and "HO" from ParamsHE. An enthalpy error jumps to sbDone, so the result
    ''' stays 0 and CError is True.
    ''' </summary>
    Public Function GetEnthDifHS(ExchPos As Integer, InputVals As Boolean, ByRef CError As Boolean) As Double
        Dim InStrmPos As Integer, OutStrmPos As Integer
        Dim HIn As Double, HOut As Double, KinEIn As Double, KinEOut As Double, Diam As Double, blnSuccess As Boolean
        Dim vntModelPos As Integer, T As Double, P As Double, X As Double, S As Double, vntModel2 As Integer

        InStrmPos = BDT.Exch.HS(ExchPos)
        Call ParamsHE(ExchPos, "HI", InputVals, vntModelPos, T, P, X, S)
        ' A non-negative S selects the pressure and S route over the stream model.
        If IsGEZero(S) Then
            HIn = HPSxN(P, S, CError)
        Else
            HIn = GetStrmEnth(InStrmPos, vntModelPos, T, P, X, CError, InputVals)
        End If
        If CError = True Then GoTo sbDone
        ' The diameter is read once from the stream and reused for the outlet kinetic term.
        Diam = GetDiamVal(InStrmPos)

        ' Kinetic terms are added only for calculated values and a positive diameter. KinEIn
        ' and KinEOut hold kinetic energy per unit mass from GetStrmKEn. A
        ' model of 0 is replaced by GetFakeModel.
        If InputVals = False Then
            If IsGTZero(Diam) Then
                Call ParamsS(InStrmPos, vntModel2, 0, 0, 0)
                If vntModel2 = 0 Then vntModel2 = GetFakeModel(vntModelPos)
                KinEIn = GetStrmKEn(InStrmPos, vntModel2, 1, T, P, X, False, 0, blnSuccess)
            End If
        End If

        ' This call overwrites T, P, X, S and vntModelPos with the outlet values. The inlet
        ' kinetic term must therefore be computed before it.
        Call ParamsHE(ExchPos, "HO", InputVals, vntModelPos, T, P, X, S)
        If IsGEZero(S) Then
            HOut = HPSxN(P, S, CError)
        Else
            HOut = GetStrmEnth(InStrmPos, vntModelPos, T, P, X, CError, InputVals)
        End If
        If CError = True Then GoTo sbDone

        If InputVals = False Then
            If IsGTZero(Diam) Then
                Call ParamsS(InStrmPos, vntModel2, 0, 0, 0)
                If vntModel2 = 0 Then vntModel2 = GetFakeModel(vntModelPos)
                KinEOut = GetStrmKEn(InStrmPos, vntModel2, 1, T, P, X, False, 0, blnSuccess)
            End If
        End If

        ' Example: HIn 300, HOut 200, KinEIn 5 and KinEOut 2 give 103. With InputVals True or a
        ' non-positive diameter, both kinetic terms stay 0.
        GetEnthDifHS = HIn - HOut + (KinEIn - KinEOut)

sbDone:
    End Function

    ''' <summary>
    ''' Cold-side counterpart of GetEnthDifHS, using stream BDT.Exch.CS and conditions "CI" and
    ''' "CO", with the same kinetic and error handling.
    ''' </summary>
    Public Function GetEnthDifCS(ExchPos As Integer, InputVals As Boolean, ByRef CError As Boolean) As Double
        Dim InStrmPos As Integer, OutStrmPos As Integer
        Dim HIn As Double, HOut As Double, KinEIn As Double, KinEOut As Double, Diam As Double, blnSuccess As Boolean
        Dim vntModelPos As Integer, T As Double, P As Double, X As Double, S As Double, vntModel2 As Integer

        InStrmPos = BDT.Exch.CS(ExchPos)
        Call ParamsHE(ExchPos, "CI", InputVals, vntModelPos, T, P, X, S)
        If IsGEZero(S) Then
            HIn = HPSxN(P, S, CError)
        Else
            HIn = GetStrmEnth(InStrmPos, vntModelPos, T, P, X, CError, InputVals)
        End If
        If CError = True Then GoTo sbDone
        Diam = GetDiamVal(InStrmPos)

        If InputVals = False Then
            If IsGTZero(Diam) Then
                Call ParamsS(InStrmPos, vntModel2, 0, 0, 0)
                If vntModel2 = 0 Then vntModel2 = GetFakeModel(vntModelPos)
                KinEIn = GetStrmKEn(InStrmPos, vntModel2, 1, T, P, X, False, 0, blnSuccess)
            End If
        End If

        Call ParamsHE(ExchPos, "CO", InputVals, vntModelPos, T, P, X, S)
        If IsGEZero(S) Then
            HOut = HPSxN(P, S, CError)
        Else
            HOut = GetStrmEnth(InStrmPos, vntModelPos, T, P, X, CError, InputVals)
        End If
        If CError = True Then GoTo sbDone

        If InputVals = False Then
            If IsGTZero(Diam) Then
                Call ParamsS(InStrmPos, vntModel2, 0, 0, 0)
                If vntModel2 = 0 Then vntModel2 = GetFakeModel(vntModelPos)
                KinEOut = GetStrmKEn(InStrmPos, vntModel2, 1, T, P, X, False, 0, blnSuccess)
            End If
        End If

        GetEnthDifCS = HIn - HOut + (KinEIn - KinEOut)

sbDone:
    End Function

    ''' <summary>
    ''' Sums GetEFlowCompound over components 1 to BDT.C.n and also returns each component's share
    ''' in EFlowC, where index 0 is left unused. The result is 0 for electrode streams, for a
    ''' StrmPos or ElemPos of 0, for BalBas 2 or 4, when ELM fails to load, when there are no
    ''' elements, or when ElemPos exceeds ELM.n.
    ''' </summary>
    Public Function GetEFlowStream(StrmPos As Integer, ElemPos As Integer, InputVals As Boolean, Optional ByRef EFlowC() As Double = Nothing) As Double
        Dim vntKStrm As Integer, K As Integer, vntErrNum As Integer
        Dim CFlow As Double, Flow As Double

        ' Cleared first so that every early exit hands back Nothing rather than an array the
        ' caller passed in.
        EFlowC = Nothing

        'should not be done for electrodes
        If BDT.EnS(StrmPos) <> 0 Then
            Exit Function
        End If

        If StrmPos = 0 Then Exit Function 'entire cell nodes
        If ElemPos = 0 Then Exit Function 'electrode nodes

        Select Case BDT.BalBas
            Case 0 'already in right units
            Case 1 'already in right units
            Case 2 'not applicable
                Exit Function
            Case 4 'not applicable
                Exit Function
        End Select

        Call ProvideELM(vntErrNum)
        If vntErrNum <> 0 Then Exit Function

        If ELM.n = 0 Then Exit Function 'no electrochemistry
        If ElemPos > ELM.n Then Exit Function 'error

        Flow = 0
        ' Example: two components with flows 1.5 and 0.5 give EFlowC(1) = 1.5, EFlowC(2) = 0.5 and
        ' a result of 2.
        ReDim EFlowC(BDT.C.n)
        For K = 1 To BDT.C.n
            CFlow = GetEFlowCompound(StrmPos, K, ElemPos, InputVals)
            Flow = Flow + CFlow
            EFlowC(K) = CFlow
        Next K

        GetEFlowStream = Flow

    End Function

    'Returns current flow of the given element and compound in the given stream
    Public Function GetEFlowCompound(StrmPos As Integer, CompPos As Integer, ElemPos As Integer, InputVals As Boolean) As Double
        ' Multiplies stream flow by the compound concentration, by F1 (1 for BalBas 0, the
        ' compound MW for BalBas 1) and by the element fraction ELM.Frac. Example: flow 2,
        ' concentration 0.5, F1 1 and Frac 3 give 3. A zero position, an electrode stream, an ELM
        ' problem, BalBas 2 or 4, or a zero F1 returns 0.
        Dim vntErrNum As Integer, vntModelPos As Integer, vntValMissing As Boolean
        Dim Flow As Double, Frac As Double, Cond As Double, Flow2 As Double, F1 As Double

        If ElemPos = 0 Then
            Exit Function 'electrode nodes
        End If
        If CompPos = 0 Then
            Exit Function
        End If
        If StrmPos = 0 Then
            Exit Function 'entire cell nodes
        End If

        'should not be done for electrodes
        If BDT.EnS(StrmPos) <> 0 Then
            Exit Function
        End If

        Call ProvideELM(vntErrNum)
        If vntErrNum <> 0 Then
            Exit Function
        End If
        If ELM.n = 0 Then
            Exit Function 'no electrochemistry
        End If
        If ElemPos > ELM.n Then
            Exit Function 'error
        End If

        Flow = GetStrmFlow(StrmPos, InputVals)
        Cond = GetVarValue("C", BDT.MS(StrmPos), CompPos, InputVals)
        If vntValMissing = True Then
            Exit Function
        End If

        Select Case BDT.BalBas
            Case 0
                F1 = 1
            Case 1
                ' Molecular weights are loaded only when the stored value is zero. A value still
                ' zero after loading ends the function at the F1 check.
                If IsEQZero(BDT.C.MW(CompPos)) Then Call ProvideMW(vntErrNum)
                F1 = BDT.C.MW(CompPos)
            Case 2 'not applicable
                Exit Function
            Case 4 'not applicable
                Exit Function
        End Select

        If IsEQZero(F1) Then
            Exit Function
        End If 'should not happen

        Flow2 = Flow * Cond * F1 'in kmol/s
        Frac = ELM.Frac(CompPos, ElemPos)

        GetEFlowCompound = Flow2 * Frac 'current through element ElemPos in kmol/s

    End Function


    'Returns RHS for solid stream component balance equation
    Public Function GetRhsCS(ExchPos As Integer, CSFlowCor As Double, ByRef HC As Double, ByRef CError As Boolean) As Double
        ' Temporarily sets the concentration basis of the cold stream's entry in BDT.MS to BalBas,
        ' gets HC from GetEnthDifCS with calculated values, and then restores the saved basis. The
        ' result is GetStrmFlow2 times CSFlowCor times HC. On error, the stream ID is recorded and
        ' logged, but the result is still computed with the HC that was returned.
        Dim vntStreamP As Integer, vntSaveBas As Integer, CSFlow As Double, vntVal As Double

        HC = 0
        CError = False

        vntStreamP = BDT.Exch.CS(ExchPos)

        ' Saving and restoring keeps the basis change from lasting beyond this call. There is no
        ' exit between the change and the restore, so the basis is restored on errors too.
        vntSaveBas = BDT.ConcBas(BDT.MS(vntStreamP))
        BDT.ConcBas(BDT.MS(vntStreamP)) = BDT.BalBas

        HC = GetEnthDifCS(ExchPos, False, CError)
        If CError Then
            CE.StrmID = BDT.Strm.ID(vntStreamP)
            Call AppendError(RF.LOG, CError)
        End If

        BDT.ConcBas(BDT.MS(vntStreamP)) = vntSaveBas

        ' Example: flow 4, CSFlowCor 0.5 and HC 10 give 20.
        CSFlow = GetStrmFlow2(vntStreamP)
        vntVal = CSFlow * CSFlowCor * HC
        GetRhsCS = vntVal / 1

    End Function

    ''' <summary>
    ''' Hot-side counterpart of GetRhsCS, using BDT.Exch.HS, GetEnthDifHS and HSFlowCor with the
    ''' same basis swap and error logging.
    ''' </summary>
    Public Function GetRhsHS(ExchPos As Integer, HSFlowCor As Double, ByRef HH As Double, ByRef CError As Boolean) As Double
        Dim vntStreamP As Integer, vntSaveBas As Integer, xFlow As Double, vntVal As Double

        HH = 0
        CError = False

        vntStreamP = BDT.Exch.HS(ExchPos)

        vntSaveBas = BDT.ConcBas(BDT.MS(vntStreamP))
        BDT.ConcBas(BDT.MS(vntStreamP)) = BDT.BalBas

        HH = GetEnthDifHS(ExchPos, False, CError)
        If CError Then
            CE.StrmID = BDT.Strm.ID(vntStreamP)
            Call AppendError(RF.LOG, CError)
        End If

        BDT.ConcBas(BDT.MS(vntStreamP)) = vntSaveBas

        xFlow = GetStrmFlow2(vntStreamP)
        vntVal = xFlow * HSFlowCor * HH
        GetRhsHS = vntVal / 1

    End Function

    Public Function GetRhsHN(HNodePos As Integer, StrmPos As Integer, IStrmPos As Integer, FlowCor As Double, ByRef H As Double, ByRef KE As Double, ByRef CError As Boolean) As Double
        ' Gets enthalpy, kinetic energy, and then MW and Dens for the node inlet. The first
        ' failure logs the error and returns 0, leaving H and KE with whatever had been computed.
        ' Example: flow 2, FlowCor 1, H 100, KE 4, MW 1 and Dens 1 give 208.
        Dim mFlow As Double, MW As Double, Dens As Double, vntTemp As Double

        H = 0
        KE = 0
        H = GetEnthHNS(HNodePos, StrmPos, IStrmPos, False, CError)
        If CError = True Then
            Call AppendError(RF.LOG, CError)
            Exit Function
        End If

        KE = GetKineticHNS(HNodePos, StrmPos, IStrmPos, FlowCor, 0, CError)
        If CError = True Then
            Call AppendError(RF.LOG, CError)
            Exit Function
        End If

        Call PropsHN(HNodePos, StrmPos, IStrmPos, MW, Dens, CError)
        If CError = True Then
            Call AppendError(RF.LOG, CError)
            Exit Function
        End If

        mFlow = GetStrmFlow(StrmPos)
        ' MW and Dens come from PropsHN and are used here as plain multipliers.
        vntTemp = mFlow * FlowCor * (H + KE) * MW * Dens
        GetRhsHN = vntTemp / 1

    End Function

    Public Function GetRhsHN2(HNodePos As Integer, StrmPos As Integer, IStrmPos As Integer, T As Double, FlowCor As Double, ByRef CError As Boolean) As Double
        ' Evaluates inlet enthalpy at T and at 273.15 by writing each value into the shared
        ' BDT.T.OutV slot selected by HNode.Func(HNodePos, IStrmPos, 1) before calling GetEnthHNS.
        ' Every exit after the first write puts the saved T0 back, so the stored temperature is
        ' left unchanged.
        Dim MW As Double, Dens As Double, mFlow As Double
        Dim H As Double, KE As Double, HH As Double, T0 As Double, Dums As Double

        Call PropsHN(HNodePos, StrmPos, IStrmPos, MW, Dens, CError)
        ' AppendError returns at once when CError is False, so calling it before the test is
        ' harmless.
        Call AppendError(RF.LOG, CError)
        If CError Then
            Exit Function
        End If

        H = 0
        HH = 0

        'temperature of this inlet of node
        T0 = BDT.T.OutV(BDT.HNode.Func(HNodePos, IStrmPos, 1))

        'set temperature to the new value as specified

        BDT.T.OutV(BDT.HNode.Func(HNodePos, IStrmPos, 1)) = T

        'we must re-calculate enthalpy first, with new temperature 
        H = GetEnthHNS(HNodePos, StrmPos, IStrmPos, False, CError)
        Call AppendError(RF.LOG, CError)
        If CError Then
            BDT.T.OutV(BDT.HNode.Func(HNodePos, IStrmPos, 1)) = T0
            Exit Function
        End If

        'set temperature back to the bogus value
        BDT.T.OutV(BDT.HNode.Func(HNodePos, IStrmPos, 1)) = 273.15

        ' This call reads the temperature just written, so each value must be placed in the slot
        ' before its enthalpy call.
        HH = GetEnthHNS(HNodePos, StrmPos, IStrmPos, False, CError)
        Call AppendError(RF.LOG, CError)
        If CError Then
            BDT.T.OutV(BDT.HNode.Func(HNodePos, IStrmPos, 1)) = T0
            Exit Function
        End If

        'restore temperature
        BDT.T.OutV(BDT.HNode.Func(HNodePos, IStrmPos, 1)) = T0

        ' Result is flow * FlowCor * (enthalpy at 273.15 K - enthalpy at T) * MW * Dens.
        mFlow = GetStrmFlow(StrmPos)
        GetRhsHN2 = mFlow * FlowCor * (HH - H) * MW * Dens

    End Function

    'Returns residual for the User Defined Equation
    Public Function GetRhsUDE(UDEPos As Integer, ByRef CError As Boolean) As Double
        ' Substitutes current values into the equation body with PutValues and parses the
        ' resulting text with IsAppDbl; the parsed number is the residual. A substitution error is
        ' logged and returns 0. A result that is not a number sets CError True without writing a
        ' log entry.
        Dim Body As String, vntUDEBody As String, vntErrNum As Integer
        Dim CompID As String, Value As Double, strMsg As String

        Body = BDT.UDE.Body(UDEPos)

        strMsg = ""
        ' A nonzero vntErrNum means substitution failed, and it is logged.
        vntUDEBody = PutValues(Body, False, True, False, vntErrNum, strMsg)

        CE.ErrNum = vntErrNum
        ' Any nonzero code, including a negative one, becomes True.
        CError = CBool(vntErrNum)
        Call AppendError(RF.LOG, CError)
        If CError Then
            GetRhsUDE = 0
            Exit Function
        End If
        If IsAppDbl(vntUDEBody, Value) = False Then CError = True
        GetRhsUDE = Value

    End Function

    ''' <summary>
    ''' Writes only when errors are not ignored, CError is True, CE.ErrNum is nonzero and CE.NodeTP
    ''' is set. The first line comes from ErrorDescription. The description line is indented by
    ''' iLeft spaces so that it lines up after the iteration prefix. With a quantity, the T and P
    ''' details follow through AppendError2. Clearing ErrNum at the end keeps the same error from
    ''' being written twice, while the other CE fields are kept.
    ''' </summary>
    Public Sub AppendError(strFile As String, CError As Boolean, Optional ByRef vntErrArr(,) As String = Nothing)
        Dim iItems As Integer, strMess1 As String, strMess2 As String, ErrDesc As String, iLeft As Integer

        If CE.Ignore = True Then
            Exit Sub
        End If
        If CError = False Then Exit Sub
        If CE.ErrNum = 0 Then Exit Sub
        If CE.NodeTP = "" Then Exit Sub

        Call ErrorDescription(strMess1, ErrDesc, strMess2, iLeft, vntErrArr)
        Call AppendToFile(strFile, strMess1)
        ' With no description, only the header line is written.
        If ErrDesc <> "" Then
            If CE.Quantity = "" Then
                Call AppendToFile(strFile, Space(iLeft) & "[" & ErrDesc & "]")
            Else
                Call AppendToFile(strFile, Space(iLeft) & CE.Quantity & "->[" & ErrDesc & "]")
                If strMess2 <> "" Then
                    Call AppendError2(strFile, strMess2)
                End If
            End If
        End If
        CE.ErrNum = 0

    End Sub

    ''' <summary>
    ''' Indents ErrDetails by the width of the iteration prefix that ErrorDescription builds, so
    ''' that detail lines line up. Example: "Iter. 12; " is 10 characters, so 10 spaces are added.
    ''' Outside DLL mode the prefix word comes from Msg.
    ''' </summary>
    Public Sub AppendError2(strFile As String, ErrDetails As String)
        Dim iLeft As Integer, strMess As String
        strMess = "Iter."
        If TSK.DLLMode = False Then
            strMess = Msg(1250)
        End If
        strMess = strMess & " " & CE.Iter & "; "
        iLeft = Len(strMess)
        Call AppendToFile(strFile, Space(iLeft) & ErrDetails & "")
    End Sub

    'Returns entire error details
    Public Sub ErrorDescription(ByRef strMess As String, ByRef strErrDesc As String, ByRef strMess2 As String, ByRef iLeft As Integer, ByRef vntErrArr(,) As String)
        ' Builds a header of the form "Iter. n; <node> id; <stream> id; Error #n " from CE and
        ' picks a description function by NodeTP. When both a description and a quantity exist, it
        ' formats T and P into strMess2 and appends a nine-item column to vntErrArr. Labels are
        ' fixed English text in DLL mode and come from Msg otherwise.
        Dim iNum As Integer, ValUnit As Double, strErrorItem(8) As String
        Dim IT0 As Integer, TX1 As Double, TX2 As Double
        Dim strNodeName As String, strItemName As String
        Dim iLast As Integer, sInd As Integer

        strMess = "Iter."
        If TSK.DLLMode = False Then
            strMess = Msg(1250)
        End If
        strMess = strMess & " " & CE.Iter & "; "
        iLeft = Len(strMess)
        strNodeName = CE.NodeTP
        strErrDesc = ""
        strMess2 = ""

        iLast = -1
        ' An unallocated array is created with one column. iLast stays -1, so the first row is
        ' written to column 0.
        If IsArrayOK(vntErrArr) = False Then
            ReDim vntErrArr(8, 0)
        Else
            iLast = UBound(vntErrArr, 2)
        End If

        Select Case CE.NodeTP
            Case "E" 'exchanger
                strNodeName = "Exchanger"
                If TSK.DLLMode = False Then
                    strNodeName = Msg(542)
                End If
                strErrDesc = ErrDescFCH(CE.ErrNum)
            Case "HN" 'node
                strNodeName = "Node"
                If TSK.DLLMode = False Then
                    strNodeName = Msg(50)
                End If
                strErrDesc = ErrDescFCH(CE.ErrNum)
            Case "HS" 'stream
                strNodeName = "Stream"
                If TSK.DLLMode = False Then
                    strNodeName = Msg(132)
                End If
                strErrDesc = ErrDescHS(CE.ErrNum)
                CE.StrmID = ""
            Case "UE", "UDE", "UF"
                strNodeName = "UDE"
                If CE.ErrNum < 0 Then  'PumpAx error
                    strErrDesc = ErrDescUE(CE.ErrNum)
                Else
                    strErrDesc = ErrDescFCH(CE.ErrNum)
                End If
        End Select
        If CE.NodeID <> "" Then
            strMess = strMess + strNodeName & " " & CE.NodeID & "; "
            ' Padding to two characters keeps one-letter types aligned; for example, "E" gives "E
            ' : " followed by the node ID.
            strErrorItem(1) = Left$(CE.NodeTP + " ", 2) + ": " + CE.NodeID
        End If

        If CE.StrmID <> "" Then
            ' For "UE" with an ErrNum of 0 or below, the label is blank and only the ID is
            ' written.
            If CE.NodeTP <> "UE" Then  'if exchanger stream
                strNodeName = "Stream"
                If TSK.DLLMode = False Then
                    strNodeName = Msg(132)
                End If
                strErrorItem(2) = "S: " + CE.StrmID
            Else 'if UDE function
                If CE.ErrNum > 0 Then 'UDE function
                    strNodeName = "Function"
                    If TSK.DLLMode = False Then
                        strNodeName = Msg(133)
                    End If
                    strErrorItem(2) = "F: " + CE.StrmID
                Else
                    strNodeName = ""
                End If
            End If
            strMess = strMess + strNodeName & " " & CE.StrmID & "; "
        End If

        strItemName = "Error"
        If TSK.DLLMode = False Then
            strItemName = Msg(1303)
        End If
        strMess = strMess + strItemName & " #" & CE.ErrNum & " "
        strErrorItem(5) = "#" & CE.ErrNum & " "
        strErrorItem(6) = strErrDesc

        ' Without both a description and a quantity, vntErrArr is left unchanged and strMess2
        ' stays "".
        If strErrDesc = "" Then Exit Sub
        If CE.Quantity = "" Then Exit Sub

        strErrorItem(0) = Str(SLV.IT)
        strErrorItem(3) = CE.Quantity
        strMess2 = ""
        If IsValMissing(CE.Temp) = False Then
            ' CE.Temp holds kelvin and CE.Pres holds pascals, and each is converted to display
            ' units. After use, each is reset to the value ClearCE assigns, so a later error does
            ' not repeat it.
            TX1 = RecalcT("K", BDT.U.Temp, CE.Temp)
            strMess2 = strMess2 & "T = " & Str(RoundAdv(TX1, 3)) & " " & BDT.U.Temp & "; "
            CE.Temp = 8E+29
        End If
        If IsValMissing(CE.Pres) = False Then
            TX2 = RecalcP("PA", BDT.U.Pres, CE.Pres)
            ' Pressures below 0.001 in magnitude keep 6 decimal places instead of 3.
            If Math.Abs(TX2) >= 1 / 1000 Then
                strMess2 = strMess2 & "P = " & Str(RoundAdv(TX2, 3)) & " " & BDT.U.Pres & "; "
            Else
                strMess2 = strMess2 & "P = " & Str(RoundAdv(TX2, 6)) & " " & BDT.U.Pres & "; "
            End If
            CE.Pres = 8E+29
        End If

        iLast = iLast + 1
        ReDim Preserve vntErrArr(8, iLast)
        iNum = 8
        ' Swapping puts the stream or function item before the node item, and item 6 gains the
        ' error number prefix, for example "#12 : " followed by the description. Items 4, 7 and 8
        ' stay empty.
        Swap(strErrorItem(1), strErrorItem(2))
        strErrorItem(6) = strErrorItem(5) + ": " + strErrorItem(6)
        For sInd = 0 To iNum
            vntErrArr(sInd, iLast) = strErrorItem(sInd)
        Next sInd


    End Sub

    ''' <summary>
    ''' Resets every CE field to its default. AppendError then writes nothing until NodeTP and
    ''' ErrNum are set again.
    ''' </summary>
    Public Sub ClearCE()
        CE.NodeTP = ""
        CE.NodeID = ""
        CE.StrmID = ""
        CE.ErrNum = 0
        CE.Quantity = ""
        CE.Temp = 8E+29
        CE.Pres = 8E+29
    End Sub


End Module
End Namespace
