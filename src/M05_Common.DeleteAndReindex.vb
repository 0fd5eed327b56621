Namespace Torlafen.Net
Partial Module M05_Common

    Public Function GetTaskUnit(VarTP As String, Optional AddBrackets As Boolean = True) As String

    '--- Returns string with task unit for the given index variable

        Dim UnitStr As String = ""

        Select Case VarTP

            Case "MF" : UnitStr = BDT.U.Flow                                'mass flow

            Case "HF" : UnitStr = GetHFlowUnit(BDT.U.Flow, BDT.U.Heat)      'heat flow [+ "/s"]

            Case "M" : UnitStr = GetMassUnit(BDT.U.Flow, "")                'mass

            Case "C" : UnitStr = BDT.U.Conc                                 'concentration

            Case "T" : UnitStr = BDT.U.Temp                                 'temperature

            Case "P" : UnitStr = BDT.U.Pres                                 'pressure

            Case "X" : UnitStr = BDT.U.Wetn                                 'moist. cont.

            Case "V" : UnitStr = "1"                                        'volume fraction

            Case "L", "EPS" : UnitStr = BDT.U.Leng                          'lenght, thickness, particle size

            Case "A" : UnitStr = BDT.U.Leng & "^2"                          'area [+ "^2"]

            Case "D" : UnitStr = BDT.U.Dens                                 'density

            Case "DV" : UnitStr = BDT.U.Visc                                'dyn. visc.

            Case "F" : UnitStr = "kJ, kg, C"                                'thermochem. data

            Case "Q" : UnitStr = GetHFlowUnit(BDT.U.Flow, BDT.U.Heat)       'q_rext [+ "/s"]

            Case "HTC" : UnitStr = GetHtcUnit(BDT.U.Heat, BDT.U.Flow, BDT.U.Leng, BDT.U.Temp)   'heat transfer coef

            Case "SE" : UnitStr = BDT.U.Spen                                'Specific energy [+ "/kg"]

            Case "RH" : UnitStr = BDT.U.Heat                                'molar reaction enthalpy [+ "/mol"]

            Case "PC" : UnitStr = BDT.U.Pres                                'pressure coefficient
                ' The flow unit is appended only when both units are set, so an empty pressure
                ' unit never yields a leading comma.
                If UnitStr <> "" And BDT.U.Flow <> "" Then
                    UnitStr = UnitStr & ", " & BDT.U.Flow                   '.. [counterpressure + flow]
                End If

            Case "CP" : UnitStr = GetSHeatUnit(BDT.U.Spen, BDT.U.Temp)      'specific heat

            Case "RE", "NR" : UnitStr = GetRExtentUnit(BDT.U.Flow)          'reaction extent

            Case "QMIN" : UnitStr = "1"                                     'fineness

            Case "CHI" : UnitStr = "1"                                      'shape number

            Case "IT" : UnitStr = "1"                                       'iteration

            Case "STAT" : UnitStr = "1"                                     'relative standard deviation

            Case "FREE" : UnitStr = "1"                                     'available gas space

            Case "RED" : UnitStr = "1"                                      'relative vapour density

            Case "UO" : UnitStr = "1"                                       'overall utilization

            Case "VARI" : UnitStr = "1"                                     'shrinkage etc.

            Case "QMIN2" : UnitStr = "1"                                    'dust layer resistance

            Case "INDEP" : UnitStr = "1"                                    'dependable capture efficiency

        End Select

        ' Unknown types give an empty string with no brackets, even when AddBrackets is True.
        If UnitStr <> "" Then
            If AddBrackets Then
                GetTaskUnit = " [" & UnitStr & "]"
            Else
                GetTaskUnit = UnitStr
            End If
        Else
            GetTaskUnit = UnitStr
        End If

    End Function

    Public Function GetExchLine(ExchPos As Integer) As String

    '--- Returns a heat exchanger line from the Exch branch

        Dim n As Integer, ii As Integer
        Dim Qhot As Double, Qcold As Double, Qrecup As Double, LMTD As Double, heatT As Double
        Dim s As String

        s = ""
        '
        ii = ExchPos
        Qhot = RecalcToTaskUnits("Q", BaseUnit("Q"), BDT.Exch.QH(ii), 0)
        Qcold = RecalcToTaskUnits("Q", BaseUnit("Q"), BDT.Exch.QC(ii), 0)
        Qrecup = RecalcToTaskUnits("Q", BaseUnit("Q"), BDT.Exch.Q(ii), 0)
        heatT = RecalcToTaskUnits("HTC", BaseUnit("HTC"), BDT.Exch.HTC(ii), 0)
        LMTD = RecalcTD(BaseUnit("T"), BDT.U.Temp, BDT.Exch.LMTD(ii))
        ' The ID column is at least 10 characters wide and grows to the longest exchanger ID.
        n = GetMaxInt(10, GetActMaxLength(BDT.Exch.ID))
        ' With BAL equal to 0 only ID, hot and cold duty are printed. The Qrecup, LMTD and HTC
        ' columns appear only when BAL is non-zero.
        If BDT.Exch.BAL(ii) = 0 Then
            s = FmtTxt(BDT.Exch.ID(ii), n, True, "", 0) & FmtNum(Qhot, 10, 3, "", 0) & FmtNum(Qcold, 10, 3, "", 0)
        Else
            s = FmtTxt(BDT.Exch.ID(ii), n, True, "", 0) & FmtNum(Qhot, 10, 3, "", 0) & FmtNum(Qcold, 10, 3, "", 0) & FmtNum(Qrecup, 11, 3, "", 0)
            If IsNonZero(heatT) Then
                s = s & FmtNum(LMTD, 7, 3, "", 0) & FmtNum(heatT, 7, 3, "", 0)
            Else
                ' A zero HTC prints six asterisks in a 12-character field in place of LMTD and
                ' HTC.
                s = s & FmtTxt(New String("*"c, 6), 12, False, "", 0)
            End If
        End If
        GetExchLine = s

    End Function


    Public Function GetErrVal(TheType As String, TheErr As String) As Double

    '--- change the error value given as a string into a double value

        Dim y As Double
        GetErrVal = 0.0

        ' Only type M gives a non-zero result. A value written with % is returned negated, so a
        ' negative result marks a relative error.
        If UCase(TheType) = ValTP.M Then
            If InStr(TheErr, "%") > 0 Then
                If IsAppDbl(MinusChar(TheErr, "%"), y) Then
                    y = -y
                End If
            Else
                If IsAppDbl(TheErr, y) Then
                End If
            End If
            GetErrVal = y
            Exit Function
        Else
            GetErrVal = 0.0
        End If

    End Function

    Public Sub DelHistoryItem(Tp As String, QID As Integer, Optional QID2 As Integer = 0)

    '--- Adds an element to the Undo/redo list [stream, nodes, group, yield, formulas]

    '--- added RE parent ID - QID2

        Dim ss As String = ""
        Dim nn As Integer = 0
        Dim N As Integer

        Select Case Tp

            ' Only these types are recorded; any other type beeps and leaves DelRec unchanged.
            Case "S", "C", "T", "P", "X", "EPS", "V", "Q", "HTC"    'streams

            Case "N", "R", "NR"                                     'nodes

            Case "UDE"                                              'UDEF

        Case Else
            ErrBeep()
            Exit Sub
        End Select

        Select Case Tp
            ' For a stream the record type is the symbol GetStrmSymbol returns for QID2, not "S".
            Case "S" : ss = GetStrmSymbol(QID2) : nn = 0
            Case "C" : ss = Tp                  'stream conc modified
            Case "T" : ss = Tp                  'stream temp modified
            Case "P" : ss = Tp                  'stream flow modified
            Case "X" : ss = Tp                  'stream wetness modified
            Case "EPS" : ss = Tp                'stream size modified
            Case "V" : ss = Tp                  'volume modified
            Case "Q" : ss = Tp                  'heat extent modified
            Case "HTC" : ss = Tp                'heat exchanger coefficient modified
            Case "N" : ss = Tp                  'number of reactants modified
            ' R and NR are both stored as "RE". Only NR keeps QID2 as the secondary ID, and every
            ' other type stores 0.
            Case "R" : ss = "RE"                'reaction order by formula modified
            Case "NR" : ss = "RE" : nn = QID2   'reaction order for rate formula modified
            Case "UDE" : ss = Tp                'udef formula modified
        End Select
        '
        N = UBound(BDT.DelRec) + 1
        ' UBound needs BDT.DelRec to be already allocated. An empty array with upper bound -1 puts
        ' the first record at index 0, and each call appends exactly one record.
        ReDim Preserve BDT.DelRec(N)
        BDT.DelRec(N).Tp = ss                   'index variable type
        BDT.DelRec(N).ID = QID                  'index variable main ID
        BDT.DelRec(N).ID2 = nn                  'index variable sec. ID

    End Sub

    Public Sub DelHNode(NodePos As Integer)

    '--- Delete heat node

        Dim i As Integer, j As Integer, k As Integer, l As Integer
        Dim HNodePos As Integer

        If Not IsHeatNode(NodePos, HNodePos) Then Exit Sub

        For i = HNodePos + 1 To BDT.HNode.n
            For j = 1 To BDT.Strm.n
                ' The target row is zeroed for every stream first, so skipped inputs and slots
                ' past the node's input count keep no old values.
                For k = 0 To 3
                    BDT.HNode.Func(i - 1, j, k) = 0
                Next k
            Next j
            For j = 1 To BDT.Node.nInS(BDT.HNode.Node(i))
                ' InS can hold negative entries, and Abs turns them into a stream index for EnS.
                ' Only inputs with EnS equal to 0 carry their four Func slots down.
                l = Math.Abs(BDT.Node.InS(BDT.HNode.Node(i), j))
                If BDT.EnS(l) = 0 Then
                    For k = 0 To 3
                        BDT.HNode.Func(i - 1, j, k) = BDT.HNode.Func(i, j, k)
                    Next k
                End If
            Next j
        Next i

        ' Node is shifted only after the Func loop above, which reads HNode.Node(i) as the node of
        ' the row being moved. Shifting it first would pair each row with the next node's input
        ' streams.
        For i = HNodePos + 1 To BDT.HNode.n
            BDT.HNode.Node(i - 1) = BDT.HNode.Node(i)
        Next i
        ' The last row is left as it was; only the count drops before UpdateArrays.
        BDT.HNode.n = BDT.HNode.n - 1
        UpdateArrays()
        TSK.TaskChanged = True

    End Sub

    Public Sub DelRNode(NodePos As Integer)

    '--- Delete reaction node

        Dim i As Integer, j As Integer, iCount As Integer
        Dim q1 As Integer, q2 As Integer

        ' And evaluates both calls, so q1 and q2 are both filled. The larger one is taken as the
        ' position, and 0 means no position was found.
        If Not IsReacNode(NodePos, q1) And Not IsReacNode2(NodePos, q2) Then Exit Sub
        iCount = GetMaxInt(q1, q2)
        If iCount = 0 Then Exit Sub

        For i = iCount + 1 To BDT.RNode.n
            BDT.RNode.Node(i - 1) = BDT.RNode.Node(i)
            BDT.RNode.InvR(i - 1) = BDT.RNode.InvR(i)
            BDT.RNode.NR(i - 1) = BDT.RNode.NR(i)
            BDT.RNode.ReH(i - 1) = BDT.RNode.ReH(i)
            ' The row is cleared over all Reac.n columns before only NR(i) entries are copied, so
            ' a node with fewer reactions leaves no stale reaction IDs behind.
            For j = 1 To BDT.Reac.n
                BDT.RNode.Reac(i - 1, j) = 0
            Next j
            For j = 1 To BDT.RNode.NR(i)
                BDT.RNode.Reac(i - 1, j) = BDT.RNode.Reac(i, j)
            Next j
        Next i
        BDT.RNode.n = BDT.RNode.n - 1
        UpdateArrays()
        TSK.TaskChanged = True

    End Sub

    Public Sub UpdateIndicesGrp(GroupPos As Integer, QTP As String, QID As String, CID As String, VarPos As Integer)

    '--- Update variable ID referring to formulas in the group branch

        Dim i As Integer, n As Integer

        If GroupPos < 1 Then Exit Sub
        If Trim(QTP) = "" Then Exit Sub
        If VarPos = 0 Then Exit Sub

        n = GetNGM(GroupPos)
        For i = 1 To n
            If BDT.Group.Memb(GroupPos, i, 0) = QTP Then
                Select Case QTP
                    Case "C", "RE"
                        ' With both IDs empty nothing is shifted, because every member reaching
                        ' this point has the same type and would exit here.
                        If QID = "" And CID = "" Then Exit Sub
                        If QID <> "" Then                               'variable ID is stream ID
                            ' Only references above the deleted position move down by one. With
                            ' VarPos 3, a reference 5 becomes 4, while 3 and lower stay.
                            If Val(BDT.Group.Memb(GroupPos, i, 1)) > VarPos Then
                                BDT.Group.Memb(GroupPos, i, 1) = CStr(Val(BDT.Group.Memb(GroupPos, i, 1)) - 1).Trim
                            End If
                        ElseIf CID <> "" Then                           'variable ID is reaction node/reaction ID
                            If Val(BDT.Group.Memb(GroupPos, i, 2)) > VarPos Then
                                BDT.Group.Memb(GroupPos, i, 2) = CStr(Val(BDT.Group.Memb(GroupPos, i, 2)) - 1).Trim
                            End If
                        End If
                        Continue For

                        'other variables [space point = ID] - cont.
                    Case Else
                        If Val(BDT.Group.Memb(GroupPos, i, 1)) > VarPos Then
                            BDT.Group.Memb(GroupPos, i, 1) = CStr(Val(BDT.Group.Memb(GroupPos, i, 1)) - 1).Trim
                        End If
                End Select
            End If
        Next i


    End Sub

    Public Sub UpdateIndicesYld(YieldPos As Integer, QTP As String, QID As String, CID As String, VarPos As Integer)

    '--- Update variable ID referring to formulas in the yield branch

        Dim i As Integer, n As Integer

        If YieldPos < 1 Then Exit Sub
        ' Yield members are matched only for type N; any other type returns without changes.
        If Trim(QTP) <> "N" Then Exit Sub           'yield for reac. number only
        If VarPos = 0 Then Exit Sub

        n = GetNYM(YieldPos)
        For i = 1 To n
            If BDT.Yield.Memb(YieldPos, i, 0) = QTP Then
                Select Case QTP
                    Case "N"
                        If Val(BDT.Yield.Memb(YieldPos, i, 1)) > VarPos Then
                            BDT.Yield.Memb(YieldPos, i, 1) = CStr(Val(BDT.Yield.Memb(YieldPos, i, 1)) - 1).Trim
                        End If
                End Select
            End If
        Next i

    End Sub

    Public Function UpdateIndexesUDE(strFormula As String, VarTP As String, VarPos As Integer, Optional ByVal RNodePos As Integer = 0) As String

    '--- Shift indexes when a variable is removed physically from the corresponding array
    '    Brackets are to be present in the formula!
    '    IEE, AVG function handled
    '    array ReacN() not handled since the whole formula has been deleted

        Dim i As Integer, j As Integer, d As Integer, n As Integer
        Dim s As String, sCollect As String, sLeft As String, sTail As String, sVTP As String

        Dim fTP(1) As String
        Dim ss(-1) As String

        ' The formula is upper-cased, so VarTP must be passed in upper case to match the symbols
        ' taken from it.
        s = UCase(Trim(strFormula))
        ' A blank formula returns an empty string without parsing.
        If s = "" Then UpdateIndexesUDE = "" : Exit Function

        sCollect = ""
        Dim arrAll(-1) As String            'for IEE or AVG
        '
        ReDim fTP(2)
        fTP(1) = "[IEE("
        fTP(2) = "[AVG("

        sVTP = ""
        For i = 1 To UBound(fTP)
            LineDemount(s, arrAll, fTP(i), "")
            sVTP = arrAll(1)                'leftmost variable symbol
            For j = 2 To UBound(arrAll)
                ' Left with d - 1 raises an error when ")]" is missing, which is why brackets must
                ' be present. Mid from d + 2 keeps everything after the closing pair.
                d = InStr(arrAll(j), ")]")
                sTail = Mid(arrAll(j), d + 2)
                sLeft = Left(arrAll(j), d - 1)
                LineDemount(sLeft, ss, ";", "")
                For n = 1 To UBound(ss)
                    sLeft = GetSubstring(ss(n), "[", "<", d, 0)
                    Select Case sLeft
                        Case "F"            'UDEF function
                            ' Nested UDEF calls are shifted by recursing with the same variable
                            ' and node position.
                            ss(n) = UpdateIndexesUDE(ss(n), VarTP, VarPos, RNodePos)
                        Case Else
                            If VarTP = sLeft Then
                                ss(n) = UpdateIndexesUDE2(ss(n), VarTP, VarPos, RNodePos)
                            End If
                    End Select
                    Exit For
                Next n
                sLeft = JoinStrings2(";", ss)               'join the modified formulas
                'IEE
                sVTP = sVTP & fTP(i) & sLeft & ")]" & sTail     'glued part + tail
                s = sVTP
                '
            Next j
        Next i

        'standard functions only
        sVTP = UpdateIndexesUDE2(sVTP, VarTP, VarPos, RNodePos)
        UpdateIndexesUDE = sVTP

    End Function

End Module
End Namespace
