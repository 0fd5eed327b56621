' Writes one stage of the solver's intermediate data to an Excel sheet for debugging, chosen by
' Index (0–8), and runs only when CFG.Debug is nonzero. Each Case sets a title line (HL1), a sheet
' name and column headings, then fills G_Exc.Arr as a column-by-row grid taken from the SLV or BDT
' arrays. After the Select, the row dimension is trimmed to the rows actually written. The grid is
' then handed to SaveExcelSheets or written as a comma-separated text file, and a message box
' holds execution until the user closes the workbook.
Imports Torlafen.Net.M13_Files

Namespace Torlafen.Net
Partial Module M50_Excel

    Public Sub DifferentToExcel(Index As Int32)
        ' Sheet names indexed by the Index argument; Case 8 uses its own name instead of F1(8).
        Dim F1() As String = {"Prepare", "Prepare2", "BilEqp", "Elim",
                              "Reconc", "Coapt", "Adjoin", "RHS", "Input conc"}

        ' NOP becomes 1 when debugging is off, and the routine returns at once. Otherwise NOP is
        ' 0, so the Excel branch below runs and the text-file branch, which needs NOP > 1, does
        ' not.
        Dim TMR As Date = Now, NOP As Int32 = If(CFG.Debug = 0, 1, 0)
        If NOP <> 0 Then
            Exit Sub
        End If
        ' Output goes to the print folder, or to the user folder when no print folder is set.
        G_Exc.PathXLS = PathTo.UserPrint
        If G_Exc.PathXLS = "" Then G_Exc.PathXLS = PathTo.User

        Dim HL1 As String, SheetName As String, HD() As String
        Dim Hd99() As String, Val99 As Double, I As Int32, J As Int32
        Dim M1 As Int32, NN As Int32, II As Int32, K As Int32, KE As Int32
        Dim KBas As Int32

        Select Case Index


            Case 0
                HL1 = "Results of Prepare: Iteration #" & Str(SLV.IT)
                SheetName = F1(Index)
                ' HD(0) is Nothing, so the headings start at index 1 and UBound(HD) equals the
                ' column count. Each case then sizes Arr's first dimension to UBound - 1, giving
                ' columns 0..n-1 that line up with HD(1..n).
                HD = {Nothing, "No.", "Idx", "Idx2", "Variable", "Value"}
                ReDim Hd99(UBound(HD))

                ' The row bound adds up the length of every block written below, so at least
                ' enough rows exist. Any extra rows are removed by the trim after the Select.
                ReDim G_Exc.Arr(UBound(Hd99) - 1,
                                BDT.Strm.n + BDT.Strm.n * BDT.C.n +
                                BDT.T.n + BDT.P.n +
                                UBound(BDT.X.OutV) + UBound(BDT.A.OutV) +
                                BDT.Eps.n + SLV.NX +
                                UBound(SLV.iKonc) * UBound(SLV.iKonc, 2) +
                                UBound(SLV.RExt) * UBound(SLV.RExt, 2) +
                                UBound(SLV.IRPOS) * UBound(SLV.IRPOS, 2))

                ' J is the index of the last row written. Starting at -1 makes the first J += 1
                ' land on row 0, and after the Select it doubles as the "no rows" signal.
                J = -1
                For I = 1 To BDT.Strm.n
                    J += 1
                    ' Columns No. and Idx both hold the loop index, and Idx2 holds the inner
                    ' index, or 0 for one-dimensional arrays.
                    G_Exc.Arr(0, J) = I : G_Exc.Arr(1, J) = I : G_Exc.Arr(2, J) = 0
                    G_Exc.Arr(3, J) = "iHmot" : G_Exc.Arr(4, J) = SLV.iHmot(I)
                    ' Each stream row is followed by one row per iKonc column, so the stream
                    ' blocks interleave iHmot and iKonc rows.
                    For K = 1 To UBound(SLV.iKonc, 2)
                        J += 1
                        G_Exc.Arr(0, J) = I : G_Exc.Arr(1, J) = I : G_Exc.Arr(2, J) = K
                        G_Exc.Arr(3, J) = "iKonc" : G_Exc.Arr(4, J) = SLV.iKonc(I, K)
                    Next
                Next
                For I = 1 To BDT.T.n
                    J += 1
                    G_Exc.Arr(0, J) = I : G_Exc.Arr(1, J) = I : G_Exc.Arr(2, J) = 0
                    G_Exc.Arr(3, J) = "iTep" : G_Exc.Arr(4, J) = SLV.iTep(I)
                Next
                For I = 1 To BDT.P.n
                    J += 1
                    G_Exc.Arr(0, J) = I : G_Exc.Arr(1, J) = I : G_Exc.Arr(2, J) = 0
                    G_Exc.Arr(3, J) = "iTlak" : G_Exc.Arr(4, J) = SLV.iTlak(I)
                Next
                For I = 1 To UBound(BDT.X.OutV)
                    J += 1
                    G_Exc.Arr(0, J) = I : G_Exc.Arr(1, J) = I : G_Exc.Arr(2, J) = 0
                    G_Exc.Arr(3, J) = "iVlh" : G_Exc.Arr(4, J) = SLV.iVlh(I)
                Next
                For I = 1 To BDT.Eps.n
                    J += 1
                    G_Exc.Arr(0, J) = I : G_Exc.Arr(1, J) = I : G_Exc.Arr(2, J) = 0
                    G_Exc.Arr(3, J) = "iEps" : G_Exc.Arr(4, J) = SLV.iEps(I)
                Next
                For I = 1 To UBound(BDT.A.OutV)
                    J += 1
                    G_Exc.Arr(0, J) = I : G_Exc.Arr(1, J) = I : G_Exc.Arr(2, J) = 0
                    G_Exc.Arr(3, J) = "iRuz" : G_Exc.Arr(4, J) = SLV.iRuz(I)
                Next
                For I = 1 To UBound(SLV.RExt)
                    For K = 1 To UBound(SLV.RExt, 2)
                        J += 1
                        G_Exc.Arr(0, J) = I : G_Exc.Arr(1, J) = I : G_Exc.Arr(2, J) = K
                        G_Exc.Arr(3, J) = "RExt" : G_Exc.Arr(4, J) = SLV.RExt(I, K)
                    Next
                Next
                For I = 1 To UBound(SLV.IRPOS)
                    For K = 1 To UBound(SLV.IRPOS, 2)
                        J += 1
                        G_Exc.Arr(0, J) = I : G_Exc.Arr(1, J) = I : G_Exc.Arr(2, J) = K
                        G_Exc.Arr(3, J) = "IRPOS" : G_Exc.Arr(4, J) = SLV.IRPOS(I, K)
                    Next
                Next
                For I = 1 To SLV.NX
                    J += 1
                    G_Exc.Arr(0, J) = I : G_Exc.Arr(1, J) = I : G_Exc.Arr(2, J) = 0
                    G_Exc.Arr(3, J) = "S" : G_Exc.Arr(4, J) = SLV.S(I)
                Next

            ' Rows are laid out as No., Variable, Value; 2*NX rows cover xPlus and then xVyr.
            Case 1
                HL1 = "Results of Prepare2: Iteration #" & Str(SLV.IT)
                SheetName = F1(Index)
                HD = {Nothing, "No.", "Variable", "Value"}
                ReDim Hd99(UBound(HD))

                ReDim G_Exc.Arr(UBound(Hd99) - 1, 2 * SLV.NX)
                J = -1
                For I = 1 To SLV.NX
                    J += 1
                    G_Exc.Arr(0, J) = I : G_Exc.Arr(1, J) = "xPlus" : G_Exc.Arr(2, J) = SLV.xPlus(I)
                Next
                For I = 1 To SLV.NX
                    J += 1
                    G_Exc.Arr(0, J) = I : G_Exc.Arr(1, J) = "xVyr" : G_Exc.Arr(2, J) = SLV.xVyr(I)
                Next

            Case 2
                SheetName = F1(Index)
                HL1 = "Results of " & SheetName & ": Iteration #" & Str(SLV.IT)
                HD = {Nothing, "No.", "Variable", "Value"}
                ReDim Hd99(UBound(HD))

                ReDim G_Exc.Arr(UBound(Hd99) - 1, SLV.NEQ + SLV.KGX + SLV.KGY)
                J = -1
                For I = 1 To SLV.NEQ
                    ' Only nonzero GC, GX and GY entries get a row, so the preallocated bound is
                    ' an upper limit, not the exact count.
                    If IsNonZero(SLV.GC(I)) Then
                        J += 1
                        G_Exc.Arr(0, J) = I : G_Exc.Arr(1, J) = "GC" : G_Exc.Arr(2, J) = SLV.GC(I)
                    End If
                Next
                For I = 1 To SLV.KGX
                    If IsNonZero(SLV.GX(I)) Then
                        J += 1
                        G_Exc.Arr(0, J) = I : G_Exc.Arr(1, J) = "GX" : G_Exc.Arr(2, J) = SLV.GX(I)
                    End If
                Next
                For I = 1 To SLV.KGY
                    If IsNonZero(SLV.GY(I)) Then
                        J += 1
                        G_Exc.Arr(0, J) = I : G_Exc.Arr(1, J) = "GY" : G_Exc.Arr(2, J) = SLV.GY(I)
                    End If
                Next

                ' IX and IY start at index 0 and are not counted in the ReDim above, so every
                ' nonzero entry grows the row dimension with ReDim Preserve. Only the last
                ' dimension may change under Preserve, which is why rows are the second index. No.
                ' holds both indices as text, e.g. Str(2) & " " & Str(3) gives " 2  3".
                For I = 0 To UBound(SLV.IX)
                    For K = 0 To UBound(SLV.IX, 2)
                        If SLV.IX(I, K) <> 0 Then
                            J += 1
                            ReDim Preserve G_Exc.Arr(UBound(G_Exc.Arr), J)
                            G_Exc.Arr(0, J) = Str(I) & " " & Str(K)
                            G_Exc.Arr(1, J) = "IX" : G_Exc.Arr(2, J) = SLV.IX(I, K)
                        End If
                    Next
                Next
                For I = 0 To UBound(SLV.IY)
                    For K = 0 To UBound(SLV.IY, 2)
                        If SLV.IY(I, K) <> 0 Then
                            J += 1
                            ReDim Preserve G_Exc.Arr(UBound(G_Exc.Arr), J)
                            G_Exc.Arr(0, J) = Str(I) & " " & Str(K)
                            G_Exc.Arr(1, J) = "IY" : G_Exc.Arr(2, J) = SLV.IY(I, K)
                        End If
                    Next
                Next

            Case 3
                HL1 = "Results of Elim: Iteration #" & Str(SLV.IT)
                SheetName = F1(Index)
                HD = {Nothing, "No.", "Variable", "Value"}
                ReDim Hd99(UBound(HD))

                ' Each backward scan stops at the last nonzero entry, so trailing zeros are
                ' dropped but inner zeros are kept. For example, GC(1..5) = 3,0,5,0,0 gives M1 =
                ' 3. If every entry is zero, the loop ends with the variable at 1. If UBound is
                ' below 1, it keeps its default of 0.
                For NN = UBound(SLV.GC) To 1 Step -1
                    M1 = NN
                    If IsNonZero(SLV.GC(NN)) Then Exit For
                Next
                For II = UBound(SLV.GX) To 1 Step -1
                    KBas = II
                    If IsNonZero(SLV.GX(II)) Then Exit For
                Next
                For K = UBound(SLV.GY) To 1 Step -1
                    KE = K
                    If IsNonZero(SLV.GY(K)) Then Exit For
                Next
                ReDim G_Exc.Arr(UBound(Hd99) - 1, M1 + KBas + KE)

                J = -1
                For I = 1 To M1
                    J += 1
                    G_Exc.Arr(0, J) = I : G_Exc.Arr(1, J) = "GC" : G_Exc.Arr(2, J) = SLV.GC(I)
                Next
                For I = 1 To KBas
                    J += 1
                    G_Exc.Arr(0, J) = I : G_Exc.Arr(1, J) = "GX" : G_Exc.Arr(2, J) = SLV.GX(I)
                Next
                For I = 1 To KE
                    J += 1
                    G_Exc.Arr(0, J) = I : G_Exc.Arr(1, J) = "GY" : G_Exc.Arr(2, J) = SLV.GY(I)
                Next


            Case 4
                HL1 = "Results of Reconc: Iteration #" & Str(SLV.IT)
                SheetName = F1(Index)
                HD = {Nothing, "No.", "Variable", "Value"}
                ReDim Hd99(UBound(HD))

                I = UBound(SLV.VK) + UBound(SLV.GL1) +
                             UBound(SLV.GL) + UBound(SLV.GV)
                J = UBound(Hd99) - 1
                K = UBound(SLV.GRS) + UBound(SLV.GR) * UBound(SLV.GR, 2) + I
                ReDim G_Exc.Arr(J, K)

                J = -1
                For I = 1 To UBound(SLV.GRS)
                    J += 1
                    G_Exc.Arr(0, J) = I : G_Exc.Arr(1, J) = "GRS" : G_Exc.Arr(2, J) = SLV.GRS(I)
                Next
                For I = 1 To UBound(SLV.GR)
                    For K = 1 To UBound(SLV.GR, 2)
                        J += 1
                        ' Matrix cells are labelled "(i; k)"; Trim removes the leading space Str
                        ' adds to positive numbers.
                        G_Exc.Arr(0, J) = "(" & Trim(Str(I)) & "; " & Trim(Str(K)) & ")"
                        G_Exc.Arr(1, J) = "GR" : G_Exc.Arr(2, J) = SLV.GR(I, K)
                    Next
                Next
                For I = 1 To UBound(SLV.VK)
                    J += 1
                    G_Exc.Arr(0, J) = I : G_Exc.Arr(1, J) = "VK" : G_Exc.Arr(2, J) = SLV.VK(I)
                Next
                For I = 1 To UBound(SLV.GL1)
                    J += 1
                    G_Exc.Arr(0, J) = I : G_Exc.Arr(1, J) = "GL1" : G_Exc.Arr(2, J) = SLV.GL1(I)
                Next
                For I = 1 To UBound(SLV.GL)
                    J += 1
                    G_Exc.Arr(0, J) = I : G_Exc.Arr(1, J) = "GL" : G_Exc.Arr(2, J) = SLV.GL(I)
                Next
                For I = 1 To UBound(SLV.GV)
                    J += 1
                    G_Exc.Arr(0, J) = I : G_Exc.Arr(1, J) = "GV" : G_Exc.Arr(2, J) = SLV.GV(I)
                Next

            Case 5
                HL1 = "Results of Coapt: Iteration #" & Str(SLV.IT)
                SheetName = F1(Index)
                HD = {Nothing, "No.", "Variable", "Value"}
                ReDim Hd99(UBound(HD))

                ' Y is written from index 1, so the UBound(SLV.Y) rows leave one spare row for the
                ' trim.
                ReDim G_Exc.Arr(UBound(Hd99) - 1, UBound(SLV.Y))
                J = -1
                For I = 1 To UBound(SLV.Y)
                    J += 1
                    G_Exc.Arr(0, J) = I : G_Exc.Arr(1, J) = "Y" : G_Exc.Arr(2, J) = SLV.Y(I)
                Next

            Case 6
                '------------------------------------------------------------------
                HL1 = "Results of Adjoin: Iteration #" & Str(SLV.IT)
                SheetName = F1(Index)
                ' Each row carries the variable kind letter, its ID, its output value and its type
                ' code for each kind: stream, temperature, pressure, X, A and Eps.
                HD = {Nothing, "No.", "Var.TP", "Var.ID", "Out.value", "Val.TP"}
                ReDim Hd99(UBound(HD))

                ReDim G_Exc.Arr(UBound(Hd99) - 1,
                                BDT.Strm.n + BDT.T.n + BDT.P.n +
                                        UBound(BDT.X.OutV) + UBound(BDT.A.OutV) + BDT.Eps.n)
                J = -1
                For I = 1 To BDT.Strm.n
                    J += 1
                    G_Exc.Arr(0, J) = I : G_Exc.Arr(1, J) = "S"
                    G_Exc.Arr(2, J) = BDT.Strm.ID(I)
                    G_Exc.Arr(3, J) = BDT.Strm.OutV(I) : G_Exc.Arr(4, J) = BDT.Strm.Tp(I)
                Next
                For I = 1 To BDT.T.n
                    J += 1
                    G_Exc.Arr(0, J) = I : G_Exc.Arr(1, J) = "T"
                    G_Exc.Arr(2, J) = BDT.T.OutV(I) : G_Exc.Arr(2, J) = BDT.T.ID(I)
                    G_Exc.Arr(3, J) = BDT.T.OutV(I) : G_Exc.Arr(4, J) = BDT.T.Tp(I)
                Next
                For I = 1 To BDT.P.n
                    J += 1
                    G_Exc.Arr(0, J) = I : G_Exc.Arr(1, J) = "P"
                    G_Exc.Arr(2, J) = BDT.P.OutV(I) : G_Exc.Arr(2, J) = BDT.P.ID(I)
                    G_Exc.Arr(3, J) = BDT.P.OutV(I) : G_Exc.Arr(4, J) = BDT.P.Tp(I)
                Next
                For I = 1 To UBound(BDT.X.OutV)
                    J += 1
                    G_Exc.Arr(0, J) = I : G_Exc.Arr(1, J) = "X"
                    G_Exc.Arr(2, J) = BDT.X.OutV(I) : G_Exc.Arr(2, J) = BDT.X.ID(I)
                    G_Exc.Arr(3, J) = BDT.X.OutV(I) : G_Exc.Arr(4, J) = BDT.X.Tp(I)
                Next
                For I = 1 To UBound(BDT.A.OutV)
                    J += 1
                    G_Exc.Arr(0, J) = I : G_Exc.Arr(1, J) = "A"
                    G_Exc.Arr(2, J) = BDT.A.OutV(I) : G_Exc.Arr(2, J) = BDT.A.ID(I)
                    G_Exc.Arr(3, J) = BDT.A.OutV(I) : G_Exc.Arr(4, J) = BDT.A.Tp(I)
                Next
                For I = 1 To BDT.Eps.n
                    J += 1
                    G_Exc.Arr(0, J) = I : G_Exc.Arr(1, J) = "EPS"
                    G_Exc.Arr(2, J) = BDT.Eps.OutV(I) : G_Exc.Arr(2, J) = BDT.Eps.ID(I)
                    G_Exc.Arr(3, J) = BDT.Eps.OutV(I) : G_Exc.Arr(4, J) = BDT.Eps.Tp(I)
                Next


            Case 7
                SheetName = F1(Index)
                HL1 = "Results of " & SheetName & ": Iteration #" & Str(SLV.IT)
                HD = {Nothing, "No.", "Variable", "Value"}
                ReDim Hd99(UBound(HD))

                ' The bound allows NEQ QEQ rows plus the NEQ GC, KGX GX and KGY GY rows.
                ReDim G_Exc.Arr(UBound(Hd99) - 1, 2 * SLV.NEQ + SLV.KGX + SLV.KGY)
                J = -1
                Dim Sum As Double = 0
                For I = 1 To SLV.NEQ
                    ' A QEQ row is added only when GC(I) squared exceeds 1. Sum keeps growing over
                    ' the loop, so each QEQ row shows sqrt(running sum)/NEQ as formatted by
                    ' FmtExp. For example, with NEQ = 4, squares of 4 and 9 give rows sqrt(4)/4 =
                    ' 0.5 and then sqrt(13)/4 ≈ 0.90.
                    Val99 = SLV.GC(I) * SLV.GC(I)
                    If Val99 > 1.0 Then
                        J += 1
                        Sum += Val99
                        G_Exc.Arr(0, J) = I : G_Exc.Arr(1, J) = "QEQ" : G_Exc.Arr(2, J) = FmtExp(Math.Sqrt(Sum) / SLV.NEQ, 1, 4, 2)
                    End If
                Next

                ' After the QEQ rows come all GC, GX and GY values unfiltered, zeros included.
                For I = 1 To SLV.NEQ
                    J += 1
                    G_Exc.Arr(0, J) = I : G_Exc.Arr(1, J) = "GC" : G_Exc.Arr(2, J) = SLV.GC(I)
                Next

                For I = 1 To SLV.KGX
                    J += 1
                    G_Exc.Arr(0, J) = I : G_Exc.Arr(1, J) = "GX" : G_Exc.Arr(2, J) = SLV.GX(I)
                Next
                For I = 1 To SLV.KGY
                    J += 1
                    G_Exc.Arr(0, J) = I : G_Exc.Arr(1, J) = "GY" : G_Exc.Arr(2, J) = SLV.GY(I)
                Next

            Case 8
                HL1 = "Input concentrations"
                SheetName = "C_InV"
                HD = {Nothing, "StrmPos", "ConcPos", "Value", "Sum"}
                ReDim Hd99(UBound(HD))

                ReDim G_Exc.Arr(UBound(Hd99) - 1, BDT.Strm.n * BDT.C.n)
                J = -1
                Dim Sum As Single = 0
                For I = 1 To BDT.Strm.n
                    ' Only streams with EnS = 0 are listed. MS maps the stream to a row of C.InV,
                    ' and that stream is skipped when its concentration basis equals BalBas.
                    If BDT.EnS(I) = 0 Then
                        NN = BDT.MS(I)
                        If BDT.BalBas = BDT.ConcBas(NN) Then Continue For
                        For II = 1 To BDT.C.n
                            J += 1
                            G_Exc.Arr(0, J) = I : G_Exc.Arr(1, J) = II
                            G_Exc.Arr(2, J) = BDT.C.InV(NN, II)
                            ' Sum is not reset per stream, so the Sum column is a running total
                            ' across every listed stream and component.
                            Sum += BDT.C.InV(NN, II)
                            G_Exc.Arr(3, J) = Sum
                        Next
                    End If
                Next

            ' An unknown Index beeps and returns without touching any file.
            Case Else
                ErrBeep()
                Exit Sub
        End Select

        ' Shrinks the row dimension to the J+1 rows written. When nothing was written, one empty
        ' row is left so the grid still has a valid shape for the writers below.
        If J >= 0 Then
            ReDim Preserve G_Exc.Arr(UBound(G_Exc.Arr), J)
        Else
            ReDim G_Exc.Arr(UBound(G_Exc.Arr), 0)
        End If

        PrepareExcelPath("PRINT") 'Svi podaci se odnose na "PRINT"


        If NOP <> 2 Then

            ' Each argument is a one-element array, so exactly one sheet is produced from this
            ' title, name, heading set and grid.
            SaveExcelSheets(Nothing, {HL1}, {SheetName}, {HD},
                            {Hd99}, {G_Exc.Arr}, 7)

        End If
        If NOP > 1 Then
            ' The text output reuses the Excel base name with a .TXT extension, and any existing
            ' file is deleted first.
            Dim Nam As String = G_Exc.PathXLS & G_Exc.JustNameXLS & ".TXT"
            KillFile(Nam)
            G_SB = New ClsSBuilder : G_SB.sb = New System.Text.StringBuilder
            G_SB.PrintLine(0, HL1)

            ' The heading line joins HD(1..n) with spaces, skipping the Nothing at index 0.
            Dim S = HD(1)
            For I = 2 To UBound(HD)
                S &= " " & HD(I)
            Next
            G_SB.PrintLine(0, S)
            ' Each row becomes one line: column 0 as is, then each further cell after a comma.
            ' Cells that IsAppSng reads as a Single are printed through Str, with zero printed as
            ' "0"; other cells are printed as stored.
            For II = 0 To UBound(G_Exc.Arr, 2)
                Dim SS = G_Exc.Arr(0, II)
                For I = 1 To UBound(G_Exc.Arr, 1)
                    Dim SS3 = G_Exc.Arr(I, II)
                    ' On Error Resume Next surrounds the conversion so a cell that fails to
                    ' convert does not stop the dump. It is reset after each cell.
                    On Error Resume Next
                    Dim SngVal As Single
                    If IsAppSng(SS3, SngVal) Then
                        If IsNonZero(SngVal) Then
                            SS &= "," & Trim(Str(SngVal))
                        Else
                            SS &= "," & "0"
                        End If
                    Else
                        SS &= "," & SS3
                    End If
                    On Error GoTo 0
                Next
                G_SB.PrintLine(0, SS)
            Next
            ' The builder is written to disk and then released, so G_SB.sb must be recreated
            ' before the next use.
            G_SB.SaveOnDisk(Nam)
            G_SB.sb = Nothing
        End If
        ' The modal box stops the caller until OK is clicked, giving time to inspect and close the
        ' workbook before the solver goes on.
        If NOP <> 2 Then MsgBox("Excel created..." & vbCrLf &
                                "Close it and then click OK!", MsgBoxStyle.Information,
                                "Recon 12: " & SheetName)

    End Sub

End Module
End Namespace
