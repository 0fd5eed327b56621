' Builds the text result report for a solved task in a StringBuilder held by G_SB, then writes it
' to disk in one step at the end of SaveRes. SaveRes creates that builder and then calls the other
' writers in a fixed order, passing each the same FileNum and reading the shared BDT and SLV
' state: header and counts, single or multicase results, energy balance, hydraulic tables,
' reaction values, then the T, P, X, Eps and A tables, exchangers, an imbalance check and closing
' info. SaveGlobData writes the header block and must run after G_SB.sb has been created.
Option Strict Off
Option Explicit On

Imports System.IO 'StreamWriter
Imports System.Text.Encoding 'GetEncoding
Imports FileDialogExtenders
Namespace Torlafen.Net
Partial Module M13_Files
    ''' <summary>
    ''' Writes the report to FileRES, or to RF.Res when FileRES is empty. Nothing reaches the disk
    ''' until the Finally block, so a failure partway through still saves the lines already built,
    ''' followed by an error line.
    ''' </summary>
    Public Sub SaveRes(ByVal FileRES As String)
        Dim Text As String
        Dim FileNum As Integer
        Dim MsgInfo As String = ""
        Dim VecOrder() As Integer
        Dim AnyReac As Boolean
        Dim nHead As Integer
        Dim OK As Boolean
        Dim Ch As Double
        Dim Ch2 As Double
        Dim ValOut As Double
        Dim ValIn As Double
        Dim Diff As Double
        Dim k As Integer
        Dim i As Integer
        Dim i2 As Integer
        Dim iPos As Integer
        Dim nPL As Integer
        Dim nParP As Integer
        Dim nPoj As Integer
        Dim j As Integer
        Dim bRC As Boolean
        Dim UOM As String
        Dim sPoz As String
        Dim bXPresent As Boolean
        Dim sMeas As String
        Dim iMs As Integer
        Dim uTrg As String
        Dim LenPrev As Long
        Dim aMsg() As String
        Try
            With BDT
                If FileRES = "" Then FileRES = RF.Res
                ' A new builder is made on every call; the G_SB.PrintLine calls below and in the
                ' called writers all append to it.
                G_SB = New ClsSBuilder
                G_SB.sb = New System.Text.StringBuilder
                FileNum = 0
                SaveGlobData(FileNum)
                SaveGlobData2(FileNum)
                SaveGlobData3(FileNum, MsgInfo)
                SortStreams()   'pro spravne razeni streamu v Result.res
                ' The single-result writer is used when BilSlo is 0 or there is exactly one C
                ' entry. Otherwise bRC decides between the multicase pair and the single writer,
                ' and its value is reused for the imbalance check near the end.
                If SLV.BilSlo = 0 Or .C.n = 1 Then
                    SaveResSingle(FileNum, True) 'single result
                Else
                    bRC = IsTaskReallyMulti()
                    ' The virtual check runs only when the first check returns False and nViA is
                    ' positive.
                    If Not bRC Then If .nViA > 0 Then bRC = IsTaskReallyMultiVirt() 'pro zasoby
                    If bRC Then        'already solved
                        SaveResSummary(FileNum) 'stream summary of future result
                        SaveResMulti(FileNum) 'multicase result
                    Else
                        SaveResSingle(FileNum, False)
                    End If
                End If
                SaveResEnerg(FileNum)  'energy balance
                ' Column widths for the stream and node tables come from GetMaxInt applied to 10
                ' and to GetMaxLength for "S" or "N". The first column is then one character wider
                ' than that value (nParP + 1 or nPoj + 1).
                nParP = GetMaxInt(10, GetMaxLength("S"))
                nPoj = GetMaxInt(10, GetMaxLength("N"))
                If SLV.HydrVyp = 1 Then
                    G_SB.PrintLine(FileNum, " ")
                    G_SB.PrintLine(FileNum, " " & PutSpaces(Msg(78)))
                    G_SB.PrintLine(FileNum, " ")
                    ' The hydraulic stream table header has three rows: column titles, units, and
                    ' a dashed rule whose length nPL equals the length of the title row.
                    Text = FmtTxt(Msg(132), nParP + 1, True) &
                           FmtTxt(Msg(1227), 10) & 'density
                           FmtTxt(Msg(1228), 16) & 'viscosity
                           FmtTxt(Msg(1229), 16)   'pressure drop
                    Text = Text &
                           FmtTxt("f", 9) &        'friction factor
                           FmtTxt("Re", 10)        'number
                    nPL = Len(Text)
                    G_SB.PrintLine(FileNum, " " & Text)
                    Text = FmtTxt(" ", nParP + 1, True) &
                           FmtTxt(GetTaskUnit("D", True), 10) &
                           FmtTxt(GetTaskUnit("DV", True), 16) &
                           FmtTxt(GetTaskUnit("P", True), 16)
                    G_SB.PrintLine(FileNum, " " & Text)
                    G_SB.PrintLine(FileNum, " " & New String("-", nPL))
                End If
                ' When HydrVyp is not 1 the loop leaves on its first pass, so no rows follow a
                ' header that was never printed. Rows appear only for streams whose HyS value at
                ' the SPOS position is 1.
                For i2 = 1 To .Strm.n
                    If SLV.HydrVyp <> 1 Then Exit For
                    iPos = SPOS(i2)
                    If .HyS(iPos) = 1 Then
                        Text = FmtTxt(.Strm.ID(iPos), nParP + 1, True) &
                               FmtNum(RHC(iPos).Dens, 6, 3) &
                               FmtNum(RHC(iPos).Visc, 10, 5) &
                               FmtNum(RHC(iPos).Drop, 12, 3)
                        Text = Text &
                               FmtNum(RHC(iPos).FF, 4, 4) & " " & FmtExp(RHC(iPos).Re, 1, 3, 2)  'friction factor, Reynolds number
                        G_SB.PrintLine(FileNum, " " & Text)
                    End If
                Next
                If SLV.HydrVyp = 1 And .Node.nHyN > 0 Then
                    G_SB.PrintLine(FileNum, " ")
                    G_SB.PrintLine(FileNum, " " & PutSpaces(UCase(Msg(787))))
                    G_SB.PrintLine(FileNum, " ")
                    Text = FmtTxt(Msg(50), nPoj + 1, True) &
                           FmtTxt(Msg(135), 16) &
                           FmtTxt(Msg(848), 20)       'Dz
                    nPL = Len(Text)
                    G_SB.PrintLine(FileNum, " " & Text)
                    Text = FmtTxt(" ", nPoj + 1, True) &
                           FmtTxt(GetTaskUnit("P", True), 16) &
                           FmtTxt(GetTaskUnit("L", True), 20)
                    G_SB.PrintLine(FileNum, " " & Text)
                    G_SB.PrintLine(FileNum, " " & New String("-", nPL))
                    ' VecOrder maps print position to storage index, so the rows come out in the
                    ' order SortVector gives, not in storage order.
                    SortVector(1, .Node.ID, VecOrder)
                    For i2 = 1 To .Node.n
                        i = VecOrder(i2)
                        If .Node.HyN(i) = 1 Then
                            ' Stored values are converted for display by dividing by the unit
                            ' factor and then subtracting the reference offset. For example, with
                            ' uFactP = 1 and uRefP = 1, a stored 3.0 prints as 2.000.
                            ValOut = .P.OutV(.Node.Pres(i)) / uFactP - uRefP
                            Ch2 = .Node.HyH(i) / uFactL
                            ' A pressure entry of type ValTP.NN has no numeric value shown; the
                            ' uppercase text of Msg(1073) takes its 16-character column instead,
                            ' while the height column is still printed.
                            If .P.Tp(.Node.Pres(i)) <> ValTP.NN Then
                                ' Values that IsEQZero treats as zero are printed as exactly zero
                                ' rather than as a tiny number.
                                If IsEQZero(ValOut) Then ValOut = 0.0#
                                Text = FmtTxt(.Node.ID(i), nPoj + 1, True) &
                                       FmtNum(ValOut, 12, 3) &
                                       FmtNum(Ch2, 17, 2)
                            Else
                                Text = FmtTxt(.Node.ID(i), nPoj + 1, True) &
                                       FmtTxt(Msg(1073).ToUpper, 16) &
                                       FmtNum(Ch2, 17, 2)
                            End If
                            G_SB.PrintLine(FileNum, " " & Text)
                        End If
                    Next
                End If
                'Reactions key values
                If SLV.BilSlo = 1 AndAlso BDT.Reac.n > 0 Then
                    ' The reaction header is printed only if some reaction node has at least one
                    ' reaction. nHead records that, so the closing blank line comes only with
                    ' the header.
                    AnyReac = False
                    For i = 1 To BDT.RNode.n
                        If BDT.RNode.NR(i) > 0 Then AnyReac = True : Exit For
                    Next
                    nHead = 0
                    If AnyReac Then 'neni singl
                        G_SB.PrintLine(FileNum, " ")
                        G_SB.PrintLine(FileNum, " " & PutSpaces(Msg(1093))) 'reaction rate destruction on nodes
                        G_SB.PrintLine(FileNum, " ")
                        G_SB.PrintUnderlined(FileNum, GetHeadLine("N", Msg(50), Msg(1094)), "-") 'reaction r. d. on nodes
                        nHead = 1
                    End If
                    sMeas = "RE"
                    iMs = 0
                    uTrg = ""
                    ValOut = 0.0#
                    ' ValIn here is the divisor returned by GetVarFact for the "RE" measure; every
                    ' reaction value below is divided by it.
                    ValIn = GetVarFact(sMeas, iMs, uTrg, ValOut)
                    UOM = GetTaskUnit("RE")
                    For i = 1 To BDT.RNode.n
                        sPoz = BDT.Node.ID(BDT.RNode.Node(i))
                        ' For reaction k on reaction node i, the search looks for a j in
                        ' 1..SLV.nSP whose SLV.iPY(SLV.iSP(j)) equals SLV.IRPOS(i, k). The first
                        ' match prints the scaled value. If no j matches, the row shows the
                        ' Msg(1073) text instead of a number.
                        For k = 1 To BDT.RNode.NR(i)
                            OK = False
                            For j = 1 To SLV.nSP
                                If SLV.IRPOS(i, k) = SLV.iPY(SLV.iSP(j)) Then
                                    OK = True
                                    Ch = SLV.RExt(i, k) / ValIn   'reaction rate destruction
                                    G_SB.PrintLine(FileNum, FmtTxt(" " & sPoz, nPoj + 0, True) &
                                                            FmtTxt("  " & BDT.Reac.ID(BDT.RNode.Reac(i, k)), 10, True) &
                                                            FmtNum(Ch, 8, 3) & "  " & UOM)
                                    ' Clearing sPoz after the first row of a node makes the node
                                    ' ID appear only once, at the top of that node's group of
                                    ' reactions.
                                    sPoz = ""
                                    Exit For
                                End If
                            Next
                            If Not OK Then
                                G_SB.PrintLine(FileNum, FmtTxt(" " & sPoz, nPoj + 0, True) &
                                                        FmtTxt(" " & BDT.Reac.ID(BDT.RNode.Reac(i, k)), 10, True) &
                                                        Space(6) & Msg(1073).ToUpper)   'N/A
                                sPoz = ""
                            End If
                        Next
                    Next
                    If nHead > 0 Then G_SB.PrintLine(FileNum, " ")
                End If
                If BDT.A.n > 0 Then
                    ' A failed postprocess only beeps; the report goes on to the remaining tables.
                    OK = RunPostprocess() : If Not OK Then ErrBeep()
                End If
                If .T.n > 0 Then
                    SortVector(1, .T.ID, VecOrder)
                    G_SB.PrintLine(FileNum, " ")
                    G_SB.PrintLine(FileNum, " " & PutSpaces(Msg(66)))
                    G_SB.PrintLine(FileNum, " ")
                    G_SB.PrintUnderlined(FileNum, GetHeadLine("T", Msg(1870), Msg(1074)), "-")
                    For i2 = 1 To .T.n
                        i = VecOrder(i2)
                        ' Entries whose ID contains "&PZ" are left out of this table, as in the P
                        ' and X tables. The Eps and A tables have no such filter.
                        If InStr(.T.ID(i), "&PZ") = 0 Then
                            ' Diff is only divided by the factor and not shifted by uRefT, because
                            ' subtracting the offset from a difference would distort it the way an
                            ' absolute reading is shifted.
                            ValIn = .T.InV(i) / uFactT - uRefT : ValOut = .T.OutV(i) / uFactT - uRefT : Diff = .T.AbsErr(i) / uFactT
                            Text = GetResLine("T", .T.Tp(i), .T.ID(i), ValIn, ValOut, Diff)
                            G_SB.PrintLine(FileNum, Text & "  " & GetTaskUnit("T"))
                        End If
                    Next
                    G_SB.PrintLine(FileNum, " ")
                End If
                If .P.n > 0 Then
                    SortVector(1, .P.ID, VecOrder)
                    G_SB.PrintLine(FileNum, " ")
                    G_SB.PrintLine(FileNum, " " & PutSpaces(Msg(903)))
                    G_SB.PrintLine(FileNum, " ")
                    G_SB.PrintUnderlined(FileNum, GetHeadLine("P", Msg(1870), Msg(1074)), "-")
                    For i2 = 1 To .P.n
                        i = VecOrder(i2)
                        If InStr(.P.ID(i), "&PZ") = 0 Then
                            ValIn = .P.InV(i) / uFactP - uRefP : ValOut = .P.OutV(i) / uFactP - uRefP
                            Diff = .P.AbsErr(i) / uFactP
                            Text = GetResLine("P", .P.Tp(i), .P.ID(i), ValIn, ValOut, Diff)
                            G_SB.PrintLine(FileNum, Text & "  " & GetTaskUnit("P"))
                        End If
                    Next
                    G_SB.PrintLine(FileNum, " ")
                End If

                ' The X table is written only if at least one entry is in use according to
                ' IsAccessoryFree, or has a type other than ValTP.f. When every entry is free and
                ' of type f, the whole section is omitted.
                bXPresent = False
                Dim WhereUsed As String = ""
                For i2 = 1 To .X.n
                    If Not IsAccessoryFree("X", i2, Nothing, WhereUsed, WhereUsed, False) Then bXPresent = True : Exit For
                    If .X.Tp(i2) <> ValTP.f Then bXPresent = True : Exit For
                Next
                If bXPresent Then
                    SortVector(1, .X.ID, VecOrder)
                    G_SB.PrintLine(FileNum, " ")
                    G_SB.PrintLine(FileNum, " " & PutSpaces(Msg(901)))
                    G_SB.PrintLine(FileNum, " ")
                    G_SB.PrintUnderlined(FileNum, GetHeadLine("X", Msg(1870), Msg(1074)), "-")
                    For i2 = 1 To .X.n
                        i = VecOrder(i2)
                        If InStr(.X.ID(i), "&PZ") = 0 Then
                            ValIn = .X.InV(i) / uFactX : ValOut = .X.OutV(i) / uFactX : Diff = .X.AbsErr(i) / uFactX
                            Text = GetResLine("X", .X.Tp(i), .X.ID(i), ValIn, ValOut, Diff)
                            G_SB.PrintLine(FileNum, Text & "  " & GetTaskUnit("X"))
                        End If
                    Next
                    G_SB.PrintLine(FileNum, " ")
                End If
                If .Eps.n > 0 Then
                    SortVector(1, .Eps.ID, VecOrder)
                    G_SB.PrintLine(FileNum, " ")
                    G_SB.PrintLine(FileNum, " " & PutSpaces(Msg(904)))
                    G_SB.PrintLine(FileNum, " ")
                    G_SB.PrintUnderlined(FileNum, GetHeadLine("EPS", Msg(1870), Msg(1074)), "-")
                    For i2 = 1 To .Eps.n
                        i = VecOrder(i2)
                        ValIn = .Eps.InV(i) / uFactL : ValOut = .Eps.OutV(i) / uFactL : Diff = .Eps.AbsErr(i) / uFactL
                        Text = GetResLine("EPS", .Eps.Tp(i), .Eps.ID(i), ValIn, ValOut, Diff)
                        G_SB.PrintLine(FileNum, Text & "  " & GetTaskUnit("EPS"))
                    Next
                    G_SB.PrintLine(FileNum, " ")
                End If

                'auxiliary variables
                If .A.n > 0 Then
                    SortVector(1, BDT.A.ID, VecOrder)
                    G_SB.PrintLine(FileNum, " ")
                    G_SB.PrintLine(FileNum, " " & PutSpaces(Msg(1088)))
                    G_SB.PrintLine(FileNum, " ")
                    G_SB.PrintUnderlined(FileNum, GetHeadLine("V", Msg(1870), Msg(1074)), "-")
                    For i2 = 1 To BDT.A.n
                        i = VecOrder(i2)
                        ' Dividing by 1.0 leaves the stored values unchanged; a unit conversion
                        ' happens only when a unit is found in the description.
                        ValIn = .A.InV(i) / 1.0# : ValOut = .A.OutV(i) / 1.0# : Diff = .A.AbsErr(i) / 1.0#
                        Dim s As String = ""
                        Dim uni As String = ""
                        Dim desc As String = .A.Desc(i)
                        ' UnitFromDesc fills uni from the description. When a unit is found, the
                        ' values, the difference and the unit text are converted through
                        ' RecalcAuxValue.
                        UnitFromDesc("V", desc, uni)
                        If uni <> "" Then
                            ValIn = RecalcAuxValue(i, ValIn, uni, False)
                            ValOut = RecalcAuxValue(i, ValOut, uni, False)
                            Diff = RecalcAuxValue(i, Diff, uni, False)
                            s &= "  " & uni
                            ' A description that starts with "[" loses its first character, so
                            ' "[m] len" becomes "m] len ". The appended space keeps Mid working on
                            ' a one-character description.
                            If Left(desc, 1) = "[" Then desc = Mid(desc & " ", 2)
                        End If
                        ' The unit text is prepended to the result line here, so it ends up after
                        ' the numbers and before the description.
                        s = GetResLine("V", .A.Tp(i), .A.ID(i), ValIn, ValOut, Diff) & s
                        s &= "  " & desc
                        G_SB.PrintLine(FileNum, s)
                    Next
                    G_SB.PrintLine(FileNum, " ")
                End If

                SaveResExch(FileNum)
                ' The log length is recorded before the imbalance check. If the file grows, new
                ' messages were added and the log is copied to RF.Wrn. If no log existed, LenPrev
                ' stays 0, so any non-empty log counts as grown.
                If FilePresent(RF.LOG) Then LenPrev = FileLen(RF.LOG)
                ' The imbalance check runs only in the cases where SaveResSingle wrote the
                ' results, and only when there are both nodes and streams.
                If SLV.BilSlo = 0 Or .C.n = 1 Or Not bRC Then
                    If .Node.n > 0 And .Strm.n > 0 Then
                        SuspImbalances(RF.LOG, True, aMsg)
                        If FilePresent(RF.LOG) Then
                            If LenPrev < FileLen(RF.LOG) Then
                                If Not IsFileCopied(RF.LOG, RF.Wrn) Then ErrBeep()
                            End If
                        End If
                    End If
                End If
                PrintClosingInfo(FileNum) 'info about solution, time, memory
                ' MsgInfo is filled by SaveGlobData3 at the start and shown only after the whole
                ' report has been built.
                If MsgInfo <> "" Then ShowInfo(MsgInfo, GetTaskCapt(False, True))
            End With
        Catch ex As Exception
            ' The error text is appended to whatever was built so far, so the saved file ends with
            ' it.
            G_SB.PrintLine(FileNum, " " & Msg(1163)) 'error during writing of result file
            G_SB.PrintLine(FileNum, " ")
            ErrBeep()
        Finally
            ' Saving here means a report is written on success and on failure alike. Setting sb to
            ' Nothing afterwards means G_SB cannot be printed to again until a new builder is
            ' assigned.
            G_SB.SaveOnDisk(FileRES)
            G_SB.sb = Nothing
            FileClose(FileNum)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the report header: a title, status lines for each calculation kind that applies, then
    ''' one line per non-empty group giving its count. LeftSp is turned into a string and put before
    ''' each label, with " " as the default. Labels are padded to a 45-character field and values to
    ''' a 12-character field.
    ''' </summary>
    Public Sub SaveGlobData(ByVal FileNum As Integer, Optional ByVal LeftSp As Object = " ")
        Dim Prefix As String = CStr(LeftSp)    'space(s) in front of text (additional)

        G_SB.PrintLine(FileNum, Prefix)

        G_SB.PrintLine(FileNum, Prefix & PutSpaces(Msg(759)))
        G_SB.PrintLine(FileNum, Prefix)

        With BDT
            Dim PresPis As Boolean
            Dim Msg1 As String

            ' Each status line passes its message through CancelCode2 before printing it next to
            ' Msg(1686) or Msg(1687). PresPis records whether any status line was written, so the
            ' separating blank line appears only in that case.
            If .C.n > 1 Then
                If SLV.BilSlo = 0 And .Solved Then   ' multiple cases calculation
                    Msg1 = Msg(920) 'calculation of multicase
                    CancelCode2(Msg1)
                    G_SB.PrintLine(FileNum, FmtTxt(Msg(1687), 12, False, Prefix & Msg1, 45))
                    PresPis = True
                End If
            End If
            If .nEnS > 0 Or .HNode.n > 0 Or .Exch.n > 0 And .Solved Then ' exchangers calculation
                If SLV.BilTep = 0 Then   'energy balance calculation
                    Msg1 = Msg(916) 'calculation of pipes
                    CancelCode2(Msg1)
                    G_SB.PrintLine(FileNum, FmtTxt(Msg(1687), 12, False, Prefix & Msg1, 45))  'calculation of pipes
                    PresPis = True

                Else    'SLV.BilTep
                    ' The two lines for this branch are printed only when BilTep is non-zero,
                    ' GetDiamCount is positive, HNode.n is positive and BilKin is 0.
                    If GetDiamCount() > 0 Then
                        If .HNode.n > 0 Then
                            If SLV.BilKin = 0 Then
                                Msg1 = Msg(916) 'calculation of pipes
                                CancelCode2(Msg1)
                                G_SB.PrintLine(FileNum, FmtTxt(Msg(1686), 12, False, Prefix & Msg1, 45))  'pipes calculation
                                Msg1 = Msg(1225) 'calculation of heavy-ends
                                CancelCode2(Msg1)
                                G_SB.PrintLine(FileNum, FmtTxt(Msg(1687), 12, False, Prefix & Msg1, 45))  'heavy-ends calculation
                                PresPis = True
                            End If
                        End If
                    End If
                End If
            End If
            If UsedUDECount() > 0 Then
                If SLV.UzivVyp = 0 And .Solved Then  ' user's equations calculation
                    Msg1 = Msg(1223) 'calculation of equation
                    CancelCode2(Msg1)
                    G_SB.PrintLine(FileNum, FmtTxt(Msg(1687), 12, False, Prefix & Msg1, 45))  'calculation of equation
                    PresPis = True
                End If
            End If
            If .nHyS > 0 Or .Node.nHyN > 0 Then
                If SLV.HydrVyp = 0 And .Solved Then  ' hydraulics calculation
                    Msg1 = Msg(917) 'calculation of hydraulics
                    CancelCode2(Msg1)
                    G_SB.PrintLine(FileNum, FmtTxt(Msg(1687), 12, False, Prefix & Msg1, 45))  'calculation of hydraulics
                    PresPis = True
                End If
            End If
            If SLV.SQPD = 1 And .Solved Then
                Msg1 = Msg(921) 'calculation of sqp nonlinear optimization
                CancelCode2(Msg1)
                G_SB.PrintLine(FileNum, FmtTxt(Msg(1686), 12, False, Prefix & Msg1, 45))  'calculation of sqp nonlinear
                PresPis = True
            End If
            If PresPis Then G_SB.PrintLine(FileNum, Prefix)

            If .Node.n > 0 Then G_SB.PrintLine(FileNum, FmtNum(.Node.n, 12, 0, Prefix & Msg(70), 45))
            If .HNode.n > 0 Then G_SB.PrintLine(FileNum, FmtNum(.HNode.n, 12, 0, Prefix & Msg(65), 45))
            If .Node.nHyN > 0 Then G_SB.PrintLine(FileNum, FmtNum(.Node.nHyN, 12, 0, Prefix & Msg(764), 45))
            If .Exch.n > 0 Then G_SB.PrintLine(FileNum, FmtNum(.Exch.n, 12, 0, Prefix & Msg(64), 45))
            ' nStS is halved wherever it is used, so static-mixing streams count as pairs and
            ' single streams are the rest. For example, Strm.n = 10 and nStS = 4 print 8 single
            ' streams and 2 static-mixing entries.
            If .Strm.n - (.nStS / 2) > 0 Then G_SB.PrintLine(FileNum, FmtNum(.Strm.n - (.nStS / 2), 12, 0, Prefix & Msg(81), 45))  'single streams
            If .nHyS > 0 Then G_SB.PrintLine(FileNum, FmtNum(.nHyS, 12, 0, Prefix & Msg(765), 45))  'hydraulics streams
            If (.nStS / 2) > 0 Then G_SB.PrintLine(FileNum, FmtNum(.nStS / 2, 12, 0, Prefix & Msg(1762), 45)) 'static mixing
            If (.nEnS) > 0 Then G_SB.PrintLine(FileNum, FmtNum(.nEnS, 12, 0, Prefix & Msg(766), 45))  'energy streams
            If .C.n > 0 Then G_SB.PrintLine(FileNum, FmtNum(.C.n, 12, 0, Prefix & Msg(92), 45)) 'compounds
            If .F.n > 0 Then G_SB.PrintLine(FileNum, FmtNum(.F.n, 12, 0, Prefix & Msg(63), 45)) 'fluids
            ' These groups print the result of a counting function, not .n, so the number shown
            ' can differ from the group size. The X line appears only when X.n is greater than 2,
            ' unlike the others, which only need a positive count.
            If .T.n > 0 Then G_SB.PrintLine(FileNum, FmtNum(TemperaturesCount(), 12, 0, Prefix & Msg(62), 45)) 'temperatures
            If .P.n > 0 Then G_SB.PrintLine(FileNum, FmtNum(PressuresCount(), 12, 0, Prefix & Msg(767), 45)) 'pressures
            If .X.n > 2 Then G_SB.PrintLine(FileNum, FmtNum(WetnessesCount(), 12, 0, Prefix & Msg(786), 45)) 'molar fractions
            If .Eps.n > 0 Then G_SB.PrintLine(FileNum, FmtNum(.Eps.n, 12, 0, Prefix & Msg(905), 45)) 'roughness
            If .A.n > 0 Then G_SB.PrintLine(FileNum, FmtNum(AuxiliariesCount(), 12, 0, Prefix & Msg(1138), 45)) 'auxiliary variables
            If .Reac.n > 0 Then G_SB.PrintLine(FileNum, FmtNum(.Reac.n, 12, 0, Prefix & Msg(95), 45)) 'reactions
            If .RNode.n > 0 Then G_SB.PrintLine(FileNum, FmtNum(.RNode.n, 12, 0, Prefix & Msg(96), 45)) 'reactions on nodes
        End With
        G_SB.PrintLine(FileNum, Prefix)

    End Sub


End Module
End Namespace
