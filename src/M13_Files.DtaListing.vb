' Writes a plain-text listing of the current BDT model to the file named by the caller, one titled
' table per kind of data. The header and import time are written straight to the file; every later
' line goes through the shared G_SB builder, which SaveOnDisk writes to the same path at the end.
' Stream loops print in the order SortStreams leaves in SPOS, and most variable lists print in the
' order that M60_Sort.SortVector returns for their IDs. The helper savers then add their own
' sections, and the import saver receives the same order arrays.
Imports System.Text


Namespace Torlafen.Net
Partial Module M13_Files


    ''' <summary>
    ''' Returns True only when every section and the final SaveOnDisk finish without an exception.
    ''' On any exception it restores the cursor, shows an error and returns False, so nothing after
    ''' the failing step is written.
    ''' </summary>
    Function DTA_Save(ByVal FileDTA As String) As Boolean
        Dim Fn As Integer
        Dim p As Integer, i As Integer, Ic As Integer, ps As Integer
        Dim ssRow As Integer, MaxLNode As Integer, MaxLStrm As Integer, MaxLExch As Integer
        Dim MaxLC As Integer, MaxLP As Integer, MaxLX As Integer, MaxLA As Integer, MaxLEps As Integer, LinesToPrint As Integer, Msg As String, Msg1 As String
        Dim L1 As Integer, L2 As Integer, L3 As Integer, L6 As Integer, Result As Boolean, LbMMD As Integer
        Dim i1 As Integer, Pres As Double, MCN As String
        Dim ImpOrd() As Integer, Cu As String, UnitID As String
        Dim TOrd() As Integer, POrd() As Integer, XOrd() As Integer, EpsOrd() As Integer, AOrd() As Integer
        Dim HasPD As Boolean
        Dim ExchA(,) As String
        Dim ss1 As Integer = 0, s1 As String
        Dim XUn1 As String, XUn2 As String

        Try


            M07_Common3.CursorWait2Current()

            ' The file is opened in Output mode, which truncates any existing content before
            ' SaveHeader2 and SaveImpTime write to it.
            Fn = FreeFile()
            FileOpen(Fn, FileDTA, OpenMode.Output)

            Call SaveHeader2(Fn, " ")

            Call SaveImpTime(Fn, " ")

            ' The handle is closed here, so later PrintLine calls that pass Fn depend on G_SB
            ' buffering the text rather than writing to this handle.
            FileClose(Fn)

            ' G_SB is a shared builder; a fresh StringBuilder is attached here so no text from a
            ' previous listing is carried into this one.
            G_SB = New ClsSBuilder
            G_SB.sb = New StringBuilder

            Call SaveGlobData(Fn, " ")

            G_SB.PrintLine(Fn, " ")

            ' Each ID column width is the longest ID in its list, but never less than 10. For
            ' example, node IDs up to 14 characters give MaxLNode = 14, and IDs up to 6 characters
            ' give 10.
            MaxLNode = M82_Libra.GetMaxInt({10, GetActMaxLength(BDT.Node.ID)})

            MaxLStrm = M82_Libra.GetMaxInt({10, GetActMaxLength(BDT.Strm.ID)})

            MaxLExch = M82_Libra.GetMaxInt({10, GetActMaxLength(BDT.Exch.ID)})

            MaxLC = M82_Libra.GetMaxInt({10, GetActMaxLength(BDT.T.ID)})

            MaxLP = M82_Libra.GetMaxInt({10, GetActMaxLength(BDT.P.ID)})

            MaxLX = M82_Libra.GetMaxInt({10, GetActMaxLength(BDT.X.ID)})

            MaxLA = M82_Libra.GetMaxInt({10, GetActMaxLength(BDT.A.ID)})

            MaxLEps = M82_Libra.GetMaxInt({10, GetActMaxLength(BDT.Eps.ID)})


            ' These hold how far each width exceeds the base of 10. L2, L3 and L6 shift the
            ' hydraulic stream header columns further down.
            L1 = MaxLNode - 10
            L2 = MaxLStrm - 10
            LbMMD = MaxLExch - 10
            L3 = MaxLC - 10
            L6 = MaxLEps - 10


            's12.9.0.2

            Msg = M82_Libra.PutSpaces(M11_DESC2.Msg(97, -1))

            G_SB.PrintLine(Fn, " " & Msg)


            G_SB.PrintLine(Fn, " ")

            'Components
            '----------
            Msg = M82_Libra.FmtTxt(M11_DESC2.Msg(781, -1), 11, True) & M82_Libra.FmtTxt(M11_DESC2.Msg(124, -1), 31, True) & M82_Libra.FmtTxt(M11_DESC2.Msg(879, -1), 31, True)

            G_SB.PrintUnderlined(Fn, " " & Msg, "-")

            ' Components are printed in storage order, because the loop below uses i directly
            ' rather than ImpOrd. ImpOrd is replaced by the node sort before anything reads it.
            Call M60_Sort.SortVector(1, BDT.C.ID, ImpOrd)

            For i = 1 To BDT.C.n

                p = i

                's6.3.069
                G_SB.PrintLine(Fn, " " & M82_Libra.FmtTxt(BDT.C.ID(p), 11, True) & M82_Libra.FmtTxt(BDT.C.Desc(p), 31, True) & M82_Libra.FmtTxt(BDT.C.DtbID(p), 31, True))

            Next i


            'Nodes
            '-----
            If BDT.Node.n > 0 Then


                G_SB.PrintLine(Fn, " ")

                G_SB.PrintLine(Fn, " ")

                G_SB.PrintLine(Fn, " " & M82_Libra.PutSpaces(M11_DESC2.Msg(40, -1)))

                G_SB.PrintLine(Fn, " ")

                Msg = M82_Libra.FmtTxt(M11_DESC2.Msg(781, -1), MaxLNode + 1, True) & M82_Libra.FmtTxt(M11_DESC2.Msg(124, -1), 31, True) & M82_Libra.FmtTxt(M11_DESC2.Msg(1141, -1), 25, True)

                G_SB.PrintUnderlined(Fn, " " & Msg, "-")

                Call M60_Sort.SortVector(1, BDT.Node.ID, ImpOrd)
            End If

            ' The loop starts at 0 so that index 0 can be reached. The Exit For stops an empty
            ' node list from reading ImpOrd, which is only filled when there are nodes.
            For i = 0 To BDT.Node.n

                If BDT.Node.n < 1 Then Exit For

                ' Rows follow the sorted ID order that SortVector returned in ImpOrd.
                p = ImpOrd(i)

                Msg = BDT.Node.Desc(p)

                Msg1 = ""

                ' Position 0 is printed as the environment node with a fixed description and the
                ' Msg(410) flag, instead of its stored description.
                If p = 0 Then
                    Msg = M11_DESC2.Msg(411, -1) 'Environment
                    Msg1 = M11_DESC2.Msg(410, -1)
                Else
                    ' The flag column combines two markers. BaN not equal to 1 together with HyN =
                    ' 1 gives both labels joined by a comma, and either condition alone gives its
                    ' single label. When neither holds, the column is blank.
                    If BDT.Node.BaN(p) <> 1 And BDT.Node.HyN(p) = 1 Then
                        Msg1 = M11_DESC2.Msg(410, -1) & "," & M11_DESC2.Msg(409, -1)
                    ElseIf BDT.Node.HyN(p) = 1 Then
                        Msg1 = M11_DESC2.Msg(409, -1)
                    ElseIf BDT.Node.BaN(p) <> 1 Then
                        Msg1 = M11_DESC2.Msg(410, -1)
                    End If
                End If

                G_SB.PrintLine(Fn, " " & M82_Libra.FmtTxt(BDT.Node.ID(p), MaxLNode + 1, True) & M82_Libra.FmtTxt(Msg, 31, True) & M82_Libra.FmtTxt(Msg1, 25, True))

            Next i


            'Hydraulic Nodes

            LinesToPrint = HydraulicNodesCount()

            ' The section title and column header appear only when at least one node is hydraulic.
            ' The loop below checks the same count before it prints any rows.
            If LinesToPrint > 0 Then

                G_SB.PrintLine(Fn, " ")

                G_SB.PrintLine(Fn, " ")

                G_SB.PrintLine(Fn, " " & M82_Libra.PutSpaces(UCase(M11_DESC2.Msg(787, -1))) & "   " & M05_Common.GetTaskUnit("L", True))


                G_SB.PrintLine(Fn, " ")

                ' The middle header column is the header text plus 3 characters wide. Each row's
                ' pressure value below uses that text length minus 3 and is followed by three
                ' spaces, which keeps the pressure variable ID under the last header.
                Msg = M82_Libra.FmtTxt(M11_DESC2.Msg(781, -1), MaxLNode + 1, True) & M82_Libra.FmtTxt(M11_DESC2.Msg(848, -1), Len(M11_DESC2.Msg(848, -1)) + 3, True) & M82_Libra.FmtTxt(M11_DESC2.Msg(849, -1), 25, True)

                G_SB.PrintUnderlined(Fn, " " & Msg, "-")

            End If


            'Nodes
            '-----
            For Ic = 1 To BDT.Node.n

                ' The loop reuses ImpOrd from the node sort above, so rows come out in sorted
                ' node-ID order.
                If LinesToPrint < 1 Then Exit For

                i = ImpOrd(Ic)

                If BDT.Node.HyN(i) = 1 Then

                    'Hydraulic

                    Pres = BDT.Node.HyH(i)

                    ' Node.Pres holds an index into the pressure list, and the row shows that
                    ' pressure variable's ID.
                    s1 = BDT.P.ID((BDT.Node.Pres(i)))


                    G_SB.PrintLine(Fn, " " & M82_Libra.FmtTxt(BDT.Node.ID(i), MaxLNode + 1, True) & M82_Libra.FmtNum(Pres, Len(M11_DESC2.Msg(848, -1)) - 3, 2) & Space(3) & s1)

                End If

            Next Ic


            'Streams
            '-------
            If BDT.Strm.n > 0 Then


                G_SB.PrintLine(Fn, " ")

                G_SB.PrintLine(Fn, " ")

                G_SB.PrintLine(Fn, " " & M82_Libra.PutSpaces(M11_DESC2.Msg(61, -1)))

                G_SB.PrintLine(Fn, " ")

                ' Both node columns use MaxLNode so the from-node and to-node IDs line up with the
                ' node tables above.
                Msg = M82_Libra.FmtTxt(M11_DESC2.Msg(781, -1), MaxLStrm + 1, True) & M82_Libra.FmtTxt(M11_DESC2.Msg(116, -1), MaxLNode + 1, True) & M82_Libra.FmtTxt(M11_DESC2.Msg(117, -1), MaxLNode + 1, True)

                ' The equality column exists only when there is more than one component. Each row
                ' below checks the same condition so that rows and header stay in step.
                If BDT.C.n > 1 Then
                    Msg = Msg & M82_Libra.FmtTxt(M11_DESC2.Msg(44, -1), M11_DESC2.Msg(44, -1).Length + 1, True) 'Equals
                End If

                Msg = Msg & M82_Libra.FmtTxt(M11_DESC2.Msg(124, -1), 30, True)

                G_SB.PrintUnderlined(Fn, " " & Trim(Msg), "-")

            End If

            ' SortStreams must run before any SPOS read. Every stream loop from here on maps
            ' display position Ic to a stream index through SPOS.
            Call SortStreams()


            For Ic = 1 To BDT.Strm.n

                i = SPOS(Ic)

                Msg = " " & M82_Libra.FmtTxt(BDT.Strm.ID(i), MaxLStrm + 1, True) & M82_Libra.FmtTxt(BDT.Node.ID(BDT.SN1(i)), MaxLNode + 1, True) & M82_Libra.FmtTxt(BDT.Node.ID(BDT.SN2(i)), MaxLNode + 1, True)

                If BDT.C.n > 1 Then

                    ' MS(i) = i means the stream is not tied to another stream, so the cell is
                    ' blank but padded to the header width. Otherwise it shows the ID of stream
                    ' MS(i).
                    If Not (BDT.MS(i) = i) Then
                        Msg = Msg & M82_Libra.FmtTxt(BDT.Strm.ID(BDT.MS((i))), M11_DESC2.Msg(44, -1).Length + 1, True)
                    Else
                        Msg = Msg & M82_Libra.FmtTxt("", M11_DESC2.Msg(44, -1).Length + 1, True) 'Equals
                    End If
                End If

                Msg = Msg & BDT.Strm.Desc(i)

                G_SB.PrintLine(Fn, Msg)

            Next Ic

            'Defined Reactions Data
            '----------------------

            If BDT.Reac.n > 0 Then


                's12.9.0.22
                's12.9.0.19
                G_SB.PrintLine(Fn, " ")

                G_SB.PrintLine(Fn, " ")

                G_SB.PrintLine(Fn, " " & M82_Libra.PutSpaces(M11_DESC2.Msg(45, -1)))


                G_SB.PrintLine(Fn, " ")

                'definition line

                Msg = M82_Libra.FmtTxt("", 15, True) & M11_DESC2.Msg(46, -1)   'Stoichoimetric coefficients for components                             [Heat]'
                G_SB.PrintLine(Fn, " " & Msg)


                ' The header numbers the component columns 1 to C.n, 7 characters each, matching
                ' the order of the SC coefficients printed in each row.
                Msg = M82_Libra.FmtTxt(M11_DESC2.Msg(781, -1), 11, True) & M82_Libra.FmtNum(1, 7, 0) 'reaction

                For Ic = 2 To BDT.C.n

                    Msg = Msg & M82_Libra.FmtNum(Ic, 7, 0)

                Next Ic

                Msg = Msg & " " & M82_Libra.FmtTxt(M11_DESC2.Msg(923, -1), 11)

                Msg = Msg & " " & M11_DESC2.Msg(124, -1)

                G_SB.PrintUnderlined(Fn, " " & Msg, "-")

                ' The sorted order in ImpOrd is not used for reactions, because p = Ic below
                ' prints them in storage order.
                Call M60_Sort.SortVector(1, BDT.Reac.ID, ImpOrd)

                For Ic = 1 To BDT.Reac.n

                    p = Ic

                    s1 = M82_Libra.FmtTxt(BDT.Reac.ID(p), 11, True)

                    For i = 1 To BDT.C.n

                        ' Each row prints one stoichiometric coefficient per component, in
                        ' component index order, followed by the heat value rounded with Round4.
                        s1 = s1 & M82_Libra.FmtVal(BDT.Reac.SC(p, i), 4, 2)

                    Next i

                    s1 = s1 & " " & M82_Libra.FmtTxt(M05_Common.Round4(BDT.Reac.Heat(p)), 11)

                    s1 = s1 & " " & BDT.Reac.Desc(p)

                    G_SB.PrintLine(Fn, " " & s1)

                Next Ic


                If BDT.RNode.n > 0 Then

                    'Reaction Scenarios and Target Streams
                    '=================================

                    Call RNodes_CurrArray(ExchA, 0)

                    ' ExchA rows are zero-based, so reaction node Ic is read from ExchA(Ic - 1,
                    ' 0). Its name is then mapped back to a BDT.RNode position by GetRNodePos.
                    Call SortAndOrderArray(0, ExchA, 0)

                    G_SB.PrintLine(Fn, " ")

                    G_SB.PrintLine(Fn, " ")

                    G_SB.PrintLine(Fn, " " & M82_Libra.PutSpaces(M11_DESC2.Msg(49, -1)))

                    G_SB.PrintLine(Fn, " ")

                    s1 = M82_Libra.FmtTxt(M11_DESC2.Msg(50, -1), MaxLNode + 1, True) & M82_Libra.FmtTxt(M11_DESC2.Msg(105, -1), 12, True)

                    G_SB.PrintUnderlined(Fn, " " & s1, "-")

                    For Ic = 1 To BDT.RNode.n

                        MCN = ExchA(Ic - 1, 0)

                        i = GetRNodePos(ExchA(Ic - 1, 0))

                        For ss1 = 1 To BDT.RNode.NR(i)

                            ' A node with InvR = 1 leaves the loop before its first row, so it
                            ' produces no lines at all.
                            If BDT.RNode.InvR(i) = 1 Then Exit For

                            G_SB.PrintLine(Fn, " " & M82_Libra.FmtTxt(MCN, MaxLNode + 1, True) & M82_Libra.FmtTxt(BDT.Reac.ID(BDT.RNode.Reac(i, ss1)), 12, True))

                            ' The node name is cleared after its first reaction. Later reactions
                            ' of the same node print under a blank name cell, which gives a
                            ' grouped look.
                            MCN = ""

                        Next ss1

                    Next Ic

                End If

            End If

            'Mixing Streams
            If BDT.Strm.n - BDT.nEnS > 0 Then

                G_SB.PrintLine(Fn, " ")

                G_SB.PrintLine(Fn, " ")

                ' Single-component models show value and error on the stream line. Multi-component
                ' models add a label column, and their stream lines carry a narrower type cell.
                If BDT.C.n = 1 Then

                    s1 = M82_Libra.FmtTxt(M11_DESC2.Msg(781, -1), MaxLStrm + 1, True) & M82_Libra.FmtTxt(M11_DESC2.Msg(121, -1), 7, True) & M82_Libra.FmtTxt(M11_DESC2.Msg(1626, -1), 13) & M82_Libra.FmtTxt(M11_DESC2.Msg(998, -1), 14)


                Else

                    s1 = M82_Libra.FmtTxt(M11_DESC2.Msg(781, -1), MaxLStrm + 1, True) & M82_Libra.FmtTxt(M11_DESC2.Msg(126, -1), 12, True) & M82_Libra.FmtTxt(M11_DESC2.Msg(121, -1), 14, True) & M82_Libra.FmtTxt(M11_DESC2.Msg(1626, -1), 9, True) & M82_Libra.FmtTxt(M11_DESC2.Msg(998, -1), 13, True)

                End If

                ' ssRow marks where the unit text begins on every row of this section. It is one
                ' column past the end of the header.
                ssRow = Len(s1) + 1


            End If


            ' This loop prints only streams with EnS = 0. The Exit For skips it when every stream
            ' is an enthalpy stream.
            For Ic = 1 To BDT.Strm.n

                If BDT.Strm.n - BDT.nEnS < 1 Then Exit For

                i = SPOS(Ic)

                ' The title and header are printed on the first pass rather than before the loop,
                ' so they appear only when the section has rows.
                If Ic = 1 Then

                    G_SB.PrintLine(Fn, " " & M82_Libra.PutSpaces(M11_DESC2.Msg(122, -1)))


                    G_SB.PrintLine(Fn, " ")


                    G_SB.PrintUnderlined(Fn, " " & s1, "-")


                End If

                If BDT.EnS(i) = 0 Then

                    If BDT.C.n = 1 Then


                        s1 = M82_Libra.FmtTxt(BDT.Strm.ID(i), MaxLStrm + 1, True) & M82_Libra.FmtTxt(BDT.Strm.Tp(i), 6, True) & M82_Libra.FmtVar(BDT.Strm.InV(i), 9, 4)

                        'Error 
                        'M 4
                        'TV 5
                        If Left(BDT.Strm.Tp(i), 1) = ValTP.M Then

                            ' A negative MErr is printed as its absolute value followed by "%". A
                            ' non-negative MErr is followed by a space so both forms take the same
                            ' width. The same rule is used in every error column below.
                            If BDT.Strm.MErr(i) < 0 Then

                                s1 = s1 & M82_Libra.FmtVar(Math.Abs((BDT.Strm.MErr(i))), 9, 4) & "%"

                            Else

                                s1 = s1 & M82_Libra.FmtVar(BDT.Strm.MErr((i)), 9, 4) & " "

                            End If

                        End If

                        ' Pads or cuts the row to exactly ssRow characters before the unit. For
                        ' example, with ssRow = 50 a 42-character row gains 8 spaces, and a
                        ' 55-character row loses its last 5 characters.
                        s1 = Left(s1 & Space(ssRow), ssRow) & "  "

                        ' StS = 1 selects the "M" stream unit and other streams get "MF". The
                        ' FromPer basis then appends a label in parentheses.
                        If BDT.EnS(i) = 1 Then

                            s1 = s1 & GetStreamUnit("HF", BDT.FlowBas(i))

                        ElseIf BDT.StS(i) = 1 Then

                            s1 = s1 & GetStreamUnit("M", BDT.FlowBas(i))

                        Else

                            s1 = s1 & GetStreamUnit("MF", BDT.FlowBas(i))

                        End If

                        If BDT.FlowBas(i) = FBasT.FromPer Then

                            s1 = s1 & "(" & M11_DESC2.Msg(2110, -1) & ")"

                        End If


                        G_SB.PrintLine(Fn, " " & s1)

                    End If


                    If BDT.C.n > 1 Then

                        ' ps is the stream whose concentration data is printed. A stream tied to
                        ' another stream through MS shows that stream's component types, values,
                        ' errors and concentration basis.
                        If Not (i = BDT.MS(i)) Then
                            ps = BDT.MS((i))
                        Else
                            ps = i
                        End If

                        G_SB.PrintLine(Fn, " ")

                        Cu = M11_DESC2.Msg(60, -1)

                        ' StS = 1 replaces the label column text with Msg(1805); all other streams
                        ' use Msg(60).
                        If BDT.StS(i) = 1 Then

                            Cu = M11_DESC2.Msg(1805, -1)

                        End If

                        ' The stream line uses a 3-character type cell and an 11-wide value, which
                        ' is narrower than the single-component layout.
                        s1 = M82_Libra.FmtTxt(BDT.Strm.ID(i), MaxLStrm + 1, True) & M82_Libra.FmtTxt(Cu, 12, True) & M82_Libra.FmtTxt(BDT.Strm.Tp(i), 3, True) & M82_Libra.FmtVar(BDT.Strm.InV(i), 11, 4) & "  "

                        'Error 
                        'M 4
                        'TV 5
                        If Left(BDT.Strm.Tp(i), 1) = ValTP.M Then

                            If BDT.Strm.MErr(i) < 0 Then

                                s1 = s1 & M82_Libra.FmtVar(Math.Abs((BDT.Strm.MErr(i))), 8, 4) & "%"

                            Else

                                s1 = s1 & M82_Libra.FmtVar(BDT.Strm.MErr((i)), 8, 4) & " "

                            End If

                        End If

                        s1 = Left(s1 & Space(ssRow), ssRow) & "  "

                        If BDT.EnS(i) = 1 Then

                            s1 = s1 & GetStreamUnit("HF", BDT.FlowBas(i))

                        ElseIf BDT.StS(i) = 1 Then

                            s1 = s1 & GetStreamUnit("M", BDT.FlowBas(i))

                        Else

                            s1 = s1 & GetStreamUnit("MF", BDT.FlowBas(i))

                        End If

                        If BDT.FlowBas(i) = FBasT.FromPer Then

                            s1 = s1 & "(" & M11_DESC2.Msg(2110, -1) & ")"

                        End If


                        G_SB.PrintLine(Fn, " " & s1)

                        UnitID = GetConcUnitsDesc(BDT.ConcBas(ps))

                        ' One indented line is printed per component. The first cell is blank to
                        ' the stream-ID width, so component IDs line up under the label column.
                        For i1 = 1 To BDT.C.n

                            s1 = M82_Libra.FmtTxt("", MaxLStrm + 1, True) & M82_Libra.FmtTxt(BDT.C.ID(i1), 12, True) & M82_Libra.FmtTxt(BDT.C.Tp(ps, i1), 4, True) & M82_Libra.FmtVar(BDT.C.InV(ps, i1), 8, 6)

                            'Error
                            If Left(BDT.C.Tp(ps, i1), 1) = ValTP.M Then

                                If BDT.C.MErr(ps, i1) < 0 Then

                                    s1 = s1 & M82_Libra.FmtVar(Math.Abs((BDT.C.MErr(ps, i1))), 10, 6) & "%"

                                Else

                                    s1 = s1 & M82_Libra.FmtVar(BDT.C.MErr(ps, i1), 10, 6) & " "

                                End If

                            End If

                            ' Component rows are aligned to ssRow like the stream line. The unit
                            ' combines the task concentration unit with the description of the
                            ' basis taken from stream ps.
                            s1 = Left(s1 & Space(ssRow), ssRow) & "  " & GetTaskUnit("C", False) & UnitID


                            G_SB.PrintLine(Fn, " " & s1)

                        Next

                        ' A tied stream gets a note naming the stream its component data comes
                        ' from.
                        If Not (i = BDT.MS(i)) Then


                            G_SB.PrintLine(Fn, " ")

                            G_SB.PrintLine(Fn, " " & M82_Libra.FmtTxt(" ", MaxLStrm + 1, True) & "(" & M11_DESC2.Msg(44, -1) & " = " & BDT.Strm.ID(BDT.MS((i))) & ")")

                        End If

                        G_SB.PrintLine(Fn, " ")

                    End If

                End If

            Next Ic


            'StHydraulic streams
            'N  ID    Taskl    M1  M2   Tpipe   EPSpipe   NPumps  P1   P2    Temp      Theat
            '-- --  -------  ---- -- ------- ---------- ------- -- -- --------- ----------
            If BDT.nHyS > 0 Then

                G_SB.PrintLine(Fn, " ")

                G_SB.PrintLine(Fn, " ")

                G_SB.PrintLine(Fn, " " & M82_Libra.PutSpaces(M11_DESC2.Msg(78, -1)) & "   " & GetTaskUnit("L", True) & "   " & GetTaskUnit("T", True))

                G_SB.PrintLine(Fn, " ")

                ' The header is built by overwriting a 100-space buffer at fixed positions with
                ' Mid. Positions shift right by the extra stream, efficiency and temperature ID
                ' widths, so with MaxLStrm = 14 (L2 = 4) the second title starts at column 16.
                ' Text that runs past the 100th column is dropped.
                s1 = Space(100)

                Mid(s1, 1) = M11_DESC2.Msg(132, -1)

                Mid(s1, 12 + L2) = M82_Libra.FmtTxt(M11_DESC2.Msg(763, -1), 11)

                Mid(s1, 24 + L2) = M82_Libra.FmtTxt(M11_DESC2.Msg(831, -1), 10)

                Mid(s1, 36 + L2) = M82_Libra.FmtTxt(M11_DESC2.Msg(191, -1), MaxLEps + 1, True)

                Mid(s1, 47 + L2 + L6) = M82_Libra.FmtTxt(M11_DESC2.Msg(1707, -1), MaxLC + 1, True)

                Mid(s1, 58 + L2 + L6 + L3) = M82_Libra.FmtTxt(M11_DESC2.Msg(1708, -1), MaxLC + 1, True)

                ' Trim removes the unused tail of the 100-space buffer before the header is
                ' underlined.
                G_SB.PrintUnderlined(Fn, " " & Trim(s1), "-")

            End If


            'Adiabatic Pump
            HasPD = False

            ' This single pass does two jobs. It prints pipe rows for hydraulic streams, and it
            ' sets HasPD when any hydraulic stream has pump data, which decides whether the pump
            ' section appears at all.
            For Ic = 1 To BDT.Strm.n

                If BDT.nHyS = 0 Then Exit For

                i = SPOS(Ic)

                ' Non-hydraulic streams jump to the label at the end of the loop body, which skips
                ' both the pipe row and the pump check.
                If Not BDT.HyS(i) = 1 Then GoTo dtas2

                ' The row is printed only when at least one pipe field is positive. EpsPipe,
                ' T1Pipe and T2Pipe are indexes, and the row shows the IDs they point to in Eps.ID
                ' and T.ID.
                If BDT.LPipe(i) > 0 Or BDT.DPipe(i) > 0 Or BDT.EpsPipe(i) > 0 Or BDT.T1Pipe(i) > 0 Or BDT.T2Pipe(i) > 0 Then


                    s1 = M82_Libra.FmtTxt(BDT.Strm.ID(i), MaxLStrm + 1, True) & M82_Libra.FmtVar(BDT.LPipe(i), 9, 1) & M82_Libra.FmtVar(BDT.DPipe(i), 7, 3) & M82_Libra.FmtTxt((BDT.Eps.ID((BDT.EpsPipe(i)))), MaxLEps + 1, True, , 2) & M82_Libra.FmtTxt((BDT.T.ID((BDT.T1Pipe(i)))), MaxLC + 1, True) & M82_Libra.FmtTxt((BDT.T.ID((BDT.T2Pipe(i)))), MaxLC, True)


                    G_SB.PrintLine(Fn, " " & s1)

                End If

                ' Pump data counts as present when the pump count is positive or any of the four
                ' PPump coefficients (0 to 3) is nonzero.
                If BDT.NPump(i) > 0 Or Not (BDT.PPump(i, 0) = 0) Or Not (BDT.PPump(i, 1) = 0) Or Not (BDT.PPump(i, 2) = 0) Or Not (BDT.PPump(i, 3) = 0) Then

                    HasPD = True

                End If

dtas2:

            Next Ic

            ' The pump title and header are printed only when the pass above found pump data on at
            ' least one hydraulic stream.
            If BDT.nHyS > 0 And HasPD Then


                G_SB.PrintLine(Fn, " ")

                G_SB.PrintLine(Fn, " ")

                G_SB.PrintLine(Fn, " " & M82_Libra.PutSpaces(M11_DESC2.Msg(79, -1)) & " " & GetTaskUnit("PC", True) & Space(10) & M11_DESC2.Msg(841, 0))

                G_SB.PrintLine(Fn, " ")


                G_SB.PrintUnderlined(Fn, " " & M11_DESC2.Msg(83, -1), "-")


            End If

            For Ic = 1 To BDT.Strm.n

                If BDT.nHyS = 0 Then Exit For

                If Not HasPD Then Exit For

                i = SPOS(Ic)

                ' The row uses the same condition as the HasPD check, so a hydraulic stream
                ' without pump data gets no row.
                If BDT.HyS(i) = 1 Then

                    If BDT.NPump(i) > 0 Or Not (BDT.PPump(i, 0) = 0) Or Not (BDT.PPump(i, 1) = 0) Or Not (BDT.PPump(i, 2) = 0) Or Not (BDT.PPump(i, 3) = 0) Then

                        s1 = M82_Libra.FmtTxt(BDT.Strm.ID(i), MaxLStrm + 1, True) & M82_Libra.FmtVar(BDT.NPump(i), 6, 0) & M82_Libra.FmtVar(BDT.PPump(i, 0), 9, 3) & M82_Libra.FmtVar(BDT.PPump(i, 1), 9, 3) & M82_Libra.FmtVar(BDT.PPump(i, 2), 7, 6) & M82_Libra.FmtVar(BDT.PPump(i, 3), 9, 6)


                        G_SB.PrintLine(Fn, " " & s1)

                    End If

                End If

            Next Ic


            'Adiabatic Stream Enthalpies
            If BDT.nEnS > 0 Then


                G_SB.PrintLine(Fn, " ")

                G_SB.PrintLine(Fn, " ")

                ' The section unit is the task "HF" unit passed through GetShortUnitJ.
                G_SB.PrintLine(Fn, " " & M82_Libra.PutSpaces(M11_DESC2.Msg(71, -1).ToUpper) & "   " & GetShortUnitJ(GetTaskUnit("HF", True)))

                G_SB.PrintLine(Fn, " ")

                s1 = M82_Libra.FmtTxt(M11_DESC2.Msg(781, -1), MaxLStrm + 1, True) & M82_Libra.FmtTxt(M11_DESC2.Msg(121, -1), 7, True) & M82_Libra.FmtTxt(M11_DESC2.Msg(1626, -1), 13) & M82_Libra.FmtTxt(M11_DESC2.Msg(998, -1), 15)

                G_SB.PrintUnderlined(Fn, " " & Trim(s1), "-")

            End If


            For Ic = 1 To BDT.Strm.n

                If BDT.nEnS = 0 Then Exit For

                i = SPOS(Ic)

                ' Only streams with EnS = 1 are listed here. They are the same streams left out of
                ' the mixing-stream section.
                If BDT.EnS(i) = 1 Then


                    s1 = M82_Libra.FmtTxt(BDT.Strm.ID(i), MaxLStrm + 1, True) & M82_Libra.FmtTxt(BDT.Strm.Tp(i), 6, True) & M82_Libra.FmtVar(BDT.Strm.InV(i), 9, 4)

                    'Error 
                    'M 4
                    'TV 5
                    If Left(BDT.Strm.Tp(i), 1) = ValTP.M Then

                        If BDT.Strm.MErr(i) < 0 Then

                            s1 = s1 & M82_Libra.FmtVar(Math.Abs((BDT.Strm.MErr(i))), 10, 4) & "%"

                        Else

                            s1 = s1 & M82_Libra.FmtVar(BDT.Strm.MErr((i)), 10, 4) & " "

                        End If

                    End If

                    G_SB.PrintLine(Fn, " " & s1)

                End If

            Next Ic


            'Properties of type F
            ' ID.PROP.F     A        B         C         MOL.M
            ' --------   -------   --------  --------   -------
            ' FIF          0.30450   4.9722    64.386   112.2000

            If BDT.F.n > 0 Then


                G_SB.PrintLine(Fn, " ")

                G_SB.PrintLine(Fn, " ")

                G_SB.PrintLine(Fn, " " & M82_Libra.PutSpaces(M11_DESC2.Msg(67, -1)) & "   " & GetTaskUnit("F", True))

                G_SB.PrintLine(Fn, " ")

                s1 = M82_Libra.FmtTxt(M11_DESC2.Msg(781, -1), 12, True) & M82_Libra.FmtTxt(M11_DESC2.Msg(997, -1), 7, True) & M82_Libra.FmtTxt("A", 9) & M82_Libra.FmtTxt("B", 11) & M82_Libra.FmtTxt("C", 11) & M82_Libra.FmtTxt(M11_DESC2.Msg(91, -1), 11)


                G_SB.PrintLine(Fn, " " & s1)

                G_SB.PrintLine(Fn, " " & New String("-"c, Len(s1)))

            End If

            For Ic = 1 To BDT.F.n

                ' Coefficient 0 is printed as a whole number padded to 7 characters, and
                ' coefficients 1 to 4 follow as values. F entries are printed in storage order.
                s1 = M82_Libra.FmtTxt(BDT.F.ID(Ic), 12, True) & M82_Libra.FmtTxt(M82_Libra.FmtNum(BDT.F.Coef(Ic, 0), 1, 0), 7, True) & M82_Libra.FmtVar(BDT.F.Coef(Ic, 1), 4, 4) & M82_Libra.FmtVar(BDT.F.Coef(Ic, 2), 6, 4) & M82_Libra.FmtVar(BDT.F.Coef(Ic, 3), 6, 4) & M82_Libra.FmtVar(BDT.F.Coef(Ic, 4), 6, 4)


                G_SB.PrintLine(Fn, " " & s1)

            Next Ic

            '
            'Temperatures
            '

            If BDT.T.n > 0 Then

                G_SB.PrintLine(Fn, " ")

                G_SB.PrintLine(Fn, " ")

                G_SB.PrintLine(Fn, " " & M82_Libra.PutSpaces(M11_DESC2.Msg(66, -1)) & "   " & GetTaskUnit("T", True))

                G_SB.PrintLine(Fn, " ")

                s1 = M82_Libra.FmtTxt(M11_DESC2.Msg(781, -1), MaxLC + 1, True) & M82_Libra.FmtTxt(M11_DESC2.Msg(121, -1), 7, True) & M82_Libra.FmtTxt(M11_DESC2.Msg(1626, -1), 13) & M82_Libra.FmtTxt(M11_DESC2.Msg(998, -1), 14)


                G_SB.PrintLine(Fn, " " & s1)

                G_SB.PrintLine(Fn, " " & New String("-"c, Len(s1)))

                ' TOrd is filled only when temperatures exist. It is used by the loop below and
                ' passed on to DTA_SaveImport.
                Call M60_Sort.SortVector(1, BDT.T.ID, TOrd)

            End If

            For Ic = 1 To BDT.T.n

                ' Temperatures, pressures, molar fractions, efficiencies and properties all print
                ' in sorted ID order through their order arrays, using the same type, value and
                ' error layout.
                p = TOrd(Ic)

                s1 = M82_Libra.FmtTxt(BDT.T.ID(p), MaxLC + 1, True) & M82_Libra.FmtTxt(BDT.T.Tp(p), 6, True) & M82_Libra.FmtVar(BDT.T.InV(p), 9, 4)

                'Error 
                'M 4
                'TV 5
                If Left(BDT.T.Tp(p), 1) = ValTP.M Then

                    If BDT.T.MErr(p) < 0 Then

                        s1 = s1 & M82_Libra.FmtVar(Math.Abs((BDT.T.MErr(p))), 9, 4) & "%"

                    Else

                        s1 = s1 & M82_Libra.FmtVar(BDT.T.MErr(p), 9, 4) & " "

                    End If

                End If

                G_SB.PrintLine(Fn, " " & s1)

            Next Ic


            ' Pressures
            If BDT.P.n > 0 Then

                G_SB.PrintLine(Fn, " ")

                G_SB.PrintLine(Fn, " ")

                G_SB.PrintLine(Fn, " " & M82_Libra.PutSpaces(M11_DESC2.Msg(903, -1)) & "   " & GetTaskUnit("P", True))

                G_SB.PrintLine(Fn, " ")

                s1 = M82_Libra.FmtTxt(M11_DESC2.Msg(781, -1), MaxLP + 1, True) & M82_Libra.FmtTxt(M11_DESC2.Msg(121, -1), 7, True) & M82_Libra.FmtTxt(M11_DESC2.Msg(1626, -1), 13) & M82_Libra.FmtTxt(M11_DESC2.Msg(998, -1), 14)

                G_SB.PrintLine(Fn, " " & s1)

                G_SB.PrintLine(Fn, " " & New String("-"c, Len(s1)))

                ' POrd, like XOrd, EpsOrd and AOrd below, stays Nothing when its list is empty.
                ' Its loop then does not run, but the array is still passed to DTA_SaveImport.
                Call M60_Sort.SortVector(1, BDT.P.ID, POrd)

            End If

            For Ic = 1 To BDT.P.n

                p = POrd(Ic)

                s1 = M82_Libra.FmtTxt(BDT.P.ID(p), MaxLP + 1, True) & M82_Libra.FmtTxt(BDT.P.Tp(p), 6, True) & M82_Libra.FmtVar(BDT.P.InV(p), 9, 4)

                'Error 
                'M 4
                'TV 5
                If Left(BDT.P.Tp(p), 1) = ValTP.M Then

                    If BDT.P.MErr(p) < 0 Then

                        s1 = s1 & M82_Libra.FmtVar(Math.Abs((BDT.P.MErr(p))), 9, 4) & "%"

                    Else

                        s1 = s1 & M82_Libra.FmtVar(BDT.P.MErr(p), 9, 4) & " "

                    End If

                End If

                G_SB.PrintLine(Fn, " " & s1)

            Next Ic


            'Molar Fractions
            If BDT.X.n > 0 Then

                G_SB.PrintLine(Fn, " ")

                G_SB.PrintLine(Fn, " ")

                G_SB.PrintLine(Fn, " " & M82_Libra.PutSpaces(M11_DESC2.Msg(901, -1)) & "   " & GetTaskUnit("X", True))

                G_SB.PrintLine(Fn, " ")

                s1 = M82_Libra.FmtTxt(M11_DESC2.Msg(781, -1), MaxLX + 1, True) & M82_Libra.FmtTxt(M11_DESC2.Msg(121, -1), 7, True) & M82_Libra.FmtTxt(M11_DESC2.Msg(1626, -1), 13) & M82_Libra.FmtTxt(M11_DESC2.Msg(998, -1), 14)

                G_SB.PrintLine(Fn, " " & s1)

                G_SB.PrintLine(Fn, " " & New String("-"c, Len(s1)))

                Call M60_Sort.SortVector(1, BDT.X.ID, XOrd)

            End If

            For Ic = 1 To BDT.X.n

                p = XOrd(Ic)

                s1 = M82_Libra.FmtTxt(BDT.X.ID(p), MaxLX + 1, True) & M82_Libra.FmtTxt(BDT.X.Tp(p), 6, True) & M82_Libra.FmtVar(BDT.X.InV(p), 9, 4)

                'Error
                If Left(BDT.X.Tp(p), 1) = ValTP.M Then

                    If BDT.X.MErr(p) < 0 Then

                        s1 = s1 & M82_Libra.FmtVar(Math.Abs((BDT.X.MErr(p))), 9, 4) & "%"

                    Else

                        s1 = s1 & M82_Libra.FmtVar(BDT.X.MErr(p), 9, 4) & " "

                    End If

                End If

                G_SB.PrintLine(Fn, " " & s1)

            Next Ic


            'Efficiencies 
            If BDT.Eps.n > 0 Then


                G_SB.PrintLine(Fn, " ")

                G_SB.PrintLine(Fn, " ")

                G_SB.PrintLine(Fn, " " & M82_Libra.PutSpaces(M11_DESC2.Msg(904, -1)) & "   " & GetTaskUnit("EPS", True))

                G_SB.PrintLine(Fn, " ")

                s1 = M82_Libra.FmtTxt(M11_DESC2.Msg(781, -1), MaxLEps + 1, True) & M82_Libra.FmtTxt(M11_DESC2.Msg(121, -1), 7, True) & M82_Libra.FmtTxt(M11_DESC2.Msg(1626, -1), 13) & M82_Libra.FmtTxt(M11_DESC2.Msg(998, -1), 14)

                G_SB.PrintLine(Fn, " " & s1)

                G_SB.PrintLine(Fn, " " & New String("-"c, Len(s1)))

                Call M60_Sort.SortVector(1, BDT.Eps.ID, EpsOrd)

            End If

            For Ic = 1 To BDT.Eps.n

                p = EpsOrd(Ic)

                s1 = M82_Libra.FmtTxt(BDT.Eps.ID(p), MaxLEps + 1, True) & M82_Libra.FmtTxt(BDT.Eps.Tp(p), 6, True) & M82_Libra.FmtVar(BDT.Eps.InV(p), 9, 4)

                'Error
                If Left(BDT.Eps.Tp(p), 1) = ValTP.M Then

                    If BDT.Eps.MErr(p) < 0 Then

                        s1 = s1 & M82_Libra.FmtVar(Math.Abs((BDT.Eps.MErr(p))), 9, 4) & "%"

                    Else

                        s1 = s1 & M82_Libra.FmtVar(BDT.Eps.MErr(p), 9, 4) & " "

                    End If

                End If


                G_SB.PrintLine(Fn, " " & s1)

            Next Ic


            '
            'Properties
            '
            If BDT.A.n > 0 Then

                G_SB.PrintLine(Fn, " ")

                G_SB.PrintLine(Fn, " ")

                G_SB.PrintLine(Fn, " " & M82_Libra.PutSpaces(M11_DESC2.Msg(1088, -1)))

                G_SB.PrintLine(Fn, " ")

                s1 = M82_Libra.FmtTxt(M11_DESC2.Msg(781, -1), MaxLA + 1, True) & M82_Libra.FmtTxt(M11_DESC2.Msg(121, -1), 7, True) & M82_Libra.FmtTxt(M11_DESC2.Msg(1626, -1), 13) & M82_Libra.FmtTxt(M11_DESC2.Msg(998, -1), 14)


                G_SB.PrintLine(Fn, " " & s1)

                G_SB.PrintLine(Fn, " " & New String("-"c, Len(s1)))

                Call M60_Sort.SortVector(1, BDT.A.ID, AOrd)

                ' ssRow is reset from this section's header, replacing the value left by the
                ' mixing-stream section, so that property units align here.
                ssRow = Len(s1) + 1

            End If

            For Ic = 1 To BDT.A.n

                p = AOrd(Ic)

                s1 = M82_Libra.FmtTxt(BDT.A.ID(p), MaxLA + 1, True) & M82_Libra.FmtTxt(BDT.A.Tp(p), 6, True) & M82_Libra.FmtVar(BDT.A.InV(p), 9, 4)

                'Error 
                'M 4
                'TV 5
                If Left(BDT.A.Tp(p), 1) = ValTP.M Then

                    If BDT.A.MErr(p) < 0 Then

                        s1 = s1 & M82_Libra.FmtVar(Math.Abs((BDT.A.MErr(p))), 9, 4) & "%"

                    Else

                        s1 = s1 & M82_Libra.FmtVar(BDT.A.MErr(p), 9, 4) & " "

                    End If

                End If

                XUn1 = ""

                XUn2 = BDT.A.Desc(p)

                ' UnitFromDesc fills XUn1 with a unit taken from the property description. The
                ' description in XUn2 is what it reads.
                Call UnitFromDesc("V", XUn2, XUn1)

                ' When no unit is found, "1" is printed so the unit column is never empty.
                If XUn1 = "" Then XUn1 = "1"

                s1 = Left(s1 & Space(ssRow), ssRow) & "  " & XUn1

                G_SB.PrintLine(Fn, " " & s1)

            Next Ic

            ' The remaining sections are added by these helpers in this fixed order, after the
            ' tables above.
            Call DTA_SaveE(Fn)

            Call DTA_SaveHN(Fn)

            Call DTA_SaveHN2(Fn)

            Call DTA_SaveUDE(Fn)

            ' The order arrays are passed on, so the import section can use the same sorted orders
            ' as the tables above.
            Call DTA_SaveImport(Fn, TOrd, POrd, XOrd, EpsOrd, AOrd)

            Call DTA_SaveExport(Fn)

            ' The cursor is restored before the write to disk. If SaveOnDisk throws, the Catch
            ' restores it again.
            M07_Common3.CursorDefault2Current()

            ' The buffered text reaches FileDTA only here, after every section has been built.
            G_SB.SaveOnDisk(FileDTA)

            ' The builder is released, so G_SB.sb must be assigned again before G_SB is used for
            ' another listing.
            G_SB.sb = Nothing

            Result = True

        Catch ex As Exception

            ' Result keeps its default of False, so the caller learns of the failure through the
            ' return value as well as the message.
            M07_Common3.CursorDefault2Current()

            M05_Common.ShowError("DTA_Save", M11_DESC2.Msg(422, -1))

        Finally

            ' This runs on both success and failure, so the handle from FreeFile is closed even if
            ' an exception occurs before the earlier FileClose.
            FileClose(Fn)

        End Try

        Return Result

    End Function

End Module
End Namespace
