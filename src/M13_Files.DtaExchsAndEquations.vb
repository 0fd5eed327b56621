' Writes the model definition to an output file as fixed-width text tables. The tables cover
' exchangers with their hot and cold sides, heat-network nodes, and streams whose two heat-node
' ends carry different function, T, P or X references. They also cover user-defined equations
' grouped by kind and the import references of each variable. Every routine writes through G_SB
' using the caller's file number and takes its labels from Msg, so header text comes from the
' message table. Column widths are at least 10 and grow to the longest identifier, and in some
' tables also to the header text length. Row order comes either from a sort done here or from
' position arrays such as SPOS and the ones passed in.
Namespace Torlafen.Net
Partial Module M13_Files
    'DTA_SaveE Sub: writes Exchangers definition data in a WB
    'DTA_SaveHN Sub: writes Heat Network definition data in a WB
    'DTA_SaveHN2 Sub: writes also specifies TargetT
    'DTA_SaveUDE Sub: writes User Defined Equations in a WB
    'DTA_SaveUDE2 Sub: writes User Defined Equations of one kind in a WB
    'DTA_SaveImport Sub: writes IMport variable values in a WB
    Public Sub DTA_SaveE(ByVal FileNum As Integer)
        'Writes Exchangers definition data in a WB
        Dim i As Integer, e As Integer, lMSTR As Integer, lMEXC As Integer, lMT As Integer, lMP As Integer, lMX As Integer
        ' Writes two tables. The first gives four rows per balanced exchanger, one for each hot
        ' and cold inlet and outlet, with stream, function, T, P and X identifiers. The second
        ' lists area and passes. Both follow the ID order produced by SortVector.
        Dim s As String, CIStr As String, COStr As String
        ' Nothing is written, not even the blank heading lines, when there are no exchangers.
        If BDT.Exch.n = 0 Then Exit Sub
        lMSTR = GetMaxInt({10, GetActMaxLength(BDT.Strm.ID)})
        lMEXC = GetMaxInt({10, GetActMaxLength(BDT.Exch.ID)})
        ' The T, P and X widths also fit their header text, so the headers stay aligned even when
        ' every ID is short.
        lMT = GetMaxInt({10, GetActMaxLength(BDT.T.ID), Msg(134).Length})
        lMP = GetMaxInt({10, GetActMaxLength(BDT.P.ID), Msg(135).Length})
        lMX = GetMaxInt({10, GetActMaxLength(BDT.X.ID), Msg(136).Length})

        G_SB.PrintLine(FileNum, " ")
        G_SB.PrintLine(FileNum, " ")
        G_SB.PrintLine(FileNum, " " & PutSpaces(Msg(68)))
        G_SB.PrintLine(FileNum, " ")
        ' The stream column equals the 4-character arrow ("->| " or "|-> ") plus the
        ' stream width of lMSTR + 1 used in the rows below.
        s = FmtTxt(Msg(781), lMEXC + 1) + FmtTxt(Msg(132), lMSTR + 5) + FmtTxt(Msg(133), 11) + FmtTxt(Msg(134), lMT + 1) + FmtTxt(Msg(135), lMP + 1) + FmtTxt(Msg(136), lMX + 1)
        G_SB.PrintLine(FileNum, " " & s)
        ' The underline takes the header's own length, so it matches whatever width the message
        ' texts give.
        G_SB.PrintLine(FileNum, " " & New String("-"c, Len(s)))
        G_SB.PrintLine(FileNum, " ")

        Dim CI1 As String, CO1 As String, POS() As Integer
        Dim j As Integer
        ' POS receives exchanger indices ordered by ID and is reused by the second table, so both
        ' tables list exchangers in the same order.
        SortVector(1, BDT.Exch.ID, POS)
        For i = 1 To BDT.Exch.n
            j = POS(i)
            ' Exchangers with BAL other than 1 get a single line with the Msg(410) note instead of
            ' the four-row hot/cold layout.
            If BDT.Exch.BAL(j) <> 1 Then
                s = FmtTxt(BDT.Exch.ID(j), lMEXC + 1) + Msg(410)
                G_SB.PrintLine(FileNum, " " & s)
            Else
                ' A negative function index refers to IHF2 by its absolute value, a positive one
                ' to BDT.F; for example, HI(j,0) = -3 prints IHF2.ID(3). Slots 1 to 3 of HI, HO,
                ' CI and CO index the T, P and X ID lists.
                If BDT.Exch.HI(j, 0) < 0 Then CI1 = IHF2.ID(-BDT.Exch.HI(j, 0)) Else CI1 = BDT.F.ID(BDT.Exch.HI(j, 0))
                s = FmtTxt(BDT.Exch.ID(j), lMEXC + 1) + "->| " + FmtTxt(BDT.Strm.ID(BDT.Exch.HS(j)), lMSTR + 1) + FmtTxt(CI1, 11) + FmtTxt(BDT.T.ID(BDT.Exch.HI(j, 1)), lMT + 1) + FmtTxt(BDT.P.ID(BDT.Exch.HI(j, 2)), lMP + 1) + FmtTxt(BDT.X.ID(BDT.Exch.HI(j, 3)), lMX + 1)
                G_SB.PrintLine(FileNum, " " & s)
                If BDT.Exch.HO(j, 0) < 0 Then CO1 = IHF2.ID(-BDT.Exch.HO(j, 0)) Else CO1 = BDT.F.ID(BDT.Exch.HO(j, 0))
                ' Only the hot-inlet row carries the exchanger ID; the three following rows pad
                ' that column with blanks of the same width.
                s = FmtTxt("", lMEXC + 1) + "|-> " + FmtTxt(BDT.Strm.ID(BDT.Exch.HS(j)), lMSTR + 1) + FmtTxt(CO1, 11) + FmtTxt(BDT.T.ID(BDT.Exch.HO(j, 1)), lMT + 1) + FmtTxt(BDT.P.ID(BDT.Exch.HO(j, 2)), lMP + 1) + FmtTxt(BDT.X.ID(BDT.Exch.HO(j, 3)), lMX + 1)
                G_SB.PrintLine(FileNum, " " & s)
                If BDT.Exch.CI(j, 0) < 0 Then CI1 = IHF2.ID(-BDT.Exch.CI(j, 0)) Else CI1 = BDT.F.ID(BDT.Exch.CI(j, 0))
                s = FmtTxt("", lMEXC + 1) + "->| " + FmtTxt(BDT.Strm.ID(BDT.Exch.CS(j)), lMSTR + 1) + FmtTxt(CI1, 11) + FmtTxt(BDT.T.ID(BDT.Exch.CI(j, 1)), lMT + 1) + FmtTxt(BDT.P.ID(BDT.Exch.CI(j, 2)), lMP + 1) + FmtTxt(BDT.X.ID(BDT.Exch.CI(j, 3)), lMX + 1)
                G_SB.PrintLine(FileNum, " " & s)
                If BDT.Exch.CO(j, 0) < 0 Then CO1 = IHF2.ID(-BDT.Exch.CO(j, 0)) Else CO1 = BDT.F.ID(BDT.Exch.CO(j, 0))
                s = FmtTxt("", lMEXC + 1) + "|-> " + FmtTxt(BDT.Strm.ID(BDT.Exch.CS(j)), lMSTR + 1) + FmtTxt(CO1, 11, True, "  ") + FmtTxt(BDT.T.ID(BDT.Exch.CO(j, 1)), lMT + 1) + FmtTxt(BDT.P.ID(BDT.Exch.CO(j, 2)), lMP + 1) + FmtTxt(BDT.X.ID(BDT.Exch.CO(j, 3)), lMX + 1)
                G_SB.PrintLine(FileNum, " " & s)
            End If
            G_SB.PrintLine(FileNum, " ")
        Next i
        G_SB.PrintLine(FileNum, " ")
        ' The second table gives area and number of passes per exchanger, in the same order as the
        ' first.
        s = FmtTxt(Msg(781), lMEXC + 1) + FmtTxt(Msg(388), 11, False) + FmtTxt(Msg(913), 13, False)
        G_SB.PrintUnderlined(FileNum, " " & s, "-")
        For e = 1 To BDT.Exch.n
            j = POS(e)
            If BDT.Exch.BAL(j) <> 1 Then
                s = FmtTxt(BDT.Exch.ID(j), lMEXC + 1) + Msg(410)
            Else
                ' Str puts a leading space before non-negative numbers, so values sit one place in
                ' from the start of the 11- and 13-wide columns.
                s = FmtTxt(BDT.Exch.ID(j), lMEXC + 1) + FmtTxt(Str(BDT.Exch.Area(j)), 11, False) + FmtTxt(Str(BDT.Exch.Pass(j)), 13, False)
            End If
            G_SB.PrintLine(FileNum, " " & s)
        Next e
        G_SB.PrintLine(FileNum, " ")
    End Sub
    ''' <summary>
    ''' Lists each heat node with the streams in its InS list that have EnS equal to zero, one row
    ''' per stream with the function, T, P and X identifiers stored for it at that node. The node
    ''' name appears only on the node's first row.
    ''' </summary>
    Public Sub DTA_SaveHN(ByVal FileNum As Integer)
        'Writes Heat Network definition data in a WB
        Dim i As Integer, ii As Integer, iii As Integer, sEnSi As Integer, sEnSe As Integer, Pi As Integer
        Dim l As Integer, sCI As Integer, sCO As Integer, lMN As Integer, lMSTR As Integer, lMT As Integer, lMP As Integer, lMX As Integer
        Dim CI As String = "", COI As String = "", CI1 As String = "", CO1 As String = "", s As String
        If BDT.HNode.n = 0 Then Exit Sub
        lMN = GetMaxInt({10, GetActMaxLength(BDT.Node.ID)})
        lMSTR = GetMaxInt({10, GetActMaxLength(BDT.Strm.ID)})
        lMT = GetMaxInt({10, GetActMaxLength(BDT.T.ID), Msg(134).Length})
        lMP = GetMaxInt({10, GetActMaxLength(BDT.P.ID), Msg(135).Length})
        lMX = GetMaxInt({10, GetActMaxLength(BDT.X.ID), Msg(136).Length})

        G_SB.PrintLine(FileNum, " ")
        G_SB.PrintLine(FileNum, " ")
        G_SB.PrintLine(FileNum, " " & PutSpaces(Msg(69)))
        G_SB.PrintLine(FileNum, " ")
        ' The first column holds node IDs, so its width comes from lMN; the function column here
        ' is 12 wide, against 11 in the exchanger table.
        s = FmtTxt(UCase(Msg(781)), lMN + 1) + FmtTxt(Msg(132), lMSTR + 1) + FmtTxt(Msg(133), 12) + FmtTxt(Msg(134), lMT + 1) + FmtTxt(Msg(135), lMP + 1) + FmtTxt(Msg(136), lMX + 1)
        G_SB.PrintLine(FileNum, " " & s)
        G_SB.PrintLine(FileNum, " " & New String("-"c, Len(s)))
        G_SB.PrintLine(FileNum, " ")
        Dim HNpos As Integer, Spos As Integer, nsep As Integer, HNPO(,) As String
        HNodes_CurrArray(HNPO)
        ' After sorting, HNPO is read by zero-based row (sCO - 1), and its eHNode.Pos column is
        ' mapped back to a heat-node position by GetHNodePos.
        SortAndOrderArray(0, HNPO, 0)
        For sCO = 1 To BDT.HNode.n
            HNpos = GetHNodePos(HNPO(sCO - 1, eHNode.Pos))
            CO1 = BDT.Node.ID(BDT.HNode.Node(HNpos))
            nsep = 0
            For sCI = 1 To BDT.Node.nInS(BDT.HNode.Node(HNpos))
                ' Entries in Node.InS may be negative; the absolute value is used as the stream
                ' index.
                Spos = Math.Abs(BDT.Node.InS(BDT.HNode.Node(HNpos), sCI))
                ' Streams whose EnS is not zero are skipped and do not count toward nsep.
                If BDT.EnS(Spos) = 0 Then
                    nsep = nsep + 1
                    ' The function entry follows the same sign rule as in the exchanger table. The
                    ' T, P and X references come from slots 1 to 3 of the same sCI entry.
                    If BDT.HNode.Func(HNpos, sCI, 0) < 0 Then CI1 = IHF2.ID(-BDT.HNode.Func(HNpos, sCI, 0)) Else CI1 = BDT.F.ID(BDT.HNode.Func(HNpos, sCI, 0))
                    s = FmtTxt(CO1, lMN + 1) + FmtTxt(BDT.Strm.ID(Spos), lMSTR + 1) + FmtTxt(CI1, 12) + FmtTxt(BDT.T.ID(BDT.HNode.Func(HNpos, sCI, 1)), lMT + 1) + FmtTxt(BDT.P.ID(BDT.HNode.Func(HNpos, sCI, 2)), lMP + 1) + FmtTxt(BDT.X.ID(BDT.HNode.Func(HNpos, sCI, 3)), lMX + 1)
                    G_SB.PrintLine(FileNum, " " & s)
                    ' Clearing CO1 leaves the node column blank on the following rows of the same
                    ' node.
                    CO1 = ""
                End If
            Next sCI
            ' The separating blank line is written only after nodes that produced at least one
            ' row.
            If nsep > 0 Then
                G_SB.PrintLine(FileNum, " ")
            End If
        Next sCO
    End Sub
    ''' <summary>
    ''' Handles each stream with EnS zero whose start node SN1 and end node SN2 are both heat nodes.
    ''' It compares the function, T, P and X identifiers stored for that stream at the two nodes and
    ''' writes a two-row entry when any of them differ. Streams are visited in SPOS order.
    ''' </summary>
    Public Sub DTA_SaveHN2(ByVal FileNum As Integer)
        'specifies also Target T in case of unspecified tructure
        Dim i As Integer, ii As Integer, ipos As Integer, sEnSi As Integer, sEnSe As Integer, sopos As Integer, Pi As Integer, Pe As Integer, npos As Integer, PNOE As String, PNOI As String, l As Integer, Ei As Integer
        Dim lMN As Integer, lMSTR As Integer, lMT As Integer, lMP As Integer, lMX As Integer, s As String
        Dim CII As String, COI As String, CIE As String, COE As String, TI As String, TE As String, PrsI As String, PrsE As String, XI As String, XE As String, ST As String
        ' Returns when subtracting nEnS from the stream count leaves fewer than one, or when there
        ' are no heat nodes.
        If BDT.Strm.n - BDT.nEnS < 1 Then Exit Sub
        If BDT.HNode.n = 0 Then Exit Sub
        ' These widths take only the IDs into account, not the header text lengths.
        lMN = GetMaxInt({10, GetActMaxLength(BDT.Node.ID)})
        lMSTR = GetMaxInt({10, GetActMaxLength(BDT.Strm.ID)})
        lMT = GetMaxInt({10, GetActMaxLength(BDT.T.ID)})
        lMP = GetMaxInt({10, GetActMaxLength(BDT.P.ID)})
        lMX = GetMaxInt({10, GetActMaxLength(BDT.X.ID)})

        ii = 0
        For i = 1 To BDT.Strm.n
            sopos = SPOS(i)
            ST = BDT.Strm.ID(sopos)
            If BDT.EnS(sopos) = 0 Then
                sEnSi = BDT.SN1(sopos)
                sEnSe = BDT.SN2(sopos)
                ' After the IsHeatNode calls, Pi and Pe are used as heat-node positions into
                ' HNode.Func.
                If IsHeatNode(sEnSi, Pi) Then
                    If IsHeatNode(sEnSe, Pe) Then
                        ' The stream's slot in the node's InS list selects the HNode.Func entry
                        ' holding its references; the search stops at the first match.
                        For ipos = 1 To BDT.Node.nInS(sEnSi)
                            If sopos = Math.Abs(BDT.Node.InS(sEnSi, ipos)) Then
                                If BDT.HNode.Func(Pi, ipos, eFunc.F) < 0 Then
                                    CII = IHF2.ID(-BDT.HNode.Func(Pi, ipos, eFunc.F))
                                Else
                                    CII = BDT.F.ID(BDT.HNode.Func(Pi, ipos, eFunc.F))
                                End If
                                TI = BDT.T.ID(BDT.HNode.Func(Pi, ipos, eFunc.T))
                                PrsI = BDT.P.ID(BDT.HNode.Func(Pi, ipos, eFunc.P))
                                XI = BDT.X.ID(BDT.HNode.Func(Pi, ipos, eFunc.X))
                                Exit For
                            End If
                        Next ipos
                        For ipos = 1 To BDT.Node.nInS(sEnSe)
                            If sopos = Math.Abs(BDT.Node.InS(sEnSe, ipos)) Then
                                If BDT.HNode.Func(Pe, ipos, eFunc.F) < 0 Then
                                    COI = IHF2.ID(-BDT.HNode.Func(Pe, ipos, eFunc.F))
                                Else
                                    COI = BDT.F.ID(BDT.HNode.Func(Pe, ipos, eFunc.F))
                                End If
                                TE = BDT.T.ID(BDT.HNode.Func(Pe, ipos, eFunc.T))
                                PrsE = BDT.P.ID(BDT.HNode.Func(Pe, ipos, eFunc.P))
                                XE = BDT.X.ID(BDT.HNode.Func(Pe, ipos, eFunc.X))
                                Exit For
                            End If
                        Next ipos
                        ' A single mismatch is enough to list the stream, for example the same
                        ' function but a different temperature ID at the two ends.
                        If CII <> COI Or TI <> TE Or PrsI <> PrsE Or XI <> XE Then
                            ii = ii + 1
                            ' ii counts listed streams, and the heading block is written only on
                            ' the first one, so nothing at all is printed when every pair of ends
                            ' matches.
                            If ii = 1 Then
                                G_SB.PrintLine(FileNum, " ")
                                G_SB.PrintLine(FileNum, " ")
                                G_SB.PrintLine(FileNum, " " & PutSpaces(Msg(61)) & " - " & PutSpaces(Msg(39)))
                                G_SB.PrintLine(FileNum, " ")
                                s = FmtTxt(Msg(132), lMSTR + 1) + FmtTxt(Msg(50), lMN + 1) + FmtTxt(Msg(133), 12) + FmtTxt(Msg(134), lMT + 1) + FmtTxt(Msg(135), lMP + 1) + FmtTxt(Msg(136), lMX + 1)
                                G_SB.PrintLine(FileNum, " " & s)
                                G_SB.PrintLine(FileNum, " " & New String("-"c, Len(s)))
                                G_SB.PrintLine(FileNum, " ")
                            End If
                            ' The first row shows the start node with its references; the second
                            ' shows the end node with a blank stream column.
                            s = FmtTxt(ST, lMSTR + 1) + FmtTxt(BDT.Node.ID(sEnSi), lMN + 1) + FmtTxt(CII, 12) + FmtTxt(TI, lMT + 1) + FmtTxt(PrsI, lMP + 1) + FmtTxt(XI, lMX + 1)
                            G_SB.PrintLine(FileNum, " " & s)
                            s = FmtTxt("", lMSTR + 1) + FmtTxt(BDT.Node.ID(sEnSe), lMN + 1) + FmtTxt(COI, 12) + FmtTxt(TE, lMT + 1) + FmtTxt(PrsE, lMP + 1) + FmtTxt(XE, lMX + 1)
                            G_SB.PrintLine(FileNum, " " & s)
                            G_SB.PrintLine(FileNum, " ")
                        End If

                    End If
                End If
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Writes the equations heading, then the equations in four groups by their Used value, 0
    ''' through 3. It calls DTA_SaveUDE2 once per value with the shared ID column width.
    ''' </summary>
    Public Sub DTA_SaveUDE(ByVal FileNum As Integer)
        'writes User Defined Equations in a WB
        Dim ii As Integer, lmUDE As Integer, s As String
        Dim CI As String = "", COI As String = ""
        If BDT.UDE.n = 0 Then Exit Sub
        lmUDE = GetMaxInt({10, GetActMaxLength(BDT.UDE.ID)})
        G_SB.PrintLine(FileNum, " ")
        G_SB.PrintLine(FileNum, " ")
        G_SB.PrintLine(FileNum, " " & PutSpaces(Msg(1233)))
        G_SB.PrintLine(FileNum, " ")
        ' Each entry has an ID column, a 60-wide description/body column and a trailing note; the
        ' second heading line sits under the body column.
        s = FmtTxt(Msg(781), lmUDE + 1) + FmtTxt(Msg(124), 60) + Msg(1141)
        G_SB.PrintLine(FileNum, " " & s)
        s = FmtTxt("", lmUDE + 1) + Msg(1234)
        G_SB.PrintLine(FileNum, " " & s)
        ' The underline width is fixed at ID width plus 60 plus 10 instead of being taken from the
        ' header strings.
        G_SB.PrintLine(FileNum, " " & New String("-"c, lmUDE + 1 + 60 + 10))
        DTA_SaveUDE2(FileNum, lmUDE, 0)
        DTA_SaveUDE2(FileNum, lmUDE, 1)
        DTA_SaveUDE2(FileNum, lmUDE, 2)
        DTA_SaveUDE2(FileNum, lmUDE, 3)
    End Sub
    ''' <summary>
    ''' Writes every equation whose Used value equals WhatToSave. Each gets a line with ID,
    ''' description and kind label. BreakCode then splits the body at width 58 into lines printed in
    ''' the 60-wide column, followed by a blank line.
    ''' </summary>
    Public Sub DTA_SaveUDE2(ByVal FileNum As Integer, ByVal ULen As Integer, ByVal WhatToSave As Integer)
        Dim i As Integer, j As Integer, k As Integer, n As Integer
        Dim s As String, sCode As String, sExt As String, sCon As String
        Dim sa() As String
        Dim POS() As Integer
        SortVector(1, BDT.UDE.ID, POS)
        n = 0
        For k = 1 To BDT.UDE.n
            i = POS(k)
            ' For kind 3 the sorted index is replaced by k, so those equations keep their stored
            ' order while the other kinds follow ID order.
            If WhatToSave = 3 Then i = k
            If BDT.UDE.Used(i) = WhatToSave Then
                n = n + 1
                sExt = ""
                sCon = ""
                ' Kinds 1 and 2 share the same label. Kind 2 always gets the bracketed Msg(1875)
                ' note, while kind 0 gets it only when IsUserEquationFree returns True for that
                ' equation.
                Select Case BDT.UDE.Used(i)
                    Case 0
                        sExt = Msg(2088)
                        sCon = ""
                        If IsUserEquationFree(i, 0, 0, "", "") Then sCon = "(" + Msg(1875) + ")"
                    Case 1
                        sExt = Msg(2091)
                        sCon = ""
                    Case 2
                        sExt = Msg(2091)
                        sCon = "(" + Msg(1875) + ")"
                    Case 3
                        sExt = Msg(2107)
                        sCon = ""
                End Select
                s = FmtTxt(BDT.UDE.ID(i), ULen + 1) + FmtTxt(BDT.UDE.Desc(i), 60) + sExt
                G_SB.PrintLine(FileNum, " " & s)
                sCode = ConvertReferences(BDT.UDE.Body(i), False)
                BreakCode(sCode, 58, sa)
                ' sa is read from index 0 to UBound, so every wrapped piece of the body gets its
                ' own padded row.
                For j = 0 To UBound(sa)
                    s = FmtTxt("", ULen + 1) + FmtTxt(sa(j), 60) + sCon
                    G_SB.PrintLine(FileNum, " " & s)
                    ' Clearing sCon keeps the note on the first body line only.
                    sCon = ""
                Next j
                G_SB.PrintLine(FileNum, " ")
            End If
        Next k
    End Sub
    ''' <summary>
    ''' Writes import references for every stream and for each component of qualifying streams, then
    ''' for the T, P, X, Eps and A variables. Each group follows its position array. IMP_Unpack
    ''' splits each stored ImpRef into the six fields Ic to Ir, which DTA_SaveImport2 writes with
    ''' the name, symbol and description, sharing the running counter n.
    ''' </summary>
    Public Sub DTA_SaveImport(ByVal FileNum As Integer, ByVal TPOS() As Integer, ByVal PPOS() As Integer, ByVal XPos() As Integer, ByVal EpsPOS() As Integer, ByVal VPos() As Integer)
        'writes IMport variable values in a WB
        Dim i As Integer, ii As Integer, iii As Integer, n As Integer, lmUDE As Integer
        Dim s As String
        Dim Ic As String = ""
        Dim Ia As String = ""
        Dim Ib As String = ""
        Dim Id As String = ""
        Dim Isp As String = ""
        Dim Ir As String = ""
        Dim Iref(0) As String
        n = 0
        ' One ID width serves all groups: the largest of 10 and every stream, component, T, P, X,
        ' Eps and A identifier length.
        lmUDE = 10
        lmUDE = GetMaxInt({lmUDE, GetActMaxLength(BDT.Strm.ID)})
        lmUDE = GetMaxInt({lmUDE, GetActMaxLength(BDT.C.ID)})
        lmUDE = GetMaxInt({lmUDE, GetActMaxLength(BDT.T.ID)})
        lmUDE = GetMaxInt({lmUDE, GetActMaxLength(BDT.P.ID)})
        lmUDE = GetMaxInt({lmUDE, GetActMaxLength(BDT.X.ID)})
        lmUDE = GetMaxInt({lmUDE, GetActMaxLength(BDT.Eps.ID)})
        lmUDE = GetMaxInt({lmUDE, GetActMaxLength(BDT.A.ID)})
        Dim sii As String
        For i = 1 To BDT.Strm.n
            ii = SPOS(i)
            sii = GetStrmSymbol(ii)
            ' The six field variables are shared by every row and are refilled by IMP_Unpack right
            ' before each write.
            IMP_Unpack(BDT.Strm.ImpRef(ii), "", Ic, Ia, Ib, Id, Isp, Ir, True)
            DTA_SaveImport2(FileNum, lmUDE, BDT.Strm.ID(ii), sii, BDT.Strm.Desc(ii), Ic, Ia, Ib, Id, Isp, Ir, n)
            ' Per-component entries are written only when there is more than one component and
            ' MS(ii) equals ii.
            If Not (BDT.C.n = 1 Or BDT.MS(ii) <> ii) Then
                For iii = 1 To BDT.C.n
                    ' Component rows are named by the component ID followed by the stream ID in
                    ' angle brackets; for example, component H2O of stream S1 gives H2O<S1>.
                    s = BDT.C.ID(iii) + "<" + BDT.Strm.ID(ii) + ">"
                    IMP_Unpack(BDT.C.ImpRef(ii, iii), "", Ic, Ia, Ib, Id, Isp, Ir, True)
                    DTA_SaveImport2(FileNum, lmUDE, s, VarTP.C, GetVarDesc2("C", ii, iii), Ic, Ia, Ib, Id, Isp, Ir, n)
                Next iii
            End If
        Next i
        ' The position arrays passed in are read from index 1 up to each group's count, so each
        ' must hold at least that many entries.
        For i = 1 To BDT.T.n
            ii = TPOS(i)
            IMP_Unpack(BDT.T.ImpRef(ii), "", Ic, Ia, Ib, Id, Isp, Ir, True)
            DTA_SaveImport2(FileNum, lmUDE, BDT.T.ID(ii), VarTP.T, BDT.T.Desc(ii), Ic, Ia, Ib, Id, Isp, Ir, n)
        Next i
        For i = 1 To BDT.P.n
            ii = PPOS(i)
            IMP_Unpack(BDT.P.ImpRef(ii), "", Ic, Ia, Ib, Id, Isp, Ir, True)
            DTA_SaveImport2(FileNum, lmUDE, BDT.P.ID(ii), VarTP.P, BDT.P.Desc(ii), Ic, Ia, Ib, Id, Isp, Ir, n)
        Next i
        For i = 1 To BDT.X.n
            ii = XPos(i)
            IMP_Unpack(BDT.X.ImpRef(ii), "", Ic, Ia, Ib, Id, Isp, Ir, True)
            DTA_SaveImport2(FileNum, lmUDE, BDT.X.ID(ii), VarTP.X, BDT.X.Desc(ii), Ic, Ia, Ib, Id, Isp, Ir, n)
        Next i
        For i = 1 To BDT.Eps.n
            ii = EpsPOS(i)
            IMP_Unpack(BDT.Eps.ImpRef(ii), "", Ic, Ia, Ib, Id, Isp, Ir, True)
            DTA_SaveImport2(FileNum, lmUDE, BDT.Eps.ID(ii), VarTP.Eps, BDT.Eps.Desc(ii), Ic, Ia, Ib, Id, Isp, Ir, n)
        Next i
        For i = 1 To BDT.A.n
            ii = VPos(i)
            IMP_Unpack(BDT.A.ImpRef(ii), "", Ic, Ia, Ib, Id, Isp, Ir, True)
            ' A variables are written with the VarTP.V symbol.
            DTA_SaveImport2(FileNum, lmUDE, BDT.A.ID(ii), VarTP.V, BDT.A.Desc(ii), Ic, Ia, Ib, Id, Isp, Ir, n)
        Next i
        ' A closing blank line follows only when DTA_SaveImport2 has left n above zero.
        If n > 0 Then G_SB.PrintLine(FileNum, " ")
    End Sub
End Module
End Namespace
