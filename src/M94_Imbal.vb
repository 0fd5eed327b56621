' Checks a stream-and-node balance network held in the shared BDT data for topology errors, for
' imbalances among fixed streams and for statistically significant node imbalances, writing each
' finding to a text report. SuspImbalances and FindFixImbalances both snapshot BDT and net stock
' streams with VypoctiZmenuZasob. They then build a sorted node list plus per-stream from/to node
' indexes with SeznamUzlu and check topology. Next they merge nodes joined by unmeasured streams
' (EliminatorN) and by streams with nonzero error (EliminatorF inside ElimFixni), recording merged
' groups as chains in MakroUzly. SuspImbalances continues through KonecnaUprava and
' BilancniSchodky. DefLocals must run before any report row is written, L_Save gates all file
' output, and BDT is restored from the snapshot at the end.
Namespace Torlafen.Net
Module M94_Imbal
    ''' <summary>
    ''' Width of the node-ID columns, at least 10, set by DefLocals; WriteProud, GetMacroNode and
    ''' the label placement in the report sections all depend on it.
    ''' </summary>
    Private L_NLen As Integer
    ''' <summary>
    ''' Width of the stream-ID column, at least 10, set by DefLocals.
    ''' </summary>
    Private L_SLen As Integer
    ''' <summary>
    ''' Header for the stream, from-node, to-node and value columns; the sum lines under each table
    ''' are positioned by counting back from the end of this header.
    ''' </summary>
    Private L_HeadLine As String
    ''' <summary>
    ''' The same header with one more 17-character column; BilancniSchodky uses it because it prints
    ''' rows with WriteProud flags 11, which add the error column.
    ''' </summary>
    Private L_HeadLine2 As String
    ''' <summary>
    ''' When False, WriteProud and every report step skip their file writes while still doing the
    ''' calculation, so a stage can run silently just to adjust node indexes.
    ''' </summary>
    Private L_Save As Boolean
    ''' <summary>
    ''' Prefix for the error messages that ShowErrorVBW shows when a stage is interrupted.
    ''' </summary>
    Private L_Interrupted As String

    ''' <summary>
    ''' Stream record built by VratProud: ID, from and to node IDs (O, K), unit text j, value R and
    ''' CH computed as (relative error / 1.96)^2; VratProud ends by copying R into RV and CH into
    ''' ChV.
    ''' </summary>
    Public Structure TypProudu
        Dim ID As String
        Dim BB As String
        Dim O As String
        Dim K As String
        Dim j As String
        Dim R As Double
        Dim RV As Double
        Dim CH As Double
        Dim ChV As Double
    End Structure

    Public G_MNodeList() As String

    ''' <summary>
    ''' Sort record for Topologie: Index is the stream's position among enabled streams, Index2 its
    ''' BDT stream number, and Uzel the node at its other end, which SortUzelIndex uses as the key.
    ''' </summary>
    Structure TypSortUzel
        Dim Index As Integer
        Dim Index2 As Integer
        Dim Uzel As Integer
    End Structure

    ''' <summary>
    ''' Runs the whole pipeline. With an empty ErrFile, each stage (RF.Top, RF.FIX, RF.IMB) writes
    ''' its own report, shown with BrowseText when not in auto or DLL mode and deleted when the
    ''' stage finds nothing. With ErrFile given, each stage file is rebuilt and merged into ErrFile
    ''' only when that stage found something. MNodeList returns the node lists of merged groups that
    ''' hold more than one node.
    ''' </summary>
    Public Sub SuspImbalances(ByVal ErrFile As String, ByVal SaveToFile As Boolean, ByRef MNodeList() As String)
        Dim i As Integer, noznacenych As Integer, UZLU As Integer
        Dim MERENYCH As Integer, OPRAVITELNYCH As Integer, ROVNIC As Integer
        Dim schodek As Boolean, zmena As Boolean

        Dim SaveChybaF As String
        Dim UzelPoradi() As Integer
        Dim UzelProudOd() As Integer
        Dim UzelProudDo() As Integer

        Dim strm As Integer
        Dim SNO() As Integer
        Dim SNI() As Integer
        Dim ZUzlu() As Integer
        Dim DoUzlu() As Integer
        Dim MakroUzly() As Integer
        Dim Uzly() As String

        ' Names the current stage so the Catch block can log where an exception occurred.
        Dim FP As String = "Start"
        Dim BDTcopy As TypeBDT = Nothing
        ' VypoctiZmenuZasob and ElimFixni write into BDT; this snapshot is copied back in Finally,
        ' so callers always get their original data back, even after an exception.
        BDTcopy = CloneObj(BDT)
        Try
            SaveChybaF = ErrFile
            L_Save = SaveToFile
            DefLocals()
            ' Index 0 is a placeholder; later stages append entries at UBound + 1, so real entries
            ' start at 1.
            ReDim MNodeList(0)

            ' Placeholders only; SeznamUzlu redimensions all three arrays to the stream and node
            ' counts.
            ReDim Uzly(1)
            ReDim ZUzlu(1)
            ReDim DoUzlu(1)

            FP = "VypoctiZmenuZasob"
            ' Must come before SeznamUzlu and VratProud so that a stock stream and its &PZ
            ' companion are already netted into one stream.
            VypoctiZmenuZasob()

            FP = "SeznamUzlu"
            If Not SeznamUzlu(Uzly, ZUzlu, DoUzlu, UZLU) Then Exit Sub
            ' No nodes means no enabled streams, so there is nothing to check.
            If UZLU = 0 Then Exit Sub

            ' Without ErrFile, the stage file becomes a standalone report; otherwise it is emptied
            ' and given only a heading so it can later be merged into ErrFile.
            If L_Save Then
                If ErrFile = "" Then
                    SaveChybaF = RF.Top
                    StartError(RF.Top, True, " " & PutSpaces(UCase(Msg(2206, -1))))
                Else
                    KillFile(RF.Top)
                    AppendToFile(RF.Top, " " & PutSpaces(UCase(Msg(2206, -1))))
                    AppendToFile(RF.Top, " ")
                End If
            End If

            FP = "Topologie"
            ' Besides reporting, Topologie rewrites ZUzlu and DoUzlu: ends at one-sided nodes
            ' become 0 and streams with equal ends become -9. schodek tells whether anything was
            ' found.
            If Not Topologie(RF.Top, Uzly, ZUzlu, DoUzlu, UZLU, schodek) Then Exit Sub

            If L_Save Then
                If ErrFile = "" Then
                    ' The topology report is kept only if a problem was found; otherwise the file
                    ' is deleted.
                    If schodek Then
                        If Not TSK.AutoMode AndAlso Not TSK.DLLMode Then BrowseText(RF.Top)
                    Else
                        KillFile(RF.Top)
                    End If
                Else
                    If schodek Then
                        MergeFiles(SaveChybaF, RF.Top, "")
                    Else
                        KillFile(RF.Top)
                    End If
                End If
            End If

            ' SNO and SNI are sized by all streams but filled by noznacenych, which counts only
            ' enabled streams; a 0 node index is stored as -9.
            ReDim SNO(BDT.Strm.n)
            ReDim SNI(BDT.Strm.n)
            noznacenych = 0
            For strm = 1 To BDT.Strm.n
                If BDT.EnS(strm) = 0 Then
                    noznacenych = noznacenych + 1
                    SNO(noznacenych) = ZUzlu(noznacenych)
                    If SNO(noznacenych) = 0 Then SNO(noznacenych) = -9
                    SNI(noznacenych) = DoUzlu(noznacenych)
                    If SNI(noznacenych) = 0 Then SNI(noznacenych) = -9
                End If
            Next strm
            ' Without enabled streams there is nothing to eliminate or balance.
            If noznacenych = 0 Then Exit Sub

            ' -1 marks the end of a merge chain, so each node starts as a group of one; Makra
            ' links nodes into chains as they merge.
            ReDim MakroUzly(UZLU)
            For i = 0 To UZLU
                MakroUzly(i) = -1
            Next i

            FP = "EliminatorN"
            ' DoUzlu and ZUzlu are passed ByVal, but they are array references, so the node merges
            ' EliminatorN performs change these same arrays, and the later stages see the merged
            ' network.
            If Not EliminatorN(UZLU, DoUzlu, ZUzlu, MakroUzly) Then Exit Sub

            If L_Save Then
                If ErrFile = "" Then
                    SaveChybaF = RF.FIX
                    StartError(RF.FIX, True, " " & PutSpaces(UCase(Msg(2207, -1))))
                Else
                    KillFile(RF.FIX)
                    AppendToFile(RF.FIX, " " & PutSpaces(UCase(Msg(2207, -1))))
                    AppendToFile(RF.FIX, " ")
                End If
            End If

            FP = "ElimFixni"
            ' ElimFixni works on its own copies of the node arrays; zmena comes back True when a
            ' fixed-stream imbalance was reported.
            If Not ElimFixni(RF.FIX, UZLU, DoUzlu, ZUzlu, MakroUzly, Uzly, zmena, MNodeList) Then
                If L_Save Then
                    If ErrFile = "" Then
                        If Not TSK.AutoMode AndAlso Not TSK.DLLMode Then BrowseText(RF.FIX)
                    End If
                End If
                ' On a failed fixed-stream check the report is still shown in interactive
                ' single-file mode, but balancing stops.
                Exit Sub
            Else
                If L_Save Then
                    If ErrFile = "" Then
                        If zmena Then
                            If Not TSK.AutoMode AndAlso Not TSK.DLLMode Then BrowseText(RF.FIX)
                        Else
                            KillFile(RF.FIX)
                        End If
                    Else
                        If zmena Then
                            MergeFiles(SaveChybaF, RF.FIX, "")
                        Else
                            KillFile(RF.FIX)
                        End If
                    End If
                End If
            End If

            ' UzelPoradi receives the sorted node numbers of the balance equations; the two index
            ' arrays are trimmed by KonecnaUprava to the enabled-stream count.
            ReDim UzelPoradi(UZLU)
            ReDim UzelProudOd(BDT.Strm.n)
            ReDim UzelProudDo(BDT.Strm.n)

            FP = "KonecnaUprava"
            ' Reorders the streams and renumbers node indexes into equation numbers 1..ROVNIC;
            ' MERENYCH and OPRAVITELNYCH come back as counts at the front of the reordered index
            ' lists.
            If Not KonecnaUprava(UZLU, ZUzlu, DoUzlu, MERENYCH, OPRAVITELNYCH, ROVNIC, UzelPoradi, UzelProudOd, UzelProudDo) Then Exit Sub

            If L_Save Then
                If ErrFile = "" Then
                    SaveChybaF = RF.IMB
                    StartError(RF.IMB, True, " " & PutSpaces(UCase(Msg(2208, -1))))
                Else
                    KillFile(RF.IMB)
                    AppendToFile(RF.IMB, " " & PutSpaces(UCase(Msg(2208, -1))))
                    AppendToFile(RF.IMB, " ")
                End If
            End If

            FP = "BilancniSchodky"
            ' zmena is reused here and now tells whether any node imbalance was reported.
            If BilancniSchodky(RF.IMB, MERENYCH, OPRAVITELNYCH, UzelProudOd, UzelProudDo, ZUzlu, DoUzlu, MakroUzly, Uzly, ROVNIC, UzelPoradi, zmena, MNodeList) Then
                If L_Save Then
                    If ErrFile = "" Then
                        If zmena Then
                            If Not TSK.AutoMode AndAlso Not TSK.DLLMode Then BrowseText(RF.IMB)
                        Else
                            KillFile(RF.IMB)
                        End If
                    Else
                        If zmena Then
                            ' Adds a blank separator line in ErrFile before the imbalance section
                            ' is merged in.
                            AppendToFile(SaveChybaF, "")
                            MergeFiles(SaveChybaF, RF.IMB, "")
                        Else
                            KillFile(RF.IMB)
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            ' Exceptions are only logged with the stage name, not rethrown; Finally still restores
            ' BDT.
            Dim es = ex.Message
            SaveDebug("SuspImbalances: " & FP & "/ Err """ & es & """")
        Finally
            BDT = CloneObj(BDTcopy)
        End Try
    End Sub

    ''' <summary>
    ''' Runs only the fixed-stream check. The topology stage runs silently to adjust node indexes,
    ''' and the fixed-stream report is merged into ErrFile only when an imbalance is found.
    ''' blnSchodek tells the caller whether that happened; every path ends by restoring BDT.
    ''' </summary>
    Public Sub FindFixImbalances(ByVal ErrFile As String, Optional ByRef blnSchodek As Boolean = False)

        Dim i As Integer, noznacenych As Integer, UZLU As Integer
        Dim SNO() As Integer, SNI() As Integer, MakroUzly() As Integer
        Dim strm As Integer, schodek As Boolean
        Dim Uzly() As String, MNodeList() As String
        Dim ZUzlu() As Integer, DoUzlu() As Integer

        Dim BDTcopy As TypeBDT = Nothing
        BDTcopy = CloneObj(BDT)
        ' Cleared first, so every early exit reports no imbalance.
        blnSchodek = False


        Try
            ReDim MNodeList(0)
            ReDim Uzly(1)
            ReDim ZUzlu(1)
            ReDim DoUzlu(1)

            ' With L_Save False, Topologie writes nothing even though it gets ErrFile, and only
            ' rewrites the node indexes.
            L_Save = False
            DefLocals()
            VypoctiZmenuZasob()
            If Not SeznamUzlu(Uzly, ZUzlu, DoUzlu, UZLU) Then Exit Sub
            If UZLU = 0 Then Exit Sub
            If Not Topologie(ErrFile, Uzly, ZUzlu, DoUzlu, UZLU, schodek) Then Exit Sub

            ReDim SNO(BDT.Strm.n)
            ReDim SNI(BDT.Strm.n)
            noznacenych = 0
            For strm = 1 To BDT.Strm.n
                If BDT.EnS(strm) = 0 Then
                    noznacenych = noznacenych + 1
                    SNO(noznacenych) = ZUzlu(noznacenych)
                    If SNO(noznacenych) = 0 Then SNO(noznacenych) = -9
                    SNI(noznacenych) = DoUzlu(noznacenych)
                    If SNI(noznacenych) = 0 Then SNI(noznacenych) = -9
                End If
            Next strm
            If noznacenych = 0 Then Exit Sub
            ReDim MakroUzly(UZLU)
            For i = 0 To UZLU
                MakroUzly(i) = -1
            Next i

            If Not EliminatorN(UZLU, DoUzlu, ZUzlu, MakroUzly) Then Exit Sub
            ' Output is switched on just for ElimFixni, whose report goes to RF.FIX.
            L_Save = True
            KillFile(RF.FIX)
            AppendToFile(RF.FIX, PutSpaces(UCase(Msg(2207, -1))))
            AppendToFile(RF.FIX, "")
            If Not ElimFixni(RF.FIX, UZLU, DoUzlu, ZUzlu, MakroUzly, Uzly, blnSchodek, MNodeList) Then
                ErrBeep()
            Else
                If blnSchodek Then
                    ' The fixed-stream section reaches ErrFile only when an imbalance was found;
                    ' the stage file is deleted in either case.
                    MergeFiles(ErrFile, RF.FIX, " ")
                End If
                KillFile(RF.FIX)
            End If
        Catch ex As Exception
            ' Any exception ends the run without a message; the Finally block still restores BDT.
            Dim es As String = ex.Message
        Finally
            BDT = CloneObj(BDTcopy)
        End Try
        Exit Sub
    End Sub

    ''' <summary>
    ''' Sets the column widths to the longest node or stream ID, but never below 10, and builds both
    ''' report headers from those widths. It must run before WriteProud or any report section is
    ''' used.
    ''' </summary>
    Public Sub DefLocals()
        L_Interrupted = "Process interrupted "
        L_NLen = GetMaxInt({10, GetActMaxLength(BDT.Node.ID)})
        L_SLen = GetMaxInt({10, GetActMaxLength(BDT.Strm.ID)})
        L_HeadLine = FmtTxt(Msg(132, -1), L_SLen + 1, True, "", 0) &
                     FmtTxt(Msg(116, -1), L_NLen + 1, True, "", 0) &
                     FmtTxt(Msg(117, -1), L_NLen + 1, True, "", 0) &
                     FmtTxt(Msg(1627, -1), 17, False, "", 0)
        ' Adds a 17-character column for the error value that BilancniSchodky prints with
        ' WriteProud flag 2.
        L_HeadLine2 = L_HeadLine & FmtTxt(Msg(998, -1), 17, False, "", 0)
    End Sub
    ''' <summary>
    ''' Inserts Cislo into Bufer(1..Cisel), keeping it sorted and free of duplicates; a value
    ''' already present leaves the buffer unchanged. A negative SeekCislo result is treated as the
    ''' negated slot where the value belongs. Example: Bufer = 3, 7 and Cislo = 5 gives kod = -2, so
    ''' 7 moves to slot 3, 5 goes to slot 2 and Cisel becomes 3. Bufer must already have room for
    ''' Cisel + 1.
    ''' </summary>
    Public Sub ZaradCislo(ByVal Cislo As Integer, ByRef Cisel As Integer, ByRef Bufer() As Integer)
        Dim kod, j, i As Integer
        ' An empty buffer needs no search.
        If Cisel = 0 Then
            Cisel = 1
            Bufer(Cisel) = Cislo
        Else
            kod = SeekCislo(1, Cisel, Bufer, Cislo)
            If kod < 0 Then
                j = 0 - kod
                ' Shifting from the top down moves each element before its slot is overwritten.
                For i = Cisel To j Step -1
                    Bufer(i + 1) = Bufer(i)
                Next i
                Bufer(j) = Cislo
                Cisel = Cisel + 1
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same insertion as ZaradCislo, but for node IDs, which are stored uppercased so that case
    ''' variants count as one node; uzly must have room for one more entry.
    ''' </summary>
    Public Sub ZaradUzel(ByVal Uzel As String, ByRef UZLU As Integer, ByRef uzly() As String)
        Dim kod, i, j As Integer
        If UZLU = 0 Then
            UZLU = 1
            uzly(UZLU) = UCase(Uzel)
        Else
            kod = SeekSort(1, UZLU, uzly, UCase(Uzel))
            If kod < 0 Then
                j = 0 - kod
                For i = UZLU To j Step -1
                    uzly(i + 1) = uzly(i)
                Next i
                uzly(j) = UCase(Uzel)
                UZLU = UZLU + 1
            End If
        End If
    End Sub
    ''' <summary>
    ''' Sorts Pole(low..high) by Uzel with a quicksort; the other fields travel with each record. A
    ''' range of one element or less is left alone, and a range of two is handled with one compare.
    ''' </summary>
    Public Sub SortUzelIndex(ByVal low As Integer, ByVal high As Integer, ByRef Pole() As TypSortUzel)
        Dim l1, l2 As Integer
        Dim alfa As Integer
        If low < high Then
            If high - low = 1 Then
                If Pole(low).Uzel > Pole(high).Uzel Then
                    SwapUzel(Pole(low), Pole(high))
                End If
            Else
                ' A random pivot is swapped to high, so the partition below can use high as its
                ' stop.
                alfa = RandInt(low, high)
                SwapUzel(Pole(high), Pole(alfa))
                alfa = Pole(high).Uzel
                ' l1 moves right past keys not above the pivot and l2 moves left past keys not
                ' below it; each pair found on the wrong side is swapped until the two indexes
                ' meet.
                Do
                    l1 = low : l2 = high
                    While l1 < l2 And Pole(l1).Uzel <= alfa : l1 = l1 + 1 : End While
                    While l2 > l1 And Pole(l2).Uzel >= alfa : l2 = l2 - 1 : End While
                    If l1 < l2 Then SwapUzel(Pole(l1), Pole(l2))
                Loop Until l1 >= l2
                ' Puts the pivot into its final slot l1; the two recursive calls then sort
                ' everything left and right of it.
                SwapUzel(Pole(l1), Pole(high))
                ' The shorter side is sorted first; either order gives the same result.
                If l1 - low < high - l1 Then
                    SortUzelIndex(low, l1 - 1, Pole)
                    SortUzelIndex(l1 + 1, high, Pole)
                Else
                    SortUzelIndex(l1 + 1, high, Pole)
                    SortUzelIndex(low, l1 - 1, Pole)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Exchanges the two records through ByRef, so both array slots change in place.
    ''' </summary>
    Public Sub SwapUzel(ByRef First As TypSortUzel, ByRef Second As TypSortUzel)
        Dim Temp As New TypSortUzel

        Temp = Second
        Second = First
        First = Temp
    End Sub

    ''' <summary>
    ''' Formats and, when L_Save is set, appends one report row: stream ID, from node, to node and
    ''' value R, plus columns chosen by the bits of Vyrovnane. Bit 1 converts CH back into an error
    ''' value, bit 2 prints CH (F when zero), bit 4 prints RV and ChV, and bit 8 prints the unit.
    ''' Topologie and ElimFixni pass 8; BilancniSchodky passes 11 = 1 + 2 + 8.
    ''' </summary>
    Public Sub WriteProud(ByVal File As String, ByVal Vyrovnane As Integer, ByRef Proud As TypProudu)
        Dim sc As String
        Dim ch As Double
        sc = FmtTxt(Proud.ID, L_SLen + 1, True, "", 0) &
             FmtTxt(Proud.O, L_NLen + 1, True, "", 0) &
                 FmtTxt(Proud.K, L_NLen + 1, True, "", 0) &
                 NUMtoSTR(Proud.R, "###########0.####") & " "

        ' Undoes the (error / 1.96)^2 from VratProud: an error of 0.196 gives CH = 0.01, and
        ' sqrt(0.01) * 1.96 = 0.196 again. Because Proud is ByRef, the caller's CH changes too.
        ' Values at the 9E29 marker are not converted.
        If (Vyrovnane And 1) = 1 Then
            ch = Proud.CH
            If ch < 9.0E+29 Then
                Proud.CH = System.Math.Sqrt(Proud.CH) * 1.96
            End If
        End If
        If (Vyrovnane And 2) = 2 Then
            ' A zero error is printed as F instead of a number.
            ch = Proud.CH * 1.0#
            If IsEQZero(ch) Then
                sc = sc & "               F "
            Else
                sc = sc & NUMtoSTR(ch, "##########0.####") & " "
            End If
        End If
        If (Vyrovnane And 4) = 4 Then
            sc = sc & NUMtoSTR(Proud.RV, "##########0.####") & " "
            If IsEQZero(Proud.ChV) Then
                sc = sc & "               F "
            Else
                sc = sc & NUMtoSTR(Proud.ChV, "##########0.####") & " "
            End If
        End If
        If (Vyrovnane And 8) = 8 Then
            sc = sc & Proud.j
        End If
        If L_Save Then
            AppendToFile(File, " " & sc)
        End If

    End Sub

    ''' <summary>
    ''' Formats num right-aligned to the length of FMT. The 9E29 marker prints as N at the right
    ''' edge, the 8E29 marker as blanks, and values above 99999999999.9999 or below -9999999999.9999
    ''' in exponent form. Any other value is formatted with FMT; a trailing decimal separator is
    ''' cut, so 3 prints as "3", and otherwise PutDot is applied.
    ''' </summary>
    Public Function NUMtoSTR(ByVal num As Double, ByVal FMT As String) As String
        Dim numout, DECSEP As String
        Dim numval, dnum, eps As Double

        DECSEP = GetDelim()
        numval = num
        If numval = 9.0E+29 Then
            NUMtoSTR = Space(Len(FMT) - 1) & "N"
            Exit Function
        ElseIf numval = 8.0E+29 Then
            NUMtoSTR = Space(Len(FMT))
            Exit Function
        ElseIf numval > 99999999999.9999# Then
            NUMtoSTR = Format(num, "######.####E+###")
            Exit Function
        ElseIf numval < -9999999999.9999# Then
            NUMtoSTR = Format(num, "######.####E+###")
            Exit Function
        Else
            If Right(Str(num), 1) <> DECSEP Then
                numout = Format(num, FMT)
                dnum = Val(numout)
                eps = Math.Abs(num - dnum)
                numout = Format(num + eps, FMT)
            End If
            numout = Format(num, FMT)
            If Right(numout, 1) <> DECSEP Then
                numout = PutDot(numout)
            Else
                numout = Left(numout, Len(numout) - 1)
            End If
            NUMtoSTR = Space(Len(FMT) - Len(numout)) & numout
            Exit Function
        End If
    End Function

    ''' <summary>
    ''' Reverse of the markers in NUMtoSTR: an empty or blank string gives 8E29, "N" in either case
    ''' gives 9E29, and anything else is read with Val.
    ''' </summary>
    Function STRtoNUM(ByVal strg As String) As Double
        Dim temp As String

        temp = UCase(Trim(strg))
        If temp = "" Then
            STRtoNUM = 8.0E+29
            Exit Function
        ElseIf temp = "N" Then
            STRtoNUM = 9.0E+29
            Exit Function
        End If
        STRtoNUM = Val(strg)
    End Function

    ''' <summary>
    ''' Collects the distinct uppercased node IDs at both ends of each enabled stream into the
    ''' sorted, 1-based Uzly and sets UZLU to their count. For each enabled stream it then stores
    ''' the list position of its from node in ZUzlu and of its to node in DoUzlu. Slots are numbered
    ''' by enabled streams only, and every later loop recomputes that number by counting EnS = 0. An
    ''' end whose node has BaN other than 1 gets 0.
    ''' </summary>
    Public Function SeznamUzlu(ByRef Uzly() As String, ByRef ZUzlu() As Integer, ByRef DoUzlu() As Integer, ByRef UZLU As Integer) As Boolean
        Dim strm, snode As Integer
        CursorWait2Current()
        On Error GoTo chyba

        ReDim ZUzlu(BDT.Strm.n)
        ReDim DoUzlu(BDT.Strm.n)
        ' Each stream adds at most two new nodes, so twice the stream count is always enough
        ' before the array is trimmed to UZLU.
        ReDim Uzly(2 * BDT.Strm.n)
        UZLU = 0
        For strm = 1 To BDT.Strm.n
            If BDT.EnS(strm) = 0 Then
                ZaradUzel(BDT.Node.ID(BDT.SN1(strm)), UZLU, Uzly)
                ZaradUzel(BDT.Node.ID(BDT.SN2(strm)), UZLU, Uzly)
            End If
        Next strm
        ReDim Preserve Uzly(UZLU)
        snode = 0
        For strm = 1 To BDT.Strm.n
            If BDT.EnS(strm) = 0 Then
                snode = snode + 1
                If BDT.Node.BaN(BDT.SN1(strm)) = 1 Then
                    ZUzlu(snode) = SeekSort(1, UZLU, Uzly, BDT.Node.ID(BDT.SN1(strm)))
                    ' Node number 0 in SN1 always gives 0, whatever was found in the list.
                    If BDT.SN1(strm) = 0 Then ZUzlu(snode) = 0
                Else
                    ZUzlu(snode) = 0
                End If
                If BDT.Node.BaN(BDT.SN2(strm)) = 1 Then
                    DoUzlu(snode) = SeekSort(1, UZLU, Uzly, BDT.Node.ID(BDT.SN2(strm)))
                    If BDT.SN2(strm) = 0 Then DoUzlu(snode) = 0
                Else
                    DoUzlu(snode) = 0
                End If
                ' When neither end node has BaN set, or both ends are node 0, the stream gets -9
                ' at both ends and drops out of every balance.
                If BDT.Node.BaN(BDT.SN1(strm)) = 0 Then
                    If BDT.Node.BaN(BDT.SN2(strm)) = 0 Then
                        ZUzlu(snode) = -9
                        DoUzlu(snode) = -9
                    End If
                End If
                If BDT.SN1(strm) = 0 Then
                    If BDT.SN2(strm) = 0 Then
                        ZUzlu(snode) = -9
                        DoUzlu(snode) = -9
                    End If
                End If
            End If
        Next strm
        ReDim Preserve ZUzlu(snode)
        ReDim Preserve DoUzlu(snode)
chyba:
        CursorDefault2Current()
        If Err.Number <> 0 Then
            If Not TSK.AutoMode AndAlso Not TSK.DLLMode Then ShowErrorVBW("SeznamUzlu", "")
            Return False
        End If
        Return True

    End Function
    '*****************************************************************************
    Public Function Topologie(ByVal File As String, ByRef uzly() As String, ByRef ZUzlu() As Integer, ByRef DoUzlu() As Integer, ByVal UZLU As Integer, ByRef blnChyby As Boolean) As Boolean

        ' Reports topology faults and adjusts the node indexes to match. It first lists streams
        ' whose two ends are the same node. Then it flags nodes that only receive streams (bit 1
        ' in uzly2) or only send them (bit 2), listing each node's streams sorted by their other
        ' end, with a sum. If anything was found, one-sided ends are reset to 0, streams left with
        ' equal ends to -9, and blnChyby is set True.
        Dim snode As Integer, strm As Integer
        Dim chyb As Integer, Uzel As String, Suzly() As TypSortUzel, uzly2() As Integer
        Dim sum As Double
        Dim stmpU As String
        Dim i, p1, p2, p3, u1, p4, StrmPos As Integer
        Dim prou As TypProudu
        On Error GoTo chyba
        CursorWait2Current()
        blnChyby = False
        chyb = 0
        snode = 0
        Uzel = ""

        For strm = 1 To BDT.Strm.n
            If BDT.EnS(strm) = 0 Then
                snode = snode + 1
                ' A stream from a node to itself; the -9 case is excluded because both ends of an
                ' excluded stream are equal too.
                If ZUzlu(snode) = DoUzlu(snode) Then
                    If ZUzlu(snode) <> -9 Then
                        chyb = 1
                        If L_Save Then
                            ' Uzel remembers the previous node so that its heading line is written
                            ' once for a run of consecutive self-loops.
                            If Uzel <> BDT.Node.ID(BDT.SN1(strm)) Then
                                AppendToFile(File, " " & Msg(50, -1) &
                                             " [ " & BDT.Node.ID(BDT.SN1(strm)) & " ] " & Msg(2210, -1))
                            End If
                            AppendToFile(File, " ... " & Msg(132, -1) & " [ " & BDT.Strm.ID(strm) & " ]")
                        End If
                        Uzel = BDT.Node.ID(BDT.SN1(strm))
                    End If
                End If
            End If
        Next strm
        If L_Save Then
            If chyb = 1 Then AppendToFile(File, " ")
        End If
        ' Indexed by node number; each stream sets bit 1 on its to node and bit 2 on its from
        ' node, so 3 means the node has both.
        ReDim uzly2(UZLU)
        ReDim Suzly(BDT.Strm.n)
        snode = 0
        For strm = 1 To BDT.Strm.n
            If BDT.EnS(strm) = 0 Then
                snode = snode + 1
                ' Indexes 0 and -9 are skipped, so only real nodes are marked.
                If DoUzlu(snode) > 0 Then
                    uzly2(DoUzlu(snode)) = uzly2(DoUzlu(snode)) Or 1
                End If
                If ZUzlu(snode) > 0 Then
                    uzly2(ZUzlu(snode)) = uzly2(ZUzlu(snode)) Or 2
                End If
            End If
        Next strm
        StrmPos = 0
        For i = 1 To UZLU
            ' Only the values 1 (inflow only) and 2 (outflow only) are reported; 3 and 0 fall
            ' through to Case Else.
            Select Case uzly2(i)
                Case 1
                    chyb = 1
                    p2 = 0
                    p1 = 0
                    For p3 = 1 To BDT.Strm.n
                        If BDT.EnS(p3) = 0 Then
                            p1 = p1 + 1
                            ' Collects the streams entering node i, keyed by their source node, so
                            ' streams from the same source sit together after sorting.
                            If DoUzlu(p1) = i Then
                                p2 = p2 + 1
                                Suzly(p2).Index = p1
                                Suzly(p2).Index2 = p3
                                Suzly(p2).Uzel = ZUzlu(p1)
                            End If
                        End If
                    Next p3
                    Call SortUzelIndex(1, p2, Suzly)
                    If L_Save Then
                        AppendToFile(File, " " &
                                     Msg(50, -1) & " [ " & uzly(i) & " ] " & Msg(2211, -1) & ":")
                        AppendToFile(File, " ")
                        AppendToFile(File, " " & L_HeadLine)
                        AppendToFile(File, " " & New String("-"c, Len(L_HeadLine)))
                    End If
                    sum = 0.0
                    For p3 = 1 To p2
                        StrmPos = Suzly(p3).Index2
                        prou = VratProud(StrmPos)
                        ' Flag 8 adds only the unit column to the row.
                        WriteProud(File, 8, prou)
                        sum = sum + prou.R
                    Next p3
                    stmpU = Space(Len(L_HeadLine))
                    ' The label ends just before the two node columns, and the sum fills the last
                    ' 16 characters, under the value column.
                    Mid(stmpU, Len(L_HeadLine) - 16 - 2 * (L_NLen + 1)) = Msg(2212, -1) & ":"
                    Mid(stmpU, Len(L_HeadLine) - 16 + 1) = NUMtoSTR(sum, "##########0.####")
                    If L_Save Then
                        AppendToFile(File, " " & Space(Len(L_HeadLine) - 16) & New String("-"c, 16))
                        AppendToFile(File, " " & stmpU)
                        AppendToFile(File, " ")
                    End If

                    ' Walks the sorted list and prints, under a sub-heading, each run of streams
                    ' whose source is 0 or is itself outflow-only. The inner loop moves p3 over
                    ' the run and then steps one back, so the outer increment lands on the first
                    ' stream after it. Example: keys 0, 0, 4 with uzly2(4) = 3 print the two 0
                    ' streams, p3 returns to 2, and key 4 is skipped.
                    p3 = 0
                    While p3 < p2
                        p3 = p3 + 1
                        p4 = Suzly(p3).Uzel
                        u1 = p4
                        '-----Begin part of routine stop when all branch is processed
                        If (p4 = 0 Or uzly2(p4) = 2) Then
                            If L_Save Then AppendToFile(File, " " & Msg(2216, -1) & ":")
                            StrmPos = Suzly(p3).Index2
                            prou = VratProud(StrmPos)
                            While p4 = u1
                                WriteProud(File, 8, prou)
                                p3 = p3 + 1
                                If p3 > p2 Then Exit While
                                StrmPos = Suzly(p3).Index2
                                prou = VratProud(StrmPos)
                                p4 = Suzly(p3).Uzel
                            End While
                            p3 = p3 - 1
                        End If
                        '-----End part of routine stop when all branch is processed
                    End While
                    If L_Save Then
                        AppendToFile(File, " ")
                    End If
                ' Mirror of Case 1 for a node that only sends streams, keyed by their destination.
                Case 2
                    chyb = 1
                    p2 = 0
                    p1 = 0
                    For p3 = 1 To BDT.Strm.n
                        If BDT.EnS(p3) = 0 Then
                            p1 = p1 + 1
                            If ZUzlu(p1) = i Then
                                p2 = p2 + 1
                                Suzly(p2).Index = p1
                                Suzly(p2).Index2 = p3
                                Suzly(p2).Uzel = DoUzlu(p1)
                            End If
                        End If
                    Next p3
                    Call SortUzelIndex(1, p2, Suzly)
                    If L_Save Then
                        AppendToFile(File, " " &
                                     Msg(50, -1) & " [ " & uzly(i) & " ] " & Msg(2215, -1) & ":")
                        AppendToFile(File, " ")
                        AppendToFile(File, " " & L_HeadLine)
                        AppendToFile(File, " " & New String("-"c, Len(L_HeadLine)))
                    End If
                    sum = 0.0
                    For p3 = 1 To p2
                        StrmPos = Suzly(p3).Index2
                        prou = VratProud(StrmPos)
                        WriteProud(File, 8, prou)
                        sum = sum + prou.R
                    Next p3
                    stmpU = Space(Len(L_HeadLine))
                    Mid(stmpU, Len(L_HeadLine) - 16 - 2 * (L_NLen + 1)) = Msg(2213, -1) & ":"
                    Mid(stmpU, Len(L_HeadLine) - 16 + 1) = NUMtoSTR(sum, "##########0.####")
                    If L_Save Then
                        AppendToFile(File, " " & Space(Len(L_HeadLine) - 16) & New String("-"c, 16))
                        AppendToFile(File, " " & stmpU)
                        AppendToFile(File, " ")
                    End If
                    p3 = 0
                    While p3 < p2
                        p3 = p3 + 1
                        p4 = Suzly(p3).Uzel
                        u1 = p4
                        '-----Begin part of routine stop when all branch is processed
                        If (p4 = 0 Or uzly2(p4) = 1) Then
                            If L_Save Then AppendToFile(File, " " & Msg(2216, -1) & ":")
                            StrmPos = Suzly(p3).Index2
                            prou = VratProud(StrmPos)
                            While p4 = u1
                                WriteProud(File, 8, prou)
                                p3 = p3 + 1
                                If p3 > p2 Then Exit While
                                StrmPos = Suzly(p3).Index2
                                prou = VratProud(StrmPos)
                                p4 = Suzly(p3).Uzel
                            End While
                            p3 = p3 - 1
                        End If
                        '-----End part of routine stop when all branch is processed
                    End While
                    If L_Save Then
                        AppendToFile(File, " ")
                    End If
                Case Else
            End Select
        Next i
        ' chyb is an Integer used as a flag; any nonzero value counts as True.
        If chyb Then
            snode = 0
            For strm = 1 To BDT.Strm.n
                If BDT.EnS(strm) = 0 Then
                    snode = snode + 1
                    If DoUzlu(snode) > 0 Then
                        ' One-sided ends become 0, which later stages treat as outside the
                        ' balance; a stream that now has equal ends, such as 0 and 0, becomes -9
                        ' and is excluded.
                        If uzly2(DoUzlu(snode)) = 1 Then DoUzlu(snode) = 0
                    End If
                    If ZUzlu(snode) > 0 Then
                        If uzly2(ZUzlu(snode)) = 2 Then ZUzlu(snode) = 0
                    End If
                    If ZUzlu(snode) = DoUzlu(snode) Then
                        ZUzlu(snode) = -9
                        DoUzlu(snode) = -9
                    End If
                End If
            Next strm
            blnChyby = True
        End If
chyba:
        CursorDefault2Current()
        If Err.Number <> 0 Then
            If Not TSK.AutoMode AndAlso Not TSK.DLLMode Then ShowErrorVBW("Topologie", "")
            Return False
        End If
        Return True

    End Function
    '*****************************************************************************
    Public Function EliminatorN(ByVal UZLU As Integer, ByVal DoUzlu() As Integer, ByVal ZUzlu() As Integer, ByRef MakroUzly() As Integer) As Boolean
        ' Merges the nodes joined by unmeasured streams. result holds each enabled stream's R, or
        ' the 9E29 marker when the stream's type starts with ValTP.n. Each pass counts the marked
        ' streams touching each node, takes the first node that has exactly one, and merges the
        ' two ends of that stream. When no node has exactly one, every marked stream still active
        ' is merged in index order. It returns False only after an error.
        On Error GoTo chyba
        CursorWait2Current()
        Dim Uzel, pointer, ElimProud As Integer, strm, i As Integer, result() As Double
        Dim kolik As Integer, NemereneSUzlem() As Integer
        Dim prou As TypProudu
        Dim streamType As String
        ReDim NemereneSUzlem(UZLU)
        ReDim result(BDT.Strm.n)
        kolik = 0
        For strm = 1 To BDT.Strm.n
            If BDT.EnS(strm) = 0 Then
                kolik = kolik + 1
                prou = VratProud(strm)
                result(kolik) = prou.R
                streamType = Left(BDT.Strm.Tp(strm), 1)
                ' Marks the stream as unmeasured; the helper routines recognize unmeasured streams
                ' only by this value.
                If streamType = ValTP.n Then result(kolik) = 9.0E+29

            End If
        Next strm
        ReDim Preserve result(kolik)
        'A) iterace Eliminatoru
        pointer = 1
' Each pass sets both ends of the chosen stream to -9, which removes it from the next count.
Dalsi: 'od tohoto mista se provada vyhledani dalsiho uzluN
        EliminatorN_NemereneSUzlem(UZLU, ZUzlu, DoUzlu, result, NemereneSUzlem)
        EliminatorN_HledaUzelN(UZLU, NemereneSUzlem, Uzel)
        ' Uzel 0 means no node has exactly one unmeasured stream, for example when every remaining
        ' one lies in a loop.
        If Uzel = 0 Then GoTo Konec

        EliminatorN_DopocetProuduN(Uzel, ZUzlu, DoUzlu, result, pointer, ElimProud)

        i = ElimProud
        EliminatorN_EliminaceProudu(i, ZUzlu, DoUzlu, result, MakroUzly)

        GoTo Dalsi
Konec: 'konec iterace Eliminatoru
        'zbytek VYHRAZENYCH proudu eliminuji na konci
        For i = 1 To UBound(result)
            EliminatorN_EliminaceProudu(i, ZUzlu, DoUzlu, result, MakroUzly)
        Next i

chyba:
        CursorDefault2Current()
        If Err.Number <> 0 Then
            If Not TSK.AutoMode AndAlso Not TSK.DLLMode Then ShowErrorVBW("EliminatorN", L_Interrupted & "when eliminating non-measured streams")
            Return False
        End If
        Return True

    End Function
    '*****************************************************************************
    Public Sub EliminatorN_NemereneSUzlem(ByVal UZLU As Integer, ByVal ZUzlu() As Integer, ByVal DoUzlu() As Integer, ByVal result() As Double, ByRef NemereneSUzlem() As Integer)
        ' Counts, for each node, the unmeasured streams ending there, skipping -9 ends. The count
        ' is rebuilt from zero each pass because every merge rewires the stream ends.
        Dim kolik, strm As Integer
        ReDim NemereneSUzlem(UZLU)
        kolik = 0
        For strm = 1 To BDT.Strm.n
            If BDT.EnS(strm) = 0 Then
                kolik = kolik + 1
                If result(kolik) = 9.0E+29 Then
                    If ZUzlu(kolik) <> -9 Then NemereneSUzlem(ZUzlu(kolik)) = NemereneSUzlem(ZUzlu(kolik)) + 1
                    If DoUzlu(kolik) <> -9 Then NemereneSUzlem(DoUzlu(kolik)) = NemereneSUzlem(DoUzlu(kolik)) + 1
                End If
            End If
        Next strm
    End Sub
    '**********************************************************************************
    Public Sub EliminatorN_HledaUzelN(ByVal UZLU As Integer, ByVal NemereneSUzlem() As Integer, ByRef Uzel As Integer)
        ' Returns the lowest node from 1 to UZLU with exactly one unmeasured stream, or 0 if there
        ' is none; index 0 is never chosen.
        Dim i As Integer
        Uzel = 0
        For i = 1 To UZLU
            If NemereneSUzlem(i) = 1 Then
                Uzel = i
                Exit For
            End If
        Next i
    End Sub
    '***********************************************************************************
    Public Sub EliminatorN_DopocetProuduN(ByVal Uzel As Integer, ByVal ZUzlu() As Integer, ByVal DoUzlu() As Integer, ByVal result() As Double, ByRef Pointer As Integer, ByRef ElimProud As Integer)
        ' Puts into ElimProud the enabled-stream position of the unmeasured stream touching Uzel.
        ' Measured streams touching Uzel each advance the counter i, and Pointer comes back as
        ' that count plus Pointer plus 2.
        Dim smer As Integer
        Dim i, strm, kolik As Integer
        i = Pointer + 1
        kolik = 0
        For strm = 1 To BDT.Strm.n
            If BDT.EnS(strm) = 0 Then
                kolik = kolik + 1
                If ZUzlu(kolik) = Uzel Then
                    If result(kolik) = 9.0E+29 Then
                        ElimProud = kolik
                        smer = 1
                    Else
                        i = i + 1
                    End If
                End If
                If DoUzlu(kolik) = Uzel Then
                    If result(kolik) = 9.0E+29 Then
                        ElimProud = kolik
                        smer = -1
                    Else
                        i = i + 1
                    End If
                End If
            End If
        Next strm
        Pointer = i + 1
    End Sub
    '**********************************************************************************
    Public Sub EliminatorN_EliminaceProudu(ByVal i As Integer, ByRef ZUzlu() As Integer, ByRef DoUzlu() As Integer, ByVal result() As Double, ByRef MakroUzly() As Integer)
        ' Merges the two end nodes of unmeasured stream i, if it is still active: the higher index
        ' UZA goes into the lower UZZ. Stream i gets -9 at both ends, Makra adds UZA to UZZ's
        ' chain, and every stream ending at UZA is redirected to UZZ. A stream running between the
        ' two becomes internal and gets -9. Example: with i from 5 to 2, a stream from 5 to 7
        ' becomes 2 to 7, and one from 2 to 5 becomes -9.
        Dim UZA, UZZ, strm, posun As Integer
        If (result(i) = 9.0E+29 And DoUzlu(i) <> -9) Then
            If DoUzlu(i) > ZUzlu(i) Then
                UZA = DoUzlu(i) : UZZ = ZUzlu(i)
            Else
                UZA = ZUzlu(i) : UZZ = DoUzlu(i)
            End If
            DoUzlu(i) = -9
            ZUzlu(i) = -9
            Call Makra(UZZ, UZA, MakroUzly)
            posun = 0
            For strm = 1 To BDT.Strm.n
                If BDT.EnS(strm) = 0 Then
                    posun = posun + 1

                    If DoUzlu(posun) = UZA Then                        'A) uzel vyskytujici se v It
                        If ZUzlu(posun) = UZZ Then                     'A1) uzel vyskytujici se v Jt
                            DoUzlu(posun) = -9
                            ZUzlu(posun) = -9
                        Else                                           'A2) uzel nevyskytujici se v Jt
                            DoUzlu(posun) = UZZ
                        End If
                    ElseIf ZUzlu(posun) = UZA Then                     'B) uzel vyskytujici se v Jt
                        If DoUzlu(posun) = UZZ Then                    'B1) uzel vyskytujici se v It
                            DoUzlu(posun) = -9
                            ZUzlu(posun) = -9
                        Else                                           'B2) uzel nevyskytujici se v It
                            ZUzlu(posun) = UZZ
                        End If
                    End If
                End If
            Next strm

        End If
    End Sub
    '*****************************************************************************
    Public Function ElimFixni(ByVal File As String, ByVal UZLU As Integer, ByVal DoUzlu() As Integer, ByVal ZUzlu() As Integer, ByVal MakroUzly() As Integer, ByVal uzly() As String, ByRef blnSchodek As Boolean, ByRef MNodeList() As String) As Boolean

        ' Checks the streams with zero error. Node arrays and chains are copied first, so
        ' EliminatorF can merge across every stream with nonzero CH without touching the caller's
        ' arrays. Each node still touched by a remaining stream is balanced over those streams. If
        ' all such nodes balance within 1e-6, each gets one of its streams with MErr set to 1.0 in
        ' BDT. Otherwise each unbalanced node is reported with its merged group, its streams and
        ' the difference.
        Dim strm As Integer
        Dim ManyFixed As Boolean
        Dim noznacenych As Integer, i As Integer, j As Integer, vyvaz As Integer
        Dim co As Integer, cn As Integer
        Dim stmpU As String
        Dim MI() As Integer
        Dim sumo As Double, sumn As Double, absumno As Double
        Dim cnt As Integer
        Dim SNO() As Integer
        Dim ZUz2(), DoUz2(), MakU2() As Integer
        Dim prou As TypProudu, MNozUzlu As Integer, sumabs() As Double
        Dim NodeMacroList As String
        On Error GoTo chyba
        CursorWait2Current()
        blnSchodek = False
        ' SNO marks by node which nodes still have an active stream after EliminatorF.
        ReDim SNO(UZLU)
        ReDim MakU2(UZLU)
        ' Explicit copies, so the node arrays of the caller stay untouched.
        ReDim DoUz2(UBound(DoUzlu))
        ReDim ZUz2(UBound(DoUzlu))
        ReDim sumabs(UZLU)
        ReDim MI(UBound(DoUzlu))
        For strm = 1 To UBound(DoUzlu)
            DoUz2(strm) = DoUzlu(strm)
            ZUz2(strm) = ZUzlu(strm)
        Next
        For i = 0 To UZLU
            MakU2(i) = MakroUzly(i)
        Next
        Call EliminatorF(DoUz2, ZUz2, MakU2)
        noznacenych = 0
        For strm = 1 To BDT.Strm.n
            If BDT.EnS(strm) = 0 Then
                noznacenych = noznacenych + 1
                ' Slot 0 may be marked for an external end, but the loops below start at 1 and
                ' never read it.
                If DoUz2(noznacenych) <> -9 Then
                    SNO(DoUz2(noznacenych)) = -1
                    SNO(ZUz2(noznacenych)) = -1
                End If
            End If
        Next strm

        '-----------Begin------vypocte bilancni schodky eliminovaneho systemu
        ManyFixed = False
        For i = 1 To UZLU
            If SNO(i) <> 0 Then
                ManyFixed = True
                sumo = 0.0
                sumn = 0.0
                absumno = 0.0
                j = 0
                ' sumo totals the remaining streams leaving node i and sumn those entering it.
                For co = 1 To BDT.Strm.n
                    If BDT.EnS(co) = 0 Then
                        j = j + 1
                        If ZUz2(j) = i Then
                            prou = VratProud(co)
                            sumo = sumo + prou.R
                        End If
                        If DoUz2(j) = i Then
                            prou = VratProud(co)
                            sumn = sumn + prou.R
                        End If
                    End If
                Next co
                absumno = System.Math.Abs(sumo - sumn)
                ' Differences up to 1e-6 count as balanced.
                If absumno > 0.000001 Then
                    vyvaz = 1
                    sumabs(i) = absumno
                Else
                    sumabs(i) = 0
                End If
            End If
        Next i
        '---------konec---------vypocte bilancni schodky eliminovaneho systemu
        If ManyFixed = True Then
            ' No marked node has a difference, so nothing is reported; instead each node gets an
            ' error value on one stream.
            If vyvaz = 0 Then
                For i = 1 To UZLU 'vypis vsech FIXED uzlu, bez vypoctu schodku
                    If SNO(i) <> 0 Then
                        ' MNozUzlu returns the number of nodes in the group; only groups with more
                        ' than one node go into MNodeList.
                        NodeMacroList = GetMacroNode(i, MakU2, uzly, MNozUzlu)
                        If MNozUzlu > 1 Then
                            cn = UBound(MNodeList) + 1
                            ReDim Preserve MNodeList(cn)
                            MNodeList(cn) = NodeMacroList
                        End If
                        cnt = 0
                        For co = 1 To BDT.Strm.n
                            If BDT.EnS(co) = 0 Then
                                cnt = cnt + 1
                                If ZUz2(cnt) = i Or DoUz2(cnt) = i Then
                                    ' MI marks streams that already received an error, so two
                                    ' nodes sharing a stream each take a different one; Exit For
                                    ' limits it to one stream per node.
                                    If MI(cnt) = 0 Then
                                        MI(cnt) = -1
                                        ' BDT is indexed by stream number co here, not by the
                                        ' enabled-stream position cnt; SuspImbalances and
                                        ' FindFixImbalances restore BDT from their snapshot
                                        ' afterwards.
                                        BDT.Strm.MErr(co) = 1.0
                                        Exit For
                                    End If
                                End If
                            End If
                        Next co
                    End If
                Next i
            Else
                For i = 1 To UZLU
                    ' Only nodes with a nonzero difference are reported.
                    If SNO(i) <> 0 And IsNonZero(sumabs(i)) Then
                        vyvaz = 1
                        NodeMacroList = GetMacroNode(i, MakU2, uzly, MNozUzlu)
                        If MNozUzlu > 1 Then
                            cn = UBound(MNodeList) + 1
                            ReDim Preserve MNodeList(cn)
                            MNodeList(cn) = NodeMacroList
                        End If
                        If L_Save Then
                            If MNozUzlu = 1 Then
                                AppendToFile(File, " " & Msg(50, -1))
                            Else
                                AppendToFile(File, " " & Msg(51, -1))
                            End If
                            AppendToFile(File, "   " & NodeMacroList)
                            AppendToFile(File, " " & Msg(2217, -1) & ":")
                            AppendToFile(File, " ")
                            AppendToFile(File, " " & L_HeadLine)
                            AppendToFile(File, " " & New String("-"c, Len(L_HeadLine)))
                        End If
                        cnt = 0
                        For co = 1 To BDT.Strm.n
                            If BDT.EnS(co) = 0 Then
                                cnt = cnt + 1
                                If ZUz2(cnt) = i Or DoUz2(cnt) = i Then
                                    prou = VratProud(co)
                                    WriteProud(File, 8, prou)
                                End If
                            End If
                        Next co
                        stmpU = Space(Len(L_HeadLine))
                        Mid(stmpU, Len(L_HeadLine) - 16 - 2 * (L_NLen + 1)) = Msg(2218, -1) & ":"
                        ' sumabs holds the absolute difference, so the printed value is never
                        ' negative.
                        Mid(stmpU, Len(L_HeadLine) - 16 + 1) = NUMtoSTR(sumabs(i), "##########0.####")
                        If L_Save Then
                            AppendToFile(File, " " & Space(Len(L_HeadLine) - 16) & New String("-"c, 16))
                            AppendToFile(File, " " & stmpU)
                            AppendToFile(File, " ")
                        End If
                        ' Any reported node makes the function report an imbalance to its caller.
                        blnSchodek = True
                    End If
                Next i
            End If
        End If
chyba:
        CursorDefault2Current()
        If Err.Number <> 0 Then
            If Not TSK.AutoMode AndAlso Not TSK.DLLMode Then ShowErrorVBW("ElimFixni", L_Interrupted & "when checking fixed streams")
            Return False
        End If
        Return True

    End Function
    '*****************************************************************************

    Public Sub EliminatorF(ByRef DoUzlu() As Integer, ByRef ZUzlu() As Integer, ByRef MakroUzly() As Integer)
        ' Uses the same merge as EliminatorN_EliminaceProudu, but for each active stream whose CH
        ' from VratProud is above zero, taken in BDT order. Afterwards only streams with zero CH
        ' are active, and each joins merged groups. temp is reassigned on every iteration, so
        ' nothing carries over between calls.
        Static temp As TypProudu
        Dim i As Integer
        Dim strm As Integer, posun As Integer
        Dim UZA As Integer, UZZ As Integer, j As Integer

        strm = 0
        For i = 1 To BDT.Strm.n
            If BDT.EnS(i) = 0 Then
                strm = strm + 1
                temp = VratProud(i)
                If IsGTZero(temp.CH) And DoUzlu(strm) <> -9 Then
                    If DoUzlu(strm) > ZUzlu(strm) Then
                        UZA = DoUzlu(strm) : UZZ = ZUzlu(strm)
                    Else
                        UZA = ZUzlu(strm) : UZZ = DoUzlu(strm)
                    End If
                    DoUzlu(strm) = -9
                    ZUzlu(strm) = -9
                    Call Makra(UZZ, UZA, MakroUzly)
                    posun = 0
                    For j = 1 To BDT.Strm.n
                        If BDT.EnS(j) = 0 Then
                            posun = posun + 1
                            If DoUzlu(posun) = UZA Then
                                If ZUzlu(posun) = UZZ Then
                                    DoUzlu(posun) = -9
                                    ZUzlu(posun) = -9
                                Else
                                    DoUzlu(posun) = UZZ
                                End If
                            ElseIf ZUzlu(posun) = UZA Then
                                If DoUzlu(posun) = UZZ Then
                                    DoUzlu(posun) = -9
                                    ZUzlu(posun) = -9
                                Else
                                    ZUzlu(posun) = UZZ
                                End If
                            End If
                        End If
                    Next j
                End If
            End If
        Next i
    End Sub
    '*****************************************************************************
    Public Function KonecnaUprava(ByVal UZLU As Integer, ByRef ZUzlu() As Integer, ByRef DoUzlu() As Integer, ByRef MERENYCH As Integer, ByRef OPRAVITELNYCH As Integer, ByRef ROVNIC As Integer, ByRef Seznam() As Integer, ByRef Index() As Integer, ByRef Index2() As Integer) As Boolean
        '1) mereny uzel neni obsazen v makru - odstraneni symbolu Z" "Do" pri eliminaci vsech symbolu "-9"
        '2) mereny uzel je obsazen v makru a alespon jeden element makra je k bilanci vyuzit
        '3) mereny uzel je obsazen v makru a zadny element makra neni k bilanci vyuzit - pozustane v Seznamu uzlu a odpovidajici proud je zaradován jako OPRAVITELNY
        Dim CH() As Double, k As Integer
        ' Prepares the index lists for BilancniSchodky. Index(k) holds the enabled-stream position
        ' and Index2(k) the BDT stream number; the two are always swapped together. Streams with
        ' an active from node move to the front, and MERENYCH becomes their count. Within those,
        ' streams with nonzero CH come first, and OPRAVITELNYCH is their count. Node indexes are
        ' then renumbered to their position in the sorted list Seznam.
        Dim k1 As Integer, k2 As Integer, snode As Integer, strm As Integer
        Dim poz1 As Integer, poz2 As Integer
        Static prou As TypProudu
        On Error GoTo chyba
        CursorWait2Current()
        ReDim CH(BDT.Strm.n)
        snode = 0
        For strm = 1 To BDT.Strm.n
            If BDT.EnS(strm) = 0 Then
                snode = snode + 1
                prou = VratProud(strm)
                CH(snode) = prou.CH
                Index(snode) = snode
                Index2(snode) = strm
            End If
        Next strm
        ' No enabled streams: returns False, and the caller stops.
        If snode = 0 Then Return False
        ReDim Preserve CH(snode)
        ReDim Preserve Index(snode)
        ReDim Preserve Index2(snode)
        MERENYCH = snode
        ROVNIC = 0

        'USPORADANI MERENYCH PROUDU PODLE ROSTOUCI CHYBY - POUTE PRO SESTAVENI RIDICI TABULKY
        'VYHLEDANI A SEPRANI PROUDU S CHYBOU RUZNOU OD NULY
        k1 = 1 : k2 = MERENYCH
        ' Two-pointer partition: k1 looks from the left for a stream with -9, k2 from the right
        ' for an active one, and the pair is swapped. Example: from-node values 3, -9, 4, -9, 5
        ' become 3, 5, 4, -9, -9, and MERENYCH becomes 3.
        Do
            poz1 = 0 : poz2 = 0
            Do
                If ZUzlu(Index(k1)) = -9 Then
                    poz1 = k1
                    Exit Do
                Else
                    k1 = k1 + 1
                    If k1 >= k2 Then Exit Do
                End If
            Loop
            Do
                If ZUzlu(Index(k2)) <> -9 Then
                    poz2 = k2
                    Exit Do
                Else
                    k2 = k2 - 1
                    If k2 <= k1 Then Exit Do
                End If
            Loop
            If poz1 > 0 And poz2 > 0 Then
                Swap(Index(poz1), Index(poz2))
                Swap(Index2(poz1), Index2(poz2))
            Else
                Exit Do
            End If
        Loop
        'hranice merenych proudu - delka reseni
        For k = 1 To MERENYCH
            ' MERENYCH is cut at the first excluded stream, so only the active streams at the
            ' front are used.
            If ZUzlu(Index(k)) = -9 Then MERENYCH = k - 1 : Exit For
        Next k
        'USPORADANI MERENYCH PROUDU S CHYBOU = 0
        k1 = 1 : k2 = MERENYCH
        ' Same partition as above, but restricted to the first MERENYCH entries: entries with
        ' nonzero CH move ahead of those with zero CH.
        Do
            poz1 = 0 : poz2 = 0
            Do
                If IsEQZero(CH(Index(k1))) Then
                    poz1 = k1
                    Exit Do
                Else
                    k1 = k1 + 1
                    If k1 >= k2 Then Exit Do
                End If
            Loop
            Do
                If IsNonZero(CH(Index(k2))) Then
                    poz2 = k2
                    Exit Do
                Else
                    k2 = k2 - 1
                    If k2 <= k1 Then Exit Do
                End If
            Loop
            If poz1 > 0 And poz2 > 0 Then
                Swap(Index(poz1), Index(poz2))
                Swap(Index2(poz1), Index2(poz2))
            Else
                Exit Do
            End If
        Loop
        OPRAVITELNYCH = MERENYCH
        For k = 1 To MERENYCH
            ' OPRAVITELNYCH counts the leading streams with nonzero error.
            If IsEQZero(CH(Index(k))) Then OPRAVITELNYCH = k - 1 : Exit For
        Next k

        For k = 1 To MERENYCH
            ' 0 ends become -9 so that external ends get no equation.
            If ZUzlu(Index(k)) = 0 Then ZUzlu(Index(k)) = -9
            If DoUzlu(Index(k)) = 0 Then DoUzlu(Index(k)) = -9
        Next k
        For k = 1 To MERENYCH
            ' Collects the distinct node numbers still used into the sorted Seznam, with ROVNIC as
            ' their count; Seznam must have room for every node, which UzelPoradi(UZLU) provides.
            If ZUzlu(Index(k)) <> -9 Then ZaradCislo(ZUzlu(Index(k)), ROVNIC, Seznam)
            If DoUzlu(Index(k)) <> -9 Then ZaradCislo(DoUzlu(Index(k)), ROVNIC, Seznam)
        Next k
        For k = 1 To MERENYCH
            ' Replaces each node index with its position in Seznam, so BilancniSchodky works with
            ' equations 1..ROVNIC, and Seznam(i) gives back the original node.
            If ZUzlu(Index(k)) <> -9 Then ZUzlu(Index(k)) = SeekCislo(1, ROVNIC, Seznam, ZUzlu(Index(k)))
            If DoUzlu(Index(k)) <> -9 Then DoUzlu(Index(k)) = SeekCislo(1, ROVNIC, Seznam, DoUzlu(Index(k)))
        Next k
chyba:
        CursorDefault2Current()
        If Err.Number <> 0 Then
            If Not TSK.AutoMode AndAlso Not TSK.DLLMode Then ShowErrorVBW("KonecnaUprava", L_Interrupted & "when preparing data for mass balance")
            Return False
        End If
        Return True


    End Function
    '*****************************************************************************
    Public Function BilancniSchodky(ByVal File As String, ByVal MERENYCH As Integer, ByVal OPRAVITELNYCH As Integer, ByVal Index() As Integer, ByVal Index2() As Integer, ByVal ZUzlu() As Integer, ByVal DoUzlu() As Integer, ByVal MakroUzly() As Integer, ByVal uzly() As String, ByVal ROVNIC As Integer, ByVal Seznam() As Integer, ByRef blnSchodek As Boolean, ByRef MNodeList() As String) As Boolean
        ' Tests each equation node whose CH total over its touching streams is nonzero. sgi sums R
        ' of entering streams, sgn of leaving ones, and the difference divided by the square root
        ' of that CH total is flagged when it reaches 1.96. Example: in 100, out 90, CH total 16
        ' gives 10 / 4 = 2.5, flagged; out 94 gives 1.5, not flagged. Streams with &PZ in their ID
        ' count in the sums but are not listed.
        Dim absumsgn As Double, sgi As Double, sgn As Double, zprav, i, k, d, iproudu As Integer, puvodnicislo As String
        Dim pocet1, pocet2 As Integer
        Static prou As TypProudu
        Dim DifCoeff As Double, DiffPerc As Double, mnozuz As Integer
        Dim odchylka As Boolean
        Dim strp As String
        Dim Dvody() As Double, Dvstupy() As Double, Abody() As Double
        CursorWait2Current()
        On Error GoTo chyba
        blnSchodek = False
        ReDim Dvody(ROVNIC)
        ReDim Abody(ROVNIC)
        ReDim Dvstupy(ROVNIC)
        For k = 1 To MERENYCH
            prou = VratProud(Index2(k))
            If ZUzlu(Index(k)) > 0 Then
                Dvody(ZUzlu(Index(k))) = Dvody(ZUzlu(Index(k))) - prou.R
                Abody(ZUzlu(Index(k))) = Abody(ZUzlu(Index(k))) + Math.Abs(prou.R)      'abs
                ' Dvstupy adds CH of every stream touching the node, on both sides; a node whose
                ' total is zero is not tested below.
                Dvstupy(ZUzlu(Index(k))) = Dvstupy(ZUzlu(Index(k))) + prou.CH
            End If
            If DoUzlu(Index(k)) > 0 Then
                Dvody(DoUzlu(Index(k))) = Dvody(DoUzlu(Index(k))) + prou.R
                Abody(DoUzlu(Index(k))) = Abody(DoUzlu(Index(k))) + Math.Abs(prou.R)    'abs
                Dvstupy(DoUzlu(Index(k))) = Dvstupy(DoUzlu(Index(k))) + prou.CH
            End If
        Next k
        For i = 1 To ROVNIC
            If IsNonZero(Dvstupy(i)) Then
                sgi = 0.0 : pocet1 = 0
                For k = 1 To MERENYCH
                    If DoUzlu(Index(k)) = i Then
                        iproudu = Index2(k)
                        prou = VratProud(iproudu)
                        sgi = sgi + prou.R
                        ' pocet1 counts only the listable entering streams, those without &PZ in
                        ' their ID; it decides whether a table or a message is printed.
                        If InStr(prou.ID, "&PZ") = 0 Then pocet1 = pocet1 + 1
                    End If
                Next k
                sgn = 0.0 : pocet2 = 0
                For k = 1 To MERENYCH
                    If ZUzlu(Index(k)) = i Then
                        iproudu = Index2(k)
                        prou = VratProud(iproudu)
                        sgn = sgn + prou.R
                        If InStr(prou.ID, "&PZ") = 0 Then pocet2 = pocet2 + 1
                    End If
                Next k
                ' DifCoeff = sgi - sgn, and DiffPerc is that difference as a percentage of the
                ' mean absolute flow.
                VypoctiRozdil(sgi, sgn, DifCoeff, DiffPerc)

                zprav = 1
                ' Dvstupy(i) is nonzero here, so there is no division by zero; Abs guards the
                ' square root.
                absumsgn = Math.Abs(DifCoeff) / Math.Sqrt(Math.Abs(Dvstupy(i)))
                odchylka = absumsgn >= 1.96
                ' The group list is added to MNodeList for every tested node with more than one
                ' node in its group, whether or not it is flagged.
                puvodnicislo = GetMacroNode(Seznam(i), MakroUzly, uzly, mnozuz)
                If mnozuz > 1 Then
                    d = UBound(MNodeList) + 1
                    ReDim Preserve MNodeList(d)
                    MNodeList(d) = puvodnicislo
                End If
                If odchylka Then
                    If L_Save Then
                        If mnozuz = 1 Then
                            AppendToFile(File, " " & UCase(Msg(50, -1) & ":"))
                        Else
                            AppendToFile(File, " " & UCase(Msg(51, -1) & ":"))
                        End If

                        AppendToFile(File, "   " & puvodnicislo)
                        AppendToFile(File, " ")
                        AppendToFile(File, " " & UCase(Msg(2220, -1) & ":"))
                    End If
                    ' A flagged node with no listable entering streams gets a message instead of a
                    ' table.
                    If pocet1 = 0 Then
                        If L_Save Then
                            AppendToFile(File, " " & Msg(2074, -1))
                            AppendToFile(File, " ")
                        End If
                    Else
                        If L_Save Then
                            AppendToFile(File, " " & L_HeadLine2)
                            AppendToFile(File, " " & New String("-"c, Len(L_HeadLine2)))
                        End If
                        For k = 1 To MERENYCH
                            If DoUzlu(Index(k)) = i Then
                                iproudu = Index2(k)
                                prou = VratProud(iproudu)
                                If InStr(prou.ID, "&PZ") = 0 Then
                                    ' Flags 11 convert CH back into an error value and print it,
                                    ' plus the unit.
                                    WriteProud(File, 11, prou)
                                End If
                            End If
                        Next k
                        strp = Space(Len(L_HeadLine2))
                        ' Positions are counted back from the end of L_HeadLine2: the label sits
                        ' before the node columns and the sum before the last 16-character error
                        ' column.
                        Mid(strp, Len(L_HeadLine2) - 2 * (16 + L_NLen + 2) + 1) = Msg(2212, -1) & ":"
                        Mid(strp, Len(L_HeadLine2) - 32 + 0) = NUMtoSTR(sgi, "##########0.####")
                        If L_Save Then
                            AppendToFile(File, " " & Space(Len(L_HeadLine) - 16) & New String("-"c, 16))
                            AppendToFile(File, " " & strp)
                            AppendToFile(File, " ")
                        End If
                    End If
                    If L_Save Then
                        AppendToFile(File, " " & UCase(Msg(2221, -1) & ":"))
                    End If
                    If pocet2 = 0 Then
                        If L_Save Then
                            AppendToFile(File, " " & Msg(2074, -1))
                            AppendToFile(File, " ")
                        End If
                    Else
                        If L_Save Then
                            AppendToFile(File, " " & L_HeadLine2)
                            AppendToFile(File, " " & New String("-"c, Len(L_HeadLine2)))
                        End If
                        For k = 1 To MERENYCH
                            If ZUzlu(Index(k)) = i Then
                                iproudu = Index2(k)
                                prou = VratProud(iproudu)
                                If InStr(prou.ID, "&PZ") = 0 Then
                                    WriteProud(File, 11, prou)
                                End If
                            End If
                        Next k
                        strp = Space(Len(L_HeadLine2))
                        Mid(strp, Len(L_HeadLine2) - 2 * (16 + L_NLen + 2) + 1) = Msg(2213, -1) & ":"
                        Mid(strp, Len(L_HeadLine2) - 32 + 0) = NUMtoSTR(sgn, "##########0.####")
                        If L_Save Then
                            AppendToFile(File, " " & Space(Len(L_HeadLine) - 16) & New String("-"c, 16))
                            AppendToFile(File, " " & strp)
                        End If
                    End If
                    If pocet1 > 0 Or pocet2 > 0 Then
                        strp = Space(Len(L_HeadLine2))
                        Mid(strp, Len(L_HeadLine2) - 2 * (16 + L_NLen + 2) + 1) = Msg(2218, -1) & ":"
                        Mid(strp, Len(L_HeadLine2) - 32 + 0) = NUMtoSTR(DifCoeff, "##########0.####")
                        ' The percentage goes into the last 16 characters, trimmed and in
                        ' parentheses.
                        Mid(strp, Len(L_HeadLine2) - 16 + 1) = "(" & Trim(NUMtoSTR(DiffPerc, "#############0.#")) & "%)"
                        If L_Save Then
                            AppendToFile(File, " ")
                            AppendToFile(File, " " & strp)
                        End If
                        strp = Space(Len(L_HeadLine2))
                        Mid(strp, Len(L_HeadLine2) - 2 * (16 + L_NLen + 2) + 1) = Msg(2214, -1) & ":"
                        Mid(strp, Len(L_HeadLine2) - 32 + 1) = NUMtoSTR(absumsgn, "#########0.####")
                        If L_Save Then
                            AppendToFile(File, " " & strp)
                            AppendToFile(File, " ")
                        End If
                    End If
                    ' Any flagged node makes the function report an imbalance.
                    blnSchodek = True
                End If
            End If
        Next i
        blnSchodek = blnSchodek And zprav <> 0

chyba:
        CursorDefault2Current()
        If Err.Number <> 0 Then
            If Not TSK.AutoMode AndAlso Not TSK.DLLMode Then ShowErrorVBW("BilancniSchodky", L_Interrupted & "when analyzing node imabalances")
            Return False
        End If
        Return True
    End Function
    '*****************************************************************************
    Public Sub Makra(ByVal StabUzel As Integer, ByVal VypustUzel As Integer, ByRef MakroUzly() As Integer)
        ' MakroUzly is a linked list per merged group: MakroUzly(n) is the next node in the chain,
        ' or -1 at its end. Walks from StabUzel to the end of its chain and links VypustUzel
        ' there. VypustUzel keeps its own successor, so its whole chain joins the group. Example:
        ' with 2 to 5 to -1, merging 8 into 2 sets MakroUzly(5) = 8.
        Dim newstab, jmenovat As Integer
        newstab = StabUzel
        Do
            jmenovat = MakroUzly(newstab)
            If jmenovat >= 0 Then
                newstab = jmenovat
            Else
                Exit Do
            End If
        Loop
        MakroUzly(newstab) = VypustUzel
    End Sub
    '*****************************************************************************
    Public Function StabZasobniky(ByVal UZLU As Integer, ByVal PROUDU As Integer, ByVal STAVU As Integer, ByVal DoUzlu() As Integer, ByVal ZUzlu() As Integer) As Boolean
        ' Collects the distinct to nodes of positions PROUDU + 1 to PROUDU + STAVU. For each such
        ' node it counts leaving and entering enabled streams and sums R out minus R in. A node
        ' with exactly one stream each way whose sum is within 0.0001 of zero has both streams set
        ' to -9. The arrays are ByVal references, so this happens in the caller's arrays.
        On Error GoTo chyba
        Dim Zasobniky(UZLU) As Integer, ZCislo As Integer, cntD As Integer
        Dim Prouu As TypProudu, ii As Integer, i As Integer
        Dim Z1(), Z2(), ZPoz1(), ZPoz2() As Integer
        Dim Zsum() As Double
        '--------vyhledani vsech do zasobniku
        ZCislo = 0

        For ii = PROUDU + 1 To PROUDU + STAVU
            If DoUzlu(ii) <> -9 Then Call ZaradCislo(DoUzlu(ii), ZCislo, Zasobniky)
        Next ii
        If ZCislo = 0 Then Return True
        ReDim Z1(ZCislo), Z2(ZCislo), ZPoz1(ZCislo), ZPoz2(ZCislo), Zsum(ZCislo)
        cntD = 0
        For i = 1 To BDT.Strm.n
            If BDT.EnS(i) = 0 Then
                cntD = cntD + 1
                Prouu = VratProud(i)
                ' SeekCislo gives a positive slot only when the node is in the list; other nodes
                ' are ignored.
                ii = SeekCislo(1, ZCislo, Zasobniky, ZUzlu(cntD))
                If ii > 0 Then
                    Z2(ii) = Z2(ii) + 1
                    ZPoz2(ii) = cntD
                    Zsum(ii) = Zsum(ii) + Prouu.R
                End If
                ii = SeekCislo(1, ZCislo, Zasobniky, DoUzlu(cntD))
                If ii > 0 Then
                    Z1(ii) = Z1(ii) + 1
                    ZPoz1(ii) = cntD
                    Zsum(ii) = Zsum(ii) + Prouu.R * (-1.0#)
                End If
            End If
        Next i
        For i = 1 To ZCislo
            If Z1(i) = 1 And Z2(i) = 1 Then
                If Math.Abs(Zsum(i)) < 0.0001 Then
                    cntD = ZPoz2(i)
                    DoUzlu(cntD) = -9
                    ZUzlu(cntD) = -9
                    cntD = ZPoz1(i)
                    DoUzlu(cntD) = -9
                    ZUzlu(cntD) = -9
                End If
            End If
        Next i
chyba:
        CursorDefault2Current()
        If Err.Number <> 0 Then
            If Not TSK.AutoMode AndAlso Not TSK.DLLMode Then ShowErrorVBW("StabZasobniky", L_Interrupted & "when preparing data for mass balance")
            Return False
        End If
        Return True

    End Function
    '*****************************************************************************


    Public Sub VypoctiRozdil(ByVal pSumIn As Double, ByVal pSumOut As Double, ByRef pDif As Double, ByRef pDelta As Double)
        'pSumIn - vstupni tok
        'pSumOut - vystupni tok
        'pDif - absolutni rozdil <pSumIn - pSumOut>
        'pDelta - relativni rozdil procento (%)
        pDif = pSumIn - pSumOut
        ' Example: in 110, out 90 gives pDif 20 and a mean of 100, so pDelta = 20 %. When both
        ' sums are zero, pDelta is 0 instead of a division by zero.
        pDelta = (Math.Abs(pSumIn) + Math.Abs(pSumOut)) / 2.0#
        If pDelta <> 0.0 Then
            pDelta = pDif / pDelta * 100.0#
        Else
            pDelta = 0.0#
        End If
    End Sub

    ''' <summary>
    ''' Builds the bracketed, comma-separated names of the group starting at Uzel by following
    ''' MakroUzly until -1, and returns the count in PocetUzlu. PocNaRadek sets the names per line:
    ''' with L_NLen = 10 it is 82 \ 12 = 6, so a line break with a four-space indent comes before
    ''' the 6th, 12th and later names.
    ''' </summary>
    Public Function GetMacroNode(ByVal Uzel As Integer, ByRef MakroUzly() As Integer, ByRef uzly() As String, ByRef PocetUzlu As Integer) As String
        Dim newstab As Integer, NodeMacroList As String, PocNaRadek As Integer
        PocNaRadek = 82 \ (L_NLen + 2)
        NodeMacroList = uzly(Uzel)
        PocetUzlu = 1
        newstab = MakroUzly(Uzel)
        Do
            If newstab <> -1 Then
                PocetUzlu = PocetUzlu + 1
                NodeMacroList = NodeMacroList & ", "
                If PocetUzlu Mod PocNaRadek = 0 Then NodeMacroList = NodeMacroList & vbCrLf & Space(4)
                NodeMacroList = NodeMacroList & uzly(newstab)
                newstab = MakroUzly(newstab)
            Else
                Exit Do
            End If
        Loop
        GetMacroNode = "[ " & NodeMacroList & " ]"
    End Function

    ''' <summary>
    ''' For each enabled stock stream (StS = 1) whose ID lacks &amp;PZ, looks for a companion stream
    ''' with &amp;PZ added to that ID. If one exists, its inlet and outlet values are subtracted
    ''' from the stock stream, and its values and errors are zeroed. When FlowBas differs from
    ''' BDT.BalBas, a second pass runs between two SwapVirtValues calls and sets FlowBas to BalBas.
    ''' </summary>
    Public Sub VypoctiZmenuZasob()
        ' Without stock streams there is nothing to net.
        If BDT.nStS = 0 Then Exit Sub
        Dim StockDOSP As Integer, StockPOS As Integer, StockNEG As Integer, Poz As Boolean
        Dim inVPos, outVPos, errabs, relerr, factor As Double

        For StockPOS = 1 To BDT.Strm.n
            If BDT.EnS(StockPOS) = 0 _
                And BDT.StS(StockPOS) = 1 Then
                StockDOSP = BDT.FlowBas(StockPOS)
                'vstup
                Dim j As Integer = InStr(BDT.Strm.ID(StockPOS), "&PZ")
                StockNEG = 0
                ' A stream whose ID already holds &PZ is itself a companion and is never netted.
                If j = 0 Then StockNEG = GetVarPos("M", BDT.Strm.ID(StockPOS) & "&PZ", "")
                If StockNEG > 0 Then
                    Poz = False
                    Do
                        If Poz Then
                            SwapVirtValues()
                            factor = uFactM
                        Else
                            factor = GetStreamFact("M", StockPOS, "")
                        End If
                        inVPos = BDT.Strm.InV(StockPOS) - BDT.Strm.InV(StockNEG)
                        outVPos = BDT.Strm.OutV(StockPOS) - BDT.Strm.OutV(StockNEG)
                        errabs = BDT.Strm.AbsErr(StockPOS)
                        relerr = BDT.Strm.MErr(StockPOS)
                        If Not Poz Then
                            BDT.Strm.InV(StockPOS) = inVPos
                            BDT.Strm.OutV(StockPOS) = outVPos
                            BDT.Strm.MErr(StockPOS) = relerr
                            BDT.Strm.AbsErr(StockPOS) = errabs
                            BDT.FlowBas(StockPOS) = StockDOSP
                            ' Zeroing makes the companion add nothing to later sums, while the net
                            ' value stays on the stock stream.
                            BDT.Strm.InV(StockNEG) = 0.0#
                            BDT.Strm.OutV(StockNEG) = 0.0#
                            BDT.Strm.MErr(StockNEG) = 0.0#
                            BDT.Strm.AbsErr(StockNEG) = 0.0#
                            BDT.FlowBas(StockNEG) = StockDOSP
                        Else
                            If BDT.FlowBas(StockPOS) <> BDT.BalBas Then
                                BDT.Strm.InV(StockPOS) = inVPos
                                BDT.Strm.OutV(StockPOS) = outVPos
                                BDT.Strm.MErr(StockPOS) = relerr
                                BDT.Strm.AbsErr(StockPOS) = errabs
                                BDT.FlowBas(StockPOS) = BDT.BalBas
                                BDT.Strm.InV(StockNEG) = 0.0#
                                BDT.Strm.OutV(StockNEG) = 0.0#
                                BDT.Strm.MErr(StockNEG) = 0.0#
                                BDT.Strm.AbsErr(StockNEG) = 0.0#
                                BDT.FlowBas(StockNEG) = StockDOSP
                            End If
                        End If
                        If Poz Then
                            SwapVirtValues()
                            Exit Do 'it is a default one time through loop
                        Else
                            If BDT.FlowBas(StockPOS) <> BDT.BalBas Then
                                Poz = True
                            Else
                                Exit Do 'it is a default one time through loop
                            End If
                        End If 'if poz
                    Loop 'inner do
                End If
            End If
        Next StockPOS

    End Sub
    '*****************************************************************************
    Public Function VratProud(ByVal StrmPos As Integer) As TypProudu
        ' Builds the stream record for BDT stream StrmPos. Values and errors are divided by
        ' GetStreamFact("MF") times BDT.StockFact, and CH = (relative error / 1.96)^2. Example:
        ' MErr 0.392 with factor 1 gives 0.2 and CH 0.04. When FlowBas differs from BalBas, a
        ' second pass between SwapVirtValues calls uses uFactMF and overwrites R, CH and the unit
        ' with values on the BalBas basis.
        Dim DOSP As Integer, Poz As Boolean
        Dim factor, inVPos, outVPos, errabs, relerr As Double
        Dim Prou As TypProudu
        Prou = Nothing
        Prou.ID = BDT.Strm.ID(StrmPos)

        Prou.O = BDT.Node.ID(BDT.SN1(StrmPos))
        Prou.K = BDT.Node.ID(BDT.SN2(StrmPos))
        DOSP = BDT.FlowBas(StrmPos)
        'vstupy
        Poz = False
        Do
            If Poz Then
                SwapVirtValues()
                factor = uFactMF
            Else
                factor = GetStreamFact("MF", StrmPos, "")
                factor *= BDT.StockFact
            End If
            inVPos = BDT.Strm.InV(StrmPos) / factor
            outVPos = BDT.Strm.OutV(StrmPos) / factor
            errabs = BDT.Strm.AbsErr(StrmPos) / factor
            relerr = BDT.Strm.MErr(StrmPos) / factor

            If Not Poz Then
                Prou.R = inVPos
                Prou.RV = outVPos
                Prou.CH = (relerr / 1.96) ^ 2
                Prou.ChV = (errabs / 1.96) ^ 2
                Prou.j = GetStreamUnit("MF", DOSP, False)
            Else
                If BDT.FlowBas(StrmPos) <> BDT.BalBas Then
                    Prou.R = inVPos
                    Prou.RV = outVPos
                    Prou.CH = (relerr / 1.96) ^ 2
                    Prou.ChV = (errabs / 1.96) ^ 2
                    Prou.j = GetStreamUnit("MF", BDT.BalBas, False)
                End If
            End If
            If Poz Then
                SwapVirtValues()
                Exit Do 'it is a default one time through loop
            Else
                If BDT.FlowBas(StrmPos) <> BDT.BalBas Then
                    Poz = True
                Else
                    Exit Do 'it is a default one time through loop
                End If
            End If 'if poz
        Loop 'inner do

        ' RV and ChV are overwritten with the inlet values, so every caller sees RV = R and ChV =
        ' CH.
        Prou.RV = Prou.R
        Prou.ChV = Prou.CH
        Return Prou
    End Function

End Module
End Namespace
