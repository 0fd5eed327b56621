' Computes result-side values after a balance solve. It resets the output arrays, derives the time
' factor for the balancing period, reads standard deviations of solved variables from the solver
' state SLV, and fills per-stream properties and per-exchanger duties. CalcMaterStreams and
' CalcExchangers both snapshot the shared BDT with CloneObj, may overlay virtual results through
' TakeVirtResults, and then restore BDT from the snapshot. This means their calculations do not
' leave the model changed. UnitForTags runs a modal dialog loop that exchanges requests and
' answers with frmSelec through the shared SEL and PAR records.
Namespace Torlafen.Net
Partial Module M05_Common

    ''' <summary>
    ''' Replaces every result array with a new zero-filled Double array sized from the current
    ''' counts. Index 0 exists, but the loops in this module start at 1. The C output is
    ''' two-dimensional (stream by component), and the X size comes from the upper bound of its
    ''' input array rather than from a count.
    ''' </summary>
    Public Sub ClearOutputArrays()
        BDT.Strm.OutV = New Double(BDT.Strm.n) {}
        BDT.C.OutV = New Double(BDT.Strm.n, BDT.C.n) {}
        BDT.T.OutV = New Double(BDT.T.n) {}
        BDT.P.OutV = New Double(BDT.P.n) {}
        BDT.X.OutV = New Double(BDT.X.InV.GetUpperBound(0)) {}
        BDT.Eps.OutV = New Double(BDT.Eps.n) {}
        BDT.A.OutV = New Double(BDT.A.n) {}
        BDT.Exch.HTC = New Double(BDT.Exch.n) {}
        BDT.Exch.Q = New Double(BDT.Exch.n) {}
        BDT.Exch.QC = New Double(BDT.Exch.n) {}
        BDT.Exch.QH = New Double(BDT.Exch.n) {}
        BDT.Exch.LMTD = New Double(BDT.Exch.n) {}

    End Sub


    ''' <summary>
    ''' Returns the multiplier that turns a per-second flow into the amount over the balancing
    ''' period, and writes the period start into BalTime1. Example: BalStep 15 minutes gives 15*60 =
    ''' 900. With no stream source (nStS 0) the factor is 1.
    ''' </summary>
    Function GetStockFact(Optional ByRef BalTime1 As String = "") As Double
        'vrací faktor, kterým je nutno vynásobit průtok [kg/s, kmol/s ap.]
        'vstupního proudu, aby bylo získáno množství za vyvažovací časové období

        If BDT.nStS = 0 Then
            GetStockFact = 1 'není nastaven vstupní zdroj proudu
        Else
            GetStockFact = BDT.BalStep * 60 'vyvažovací krok se udává v minutách
        End If

        ' A zero or negative BalStep would give a factor below 1, so the result is floored at 1.
        If GetStockFact < 1 Then GetStockFact = 1

        BalTime1 = ""
        ' An empty end time leaves BalTime1 empty. Otherwise the start is the end time minus the
        ' factor in seconds, so a factor of 900 moves it 15 minutes earlier.
        If Trim(BDT.BalTime2) = "" Then
        Else
            Dim sTIME As String
            ' Only the first 16 characters of the stored end time are parsed.
            sTIME = Left(BDT.BalTime2, 16)
            Dim vDateTime As DateTime
            vDateTime = GetWinDateTime(sTIME, True)
            ' A factor of exactly 1 uses the end time unchanged.
            If GetStockFact > 1 Then
                vDateTime = DateAdd("s", -GetStockFact, vDateTime)
            End If
            BalTime1 = GetAppDateTimeShort(vDateTime, True)
        End If

    End Function

    ''' <summary>
    ''' Scans the inlet list of node NodePos in order. It returns the 1-based slot of the first
    ''' stream whose ID equals Names, or 0 if none matches or the node has no inlets.
    ''' </summary>
    Function GetIStrmPos(ByVal Names As String, ByVal NodePos As Integer) As Integer
        'Funkce vraci poradové cislo proudu v nodu NodePos, jehoz ID je Names
        Dim ITR As Integer
        Dim I As Integer
        GetIStrmPos = 0 'jestliže Names nenalezeno, vrací 0
        For I = 1 To BDT.Node.nInS(NodePos)
            ' The absolute value turns a signed stored entry back into a valid index into Strm.ID.
            ITR = Math.Abs(BDT.Node.InS(NodePos, I)) 'ID proudu může být uloženo se znaménkem "-"
            If Names = BDT.Strm.ID(ITR) Then
                GetIStrmPos = I
                Exit For
            End If
        Next

    End Function

    ''' <summary>
    ''' VarTP selects the variable family. For "C", row BDT.MS(Pos) and component ConcPos address
    ''' the concentration. The difference s - SV is read only for variables typed MC. Any other
    ''' type, an unknown VarTP, or a non-positive difference leaves the Function at its default 0.
    ''' </summary>
    Function GetRecErr(ByVal VarTP As String, ByVal VarPos As Integer, Optional ByVal ConcPos As Integer = 0) As Double
        'calculate error of calculated result
        Dim Jcon As Integer
        Dim Sy1 As Double
        Dim Pos As Integer

        Pos = VarPos
        Jcon = ConcPos

        Select Case VarTP
            Case "S"
                If BDT.Strm.Tp(Pos) = ValTP.MC Then
                    Sy1 = SLV.s(SLV.iHmot(Pos)) - SLV.SV(SLV.iHmot(Pos))

                End If
            Case "C"
                If BDT.C.Tp(BDT.MS(Pos), Jcon) = ValTP.MC Then
                    Sy1 = SLV.s(SLV.iKonc(BDT.MS(Pos), Jcon)) - SLV.SV(SLV.iKonc(BDT.MS(Pos), Jcon))

                End If
            Case "T"
                If BDT.T.Tp(Pos) = ValTP.MC Then
                    Sy1 = SLV.s(SLV.iTep(Pos)) - SLV.SV(SLV.iTep(Pos))

                End If
            Case "P"
                If BDT.P.Tp(Pos) = ValTP.MC Then
                    Sy1 = SLV.s(SLV.iTlak(Pos)) - SLV.SV(SLV.iTlak(Pos))

                End If
            Case "X"
                If BDT.X.Tp(Pos) = ValTP.MC Then
                    Sy1 = SLV.s(SLV.iVlh(Pos)) - SLV.SV(SLV.iVlh(Pos))

                End If
            Case "EPS"
                If BDT.Eps.Tp(Pos) = ValTP.MC Then
                    Sy1 = SLV.s(SLV.iEps(Pos)) - SLV.SV(SLV.iEps(Pos))

                End If
            Case "V"
                If BDT.A.Tp(Pos) = ValTP.MC Then
                    Sy1 = SLV.s(SLV.iRuz(Pos)) - SLV.SV(SLV.iRuz(Pos))

                End If
        End Select

        ' Taking the square root of a negative difference would give NaN, so only a positive
        ' difference yields a result.
        If Sy1 <= 0 Then
            Exit Function
        Else
            GetRecErr = Math.Sqrt(Sy1)
        End If

    End Function

    ''' <summary>
    ''' Applies only when the first character of the variable's type equals ValTP.n. It walks slots
    ''' 1..nSP and maps each iSP entry through iPY until one equals the variable's solver index,
    ''' then takes SY of that slot. Example: SY = 0.04 returns 0.2. If no slot matches, or the value
    ''' is not positive, the result is 0.
    ''' </summary>
    Function GetAbsErr(ByVal VarTP As String, ByVal VarPos As Integer, Optional ByVal ConcPos As Integer = 0) As Double
        'vrací směrodatnou odchylku výsledné proměnné
        Dim I As Integer
        Dim Pos, Jcon As Integer
        Dim Sy1 As Double

        Pos = VarPos
        Jcon = ConcPos

        Select Case VarTP
            Case "S"
                If Not Left(BDT.Strm.Tp(Pos), 1) = ValTP.n Then Exit Function
                For I = 1 To SLV.nSP
                    If SLV.iHmot(Pos) = SLV.iPY(SLV.iSP(I)) Then
                        Sy1 = SLV.SY(I)
                        Exit For
                    End If
                Next
            Case "C"
                If Not Left(BDT.C.Tp(BDT.MS(Pos), Jcon), 1) = ValTP.n Then Exit Function
                For I = 1 To SLV.nSP
                    If SLV.iKonc(BDT.MS(Pos), Jcon) = SLV.iPY(SLV.iSP(I)) Then
                        Sy1 = SLV.SY(I)
                        Exit For
                    End If
                Next
            Case "T"
                If Not Left(BDT.T.Tp(Pos), 1) = ValTP.n Then Exit Function
                For I = 1 To SLV.nSP
                    If SLV.iTep(Pos) = SLV.iPY(SLV.iSP(I)) Then
                        Sy1 = SLV.SY(I)
                        Exit For
                    End If
                Next
            Case "P"
                If Not Left(BDT.P.Tp(Pos), 1) = ValTP.n Then Exit Function
                For I = 1 To SLV.nSP
                    If SLV.iTlak(Pos) = SLV.iPY(SLV.iSP(I)) Then
                        Sy1 = SLV.SY(I)
                        Exit For
                    End If
                Next
            Case "X"
                If Not Left(BDT.X.Tp(Pos), 1) = ValTP.n Then Exit Function
                For I = 1 To SLV.nSP
                    If SLV.iVlh(Pos) = SLV.iPY(SLV.iSP(I)) Then
                        Sy1 = SLV.SY(I)
                        Exit For
                    End If
                Next
            Case "EPS"
                If Not Left(BDT.Eps.Tp(Pos), 1) = ValTP.n Then Exit Function
                For I = 1 To SLV.nSP
                    If SLV.iEps(Pos) = SLV.iPY(SLV.iSP(I)) Then
                        Sy1 = SLV.SY(I)
                        Exit For
                    End If
                Next
            Case "V"
                If Not Left(BDT.A.Tp(Pos), 1) = ValTP.n Then Exit Function
                For I = 1 To SLV.nSP
                    If SLV.iRuz(Pos) = SLV.iPY(SLV.iSP(I)) Then
                        Sy1 = SLV.SY(I)
                        Exit For
                    End If
                Next
        End Select 'select variable type

        If Sy1 <= 0 Then
            Exit Function
        Else
            GetAbsErr = Math.Sqrt(Sy1)
        End If

    End Function

    ''' <summary>
    ''' Fills one TypeRHC row per stream with accumulation, density, viscosity, pressure drop,
    ''' friction factor, Reynolds number, molar weight, temperature and pressure.
    ''' </summary>
    Public Sub CalcMaterStreams(ByRef utpRHC() As TypeRHC)
        Dim I, IHT, IRet As Integer
        Dim Rhoc, Dac, Visc, Dravr As Double
        Dim Pres, Teplo, KomZ As Double
        Dim FricF, Reyn, MolWeight As Double
        Dim IERR, bSnap As Boolean
        Dim BDT0 As New TypeBDT

' Any runtime error jumps to EndSub. That restores BDT only if the snapshot was already taken, and
' rows filled so far stay in utpRHC.
On Error GoTo EndSub

        ' The array is sized before the early exits, so callers get Strm.n+1 rows even when
        ' nothing is computed.
        ReDim utpRHC(BDT.Strm.n)

        If BDT.Strm.n = 0 Then Exit Sub
        ' A zero first molar weight is treated as not yet supplied, so ProvideMW is called. A
        ' nonzero IRet aborts.
        If IsEQZero(BDT.C.MW(1)) Then
            ProvideMW(IRet)
            If IRet <> 0 Then Exit Sub
        End If

        ' Any component with a non-positive molar weight aborts and leaves every row at its
        ' defaults.
        For I = 1 To BDT.C.n
            If IsLEZero(BDT.C.MW(I)) Then Exit Sub
        Next I

        BDT0 = CloneObj(BDT)
        ' bSnap is set only after cloning, so exits before this point skip the restore at EndSub.
        bSnap = True

        ' Overlaying virtual results changes BDT, which is why the snapshot is needed.
        If BDT_Solv.nViA > 0 Then TakeVirtResults(False)

        For I = 1 To BDT.Strm.n
            Dac = 0 : Rhoc = 0 : Visc = 0 : Dravr = 0
            FricF = 0 : Reyn = 0 : MolWeight = 0 : Teplo = 0 : Pres = 0

            'calculate density
            If BDT.EnS(I) = 1 Then
            Else
                ' Streams with EnS 1 skip this branch and report zero density, accumulation and
                ' drop. HyS 0 streams take density from the mixture model at stream conditions.
                ' Otherwise GetFrictDrop fills Dac, Rhoc, Visc, FricF and Reyn by reference and
                ' returns the drop.
                If BDT.HyS(I) = 0 Then
                    Call ParamsS(I, IHT, Teplo, Pres, KomZ, False, False)
                    ' For flow basis 3 with an active model, a missing temperature or pressure
                    ' falls back to 273.15 K or 101325 Pa, and KomZ is reset to 0.
                    If BDT.FlowBas(I) = 3 And BDT.SModel(I).Var <> 0 Then
                        'in flash calculation only basic values for flow basis are the composition
                        'pressure and temperature are not given
                        If BDT.sTemp(I).Var = 0 Then Teplo = 273.15 '[K]
                        If BDT.SPres(I).Var = 0 Then Pres = 101325.0 '[Pa]
                        KomZ = 0
                    End If
                    Rhoc = GetStrmDensWMix(I, IHT, Teplo, Pres, KomZ, 0, IERR, False)

                Else
                    Dravr = GetFrictDrop(I, Dac, Rhoc, Visc, FricF, Reyn, IERR)

                End If
            End If

            MolWeight = GetStrmMW(I, Teplo, Pres, IERR, False, False)

            ' Values are divided by unit factors to give display units. T, P, MW and FF are stored
            ' as computed, and CInt rounds Reyn to the nearest integer.
            utpRHC(I).Accum = Dac / uFactM
            utpRHC(I).Dens = Rhoc / uFactD
            utpRHC(I).Visc = Visc / uFactDV
            utpRHC(I).Drop = Dravr / uFactP
            utpRHC(I).FF = FricF
            utpRHC(I).Re = CInt(Reyn)
            utpRHC(I).MW = MolWeight
            utpRHC(I).T = Teplo
            utpRHC(I).P = Pres
        Next I

EndSub:
        If bSnap Then BDT = CloneObj(BDT0)

    End Sub

    ''' <summary>
    ''' For each exchanger, computes hot-side and cold-side duties. Where a log-mean temperature
    ''' difference is available, it also computes total duty and heat transfer coefficient.
    ''' </summary>
    Public Sub CalcExchangers()
        Dim I As Integer
        Dim dQH, dQC, dQ, lmtd, htc As Double
        Dim dHcon, dH As Double
        Dim hkh, hkc, dhckk As Double
        Dim BDT0 As New TypeBDT

        Try
            BDT0 = CloneObj(BDT)

            If BDT_Solv.nViA > 0 Then TakeVirtResults(False)

            For I = 1 To BDT.Exch.n

                ' Zeroing first means an exchanger without a valid LMTD reports 0 for Q, LMTD and
                ' HTC.
                BDT.Exch.QH(I) = 0
                BDT.Exch.QC(I) = 0
                BDT.Exch.Q(I) = 0
                BDT.Exch.LMTD(I) = 0
                BDT.Exch.HTC(I) = 0

                ' The flag passed to GetEnthDifCS selects the value used with the cold inlet flow
                ' (hkc) or the cold outlet flow (dhckk).
                hkh = GetEnthDifHS(I, True, False)
                hkc = GetEnthDifCS(I, True, False)
                dhckk = GetEnthDifCS(I, False, False)

                dHcon = GetStrmFlow2(BDT.Exch.HS(I), True) 'průtok vstupu horkého proudu
                ' Dividing by StockFact turns the period amount into a rate. Example: 900 over
                ' factor 900 gives 1 per second.
                dHcon = dHcon / BDT.StockFact 'průtok na jednotku času
                dQH = dHcon * hkh

                dH = GetStrmFlow2(BDT.Exch.CS(I), True) 'průtok vstupu studeného proudu
                dH = dH / BDT.StockFact 'průtok na jednotku času
                dQC = dH * hkc

                dH = GetStrmFlow2(BDT.Exch.CS(I), False) 'průtok výstupu studeného proudu
                dH = dH / BDT.StockFact 'průtok na jednotku času
                dQ = dH * dhckk

                ' Example: dQ = -50000, Area 10, LMTD 25 gives HTC = 50000/10/25 = 200 W/m2/K. The
                ' sign is flipped so a negative cold-outlet product reports a positive duty.
                If OutValTD(I, lmtd, 0, False) Then

                    htc = -dQ / BDT.Exch.Area(I) / lmtd 'součinitel prostupu tepla W/m2/K

                    BDT.Exch.Q(I) = -dQ 'výkon výměníku
                    BDT.Exch.LMTD(I) = lmtd
                    BDT.Exch.HTC(I) = htc
                End If

                BDT.Exch.QH(I) = dQH
                BDT.Exch.QC(I) = -dQC

            Next I

            ' Exch results are copied into the snapshot so they survive the restore in Finally,
            ' while the virtual overlay is discarded.
            BDT0.Exch = BDT.Exch
        Catch ex As Exception
            ' After an exception the copy above is skipped, so the restore brings back the
            ' exchanger values held before the call.
            Dim sErr As String = ex.Message
        Finally
            ' Runs on success and on failure alike, so BDT always returns to its pre-call state
            ' apart from the copied Exch.
            BDT = CloneObj(BDT0)
        End Try

    End Sub

    ''' <summary>
    ''' Lets the user pick a unit through repeated frmSelec dialogs. SEL.DstTP names the list to
    ''' show, and SEL.SelID carries both the preselection and the answer.
    ''' </summary>
    Public Sub UnitForTags(ByVal DtbUnit As String, ByRef MUnit As String)

        Dim Typ, SubTyp As String
        Dim Jednots As String = ""
        Dim ZNak As String
        Dim DesMJed As Integer
        Using fSigSel As New frmSelec
        Dim Res As DialogResult

        'GET DESCRIPTION NAME OF UNIT
        DtbUnit = GetLongUnit(DtbUnit)

        Typ = GetVarType(DtbUnit, "")
        ZNak = ""
        ' For a "V" type the user first chooses a task. Its unit replaces DtbUnit, and the "*"
        ' suffix is appended to later list names.
        If Typ = "V" Then 'je-li vlastní výpočet, zvolí nejprve výpočet
            SEL.DstTP = "TASKVAR"
            Res = fSigSel.ShowDialog
            If Res <> DialogResult.OK Then 'opouští editační režim programu
                Exit Sub
            End If
            Typ = SEL.SelID
            DtbUnit = GetTaskUnit(Typ, False)
            ZNak = "*"
        End If

        ' MUnit stays "1" if any dialog is cancelled or the type is not handled.
        MUnit = "1"
        SEL.SelID = DtbUnit
        PAR.VarTP = Typ
        Select Case PAR.VarTP
            Case "MF"
                SEL.DstTP = "MFU" & ZNak
                Jednots = DtbUnit
            Case "HF"
                SEL.DstTP = "HFU" & ZNak
                Jednots = DtbUnit
            Case "C" 'koncentrace
                SEL.DstTP = PAR.VarTP & "U"
                Jednots = DtbUnit
            Case "T", "P", "X" 'temp,pressure, quality
                SEL.DstTP = PAR.VarTP & "U"
                Jednots = DtbUnit
            Case "V" 'varia
                SubTyp = GetAuxType(SEL.SelID, 0)
                SEL.DstTP = SubTyp & "U" & ZNak
            Case Else
                Exit Sub
        End Select

        SEL.SelID = Jednots
        If SEL.SelID = "" Then
            SEL.SelID = DtbUnit
        End If
        DesMJed = BDT.BalBas
' Each pass shows the current list. A concrete choice (neither "<...>" nor "U") is returned in
' MUnit.
ChoseOtherTodo:
        Res = fSigSel.ShowDialog
        If Res <> DialogResult.OK Then 'opouští editační režim programu
            Exit Sub
        End If
        ' A "<...>" selection asks to change the basis, and "U" also continues, so both fall
        ' through to rebuild the list.
        If SEL.SelID Like "<*>" Then
        ElseIf SEL.SelID <> "U" Then
            MUnit = SEL.SelID
            Exit Sub
        End If

        Select Case PAR.VarTP
            Case "S", "MF", "HF"
                If SEL.SelID Like "<*>" Then
                    SEL.DstTP = "SFT"

                    ' The current basis number is preselected in the SFT list. The chosen number
                    ' maps 0, 1, 2 and 4 to the mass, mole, volume and count units. Any other
                    ' value keeps the previous Jednots.
                    SEL.SelID = Trim(Str(DesMJed))
                    Res = fSigSel.ShowDialog
                    If Res <> DialogResult.OK Then 'opouští editační režim programu
                        Exit Sub
                    End If
                    DesMJed = Val(SEL.SelID)
                    Select Case DesMJed
                        Case 0
                            Jednots = BDT.U.Mass
                        Case 1
                            Jednots = BDT.U.Mole
                        Case 2
                            Jednots = BDT.U.Volu
                        Case 4
                            Jednots = BDT.U.Cnt
                    End Select
                    Dim TimeUt As String = ""
                    ' The time part of the flow unit is appended, for example giving mass/time.
                    If GetMassUnit(BDT.U.Flow, TimeUt) <> "" Then
                        Jednots = Jednots & "/" & TimeUt
                    End If
                    SEL.SelID = Jednots
                    SEL.DstTP = GetVarType(DtbUnit, "") & "U" & ZNak
                End If
            ' A "<...>" choice first asks IsAuxTypeSelected for a subtype, and returns if that
            ' fails. Then either the subtype list or the "AU*" list is prepared.
            Case "V"
                If SEL.SelID Like "<*>" Then
                    SubTyp = "U"
                    If IsAuxTypeSelected(SubTyp, Jednots) = False Then Exit Sub
                    SEL.DstTP = SubTyp
                    SEL.SelID = Jednots
                End If
                If SEL.DstTP <> "U" Then
                    SubTyp = GetAuxType(SEL.SelID, 0)
                    SEL.DstTP = SubTyp & "U*"
                Else
                    SEL.DstTP = "AU*"
                End If
        End Select 'select variable type
        ' Jumps back to show the newly prepared list. Only OK with a concrete unit, or a cancel,
        ' leaves the loop.
        GoTo ChoseOtherTodo
        End Using

    End Sub

End Module
End Namespace
