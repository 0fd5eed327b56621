' Writes a finished reconciliation solution back into the data model and derives error figures
' from it. Adjoin adds the solver's corrections to output values and relabels each item's type
' code. It uses SLV.Y for unmeasured items and SLV.GV for measured ones, and covers streams,
' components, reaction extents and the scalar groups. It also sums squared normalised adjustments
' into SLV.QMIN and recomputes heat exchanger duty and transfer coefficient. AdjoinV applies the
' same per-item step to any TypeV group, so its QMIN terms join Adjoin's running total. AbsErrors
' maps each item's type code, including the MC, MN and NN codes Adjoin assigns, to an absolute
' error. MoleBalVirtConc builds expression text pieces for a stream's concentration basis.
Namespace Torlafen.Net
Partial Module M62_Solver

    ''' <summary>
    ''' Fills the ByRef expression pieces for one stream and component from the concentration basis
    ''' of the stream's row BDT.MS(StrmPos). Any output a branch does not assign keeps the caller's
    ''' value. For example, basis 0 leaves VirtUDE and VirtUDE2 untouched, and VirtUDE is set only
    ''' when CompPos is the water component.
    ''' </summary>
    Sub MoleBalVirtConc(ByVal StrmPos As Integer, ByVal CompPos As Integer, ByVal AuxPos As Integer, ByVal H2oPos As Integer, _
                        ByRef VirtUDE As String, ByRef strOper As String, ByRef VirtUDE2 As String, ByRef strOper2 As String, ByRef VirtUDE3 As String)
        ' Does nothing unless the balance basis BDT.BalBas equals 1.
        If BDT.BalBas <> 1 Then Exit Sub
        Dim i, j, TypZad, varTemp, varPres, varX As Integer
        Dim SumData As String
        TypZad = BDT.ConcBas(BDT.MS(StrmPos))
        j = AuxPos
        SumData = "("
        ' SumData sums C times molar mass over the row's components, skipping those typed f whose
        ' output value is zero. For example, components 1 and 2 of row 3 with MW 18 and 44 give
        ' "([C<3:1>]*18+[C<3:2>]*44+0)". The trailing +0 closes the last plus and leaves "(0)"
        ' when every component is skipped.
        For i = 1 To BDT.C.n
            If BDT.C.Tp(BDT.MS(StrmPos), i) <> ValTP.f Or Not IsEQZero(BDT.C.OutV(BDT.MS(StrmPos), i)) Then
                SumData = SumData + "[C<" + Trim(Str(BDT.MS(StrmPos))) + ":" + Trim(Str(i)) + ">]" + "*" + Trim(Str(BDT.C.MW(i))) + "+"
            End If
        Next 'i
        SumData = SumData + "0)"
        ' Bases 1 and 12 only beep, and a basis not listed here leaves every output unchanged.
        Select Case TypZad
            ' Basis 0 only sets the two operators and passes SumData as the third piece.
            Case 0
                strOper = "/"
                strOper2 = "*"
                VirtUDE3 = SumData
            Case 1
                ErrBeep()
            ' Builds the D2 term for this component divided by the D2 term for component index 0,
            ' times SumData, over the component's molar mass. Each D2 term is keyed by stream,
            ' temperature, pressure and wetness variable indices.
            Case 2
                VirtUDE2 = ""
                strOper = ""
                strOper2 = "*"
                varTemp = BDT.sTemp(StrmPos).Var
                varPres = BDT.SPres(StrmPos).Var
                varX = BDT.SWetn(StrmPos).Var
                VirtUDE3 = "[D2<" + Trim(Str(StrmPos)) + ":" + Trim(Str(CompPos))
                VirtUDE3 = VirtUDE3 + ":" + Trim(Str(varTemp))
                VirtUDE3 = VirtUDE3 + ":" + Trim(Str(varPres))
                VirtUDE3 = VirtUDE3 + ":" + Trim(Str(varX)) + ">]/"
                VirtUDE3 = VirtUDE3 + "[D2<" + Trim(Str(StrmPos)) + ":" + Trim(Str(0))
                VirtUDE3 = VirtUDE3 + ":" + Trim(Str(varTemp))
                VirtUDE3 = VirtUDE3 + ":" + Trim(Str(varPres))
                VirtUDE3 = VirtUDE3 + ":" + Trim(Str(varX)) + ">]*"
                VirtUDE3 = VirtUDE3 + SumData + "/" + Trim(Str(BDT.C.MW(CompPos)))
            Case 10
                strOper = ""
                VirtUDE2 = ""
                ' For water, VirtUDE starts a difference "[C<row:water>]-", and VirtUDE3 supplies
                ' the subtracted water term. The term comes from total water SWater when it is
                ' nonzero. Otherwise it comes from steam data when SSteam is non-empty, or else
                ' from an auxiliary V variable.
                If CompPos = H2oPos Then
                    VirtUDE = "[C<" + Trim(Str(BDT.MS(StrmPos))) + ":" + Trim(Str(CompPos)) + ">]" + "-"
                    strOper2 = ""
                    If BDT.SWater(StrmPos) = 0 Then
                        If BDT.SSteam(StrmPos) <> "" Then
                            ' With HyS 0 the steam ratio uses the stream's temperature and
                            ' pressure variable indices, plus a wetness factor only when the
                            ' wetness variable index is positive; otherwise per-stream SP2/P2
                            ' tokens are used.
                            If BDT.HyS(StrmPos) = 0 Then
                                VirtUDE3 = "[SP<" + Trim(Str(BDT.sTemp(StrmPos).Var)) + ">]/"
                                VirtUDE3 = VirtUDE3 + "[P<" + Trim(Str(BDT.SPres(StrmPos).Var)) + ">]"
                                If BDT.SWetn(StrmPos).Var > 0 Then VirtUDE3 = VirtUDE3 + "*[X<" + Trim(Str(BDT.SWetn(StrmPos).Var)) + ">]"
                            Else
                                VirtUDE3 = "[SP2<" + Trim(Str(StrmPos)) + ">]/"
                                VirtUDE3 = VirtUDE3 + "[P2<" + Trim(Str(StrmPos)) + ">]"
                            End If
                        Else
                            ' Here CompPos equals H2oPos, so the index reduces to AuxPos. For
                            ' example, AuxPos 7 gives "[V<7>]*" followed by SumData over water's
                            ' molar mass.
                            VirtUDE3 = "[V<" + Trim(Str(AuxPos - CompPos + H2oPos)) + ">]*"
                            VirtUDE3 = VirtUDE3 + SumData + "/" + Trim(Str(BDT.C.MW(H2oPos)))
                        End If
                    Else 'Has Total Water?
                        ' The total-water token is scaled by SumData over water's molar mass, the
                        ' same factor the V branch uses.
                        VirtUDE3 = "[X<" + Trim(Str(BDT.SWater(StrmPos))) + ">]"
                        VirtUDE3 = VirtUDE3 + "/" + Trim(Str(BDT.C.MW(H2oPos))) + "*" + SumData
                    End If 'Has Total Water?
                Else
                    ' For any non-water component the water term is wrapped as (1-term). With no
                    ' steam data this becomes (1-[C<row:water>]).
                    If BDT.SSteam(StrmPos) <> "" Then
                        If BDT.HyS(StrmPos) = 0 Then
                            VirtUDE3 = "[SP<" + Trim(Str(BDT.sTemp(StrmPos).Var)) + ">]/"
                            VirtUDE3 = VirtUDE3 + "[P<" + Trim(Str(BDT.SPres(StrmPos).Var)) + ">]"
                            VirtUDE3 = VirtUDE3 + "*" + Trim(Str(BDT.C.MW(H2oPos))) + "/" + SumData
                            If BDT.SWetn(StrmPos).Var > 0 Then VirtUDE3 = VirtUDE3 + "*[X<" + Trim(Str(BDT.SWetn(StrmPos).Var)) + ">]"
                        Else
                            VirtUDE3 = "[SP2<" + Trim(Str(StrmPos)) + ">]/"
                            VirtUDE3 = VirtUDE3 + "[P2<" + Trim(Str(StrmPos)) + ">]"
                            VirtUDE3 = VirtUDE3 + "*" + Trim(Str(BDT.C.MW(H2oPos))) + "/" + SumData
                        End If
                    Else
                        VirtUDE3 = "[C<" + Trim(Str(BDT.MS(StrmPos))) + ":" + Trim(Str(H2oPos)) + ">]"
                    End If
                    VirtUDE3 = "(1-" + VirtUDE3 + ")"
                End If
            ' Follows the same choice as basis 10, but drops the molar-mass and SumData factors,
            ' so the water term stays a plain ratio or token.
            Case 11
                strOper = ""
                VirtUDE2 = ""
                If CompPos = H2oPos Then
                    VirtUDE = "[C<" + Trim(Str(BDT.MS(StrmPos))) + ":" + Trim(Str(CompPos)) + ">]" + "-"
                    strOper2 = ""
                    If BDT.SWater(StrmPos) = 0 Then
                        If BDT.SSteam(StrmPos) <> "" Then
                            If BDT.HyS(StrmPos) = 0 Then
                                VirtUDE3 = "[SP<" + Trim(Str(BDT.sTemp(StrmPos).Var)) + ">]/"
                                VirtUDE3 = VirtUDE3 + "[P<" + Trim(Str(BDT.SPres(StrmPos).Var)) + ">]"
                                If BDT.SWetn(StrmPos).Var > 0 Then VirtUDE3 = VirtUDE3 + "*[X<" + Trim(Str(BDT.SWetn(StrmPos).Var)) + ">]"
                            Else
                                VirtUDE3 = "[SP2<" + Trim(Str(StrmPos)) + ">]/"
                                VirtUDE3 = VirtUDE3 + "[P2<" + Trim(Str(StrmPos)) + ">]"
                            End If
                        Else
                            VirtUDE3 = "[V<" + Trim(Str(AuxPos - CompPos + H2oPos)) + ">]"
                        End If
                    Else 'Has Total Water?
                        VirtUDE3 = "[X<" + Trim(Str(BDT.SWater(StrmPos))) + ">]"
                    End If 'Has Total Water?
                Else
                    VirtUDE3 = "(1-[C<" + Trim(Str(BDT.MS(StrmPos))) + ":" + Trim(Str(H2oPos)) + ">])"
                End If
            Case 12
                ErrBeep()
        End Select
    End Sub

    ''' <summary>
    ''' Returns 0 on success, or the negated error number after QuitProcess. Each group maps its
    ''' type code the same way: NN gives -1, MC asks GetRecErr, MN takes the stored MErr, f gives 0,
    ''' and any other code asks GetAbsErr with a group letter. Only streams also map z to 0.
    ''' </summary>
    Public Function AbsErrors() As Integer
        On Error GoTo ErrorHandler
        Dim i, k As Integer
        Dim AbsErr As Double
        Dim NApr As String

        For i = 1 To BDT.Strm.n
            NApr = BDT.Strm.Tp(i)
            Select Case NApr
                Case ValTP.NN
                    AbsErr = -1
                Case ValTP.MC
                    AbsErr = GetRecErr("S", i, 0)
                Case ValTP.MN
                    AbsErr = BDT.Strm.MErr(i)
                Case ValTP.f
                    AbsErr = 0
                Case ValTP.z
                    AbsErr = 0
                Case Else
                    AbsErr = GetAbsErr("S", i, 0)
            End Select
            BDT.Strm.AbsErr(i) = AbsErr
            If SLV.BilSlo = 1 Then
                ' Component errors are filled only when component balancing is on and the stream
                ' passes AreCompsBalanced. The type code is read from row BDT.MS(i), while MErr
                ' and the result use index i.
                If AreCompsBalanced(i) Then
                    For k = 1 To BDT.C.n
                        NApr = BDT.C.Tp(BDT.MS(i), k)
                        Select Case NApr
                            Case ValTP.NN
                                AbsErr = -1
                            Case ValTP.MC
                                AbsErr = GetRecErr("C", i, k)
                            Case ValTP.MN
                                AbsErr = BDT.C.MErr(i, k)
                            Case ValTP.f
                                AbsErr = 0
                            Case Else
                                AbsErr = GetAbsErr("C", i, k)
                        End Select
                        BDT.C.AbsErr(i, k) = AbsErr
                    Next k
                End If
            End If
        Next i

        For i = 1 To BDT.T.n
            NApr = BDT.T.Tp(i)
            Select Case NApr
                Case ValTP.NN
                    AbsErr = -1
                Case ValTP.MC
                    AbsErr = GetRecErr("T", i, 0)
                Case ValTP.MN
                    AbsErr = BDT.T.MErr(i)
                Case ValTP.f
                    AbsErr = 0
                Case Else
                    AbsErr = GetAbsErr("T", i, 0)
            End Select
            BDT.T.AbsErr(i) = AbsErr
        Next i

        For i = 1 To BDT.P.n
            NApr = BDT.P.Tp(i)
            Select Case NApr
                Case ValTP.NN
                    AbsErr = -1
                Case ValTP.MC
                    AbsErr = GetRecErr("P", i, 0)
                Case ValTP.MN
                    AbsErr = BDT.P.MErr(i)
                Case ValTP.f
                    AbsErr = 0
                Case Else
                    AbsErr = GetAbsErr("P", i, 0)
            End Select
            BDT.P.AbsErr(i) = AbsErr
        Next i

        ' The X and A loops also cover the virtual entries nViX and nViA beyond n, the same counts
        ' Adjoin passes to AdjoinV.
        For i = 1 To BDT.X.n + BDT.nViX
            NApr = BDT.X.Tp(i)
            Select Case NApr
                Case ValTP.NN
                    AbsErr = -1
                Case ValTP.MC
                    AbsErr = GetRecErr("X", i, 0)
                Case ValTP.MN
                    AbsErr = BDT.X.MErr(i)
                Case ValTP.f
                    AbsErr = 0
                Case Else
                    AbsErr = GetAbsErr("X", i, 0)
            End Select
            BDT.X.AbsErr(i) = AbsErr
        Next i

        For i = 1 To BDT.Eps.n
            NApr = BDT.Eps.Tp(i)
            Select Case NApr
                Case ValTP.NN
                    AbsErr = -1
                Case ValTP.MC
                    AbsErr = GetRecErr("EPS", i, 0)
                Case ValTP.MN
                    AbsErr = BDT.Eps.MErr(i)
                Case ValTP.f
                    AbsErr = 0
                Case Else
                    AbsErr = GetAbsErr("EPS", i, 0)
            End Select
            BDT.Eps.AbsErr(i) = AbsErr
        Next i

        ' A entries are requested from GetRecErr and GetAbsErr with the letter "V".
        For i = 1 To BDT.A.n + BDT.nViA
            NApr = BDT.A.Tp(i)
            Select Case NApr
                Case ValTP.NN
                    AbsErr = -1
                Case ValTP.MC
                    AbsErr = GetRecErr("V", i, 0)
                Case ValTP.MN
                    AbsErr = BDT.A.MErr(i)
                Case ValTP.f
                    AbsErr = 0
                Case Else
                    AbsErr = GetAbsErr("V", i, 0)
            End Select
            BDT.A.AbsErr(i) = AbsErr
        Next i

        AbsErrors = 0
        Exit Function
' Any runtime error ends the whole pass; groups not yet reached keep their previous AbsErr values.
ErrorHandler:
        QuitProcess("AbsErrors")
        AbsErrors = -Err().Number
    End Function

    ''' <summary>
    ''' Returns 0 on success, or the negated error number after QuitProcess. QMIN is reset here and
    ''' then accumulated over streams, components and each AdjoinV or AdjoinV2 call, so the value
    ''' left afterwards is their combined sum.
    ''' </summary>
    Function Adjoin() As Integer
        On Error GoTo ErrorHandler
        Dim i, j, k, NBal As Integer
        Dim NApr As String
        Dim TempTime As Date
        Dim BilH As Integer, CError As Boolean
        TempTime = Now

        SLV.QMIN = 0
        For i = 1 To BDT.Strm.n
            ' Only the first character of the type code is compared against ValTP.n and ValTP.M.
            NApr = Left(BDT.Strm.Tp(i), 1)
            If NApr = ValTP.n Then
                BilH = 0
                NBal = SLV.HMY
                ' An unmeasured stream looks for its solver position iHmot(i) among the iPY
                ' entries reached through iSP. On a match the Y correction is added and the type
                ' becomes No. Only a match within the first nSP entries sets BilH, so a later
                ' match still adds Y but ends as NN.
                For k = 1 To NBal
                    If SLV.iHmot(i) = SLV.iPY(SLV.iSP(k)) Then
                        If k <= SLV.nSP Then BilH = 1
                        BDT.Strm.OutV(i) = BDT.Strm.OutV(i) + SLV.Y(SLV.iHmot(i))
                        BDT.Strm.Tp(i) = ValTP.No
                        Exit For
                    End If
                Next k
                If BilH = 0 Then BDT.Strm.Tp(i) = ValTP.NN
            ElseIf NApr = ValTP.M Then
                BilH = 0
                NBal = SLV.NX - SLV.nNOV
                For k = 1 To NBal
                    ' With IterX 0 no search runs, so every measured stream becomes MN with OutV
                    ' reset to InV. The component loop and AdjoinV do not make this check.
                    If SLV.IterX = 0 Then Exit For
                    If SLV.iHmot(i) = SLV.iPX(k) Then
                        BDT.Strm.Tp(i) = ValTP.MC
                        BilH = 1
                        BDT.Strm.OutV(i) = BDT.Strm.OutV(i) + SLV.GV(k)
                        ' Each adjusted measurement adds its squared normalised adjustment. For
                        ' example, InV 100, OutV 102 and MErr 4 add (2/4*1.96)^2 = 0.9604.
                        SLV.QMIN = SLV.QMIN +
                                   ((BDT.Strm.OutV(i) - BDT.Strm.InV(i)) / BDT.Strm.MErr(i) * 1.96) ^ 2
                        Exit For
                    End If
                Next k
                ' Measured streams the solver left unadjusted revert OutV to the raw InV and are
                ' marked MN.
                If BilH = 0 Then
                    BDT.Strm.Tp(i) = ValTP.MN
                    BDT.Strm.OutV(i) = BDT.Strm.InV(i)
                End If
            End If
            If SLV.BilSlo = 1 Then
                If AreCompsBalanced(i) Then
                    For j = 1 To BDT.C.n
                        NApr = Left(BDT.C.Tp(i, j), 1)
                        If NApr = ValTP.n Then
                            BilH = 0
                            NBal = SLV.HMY
                            ' Components repeat the stream logic using solver position iKonc(i,
                            ' j), and the measured case passes the normalised difference to
                            ' AddSquare.
                            For k = 1 To NBal
                                If SLV.iKonc(i, j) = SLV.iPY(SLV.iSP(k)) Then
                                    If k <= SLV.nSP Then BilH = 1
                                    BDT.C.Tp(i, j) = ValTP.No
                                    BDT.C.OutV(i, j) = BDT.C.OutV(i, j) + SLV.Y(SLV.iKonc(i, j))
                                    Exit For
                                End If
                            Next k
                            If BilH = 0 Then BDT.C.Tp(i, j) = ValTP.NN
                        ElseIf NApr = ValTP.M Then
                            BilH = 0
                            NBal = SLV.NX - SLV.nNOV
                            For k = 1 To NBal
                                If SLV.iKonc(i, j) = SLV.iPX(k) Then
                                    BilH = 1
                                    BDT.C.Tp(i, j) = ValTP.MC
                                    BDT.C.OutV(i, j) = BDT.C.OutV(i, j) + SLV.GV(k)
                                    SLV.QMIN = AddSquare(SLV.QMIN, ((BDT.C.InV(i, j) - BDT.C.OutV(i, j)) / BDT.C.MErr(i, j) * 1.96))
                                    Exit For
                                End If
                            Next k
                            If BilH = 0 Then
                                BDT.C.Tp(i, j) = ValTP.MN
                                BDT.C.OutV(i, j) = BDT.C.InV(i, j)
                            End If
                        End If
                    Next j
                End If
            End If
        Next i

        ' Runs only when component balancing is on and reactions exist. Each node's reaction
        ' extents get their Y correction added, and the result is copied into BDT.RNode.RExt.
        If SLV.BilSlo = 1 And BDT.Reac.n > 0 Then
            Dim NaR As Integer
            For j = 1 To BDT.RNode.n
                NaR = BDT.RNode.NR(j)
                For k = 1 To NaR
                    SLV.RExt(j, k) = (SLV.RExt(j, k) + SLV.Y(SLV.IRPOS(j, k)))
                    BDT.RNode.RExt(j, k) = SLV.RExt(j, k)
                Next k
            Next j
        End If

        'iTep
        AdjoinV(BDT.T, SLV.iTep)
        'iTlak
        AdjoinV(BDT.P, SLV.iTlak)
        ' X and A pass n plus their virtual counts so virtual entries are adjoined too; T and P
        ' use the default count TypV.n.
        AdjoinV(BDT.X, SLV.iVlh, BDT.X.n + BDT.nViX)

        AdjoinV2(BDT.Eps, SLV.iEps)
        AdjoinV(BDT.A, SLV.iRuz, BDT.A.n + BDT.nViA)

        ' Duty and transfer coefficient are recomputed only when heat balancing BilTep is 1, and
        ' only for exchangers with BAL 1.
        For i = 1 To BDT.Exch.n
            If SLV.BilTep <> 1 Then Exit For
            If BDT.Exch.BAL(i) = 1 Then
                Dim qB, dH As Double
                qB = GetStrmFlow2(BDT.Exch.CS(i), False) / BDT.StockFact
                dH = GetEnthDifCS(i, False, CError)
                ' When CError comes back true, the hot-stream flow with reversed sign is used in
                ' place of the cold side.
                If CError Then
                    qB = -GetStrmFlow2(BDT.Exch.HS(i), False) / BDT.StockFact
                    dH = GetEnthDifHS(i, False, CError)
                End If
                ' Q is minus flow times enthalpy difference. HTC stays 0 unless OutValTD returns
                ' True, in which case HTC = Q / Area / dT; for example, Q 500, Area 10 and dT 25
                ' give 5.
                BDT.Exch.Q(i) = -qB * dH
                BDT.Exch.HTC(i) = 0
                Dim dT As Double
                If OutValTD(i, dT, 0, False) Then BDT.Exch.HTC(i) = BDT.Exch.Q(i) / BDT.Exch.Area(i) / dT
            End If
        Next

        Adjoin = 0
        Exit Function
ErrorHandler:
        QuitProcess("AdJoin")
        Adjoin = -Err().Number
    End Function

    ''' <summary>
    ''' Applies the stream adjoin step to the first Pocet entries of a TypeV group, where 0 means
    ''' TypV.n, using solver positions PoziceV. It adds to SLV.QMIN without resetting it, so called
    ''' from Adjoin its terms join that call's total.
    ''' </summary>
    Sub AdjoinV(ByRef TypV As TypeV, ByRef PoziceV() As Integer, Optional ByVal Pocet As Integer = 0)
        Dim iv, j, NBal As Integer
        Dim NApr As String
        Dim BilH As Integer
        If Pocet = 0 Then Pocet = TypV.n
        For iv = 1 To Pocet
            NApr = Left(TypV.Tp(iv), 1)
            If NApr = ValTP.n Then
                BilH = 0
                NBal = SLV.HMY
                For j = 1 To NBal
                    If PoziceV(iv) = SLV.iPY(SLV.iSP(j)) Then
                        If j <= SLV.nSP Then BilH = 1
                        TypV.OutV(iv) = TypV.OutV(iv) + SLV.Y(PoziceV(iv))
                        TypV.Tp(iv) = ValTP.No
                        Exit For
                    End If
                Next j
                ' A match past the first nSP entries still adds Y to OutV but leaves the item
                ' typed NN.
                If BilH = 0 Then TypV.Tp(iv) = ValTP.NN
            ElseIf NApr = ValTP.M Then
                BilH = 0
                NBal = SLV.NX - SLV.nNOV
                For j = 1 To NBal
                    If PoziceV(iv) = SLV.iPX(j) Then
                        TypV.Tp(iv) = ValTP.MC
                        BilH = 1
                        TypV.OutV(iv) = TypV.OutV(iv) + SLV.GV(j)
                        SLV.QMIN = SLV.QMIN +
                                   ((TypV.OutV(iv) - TypV.InV(iv)) / TypV.MErr(iv) * 1.96) ^ 2
                        Exit For
                    End If
                Next j
                ' Unadjusted measured entries get OutV reset to InV and type MN, as in the stream
                ' loop.
                If BilH = 0 Then
                    TypV.Tp(iv) = ValTP.MN
                    TypV.OutV(iv) = TypV.InV(iv)
                End If
            End If
        Next iv
    End Sub


End Module
End Namespace
