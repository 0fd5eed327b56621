' Writes the global statistics block and the warnings section of a results report, and builds
' fixed-column header and result lines for result tables. SaveGlobData2 prints counts and
' chi-squared figures from SLV. SaveGlobData3 scans constraint residuals and solved streams to
' count negative flows and out-of-range concentrations, then calls SaveResWarn only when at least
' one warning condition holds. SaveResWarn numbers each warning, copies it into the Warning
' string, and hands the detail listings to AnalNegFlows and AnalBadConc. Both of those call
' SortStreams and then read rows in SPOS order. All of this code reads the shared SLV, BDT and CFG
' state, and SaveResWarn swaps BDT out temporarily and then restores it.
Namespace Torlafen.Net
Partial Module M13_Files

    Public Sub SaveGlobData2(ByVal FileNum As Integer)
        Dim FlowLimitVal As Double, UsersVarCount As Integer
        Dim NEQxt As String, VarNumxt As String

        'When UzivVyp <> 0 then self-estimation of input parameters
        UsersVarCount = UsedUDECount() * Math.Sign(SLV.UzivVyp)

        NEQxt = Msg(1114)
        VarNumxt = Msg(1241)

        ' The parenthesised suffixes are appended only for a positive count, so the equation and
        ' variable labels change wording only when UDE estimation is active.
        If UsersVarCount > 0 Then
            NEQxt = NEQxt + " (" + Msg(2228) + ")"
            VarNumxt = VarNumxt + " (" + Msg(2227) + ")"
        End If

        ' Every row passes the same width 12 and column 45 to FmtNum, so values and labels line up
        ' in one table.
        G_SB.PrintLine(FileNum, FmtNum(SLV.NX, 12, , " " + Msg(1107), 45)) 'Number of Variables
        ' Independent variables are NX minus nNOV; e.g. NX = 20 and nNOV = 5 print 15.
        G_SB.PrintLine(FileNum, FmtNum(SLV.NX - SLV.nNOV, 12, , " " + Msg(1108), 45)) 'Independent Variables
        G_SB.PrintLine(FileNum, FmtNum(SLV.NY, 12, , " " + Msg(1110), 45)) 'Observations
        G_SB.PrintLine(FileNum, FmtNum(SLV.nSP, 12, , " " + Msg(1111), 45)) 'Assimilations
        ' Unassimilated observations are the observations left over after assimilation; e.g. NY =
        ' 10 and nSP = 7 print 3.
        G_SB.PrintLine(FileNum, FmtNum(SLV.NY - SLV.nSP, 12, , " " + Msg(1112), 45)) 'Unsimilations
        G_SB.PrintLine(FileNum, FmtNum(SLV.NY - SLV.HMY, 12, , " " + Msg(1113), 45)) 'Measurements
        G_SB.PrintLine(FileNum, FmtNum(SLV.NEQ, 12, , " " + NEQxt, 45)) ' Equations
        ' The flows to be estimated are HMY plus IterX, the same sum that SaveGlobData3 uses as
        ' the residual offset.
        G_SB.PrintLine(FileNum, FmtNum(SLV.HMY + SLV.IterX, 12, , " " + Msg(1115), 45)) 'Flows to be est. by Solver
        G_SB.PrintLine(FileNum, FmtNum(UsersVarCount, 12, , " " + VarNumxt, 45))
        G_SB.PrintLine(FileNum, " ")
        G_SB.PrintLine(FileNum, FmtNum(SLV.IterX, 12, , " " + Msg(1109), 45)) 'Number of iterations
        G_SB.PrintLine(FileNum, " ")

        ' An exact zero goes through FmtNum, while any other value is first turned into exponent
        ' text by FmtExp and then padded by FmtTxt to the same width of 12; the next two
        ' chi-squared rows follow the same pattern.
        If IsEQZero(SLV.QEQ) Then
            G_SB.PrintLine(FileNum, FmtNum(SLV.QEQ, 12, , " " + Msg(1116), 45)) 'Chi-squared of equality constr.
        Else
            G_SB.PrintLine(FileNum, FmtTxt(FmtExp(SLV.QEQ), 12, , " " + Msg(1116), 45)) 'Chi-squared of equality constr.
        End If

        If IsEQZero(SLV.QMIN) Then
            G_SB.PrintLine(FileNum, FmtNum(SLV.QMIN, 12, , " " + Msg(18), 45)) 'Chi-squared in Solution
        Else
            G_SB.PrintLine(FileNum, FmtTxt(FmtExp(SLV.QMIN), 12, , " " + Msg(18), 45)) 'Chi-squared in Solution
        End If

        If IsEQZero(SLV.ChiKrit) Then
            G_SB.PrintLine(FileNum, FmtNum(SLV.ChiKrit, 12, , " " + Msg(1117), 45)) 'Critical Chi-squared
        Else
            G_SB.PrintLine(FileNum, FmtTxt(FmtExp(SLV.ChiKrit), 12, , " " + Msg(1117), 45)) 'Critical Chi-squared
        End If

        ' The flow limit has three forms: zero is printed plainly, values below 0.1 (including
        ' negatives) or from 10 up use FmtExp(…, 1, 3), and anything else is written with five
        ' decimals; e.g. 0.5 prints as 0.50000 and 25 in exponent form.
        FlowLimitVal = GetMinQ()
        If IsEQZero(FlowLimitVal) Then
            G_SB.PrintLine(FileNum, FmtNum(FlowLimitVal, 12, , " " + Msg(1779), 45))  'flow limit
        ElseIf (FlowLimitVal < 0.1 Or FlowLimitVal >= 10) Then
            G_SB.PrintLine(FileNum, FmtTxt(FmtExp(FlowLimitVal, 1, 3), 12, , " " + Msg(1779), 45))  'flow limit
        Else
            Dim xt As String
            ' Mid overwrites a fixed 56-character buffer in place: the label starts at column 1
            ' and the value at column 50, so the seven characters of "0.50000" fill columns 50–56,
            ' and any label text past column 49 is overwritten.
            xt = Space(56)
            Mid(xt, 1) = Msg(1779)
            Mid(xt, 50) = Format(FlowLimitVal, "0.00000")
            G_SB.PrintLine(FileNum, " " + xt)  'flow limit
        End If
        G_SB.PrintLine(FileNum, " ")

    End Sub

    ''' <summary>
    ''' Warnings are decided here from residuals, unestimated stream flows and net-stream
    ''' concentrations, and only the counts are passed on to SaveResWarn.
    ''' </summary>
    Public Sub SaveGlobData3(ByVal FileNum As Integer, ByRef Warning As String)
        'Save Errors and Warnings
        Dim MaxVal As Double
        Dim NP As Integer
        Dim i As Integer, j As Integer, k As Integer, NegFlow As Integer, ConcFail As Integer, AbsErr As Double
        MaxVal = 0.0#
        Warning = ""
        ' NP counts the equations after the first HMY + IterX; e.g. NEQ = 12, HMY = 4 and IterX =
        ' 2 give NP = 6 and scan residuals 7 to 12.
        NP = SLV.NEQ - SLV.HMY - SLV.IterX
        If NP > 0 Then
            For i = SLV.HMY + SLV.IterX + 1 To SLV.NEQ
                ' This keeps the signed residual with the largest magnitude, and the first one
                ' wins on a tie; MaxVal stays 0 when NP ≤ 0.
                If Math.Abs(SLV.GCres(i)) > Math.Abs(MaxVal) Then MaxVal = SLV.GCres(i)
            Next i
        End If
        NegFlow = 0
        ConcFail = 0
        Dim FlowCutLimit As Double

        FlowCutLimit = 0.0
        ' The If body is empty, so the Boolean result is ignored and FlowCutLimit keeps whatever
        ' the call leaves in it, starting from 0.0.
        If IsAppDbl(CFG.FLimit, FlowCutLimit) Then
        End If

        For i = 1 To BDT.Strm.n
            Dim FF As Double
            FF = GetFlowFact(i)
            ' Only streams with StS = 0 are counted, after ApplyFLimit has applied the cut limit
            ' and the stream's flow factor; NN-type streams never add to NegFlow.
            If BDT.StS(i) = 0 Then   'stream that is not estimated
                AbsErr = ApplyFLimit("S", FlowCutLimit, BDT.Strm.OutV(i), FF)
                If IsLTZero(AbsErr) Then
                    If BDT.Strm.Tp(i) <> ValTP.NN Then NegFlow = NegFlow + 1 'not Pollutant
                End If
            End If

            ' The last nStS streams are excluded from the concentration check, as are streams
            ' whose MS entry is not themselves or whose EnS is nonzero.
            If i <= BDT.Strm.n - BDT.nStS Then
                'Net streams
                If i = BDT.MS(i) And BDT.EnS(i) = 0 Then
                    ' The empty Then branch skips f-type streams whose output flow is zero.
                    If BDT.Strm.Tp(i) = ValTP.f And IsEQZero(BDT.Strm.OutV(i)) Then
                    Else
                        If BDT.Strm.Tp(i) <> ValTP.NN Then
                            For j = 1 To BDT.C.n
                                ' With a single component the loop exits at once, so ConcFail
                                ' stays 0 and no concentration warning can arise.
                                If BDT.C.n = 1 Then Exit For
                                If BDT.C.Tp(i, j) <> ValTP.NN Then
                                    ' A component fails when its value is below 0 or above 1; e.g.
                                    ' -0.01 and 1.02 each add one.
                                    If IsLTZero(BDT.C.OutV(i, j)) Or IsGTZero(BDT.C.OutV(i, j) - 1) Then
                                        ConcFail = ConcFail + 1 'Concentration out of interval 0.0 - 1.0
                                    End If
                                End If
                            Next j
                        End If
                    End If
                End If
            End If
        Next i


        ' SaveResWarn re-tests each condition itself; when only NY < nSP holds, it prints the
        ' heading with no numbered item.
        If SLV.QMIN > SLV.ChiKrit Or Math.Abs(MaxVal) > SLV.QEB Or SLV.NY <> SLV.nSP Or (NegFlow > 0) Or (ConcFail > 0) Then
            SaveResWarn(FileNum, MaxVal, NegFlow, ConcFail, Warning)
        End If

    End Sub

    Public Sub SaveResWarn(ByVal FileNum As Integer, ByVal MaxVal As Double, ByVal NegFlow As Integer, ByVal BadConc As Integer, ByRef Warning As String)
        Dim i As Integer
        Dim Head As String, Rest As String
        Dim ZeroBal As TypeBDT, ClasNN As TypeBDT
        Head = ""
        Rest = ""

        ' Warning collects each heading and its detail line joined by vbNewLine, while the file
        ' also gets a blank line after each item.
        Warning = ""

        G_SB.PrintLine(FileNum, " ")
        G_SB.PrintLine(FileNum, " " + Msg(1118))
        G_SB.PrintLine(FileNum, " ")

        ' i numbers the warnings consecutively, so the numbers depend on which ones apply; e.g. if
        ' only chi-squared and negative flows apply, they become 1 and 2.
        i = 0

        If SLV.QMIN > SLV.ChiKrit Then   '--- Test p.10
            i = i + 1
            Head = FmtNum(i, 2) + ". " + Msg(1119)
            Rest = FmtTxt("", 4) + Msg(1155)
            G_SB.PrintLine(FileNum, Head)
            G_SB.PrintLine(FileNum, Rest)
            G_SB.PrintLine(FileNum, " ")
            Warning = Warning + Head + vbNewLine + Rest + vbNewLine
        End If

        If Math.Abs(MaxVal) > SLV.QEB Then   '--- Test p.16
            i = i + 1
            Head = FmtNum(i, 2) + ". " + Msg(1120)
            Rest = FmtTxt("", 4) + Msg(1121)
            G_SB.PrintLine(FileNum, Head)
            G_SB.PrintLine(FileNum, Rest)
            G_SB.PrintLine(FileNum, " ")
            Warning = Warning + Head + vbNewLine + Rest + vbNewLine
        End If

        If SLV.NY > SLV.nSP Then '--- Test p.28
            Dim ClArr As String(,), ClasNN_OK As Integer
            ReDim ClArr(-1, -1)
            ' AnalClasNN works on the global BDT, so the current BDT is cloned into ZeroBal and a
            ' clone of BDT_Anal is put in its place for the call.
            ZeroBal = CloneObj(BDT)
            ClasNN = CloneObj(BDT_Anal)
            BDT = ClasNN  '"Simulac«i a anal˘za" (creating fictitious VYP)

            Try
                ' Any exception is swallowed; if it is thrown before ClasNN_OK is set, ClasNN_OK
                ' keeps its default of 0 and no unassimilated warning is added.
                AnalClasNN(0, ClArr, ClasNN_OK)
            Catch ex As Exception
            End Try

            ' BDT must be restored before the flow and concentration analyses below, because they
            ' read BDT; a clone of ZeroBal is assigned instead of the ZeroBal instance itself.
            BDT = CloneObj(ZeroBal)  '"Simulac«i a anal˘za" (kile, clasNN uÏ k niËemu netreba, ZeroBal vracia simulaËn˙ VYP
            If ClasNN_OK > 0 Then
                i = i + 1
                ' The count shown is NY - nSP; e.g. 10 observations and 7 assimilations print
                ' "(3)".
                Head = FmtNum(i, 2) + ". " + Msg(1122) + " (" + Trim(CStr(SLV.NY - SLV.nSP)) + ")"
                Rest = FmtTxt("", 4) + Msg(1123)
                G_SB.PrintLine(FileNum, Head + ":")
                G_SB.PrintLine(FileNum, Rest)
                G_SB.PrintLine(FileNum, " ")
                Warning = Warning + Head + vbNewLine + Rest + vbNewLine
            End If
        End If

        If NegFlow > 0 Then
            i = i + 1
            Head = FmtNum(i, 2) + ". " + Msg(189) + " (" + Trim(CStr(NegFlow)) + ")"
            G_SB.PrintLine(FileNum, Head + ":")
            G_SB.PrintLine(FileNum, " ")
            Warning = Warning + Head + vbNewLine
            ' AnalNegFlows recomputes the negative flows itself and prints them under warning
            ' number i; the NegFlow passed in only decides whether the section appears.
            AnalNegFlows(FileNum, i)

        End If

        ' The requirement of more than one component matches the single-component exit in
        ' SaveGlobData3.
        If BadConc > 0 And BDT.C.n > 1 Then
            i = i + 1
            Head = FmtNum(i, 2) + ". " + Msg(208) + " (" + Trim(Str(BadConc)) + ")"
            G_SB.PrintLine(FileNum, Head + ":")
            G_SB.PrintLine(FileNum, " ")
            Warning = Warning + Head + vbNewLine
            AnalBadConc(FileNum, i)

        End If

        ' A blank line is added only when no numbered warning was printed.
        If i = 0 Then G_SB.PrintLine(FileNum, " ")
    End Sub

    ''' <summary>
    ''' Works in two passes: the first measures the widest description, and the second prints the
    ''' rows in sorted order. A negative FileNum suppresses all output but still fills CountNF,
    ''' FileNum 0 writes through G_SB, and any other value writes through PrintLine.
    ''' </summary>
    Public Sub AnalNegFlows(FileNum As Integer, j As Integer, Optional ByRef CountNF As Integer = 0)

        'Analysis of negative and zero flows
        Dim LenID As Integer, LenDesc As Integer, Head As String
        Dim i As Integer, k As Integer, FL As Double, L As Integer
        Dim F As Double
        Dim sUnit As String
        sUnit = ""
        Dim ID As String, Desc As String, xt As String

        CountNF = 0
        ' The ID column is at least 5 characters wide, or wider when stream IDs are longer.
        LenID = GetMax(5, GetActMaxLength(BDT.Strm.ID))
        LenDesc = 10

        Dim FlowCutLimit As Double
        FlowCutLimit = 0.0
        Dim FF As Double

        If IsAppDbl(CFG.FLimit, FlowCutLimit) Then
        End If


        For i = 1 To BDT.Strm.n
            FF = GetFlowFact(i)
            Dim FCV As Double
            FCV = ApplyFLimit("S", FlowCutLimit, BDT.Strm.OutV(i), FF)
            If IsLTZero(FCV) Then
                If BDT.StS(i) = 0 Then
                    If BDT.Strm.Tp(i) <> ValTP.NN Then
                        Desc = BDT.Strm.Desc(i)
                        ' A stream without a description is labelled by its start and end node
                        ' IDs, and that text also sets the column width.
                        If Desc = "" Then
                            Desc = "(" + Msg(50) + " " + BDT.Node.ID(BDT.SN1(i)) + " -> " + Msg(50) + " " + BDT.Node.ID(BDT.SN2(i)) + ")"
                        End If
                        If LenDesc < Len(Desc) Then LenDesc = Len(Desc)
                    End If
                End If
            End If
        Next

        ' SortStreams has to run before SPOS is read in the next loop, because each row is taken
        ' from SPOS(i).
        SortStreams()

        For i = 1 To BDT.Strm.n
            L = SPOS(i)  'SPOS is index of stream in table STRD, if STRD is not sorted so, as BDT.strm list table is
            FF = GetFlowFact(L)
            If IsLTZero(ApplyFLimit("S", FlowCutLimit, BDT.Strm.OutV(L), FF)) Then

                If BDT.StS(L) = 0 Then
                    If BDT.Strm.Tp(L) <> ValTP.NN Then
                        ' EnS picks the unit: 0 gives a mass-flow unit from the stream's FlowBas
                        ' entry, and 1 gives the short heat-flow unit.
                        If BDT.EnS(L) = 0 Then   'based on UzivVyp, L is a variable were also energy flows, not only mass flows, example: LB.STR
                            k = BDT.FlowBas(L)
                            ' The printed value is OutV divided by the flow factor; e.g. OutV = -6
                            ' with FF = 2 prints -3.000.
                            F = BDT.Strm.OutV(L) / FF
                            sUnit = GetStreamUnit("MF", k)
                        ElseIf BDT.EnS(L) = 1 Then
                            F = BDT.Strm.OutV(L) / FF
                            sUnit = GetShortUnitJ(GetStreamUnit("HF", 0))
                        End If
                        ID = FmtNum(F, 9, 3)
                        Desc = BDT.Strm.Desc(L)
                        If Desc = "" Then
                            Desc = "(" + Msg(50) + " " + BDT.Node.ID(BDT.SN1(L)) + " -> " + Msg(50) + " " + BDT.Node.ID(BDT.SN2(L)) + ")"
                        End If
                        ' Layout: ID at column 1, description at column LenID + 6, then the value
                        ' and unit; e.g. LenID = 5 and LenDesc = 10 give a 21-character buffer
                        ' with the description at column 11.
                        xt = Space(LenID + LenDesc + 6)
                        Mid(xt, 1) = BDT.Strm.ID(L)
                        Mid(xt, LenID + 6) = Desc
                        xt = xt + ID + "  " + sUnit

                        If FileNum >= 0 Then
                            If FileNum = 0 Then
                                ' The indent equals the width of the "NN. " number prefix, so the
                                ' rows line up under the warning heading text.
                                G_SB.PrintLine(FileNum, Space(Len(FmtNum(j, 2) + ". ")) + xt)
                            Else
                                PrintLine(FileNum, Space(Len(FmtNum(j, 2) + ". ")) + xt)
                            End If
                        End If

                        ' CountNF is incremented even when nothing is printed, so callers can
                        ' count with a negative FileNum.
                        CountNF = CountNF + 1
                    End If
                End If
            End If
        Next
        If FileNum >= 0 Then
            If FileNum = 0 Then
                G_SB.PrintLine(FileNum, "")
            Else
                PrintLine(FileNum, "")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Lists each net-stream component whose fraction lies outside 0–1 in two passes, one to
    ''' measure the width and one to print in sorted order. Nothing is printed when FileNum is 0,
    ''' but CountBC is still counted.
    ''' </summary>
    Public Sub AnalBadConc(FileNum As Integer, j As Integer, Optional ByRef CountBC As Integer = 0)

        'Analysis of net stream concentrations out of interval 0.0 - 1.0 (0 - 100 %)
        Dim LenID As Integer, LenDesc As Integer, Head As String
        Dim i As Integer, k As Integer, L As Integer, FL As Double, w As Integer, x As Double
        Dim ID As String, Desc As String, xt As String
        CountBC = 0
        LenID = GetMax(5, GetActMaxLength(BDT.Strm.ID))
        Dim ConcUnit As String
        Dim LenNC As Integer, Netdesc As String
        Netdesc = ""

        ' The component-name column is at least 10 characters wide.
        LenNC = GetMax(10, GetActMaxLength(BDT.C.ID))

        LenDesc = 10
        For i = 1 To BDT.Strm.n - BDT.nStS
            If i = BDT.MS(i) And BDT.EnS(i) = 0 Then
                If BDT.Strm.Tp(i) = ValTP.f And IsEQZero(BDT.Strm.OutV(i)) Then
                Else
                    If BDT.Strm.Tp(i) <> ValTP.NN Then
                        For k = 1 To BDT.C.n
                            FL = BDT.C.OutV(i, k)
                            ' When the task is not in basic SI units, the value is converted with
                            ' GetFraction before the 0–1 test.
                            If Not BDT.BasicSI Then
                                FL = GetFraction(BDT.U.Conc, FL)
                            End If

                            If IsLTZero(FL) Or IsGTZero(FL - 1) Then
                                ' Netdesc is rebuilt only for failing values, and LenDesc grows to
                                ' the widest one seen.
                                Netdesc = Space(LenID) + " (" + BDT.Node.ID(BDT.SN1(i)) + " -> " + BDT.Node.ID(BDT.SN2(i)) + ")"
                            End If
                            If LenDesc < Len(Netdesc) Then LenDesc = Len(Netdesc)
                        Next
                    End If
                End If
            End If
        Next

        SortStreams()

        For i = 1 To BDT.Strm.n
            L = SPOS(i)
            If L = BDT.MS(L) And BDT.EnS(L) = 0 Then
                If BDT.Strm.Tp(L) = ValTP.f And IsEQZero(BDT.Strm.OutV(L)) Then
                Else
                    ' Streams whose ID contains "&PZ" are left out of the listing.
                    If Not (InStr(BDT.Strm.ID(L), "&PZ") > 0) Then
                        If BDT.Strm.Tp(L) <> ValTP.NN Then
                            For k = 1 To BDT.C.n
                                If BDT.C.Tp(L, k) <> ValTP.NN Then
                                    x = BDT.C.OutV(L, k)
                                    If Not BDT.BasicSI Then
                                        x = GetFraction(BDT.U.Conc, x)
                                    End If
                                    If IsLTZero(x) Or IsGTZero(x - 1) Then 'Netstream fraction out of interval 0.0-1.0 (0-100 %)
                                        w = BDT.ConcBas(BDT.MS(L))
                                        Dim iw As Boolean
                                        Dim WaterPos As Integer
                                        WaterPos = GetWaterPosForRes(L, w)
                                        ConcUnit = GetTaskUnit("C")
                                        ' When the stream's concentration basis differs from the
                                        ' balance basis, SwapVirtValues is called before and after
                                        ' formatting (an even number of times), and the unit
                                        ' suffix comes from BalBas.
                                        iw = (BDT.ConcBas(BDT.MS(L)) <> BDT.BalBas)
                                        If iw Then
                                            SwapVirtValues()
                                            ConcUnit = ConcUnit + GetConcUnitsDesc(BDT.BalBas)
                                        Else
                                            ConcUnit = ConcUnit + GetConcUnitsDesc(w)
                                        End If
                                        ' Before formatting, the value is divided by uFactC.
                                        x = x / uFactC
                                        ID = FmtNum(x, 9, 3)
                                        If iw = False Then
                                            ' When the bases match, the component at the water
                                            ' position is printed as 0.
                                            If k = WaterPos Then
                                                ID = FmtNum(0.0#, 9, 3, , 0)
                                            End If
                                        End If
                                        If iw Then
                                            SwapVirtValues()
                                        End If
                                        Netdesc = Left$(BDT.Strm.ID(L) + Space(LenID), LenID)
                                        Desc = Netdesc + " (" + BDT.Node.ID(BDT.SN1(L)) + " -> " + BDT.Node.ID(BDT.SN2(L)) + ")"

                                        ' Layout: the stream ID and node pair at column 1, the
                                        ' component ID at column LenDesc + 6, then the value and
                                        ' unit.
                                        xt = Space(LenNC + 1 + LenDesc + 5)
                                        Mid(xt, 1) = Desc
                                        Mid(xt, LenDesc + 6) = BDT.C.ID(k)
                                        xt = xt + ID + "  " + ConcUnit
                                        If FileNum <> 0 Then
                                            PrintLine(FileNum, Space(Len(FmtNum(j, 2) + ". ")) + xt)
                                        End If
                                        CountBC = CountBC + 1
                                    End If
                                End If
                            Next
                        End If
                    End If
                End If
            End If
        Next
        If FileNum <> 0 Then
            PrintLine(FileNum, "")
        End If
    End Sub

    ''' <summary>
    ''' The HeadID column starts at 2 and HeadRest at 13 plus any excess of the longest VarTP over
    ''' 10; e.g. a maximum length of 14 gives NewLen 4 and puts HeadRest at column 17. The
    ''' 80-character buffer is enlarged when the line would not fit, and trailing blanks are
    ''' removed.
    ''' </summary>
    Public Function GetHeadLine(ByVal VarTP As String, ByVal HeadID As String, ByVal HeadRest As String) As String
        Dim VarTPLen As Integer, NewLen As Integer, Txt As String
        VarTPLen = GetMaxLength(VarTP)
        NewLen = VarTPLen - 10
        If NewLen < 0 Then NewLen = 0
        Txt = Space(80)
        If 12 + NewLen + Len(HeadRest) > 80 Then
            Txt = Space(12 + NewLen + Len(HeadRest))
        End If
        Mid$(Txt, 2) = HeadID
        Mid$(Txt, 13 + NewLen) = HeadRest
        GetHeadLine = RTrim(Txt)
    End Function

    Public Function GetHeadLine2(ByVal HeadID As String, ByVal HeadID2 As String, ByVal HeadRest As String) As String
        Dim NewLen1 As Integer, Col1 As Integer
        Dim NewLen2 As Integer, Col2 As Integer
        Dim TxtL As Integer, Txt As String

        ' Each column width is the largest of 10, its heading and the longest stream or component
        ' ID; with all widths at 10, HeadID2 starts at column 13 and HeadRest at column 13 + 12 =
        ' 25.
        NewLen1 = GetMaxInt(10, Len(HeadID), GetActMaxLength(BDT.Strm.ID))
        Col1 = 13 + (NewLen1 - 10)

        NewLen2 = GetMaxInt(10, Len(HeadID2), GetActMaxLength(BDT.C.ID))
        Col2 = 12 + (NewLen2 - 10)

        TxtL = 100
        ' The buffer is fixed at 100 characters, and Mid silently clips any text that would run
        ' past it.
        Txt = Space(TxtL)

        Mid$(Txt, 2) = HeadID
        Mid$(Txt, Col1) = HeadID2

        Mid$(Txt, Col1 + Col2) = HeadRest
        GetHeadLine2 = RTrim(Txt)
    End Function

    Public Function GetResLine(ByVal VarTP As String, ByVal ValueTP As String, ByVal VarID As String, ByVal InVal As Double, ByVal OutVal As Double, ByVal AbsErr As Double) As String
        Dim LenID As Integer, Txt As String, NewLen As Integer, VarTPLen As Integer
        Dim RelErr As Double
        Dim LFrm As Integer, RFrm As Integer   'sirka formatovania numerickych vysledkov
        LFrm = 11             'sirka formatu
        RFrm = 3              'pocet desatinnych miest

        ValueTP = UCase(Trim(ValueTP))
        ' NewLen is the excess of the longest VarTP over 10 and shifts every column to the right;
        ' e.g. a length of 13 moves the numbers from 17, 32 and 47 to 20, 35 and 50.
        VarTPLen = GetMaxInt(LFrm - 1, GetMaxLength(VarTP))
        NewLen = VarTPLen - (LFrm - 1)

        Txt = Space(80)
        Mid$(Txt, 2) = VarID
        Mid$(Txt, 13 + NewLen) = ValueTP

        Select Case ValueTP
            ' NN rows show the input value and then the lowercased Msg(1073) text in place of
            ' output and error.
            Case ValTP.NN  'Not in balance
                Mid$(Txt, 17 + NewLen) = FmtNum(InVal, LFrm, RFrm)
                Mid$(Txt, 32 + NewLen) = "   " + LCase(Msg(1073))
            Case ValTP.MC  'Measured
                Mid$(Txt, 17 + NewLen) = FmtNum(InVal, LFrm, RFrm)
                Mid$(Txt, 32 + NewLen) = FmtNum(OutVal, LFrm, RFrm)
                Mid$(Txt, 47 + NewLen) = FmtNum(AbsErr, LFrm, RFrm)
            Case ValTP.MN  'Estimation
                Mid$(Txt, 17 + NewLen) = FmtNum(InVal, LFrm, RFrm)
                Mid$(Txt, 32 + NewLen) = FmtNum(OutVal, LFrm, RFrm)
                Mid$(Txt, 47 + NewLen) = FmtNum(AbsErr, LFrm, RFrm)
            Case ValTP.f, ValTP.z    'Output flow was determined according to input flow
                Mid$(Txt, 17 + NewLen) = FmtNum(InVal, LFrm, RFrm)
                Mid$(Txt, 32 + NewLen) = FmtNum(OutVal, LFrm, RFrm)
            Case Else
                ' Other types get numbers only when AbsErr ≥ 0; otherwise only the ID and type are
                ' shown.
                If IsGEZero(AbsErr) Then  'hmotnost resp. energia
                    Mid$(Txt, 17 + NewLen) = FmtNum(InVal, LFrm, RFrm)
                    Mid$(Txt, 32 + NewLen) = FmtNum(OutVal, LFrm, RFrm)
                    Mid$(Txt, 47 + NewLen) = FmtNum(AbsErr, LFrm, RFrm)
                End If
        End Select
        ' The line is cut just after the third numeric column, at 47 + NewLen + 14 characters;
        ' e.g. NewLen 0 gives 61 characters, which can also clip the NN label text.
        GetResLine = Left$(Txt, 47 + NewLen + (LFrm + RFrm))
    End Function

End Module
End Namespace
