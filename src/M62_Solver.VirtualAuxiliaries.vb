' Builds extra "virtual" entries for the solver, runs the external elimination routine and copies
' solved values back. CreateVirtAuxs appends auxiliaries with IDs of the forms "[S<i>]" and
' "[C<i:j>]" for streams and concentrations whose basis differs from BDT.BalBas. TakeVirtResults
' later passes each ID of the nViA trailing entries of BDT_Solv.A to AnalVirtAux and writes their
' OutV into streams or concentrations. CreateVirtWetns runs three passes that share one VectTPX
' list of "Temp&Pres&Wetn" keys, so CreateVirtEntro adds at most one BDT.X entry per key. CalcElim
' copies SLV into local arrays, calls PROCELIM and copies everything back.
Namespace Torlafen.Net
Partial Module M62_Solver
    ''' <summary>
    ''' Returns CurVal plus the square of AddVal, e.g. 2 and 3 give 2 + 9 = 11. On success control
    ''' falls through to L0, where Err.Number is 0 and the sum is kept. Run-time error 6 (Overflow)
    ''' caps the result at 1.0E+308.
    ''' </summary>
    Public Function AddSquare(ByVal CurVal As Double, _
                             ByVal AddVal As Double) As Double
        On Error GoTo L0
        AddSquare = CurVal + _
                     (AddVal * AddVal)
L0:
        If Err.Number = 6 Then
            AddSquare = 1.0E+308
        End If
    End Function
    ''' <summary>
    ''' Returns the ErrOut code written by PROCELIM, or the negated VB error number if a run-time
    ''' error is raised while copying or calling.
    ''' </summary>
    Public Function CalcElim() As Integer
        Dim PrevTime As Date
        Dim MaxTIx As Integer
        Dim MaxTIy As Integer
        Dim ErrorOccured As Short

        Dim SLV_NEQ As Short
        Dim SLV_NX As Short
        Dim SLV_NY As Short
        Dim SLV_nSP As Short
        Dim SLV_nNOV As Short
        Dim SLV_IterX As Short
        Dim SLV_HMY As Short
        Dim SLV_iPY() As Short
        Dim SLV_iPX() As Short
        Dim SLV_iSP() As Short
        Dim SLV_IX(,) As Integer
        Dim SLV_IY(,) As Integer
        Dim i As Integer
        Dim j As Integer

        On Error GoTo ErrHdl

        PrevTime = Now

        ' These are upper bounds (length minus one), not lengths, and they are passed to PROCELIM
        ' as IGXcount and IGYcount.
        MaxTIx = SLV.iGX.GetUpperBound(0)
        MaxTIy = SLV.iGY.GetUpperBound(0)

        'Crear array temporal que contiene a SLV.Xxx de manera que archivo no depende de redimensionamiento de array pasados a función

        SLV_NEQ = SLV.NEQ
        SLV_NX = SLV.NX
        SLV_NY = SLV.NY
        SLV_nSP = SLV.nSP
        SLV_nNOV = SLV.nNOV
        SLV_IterX = SLV.IterX
        SLV_HMY = SLV.HMY

        ' The local copies get exactly the same upper bounds as the SLV arrays, so the
        ' element-by-element loops below never run past either array.
        ReDim SLV_iPY(SLV.iPY.GetUpperBound(0))
        ReDim SLV_iPX(SLV.iPX.GetUpperBound(0))
        ReDim SLV_iSP(SLV.iSP.GetUpperBound(0))

        For i = 0 To SLV.iPY.GetUpperBound(0)
            SLV_iPY(i) = SLV.iPY(i)
        Next i
        For i = 0 To SLV.iPX.GetUpperBound(0)
            SLV_iPX(i) = SLV.iPX(i)
        Next i
        For i = 0 To SLV.iSP.GetUpperBound(0)
            SLV_iSP(i) = SLV.iSP(i)
        Next i

        ' The local arrays are transposed: SLV.IX dimensioned (2,4) gives SLV_IX(4,2), and
        ' SLV.IX(i,j) lands in SLV_IX(j,i). .NET stores the last index fastest, so the block
        ' starting at SLV_IX(0,0) holds SLV.IX with its first index varying fastest.
        ReDim SLV_IX(SLV.IX.GetUpperBound(1), SLV.IX.GetUpperBound(0))
        ReDim SLV_IY(SLV.IY.GetUpperBound(1), SLV.IY.GetUpperBound(0))
        For i = 0 To SLV.IX.GetUpperBound(0)
            For j = 0 To SLV.IX.GetUpperBound(1)
                SLV_IX(j, i) = SLV.IX(i, j)
            Next j
        Next i
        For i = 0 To SLV.IY.GetUpperBound(0)
            For j = 0 To SLV.IY.GetUpperBound(1)
                SLV_IY(j, i) = SLV.IY(i, j)
            Next j
        Next i


        ' Every argument is ByRef, and each array is passed as its first element, so the routine
        ' receives the start of each block. Scalars and arrays may therefore come back changed,
        ' which is why all of them are copied back below.
        PROCELIM(SLV_NEQ, SLV_NX, SLV_NY, SLV.KGX, SLV.KGY, SLV_nSP, SLV_nNOV, _
        SLV_IterX, SLV_HMY, MaxTIx, MaxTIy, SLV.EpsA, SLV.EpsR, SLV_iPY(0), SLV.iGX(0), SLV.iGY(0), _
        SLV_iPX(0), SLV_iSP(0), SLV.GX(0), SLV.GY(0), SLV.GC(0), SLV.GCres(0), _
        SLV_IX(0, 0), SLV_IY(0, 0), ErrorOccured)

        ' Copying back in this order makes SLV reflect whatever PROCELIM wrote into the local
        ' scalars.
        SLV.NEQ = SLV_NEQ
        SLV.NX = SLV_NX
        SLV.NY = SLV_NY
        SLV.nSP = SLV_nSP
        SLV.nNOV = SLV_nNOV
        SLV.IterX = SLV_IterX
        SLV.HMY = SLV_HMY

        ' ReDim without Preserve discards SLV's old contents. The loops below refill every element
        ' from the local copies.
        ReDim SLV.iPY(SLV_iPY.GetUpperBound(0))
        ReDim SLV.iPX(SLV_iPX.GetUpperBound(0))
        ReDim SLV.iSP(SLV_iSP.GetUpperBound(0))

        For i = 0 To SLV.iPY.GetUpperBound(0)
            SLV.iPY(i) = SLV_iPY(i)
        Next i
        For i = 0 To SLV.iPX.GetUpperBound(0)
            SLV.iPX(i) = SLV_iPX(i)
        Next i
        For i = 0 To SLV.iSP.GetUpperBound(0)
            SLV.iSP(i) = SLV_iSP(i)
        Next i

        ' This reverses the transposition: SLV_IX(4,2) gives SLV.IX(2,4) again, and SLV_IX(i,j)
        ' goes back to SLV.IX(j,i).
        ReDim SLV.IX(SLV_IX.GetUpperBound(1), SLV_IX.GetUpperBound(0))
        ReDim SLV.IY(SLV_IY.GetUpperBound(1), SLV_IY.GetUpperBound(0))
        For i = 0 To SLV_IX.GetUpperBound(0)
            For j = 0 To SLV_IX.GetUpperBound(1)
                SLV.IX(j, i) = SLV_IX(i, j)
            Next j
        Next i
        For i = 0 To SLV_IY.GetUpperBound(0)
            For j = 0 To SLV_IY.GetUpperBound(1)
                SLV.IY(j, i) = SLV_IY(i, j)
            Next j
        Next i

        ' ErrorOccured starts at 0 as a Short and holds only what PROCELIM wrote into ErrOut.
        CalcElim = ErrorOccured

        Exit Function
' A run-time error at any earlier step lands here, e.g. error 9 returns -9. SLV may then hold a
' mix of old and copied-back values.
ErrHdl:
        If Err.Number > 0 Then
            CalcElim = -(Err.Number)
        End If

    End Function
    ''' <summary>
    ''' Walks only the entries after BDT_Solv.A.n, i.e. the nViA virtual auxiliaries. With
    ''' ToTaskUnits set, values are also converted from base units to task units.
    ''' </summary>
    Public Sub TakeVirtResults(Optional ByVal ToTaskUnits As Boolean = False)
        Dim i As Integer
        Dim j As Integer
        Dim s As Integer
        Dim c As Integer
        Dim StockFact As Double
        Dim CommonUnit As String

        For i = BDT_Solv.A.n + 1 To BDT_Solv.A.n + BDT_Solv.nViA
            ' AnalVirtAux yields a stream index j and a component c. When c is 0 the entry is a
            ' stream flow; otherwise j is mapped through BDT_Solv.MS to a concentration row.
            AnalVirtAux(BDT_Solv.A.ID(i), j, c)
            If c = 0 Then
                ' Indexes beyond BDT.Strm.n are skipped, e.g. j 6 with five streams writes
                ' nothing.
                If Not j > BDT.Strm.n Then
                    BDT.Strm.OutV(j) = BDT_Solv.A.OutV(i)
                    ' Marks the written flow as now being on the balance basis.
                    BDT.FlowBas(j) = BDT.BalBas
                    If ToTaskUnits Then
                        CommonUnit = BaseUnit("MF")
                        StockFact = GetStockFact(BDT_Solv.BalTime1)
                        ' The value is first divided by the stock factor for BDT_Solv.BalTime1,
                        ' then converted from the "MF" base unit. For example, OutV 200 with
                        ' StockFact 2 converts 100.
                        BDT.Strm.OutV(j) = RecalcToTaskUnits("MF", CommonUnit, BDT.Strm.OutV(j) / StockFact, 0)
                    End If
                End If
            Else
                s = BDT_Solv.MS(j)
                If Not s > BDT.Strm.n Then
                    ' Writes column c of concentration row s and marks that row as on the balance
                    ' basis.
                    BDT.C.OutV(s, c) = BDT_Solv.A.OutV(i)
                    BDT.ConcBas(s) = BDT.BalBas
                    If ToTaskUnits Then
                        CommonUnit = BaseUnit("C")
                        BDT.C.OutV(s, c) = RecalcC(CommonUnit, BDT_Solv.U.Conc, BDT.C.OutV(s, c))
                    End If
                End If
            End If
        Next i
    End Sub
    Public Sub SwapVirtFlow(ByVal AuxPos As Integer, _
                            ByVal StrmPos As Integer)

        ' Passes the same five fields of stream StrmPos and auxiliary AuxPos to Swap pairwise.
        ' These are the fields CreateVirtAuxs copies from a stream into its new auxiliary.
        Swap(BDT.Strm.Tp(StrmPos), BDT.A.Tp(AuxPos))
        Swap(BDT.Strm.InV(StrmPos), BDT.A.InV(AuxPos))
        Swap(BDT.Strm.OutV(StrmPos), BDT.A.OutV(AuxPos))
        Swap(BDT.Strm.MErr(StrmPos), BDT.A.MErr(AuxPos))
        Swap(BDT.Strm.AbsErr(StrmPos), BDT.A.AbsErr(AuxPos))
    End Sub
    Public Sub CreateVirtAuxs()

        Dim i As Integer
        Dim j As Integer
        Dim NewAux As Integer
        Dim FRes As Double
        Dim CError As Boolean
        Dim BalW4 As Boolean
        Dim BalW6 As Boolean
        Dim TpAux As String
        Dim SteamPos As Integer
        Dim WaterPos As Integer
        Dim ConcCarr As Integer

        SteamPos = GetSteamPos()
        WaterPos = GetWaterPos()

        For i = 1 To BDT.Strm.n

            ' This test does not depend on i, so with BalBas 4 the loop ends on its first pass and
            ' no auxiliary is created or corrected.
            If BDT.BalBas = 4 Then
                Exit For
            End If

            ' Only streams with EnS 0 get a flow auxiliary. The component and flow-correction
            ' steps further down run for every stream.
            If BDT.EnS(i) = 0 Then

                'Si las magnitudes secundarias del Strm no están calculadas
                'crear nueva Aux que representa la magnitud principal y cambiar a valor NIV el Tp del Strm

                If BDT.BalBas <> BDT.FlowBas(i) Then

                    ' Only the first character of the type code is compared, so longer type codes
                    ' are classified by their leading letter.
                    TpAux = Left(BDT.Strm.Tp(i), 1)

                    ' A measured value with zero error or zero input value cannot be weighted, so
                    ' its auxiliary is given type f instead.
                    If TpAux = ValTP.M Then
                        BalW4 = IsEQZero(BDT.Strm.MErr(i)) Or _
                                IsEQZero(BDT.Strm.InV(i))
                        If BalW4 Then
                            TpAux = ValTP.f
                        End If
                    ElseIf TpAux = ValTP.n Then
                        BalW6 = IsEQZero(BDT.Strm.InV(i))
                        If BalW6 Then
                            BDT.Strm.Tp(i) = ValTP.f
                        End If
                    End If

                    ' Zeroing happens before the copy below, so a z-type stream's auxiliary
                    ' receives 0 for both InV and OutV.
                    BalW4 = (TpAux = ValTP.z)
                    If BalW4 Then
                        TpAux = ValTP.f
                        BDT.Strm.InV(i) = 0
                        BDT.Strm.OutV(i) = 0
                    End If

                    ' Appends one slot past the current upper bound. RedimPresAux is called with
                    ' that index before any field of the new entry is written.
                    NewAux = UBound(BDT.A.ID) + 1

                    RedimPresAux(NewAux)

                    ' Stream 3 gives ID "[S<3>]", tying the auxiliary back to its stream by index.
                    BDT.A.ID(NewAux) = "[S<" & CStr(i) & ">]"
                    BDT.A.Desc(NewAux) = BDT.Strm.ID(i) & "-virtual"
                    BDT.A.Tp(NewAux) = TpAux

                    BDT.A.InV(NewAux) = BDT.Strm.InV(i)
                    BDT.A.OutV(NewAux) = BDT.Strm.OutV(i)
                    BDT.A.MErr(NewAux) = BDT.Strm.MErr(i)
                    BDT.A.AbsErr(NewAux) = BDT.Strm.AbsErr(i)

                    ' The stream becomes type n while its value lives on in the auxiliary. A zero
                    ' stream value is set to 1 when the auxiliary is not f. When the auxiliary is
                    ' f, a zero stream value instead makes the stream f too.
                    BDT.Strm.Tp(i) = ValTP.n
                    BalW6 = IsEQZero(BDT.Strm.InV(i))
                    If TpAux <> ValTP.f And BalW6 Then
                        BDT.Strm.InV(i) = 1
                        BDT.Strm.OutV(i) = 1
                    ElseIf TpAux = ValTP.f Then
                        If BalW6 Then
                            BDT.Strm.Tp(i) = ValTP.f
                        End If
                    End If

                End If
            End If

            ' Component auxiliaries are built only with BilSlo 1 for balanced streams whose
            ' concentration row MS(i) is on a different basis.
            If SLV.BilSlo = 1 Then
                If AreCompsBalanced(i) Then

                    If BDT.BalBas <> BDT.ConcBas(BDT.MS(i)) Then

                        For j = 1 To BDT.C.n
                            ' Component types are classified by their first character, as for
                            ' streams above.
                            TpAux = Left(BDT.C.Tp(BDT.MS(i), j), 1)
                            If TpAux = ValTP.M Then
                                BalW4 = (IsEQZero(BDT.C.MErr(BDT.MS(i), j)) Or _
                                         IsEQZero(BDT.C.InV(BDT.MS(i), j)))
                                If BalW4 Then
                                    TpAux = ValTP.f
                                End If
                            End If

                            NewAux = UBound(BDT.A.ID) + 1

                            RedimPresAux(NewAux)

                            ' The ID uses the stream index i, not the row MS(i), e.g. stream 3
                            ' component 2 gives "[C<3:2>]".
                            BDT.A.ID(NewAux) = "[C<" & CStr(i) & ":" & CStr(j) & ">]"
                            BDT.A.Desc(NewAux) = BDT.C.ID(j) & "-virtual"
                            BDT.A.Tp(NewAux) = TpAux

                            BDT.A.InV(NewAux) = BDT.C.InV(BDT.MS(i), j)
                            BDT.A.OutV(NewAux) = BDT.C.OutV(BDT.MS(i), j)
                            BDT.A.MErr(NewAux) = BDT.C.MErr(BDT.MS(i), j)
                            BDT.A.AbsErr(NewAux) = BDT.C.AbsErr(BDT.MS(i), j)

                            ' The auxiliary has already copied the original values, so overwriting
                            ' the carrier component below changes only the stream row. The carrier
                            ' is SteamPos when SWater(i) is 0 and WaterPos otherwise.
                            BalW4 = (BDT.ConcBas(BDT.MS(i)) >= 10)
                            If BalW4 Then
                                If BDT.SWater(i) = 0 Then
                                    'fraccion de agua = 0:  Conc carrier = suma de conc master
                                    If j = SteamPos Then
                                        BDT.C.InV(BDT.MS(i), j) = 0.15
                                        BDT.C.OutV(BDT.MS(i), j) = BDT.C.InV(BDT.MS(i), j)
                                        BDT.C.Tp(BDT.MS(i), j) = ValTP.n
                                    End If
                                Else
                                    'fraccion de agua <> 0:  Conc carrier = conc elegida (master)
                                    If j = WaterPos Then
                                        BDT.C.InV(BDT.MS(i), j) = 0.15
                                        BDT.C.OutV(BDT.MS(i), j) = BDT.C.InV(BDT.MS(i), j)
                                        BDT.C.Tp(BDT.MS(i), j) = ValTP.n
                                        ' SteamPos 0 means no steam component, so that column is
                                        ' left alone.
                                        If SteamPos > 0 Then
                                            BDT.C.Tp(BDT.MS(i), SteamPos) = ValTP.f
                                        End If
                                    End If
                                End If
                            End If

                            ' Called once per component, with each freshly created auxiliary
                            ' index.
                            ImproveEstimates(i, j, NewAux, CError)
                        Next j

                    End If

                End If
            End If

            'Calcular flujo primario (principal o secundario) de la Strm
            If BDT.BalBas <> BDT.FlowBas(i) Then
                ' ConcBas of the row is overwritten only for the CalcFlowCor call and restored
                ' straight after. This holds unless CalcFlowCor raises an error, since nothing
                ' here catches one.
                ConcCarr = BDT.ConcBas(BDT.MS(i))
                BDT.ConcBas(BDT.MS(i)) = BDT.BalBas 'Forzar Conc Carrier = Necesario Balance E=5, H=3 configurar
                Call CalcFlowCor(i, FRes, CError, False, False)
                BDT.ConcBas(BDT.MS(i)) = ConcCarr
                ' When CError is set, the flow is left as it was. Otherwise both values become the
                ' scaled output, e.g. OutV 1 and FRes 42.5 give 42.5 for InV and OutV.
                If Not CError Then
                    BDT.Strm.OutV(i) = BDT.Strm.OutV(i) * FRes
                    BDT.Strm.InV(i) = BDT.Strm.OutV(i)
                End If
            End If

        Next i

    End Sub
    ''' <summary>
    ''' VectTPX starts as a single empty element, which the callees treat as an empty list. Passing
    ''' the same array ByRef through all three passes lets a key added by one pass be found by the
    ''' next.
    ''' </summary>
    Public Sub CreateVirtWetns()

        Dim VectTPX() As String

        ReDim VectTPX(0)
        Call VirtWetnsForHN(VectTPX)
        Call VirtWetnsForHE(VectTPX)
        Call VirtWetnsForUDE(VectTPX)

    End Sub
    Public Sub VirtWetnsForHN(ByRef VectTPX() As String)

        Dim i As Integer
        Dim j As Integer
        Dim m As Integer
        Dim BalancedBr As Boolean
        Dim BalancedSt As Boolean
        Dim SideBal As Integer
        Dim FuncPos As Integer
        Dim WetnPos As Integer
        Dim TempPos As Integer
        Dim T As Double
        Dim P As Double
        Dim X As Double
        Dim S As Double
        Dim MaxV As Integer
        Dim PresPos As Integer
        Dim Restric As Boolean

        'Bucle creación--------------------------------------------"
        'Crear Auxs de Entalpia atómica para Wetnesses            "
        '----------------------------------------------------------"

        Restric = False

        ' Returns before touching VectTPX unless the enthalpy balance flag BilTep is 1.
        If SLV.BilTep <> 1 Then                      'Sólo si está activado Balance Entalpías
            Exit Sub
        End If

        ' IsArrayOK failing resets the list to the single empty placeholder, so the UBound and
        ' index-0 reads below stay in range.
        If Not IsArrayOK(VectTPX) Then
            ReDim VectTPX(0)
        End If

        MaxV = UBound(VectTPX)
        If VectTPX(0) = "" Then
            MaxV = -1
        End If

        For i = 1 To BDT.HNode.n
            m = i
            CE.NodeID = BDT.Node.ID(BDT.HNode.Node(i))
            ' Only nodes with BaN 1 are processed, and within them only inlet sides whose stream
            ' has EnS 0.
            BalancedBr = (BDT.Node.BaN(BDT.HNode.Node(i)) = 1)
            If BalancedBr Then
                For SideBal = 1 To BDT.Node.nInS(BDT.HNode.Node(m))
                    j = SideBal
                    ' InS entries may be negative, so the absolute value is used as the stream
                    ' index, e.g. -4 checks EnS(4).
                    BalancedSt = (BDT.EnS(Math.Abs(BDT.Node.InS(BDT.HNode.Node(m), j))) = 0)
                    If BalancedSt Then
                        Call ParamsHN(m, j, True, FuncPos, T, P, X, 0, WetnPos, 0)
                        ' Temperature and pressure positions come from columns 1 and 2 of
                        ' HNode.Func for that node side.
                        TempPos = BDT.HNode.Func(m, j, 1)
                        PresPos = BDT.HNode.Func(m, j, 2)
                        Call CreateVirtEntro(FuncPos, TempPos, PresPos, WetnPos, VectTPX, T, P, X, S, 0)
                    End If
                Next SideBal
            End If
        Next i

    End Sub
    Public Sub VirtWetnsForHE(ByRef VectTPX() As String)

        Dim i As Integer
        Dim j As Integer
        Dim FuncPos As Integer
        Dim WetnPos As Integer
        Dim EntroPos As Integer
        Dim TempPos As Integer
        Dim CompPos As Integer
        Dim VirtCount As Integer
        Dim T As Double
        Dim P As Double
        Dim X As Double
        Dim S As Double
        Dim MaxV As Integer
        Dim PresPos As Integer
        Dim Restric As Boolean
        Dim Enthalpy As String

        'Busql creación--------------------------------------------"
        'Crear Auxs de Entalpia atómica para Wetnesses            "
        '----------------------------------------------------------"

        Restric = False

        If SLV.BilTep <> 1 Then           'Sólo si está activado Balance Entalpías
            Exit Sub
        End If

        If Not IsArrayOK(VectTPX) Then
            ReDim VectTPX(0)
        End If

        MaxV = UBound(VectTPX)
        If VectTPX(0) = "" Then
            MaxV = -1
        End If

        For i = 1 To BDT.Exch.n
            ' Only exchangers with BAL 1 are processed. Four calls cover hot in and out on stream
            ' HS, then cold in and out on stream CS.
            If BDT.Exch.BAL(i) = 1 Then
                j = i
                VirtCount = BDT.nViX
                CompPos = BDT.Exch.HS(j)

                Call ParamsHE(i, "HI", True, FuncPos, T, P, X, 0, WetnPos, 0)
                TempPos = BDT.Exch.HI(j, 1)
                PresPos = BDT.Exch.HI(j, 2)
                ' CreateVirtEntro resets EntroPos to 0 and sets it only when it adds a new key.
                ' GetEnthFormula therefore yields an "[HPS<...>]" term only for the side that
                ' created the entry, and "[F<...>]" otherwise.
                Call CreateVirtEntro(FuncPos, TempPos, PresPos, WetnPos, VectTPX, T, P, X, S, EntroPos)
                Enthalpy = GetEnthFormula(CompPos, FuncPos, TempPos, PresPos, WetnPos, EntroPos)

                Call ParamsHE(i, "HO", True, FuncPos, T, P, X, 0, WetnPos, 0)
                TempPos = BDT.Exch.HO(j, 1)
                PresPos = BDT.Exch.HO(j, 2)
                Call CreateVirtEntro(FuncPos, TempPos, PresPos, WetnPos, VectTPX, T, P, X, S, EntroPos)
                Enthalpy = Enthalpy & "-" & GetEnthFormula(CompPos, FuncPos, TempPos, PresPos, WetnPos, EntroPos)

                CompPos = BDT.Exch.CS(j)

                Call ParamsHE(i, "CI", True, FuncPos, T, P, X, 0, WetnPos, 0)
                TempPos = BDT.Exch.CI(j, 1)
                PresPos = BDT.Exch.CI(j, 2)
                Call CreateVirtEntro(FuncPos, TempPos, PresPos, WetnPos, VectTPX, T, P, X, S, EntroPos)
                Enthalpy = Enthalpy & "+" & GetEnthFormula(CompPos, FuncPos, TempPos, PresPos, WetnPos, EntroPos)

                Call ParamsHE(i, "CO", True, FuncPos, T, P, X, 0, WetnPos, 0)
                TempPos = BDT.Exch.CO(j, 1)
                PresPos = BDT.Exch.CO(j, 2)
                Call CreateVirtEntro(FuncPos, TempPos, PresPos, WetnPos, VectTPX, T, P, X, S, EntroPos)
                Enthalpy = Enthalpy & "-" & GetEnthFormula(CompPos, FuncPos, TempPos, PresPos, WetnPos, EntroPos)

            End If
        Next i

    End Sub
    Public Sub VirtWetnsForUDE(ByRef VectTPX() As String)

        Dim p1 As Integer
        Dim MaxV As Integer
        Dim PosIni As Integer
        Dim PosFin As Integer
        Dim FT As String
        Dim TX As String
        Dim NewTX As String
        Dim Body As String
        Dim NewBody As String
        Dim IsEnth As Boolean
        Dim Restric As Boolean

        Restric = False

        If Not IsArrayOK(VectTPX) Then
            ReDim VectTPX(0)
        End If

        MaxV = UBound(VectTPX)
        If VectTPX(0) = "" Then
            MaxV = -1
        End If

        'Para cada expresión de fórmula D312-Cumplir balances
        '----------------------------------------------------
        For p1 = 1 To BDT.UDE.n
            If BDT.UDE.Used(p1) = 1 Then
                ' Bodies are trimmed and upper-cased, so token tags such as "[F<" are matched
                ' regardless of their original case.
                Body = UCase(Trim(BDT.UDE.Body(p1)))
                NewBody = ""
                ' Each pass takes one "[tag<code>" token. The loop ends when GetSubstring returns
                ' an empty tag or code.
                Do
                    'Nombre atómico variable local a calcular-----------------
                    FT = GetSubstring(Body, "[", "<", PosIni, 0) 'Escoge formato [xx<
                    If FT = "" Then
                        Exit Do
                    End If
                    'Código atómico variable local a calcular-----------------
                    TX = GetSubstring(Body, "<", ">", MaxV, PosFin)
                    If TX = "" Then
                        Exit Do
                    End If
                    IsEnth = False
                    ' Only tokens tagged F send their code to ParamsTPX with the shared key list.
                    If FT = "F" Then
                        'Crear Auxs de entropía atómica para Wetnesses
                        '---------------------------------------------
                        IsEnth = True
                        Call ParamsTPX(FT, TX, True, VectTPX)
                    End If
                    NewTX = "0"

                    'Formar nueva expresión con nuevos códigos de variables
                    '------------------------------------------------------
                    NewBody = NewBody & Left(Body, PosIni - 1) & _
                              "(" & NewTX & ")"
                    Body = Mid(Body, PosFin + 1)
                Loop
                ' Any text after the last token is kept as it stands.
                If Body <> "" Then
                    NewBody = NewBody & Body
                End If

            End If
        Next p1

    End Sub
    ''' <summary>
    ''' Adds one BDT.X entry per distinct temperature, pressure and wetness triple, and returns its
    ''' position in EntroPos. It acts only when WetnPos is non-zero and FuncPos is -3.
    ''' </summary>
    Public Sub CreateVirtEntro( _
               ByRef FuncPos As Integer, _
               ByVal TempPos As Integer, _
               ByVal PresPos As Integer, _
               ByVal WetnPos As Integer, _
               ByRef VectTPX() As String, _
               ByVal T As Double, _
               ByVal P As Double, _
               ByVal X As Double, _
      Optional ByRef S As Double = 0, _
      Optional ByRef EntroPos As Integer = 0)

        Dim MaxV As Integer
        Dim FTPX As String
        Dim PrevIdx As Integer
        Dim FailT1 As Boolean

        ' Reset before the early exits, so callers see 0 whenever no new entry is made, including
        ' for keys already present.
        EntroPos = 0 'Computar posición auxiliar entropía

        If WetnPos = 0 Then 'Control de error (No se produce normlmnte)
            Exit Sub
        End If

        If FuncPos <> -3 Then
            Exit Sub
        End If

        MaxV = UBound(VectTPX)
        ' A single empty element counts as no entries, so the first key overwrites index 0 instead
        ' of growing the array.
        If MaxV = 0 And VectTPX(0) = "" Then
            MaxV = -1
        End If

        ' Temperature 12, pressure 7 and wetness 3 give the key "12&7&3".
        FTPX = CStr(TempPos) & "&" & _
        CStr(PresPos) & "&" & CStr(WetnPos)

        'Si variable no está dada por previamente----------------
        PrevIdx = GetVectorIdx(0, FTPX, VectTPX)
        If PrevIdx < 0 Then
            'Confirmar nuevo elemento de entropia atómica para Wetness
            '---------------------------------------------------------
            MaxV = MaxV + 1
            ReDim Preserve VectTPX(MaxV)
            VectTPX(MaxV) = FTPX
            S = GetEntroWaterX(-3, T, P, X, FailT1)
            ' The computed S is passed through GetMax with 1000.0 before being stored.
            S = GetMax(1000.0, S)
            ' nViX equals the number of keys, so with BDT.X.n 20 the first new key gets EntroPos
            ' 21 and the second gets 22.
            BDT.nViX = MaxV + 1
            'Dejar reservado nuevo elemento en array  [HEXSP<1428:32073>]
            '------------------------------------------------------------
            EntroPos = BDT.X.n + BDT.nViX
            RedimPresWetness(EntroPos)

            'Crear propiedades del nuevo elemento [HEXSP<1428:32073>]
            '--------------------------------------------------------
            Dim Descrip As String
            ' With WetnPos 3, PresPos 7, TempPos 12 and EntroPos 21 this yields
            ' "[X<3>]-[XPS<7:21>]&[T<12>]-[TPS<7:21>]".
            Descrip = "[X<" & CStr(WetnPos) & ">]-[XPS<" & CStr(PresPos) & ":" & CStr(EntroPos) & ">]" 'Ex. D312
            Descrip = Descrip & "&[T<" & CStr(TempPos) & ">]-[TPS<" & CStr(PresPos) & ":" & CStr(EntroPos) & ">]"
            BDT.X.ID(EntroPos) = "[X<" & CStr(WetnPos) & ">]"
            BDT.X.Desc(EntroPos) = Descrip 'Ex. D312
            ' The entry is stored as type n with zero errors, and S is used as both its input and
            ' output value.
            BDT.X.Tp(EntroPos) = ValTP.n
            BDT.X.InV(EntroPos) = S
            BDT.X.OutV(EntroPos) = S
            BDT.X.MErr(EntroPos) = 0
            BDT.X.AbsErr(EntroPos) = 0
        End If

    End Sub
    Public Function GetEnthFormula(ByVal StrmPos As Integer, _
                                   ByVal FuncPos As Integer, _
                                   ByVal TempPos As Integer, _
                                   ByVal PresPos As Integer, _
                                   ByVal WetnPos As Integer, _
                                   ByVal EntroPos As Integer) As String

        Dim s1 As String

        s1 = ""
        ' Positive FuncPos gives "[EM<5:12:0:0>]" for 5 and 12. For -3, EntroPos 0 gives
        ' "[F<-3:12:7:3>]" and EntroPos 21 gives "[HPS<7:21>]". For -6, stream 2 gives
        ' "[F2<2:-6:12:7:0>]". Any unlisted value, including 0, beeps and returns "".
        Select Case FuncPos
            Case Is > 0
                s1 = "[EM<" & CStr(FuncPos) & ":" & _
                     CStr(TempPos) & ":" & "0:0" & ">]"
            Case -3
                'Computar s = Limite superior a entropía Superficial de WaterX, P)
                If EntroPos = 0 Then
                    s1 = "[F<" & CStr(FuncPos) & ":" & CStr(TempPos) & ":" & _
                         CStr(PresPos) & ":" & CStr(WetnPos) & ">]"
                Else
                    s1 = "[HPS<" & CStr(PresPos) & ":" & CStr(EntroPos) & ">]"
                End If
            Case -1, -2, -4, -5
                s1 = "[F<" & CStr(FuncPos) & ":" & CStr(TempPos) & ":" & _
                     CStr(PresPos) & ":" & CStr(WetnPos) & ">]"
            Case -6, -7, -9
                s1 = "[F2<" & CStr(StrmPos) & ":" & CStr(FuncPos) & ":" & _
                                CStr(TempPos) & ":" & CStr(PresPos) & ":" & CStr(0) & ">]"
            Case -8, -10
                s1 = "[F2<" & CStr(StrmPos) & ":" & CStr(FuncPos) & ":" & _
                                CStr(TempPos) & ":" & CStr(0) & ":" & CStr(0) & ">]"
            Case Else
                ErrBeep()
        End Select
        GetEnthFormula = s1

    End Function

    ''' <summary>
    ''' Every parameter is ByRef, and the array parameters are typed as single elements, so callers
    ''' pass the first element of each array, as CalcElim does.
    ''' </summary>
    Public Declare Sub PROCELIM Lib "RECONSLV.dll" _
    (ByRef SLV_NEQ As Short, ByRef SLV_NX As Short, ByRef SLV_NY As Short, ByRef SLV_KGX As Integer, ByRef SLV_KGY As Integer, ByRef SLV_NSP As Short, ByRef SLV_NNOV As Short, ByRef SLV_IterX As Short, ByRef SLV_HMY As Short, ByRef IGXcount As Integer, ByRef IGYcount As Integer, ByRef SLV_EpsA As Double, ByRef SLV_EpsR As Double, ByRef vSLV_iPY As Short, ByRef vSLV_iGX As Integer, ByRef vSLV_iGY As Integer, ByRef vSLV_iPX As Short, ByRef vSLV_iSP As Short, ByRef vSLV_GX As Double, ByRef vSLV_GY As Double, ByRef vSLV_GC As Double, ByRef vSLV_GCres As Double, ByRef aSLV_IX As Integer, ByRef aSLV_IY As Integer, ByRef ErrOut As Short)
End Module
End Namespace
