' Writes the balance result tables: mass streams in single- and multi-component form, a summary,
' energy streams, heat exchangers, stream parameters and a closing timing block. Each Save routine
' walks streams in the order given by SPOS and filters them with the BDT.EnS and BDT.StS flags. It
' builds fixed-width rows with GetResLine or GetResLine2, pads each row to its header's length,
' and appends a unit text. When a stream's flow or concentration basis differs from BDT.BalBas, a
' second pass runs between two SwapVirtValues calls. That second pass prints the same stream
' converted to the balance basis. The shared state lives in BDT, the module-level unit factors and
' the G_SB output writer.
Imports System.Math
Imports System.IO
Imports VB = Microsoft.VisualBasic

Namespace Torlafen.Net
Partial Module M13_Files


    ''' <summary>
    ''' Builds one row with two ID columns (stream, then component) ahead of the type and value
    ''' columns; the column positions adapt to the longest IDs so every row lines up under
    ''' GetHeadLine2.
    ''' </summary>
    Public Function GetResLine2(VarTP As String, VarID As String, VarID2 As String, InVal As Double, OutVal As Double, AbsErr As Double) As String

        ' Every number is printed 11 characters wide with 3 decimals; len1 - 1 is also the minimum
        ' ID column width.
        Dim len1 As Integer = 11
        Dim dec1 As Integer = 3

        Dim len_List, len_List2, pos3, pos4 As Integer
        Dim linX As String

        ' The stream column is as wide as the widest of 10, its heading and the longest stream ID;
        ' for example, a 14-character longest ID (with a shorter heading) gives len_List = 14 and
        ' pos3 = 13 + 14 - 10 = 17.
        len_List = GetMaxInt(len1 - 1, VB.Len(Msg(132, -1)), GetActMaxLength(BDT.Strm.ID))
        pos3 = 13 + len_List - (len1 - 1)
        ' pos4 is an offset from pos3, not an absolute column, so the type column sits at pos3 +
        ' pos4 and shifts with both ID widths.
        len_List2 = GetMaxInt(len1 - 1, VB.Len(Msg(126, -1)), GetActMaxLength(BDT.C.ID))
        pos4 = 12 + len_List2 - (len1 - 1)
        ' Mid$ overwrites characters in place and never grows the string, so text running past
        ' column 100 is cut off; the final RTrim removes the unused padding.
        linX = VB.Space(100)

        ' The type is trimmed and upper-cased before it is written and before the Select, so it is
        ' compared in that form.
        VarTP = UCase(VB.Trim(VarTP))

        Mid$(linX, 2) = VarID
        Mid$(linX, pos3) = VarID2
        Mid$(linX, pos3 + pos4) = VarTP

        Select Case VarTP
            Case ValTP.NN
                ' Value columns start 4, 19 and 34 characters after the type column, i.e. 15
                ' apart, which leaves room for the 11-wide numbers.
                Mid$(linX, 4 + pos3 + pos4) = FmtNum(InVal, len1, dec1, "", 0)
                ' This type shows only the input value, followed by a message text in the second
                ' value column instead of numbers.
                Mid$(linX, 19 + pos3 + pos4) = "   " & LCase(Msg(1073, -1))
            Case ValTP.MC
                Mid$(linX, 4 + pos3 + pos4) = FmtNum(InVal, len1, dec1, "", 0)
                Mid$(linX, 19 + pos3 + pos4) = FmtNum(OutVal, len1, dec1, "", 0)
                Mid$(linX, 34 + pos3 + pos4) = FmtNum(AbsErr, len1, dec1, "", 0)
            Case ValTP.MN
                Mid$(linX, 4 + pos3 + pos4) = FmtNum(InVal, len1, dec1, "", 0)
                Mid$(linX, 19 + pos3 + pos4) = FmtNum(OutVal, len1, dec1, "", 0)
                Mid$(linX, 34 + pos3 + pos4) = FmtNum(AbsErr, len1, dec1, "", 0)
            Case ValTP.f, ValTP.z
                Mid$(linX, 4 + pos3 + pos4) = FmtNum(InVal, len1, dec1, "", 0)
                Mid$(linX, 19 + pos3 + pos4) = FmtNum(OutVal, len1, dec1, "", 0)
            ' For any other type the three values appear only when AbsErr is zero or positive;
            ' otherwise the row carries just the IDs and type.
            Case Else
                If IsGEZero(AbsErr) Then
                    Mid$(linX, 4 + pos3 + pos4) = FmtNum(InVal, len1, dec1, "", 0)
                    Mid$(linX, 19 + pos3 + pos4) = FmtNum(OutVal, len1, dec1, "", 0)
                    Mid$(linX, 34 + pos3 + pos4) = FmtNum(AbsErr, len1, dec1, "", 0)
                End If
        End Select

        Return VB.RTrim(linX)

    End Function


    ''' <summary>
    ''' Prints entering and leaving mass streams; blnRealSingle chooses between a one-ID layout
    ''' (GetResLine) and a two-ID layout that also names the stream's fixed component (GetResLine2).
    ''' </summary>
    Public Sub SaveResSingle(ByVal FileNum As Integer, ByVal blnRealSingle As Boolean)

        Dim i, j, sno, iFlowBas, pos1, len_List, len_Val, ct, i1, i2 As Integer
        Dim blnNextRun As Boolean
        Dim uFactMF, AbsErr, InV, OutV As Double
        Dim linX As String

        '                              separator row - entering/leaving streams
        If BDT.Strm.n - BDT.nEnS - BDT.nStS > 0 Then
            G_SB.PrintLine(FileNum, " ")

            ' The section is printed only when some stream is neither energy nor stock, i.e.
            ' Strm.n - nEnS - nStS > 0; the bracketed note marks the two-ID layout.
            linX = " " & PutSpaces(UCase(Msg(1575, -1)))
            If Not blnRealSingle Then
                linX = linX & "  (" & Msg(2153, -1) & ")"
            End If
            G_SB.PrintLine(FileNum, linX)
            G_SB.PrintLine(FileNum, " ")

            linX = GetHeadLine("S", Msg(1870, -1), Msg(1074, -1))
            If Not blnRealSingle Then
                linX = GetHeadLine2(Msg(132, -1), Msg(126, -1), Msg(1074, -1))
            End If
            G_SB.PrintUnderlined(FileNum, linX, "-")
            ' len_List is the header width; each row is padded or cut to it so the unit text lands
            ' in one column. It is set only inside this If, and the loop exits at once in the
            ' opposite case.
            len_List = VB.Len(linX)
        End If

        '                              for each stream - entering/leaving streams

        For i = 1 To BDT.Strm.n
            If BDT.Strm.n - BDT.nEnS - BDT.nStS = 0 Then Exit For

            ' SPOS maps print position to stream number, so output follows that ordering rather
            ' than storage order.
            sno = SPOS(i)

            If BDT.EnS(sno) = 0 And BDT.StS(sno) = 0 Then

                '                              Flow basic unit
                iFlowBas = BDT.FlowBas(sno)

                ' The first pass prints the stream in its own flow basis; a second pass runs only
                ' when FlowBas differs from BalBas and prints the values converted to the balance
                ' basis.
                blnNextRun = False
                Do

                    '                              conversion factor
                    If blnNextRun Then
                        ' SwapVirtValues replaces stream values and the solver factor with their
                        ' balance-basis counterparts; the second call below swaps them back, so
                        ' both calls must stay paired.
                        Call SwapVirtValues()
                        uFactMF = M62_Solver.uFactMF
                    Else
                        ' Stored values are divided by the stream's mass-flow factor times
                        ' BDT.StockFact to give display units.
                        uFactMF = GetStreamFact("MF", sno, "")
                        uFactMF = uFactMF * BDT.StockFact
                    End If

                    '                              Values
                    InV = BDT.Strm.InV(sno) / uFactMF
                    OutV = BDT.Strm.OutV(sno) / uFactMF
                    AbsErr = BDT.Strm.AbsErr(sno) / uFactMF

                    If blnRealSingle Then
                        linX = GetResLine("S", BDT.Strm.Tp(sno), BDT.Strm.ID(sno), InV, OutV, AbsErr)
                    Else
                        ' i1 becomes the component whose output fraction in the stream's
                        ' composition set equals 1, or 1 when none does; its ID fills the second
                        ' column.
                        Call FindFix100(BDT.MS(sno), i1, i2)
                        linX = GetResLine2(BDT.Strm.Tp(sno), BDT.Strm.ID(sno), BDT.C.ID(i1), InV, OutV, AbsErr)
                    End If

                    '                              print
                    If Not blnNextRun Then
                        linX = VB.Left(linX & VB.Space(len_List), len_List) & "  " & GetStreamUnit("MF", iFlowBas, False)
                        ' Flow basis 3 gets an extra bracketed message after the unit.
                        If iFlowBas = 3 Then
                            linX = linX & "(" & Msg(2110, -1) & ")"
                        End If
                        G_SB.PrintLine(FileNum, linX)
                    Else
                        ' The second pass can only be reached when the bases differ, so this row
                        ' is printed with the BalBas unit.
                        If BDT.FlowBas(sno) <> BDT.BalBas Then
                            linX = VB.Left(linX & VB.Space(len_List), len_List) & "  " & GetStreamUnit("MF", BDT.BalBas, False)
                            G_SB.PrintLine(FileNum, linX)
                        End If
                    End If

                    '                              next
                    If blnNextRun Then
                        Call SwapVirtValues()
                        Exit Do
                    End If
                    ' Streams already in the balance basis exit after one row; otherwise
                    ' blnNextRun switches to the converted pass.
                    If BDT.FlowBas(sno) = BDT.BalBas Then
                        Exit Do
                    End If
                    blnNextRun = True
                Loop
            End If
        Next i

        ' Stock output comes after the parameter table: the state at BalTime2, then at BalTime1,
        ' then the stock streams under their own heading.
        Call SaveResSingle_Params(FileNum, SPOS)
        If BDT.nStS > 0 Then
            Call SaveResSingle_Stock(FileNum, False, BDT.BalTime2, blnRealSingle)
            Call SaveResSingle_Stock(FileNum, True, BDT.BalTime1, blnRealSingle)
            G_SB.PrintLine(FileNum, " ")
            G_SB.PrintLine(FileNum, " " & PutSpaces(Msg(86, -1)))
            G_SB.PrintLine(FileNum, " ")
            Call SaveResSingle_StockStream(FileNum, blnRealSingle)
        End If

    End Sub

    ''' <summary>
    ''' Prints one row per mass stream in its native flow basis only, with no virtual-value pass,
    ''' followed by the stream description.
    ''' </summary>
    Public Sub SaveResSummary(ByVal FileNum As Integer)

        ' With no mass streams nothing is printed, not even the leading blank line.
        If BDT.Strm.n - BDT.nEnS - BDT.nStS = 0 Then Exit Sub
        '
        G_SB.PrintLine(FileNum, " ")
        Dim i, j, sno, iFlowBas, pos1, len_List As Integer
        Dim uFactMF, AbsErr, InV, OutV As Double
        Dim linX As String

        linX = " " & PutSpaces(UCase(Msg(1575, -1)))
        linX = linX & "  (" & Msg(2038, -1) & ")"
        G_SB.PrintLine(FileNum, linX)
        G_SB.PrintLine(FileNum, " ")

        linX = GetHeadLine("S", Msg(1870, -1), Msg(1074, -1))
        G_SB.PrintUnderlined(FileNum, linX, "-")
        len_List = VB.Len(linX)

        For i = 1 To BDT.Strm.n
            sno = SPOS(i)

            If BDT.EnS(sno) = 0 And BDT.StS(sno) = 0 Then
                iFlowBas = BDT.FlowBas(sno)
                uFactMF = GetStreamFact("MF", sno, "")
                uFactMF = uFactMF * BDT.StockFact

                InV = BDT.Strm.InV(sno) / uFactMF
                OutV = BDT.Strm.OutV(sno) / uFactMF
                AbsErr = BDT.Strm.AbsErr(sno) / uFactMF
                linX = GetResLine("S", BDT.Strm.Tp(sno), BDT.Strm.ID(sno), InV, OutV, AbsErr)
                ' The padded row, unit and optional basis-3 note match SaveResSingle; the
                ' description is appended last, so it may run past the header width.
                linX = VB.Left(linX & VB.Space(len_List), len_List) & "  " & GetStreamUnit("MF", iFlowBas, False)
                If iFlowBas = 3 Then
                    linX = linX & "(" & Msg(2110, -1) & ")"
                End If
                linX = linX & "  " & BDT.Strm.Desc(sno)
                G_SB.PrintLine(FileNum, linX)
            End If
        Next i
        G_SB.PrintLine(FileNum, " ")

    End Sub

    ''' <summary>
    ''' Prints each mass stream as a block: stream and node line, parameters, a flow row and
    ''' component concentration rows, optionally repeated in the balance basis.
    ''' </summary>
    Public Sub SaveResMulti(ByVal FileNum As Integer)

        Dim i, j, sno, iConc, iFlowBas, iConcBas, iWater, pos1, len_List, len_Val As Integer
        Dim CompFix1, CompFix2, ct, i1, i2 As Integer
        Dim uFactMF, AbsErr, InV, OutV As Double
        Dim blnNextRun As Boolean
        Dim linX, linM1, linM2, linM3 As String
        Dim ConcUnitDesc As String
        '
        Dim len1 As Integer = 11
        Dim dec1 As Integer = 3

        ' The section heading joins two messages with an ampersand and is printed only if mass
        ' streams exist.
        If BDT.Strm.n - BDT.nEnS - BDT.nStS > 0 Then
            G_SB.PrintLine(FileNum, " ")
            G_SB.PrintLine(FileNum, " " & PutSpaces(UCase(Msg(163, -1) & " & " & Msg(824, -1))))
            G_SB.PrintLine(FileNum, " ")
        End If

        For ct = 1 To BDT.Strm.n
            If BDT.Strm.n - BDT.nEnS - BDT.nStS = 0 Then Exit For
            sno = SPOS(ct)
            iFlowBas = BDT.FlowBas(sno)
            ' iConcBas is looked up through the stream's composition set MS(sno), so streams that
            ' share a set share a concentration basis.
            iConcBas = BDT.ConcBas(BDT.MS(sno))

            If BDT.EnS(sno) = 0 And BDT.StS(sno) = 0 Then

                '                              stream today/time2
                linM1 = Msg(132, -1) & ": " & BDT.Strm.ID(sno)
                ' SN1 and SN2 give the from and to node numbers, shown as "from -> to".
                linM2 = Msg(116, -1) & " " & BDT.Node.ID(BDT.SN1(sno))
                linM3 = Msg(117, -1) & " " & BDT.Node.ID(BDT.SN2(sno))
                G_SB.PrintLine(FileNum, " " & linM1 & "  (" & linM2 & " -> " & linM3 & ")")

                '                              stream today/time2 params
                linM1 = GetStrmParams(RHC(sno))
                ' When the stream takes its composition from another stream and more than one
                ' component exists, the parameter line also names that source stream.
                If BDT.MS(sno) <> sno And BDT.C.n > 1 Then
                    If linM1 <> "" Then linM1 = linM1 & "; "
                    linM1 = linM1 & Msg(907, -1) & " = " & BDT.Strm.ID(BDT.MS(sno))
                End If
                If linM1 <> "" Then G_SB.PrintLine(FileNum, " " & VB.Space(4) & linM1)
                G_SB.PrintLine(FileNum, " ")

                '                              header row concentration
                linM1 = " " & VB.Left(Msg(38, -1) & VB.Space(4), 4) & VB.Trim(GetHeadLine("C", Msg(1870, -1), Msg(1074, -1)))
                ' The concentration header is prefixed by a 4-character component-number column,
                ' matching the FmtNum(i, 4, ...) prefix on component rows.
                G_SB.PrintUnderlined(FileNum, linM1, "-")
                iWater = GetWaterPosForRes(sno, iConcBas)

                '                              component row
                len_List = VB.Len(linM1)

                ' As in SaveResSingle, the loop runs once, or twice with a swapped balance-basis
                ' pass; here it also repeats when only the concentration basis differs.
                blnNextRun = False
                Do

                    '                              unit factors and concentration units
                    If blnNextRun Then
                        Call SwapVirtValues()
                        uFactMF = M62_Solver.uFactMF
                    Else
                        uFactMF = GetStreamFact("MF", sno, "")
                        uFactMF = uFactMF * BDT.StockFact
                    End If

                    '                              stream
                    InV = BDT.Strm.InV(sno) / uFactMF
                    OutV = BDT.Strm.OutV(sno) / uFactMF
                    AbsErr = BDT.Strm.AbsErr(sno) / uFactMF
                    ' The flow row is indented 4 spaces to sit under the component-number column
                    ' and uses a message text in place of an ID.
                    linM1 = VB.Space(4) & GetResLine("C", BDT.Strm.Tp(sno), Msg(1153, -1), InV, OutV, AbsErr)
                    If Not blnNextRun Then
                        linM1 = VB.Left(linM1 & VB.Space(len_List), len_List) & "  " & GetStreamUnit("MF", iFlowBas, False)
                        If iFlowBas = 3 Then
                            linM1 = linM1 & "(" & Msg(2110, -1) & ")"
                        End If
                        G_SB.PrintLine(FileNum, linM1)
                        ' Concentration unit text follows the set's own basis on the first pass
                        ' and BalBas on the second.
                        ConcUnitDesc = GetConcUnitsDesc(iConcBas)
                    Else
                        If BDT.FlowBas(sno) <> BDT.BalBas Then
                            linM1 = VB.Left(linM1 & VB.Space(len_List), len_List) & "  " & GetStreamUnit("MF", BDT.BalBas, False)
                            G_SB.PrintLine(FileNum, linM1)
                        End If
                        ConcUnitDesc = GetConcUnitsDesc(BDT.BalBas)
                    End If

                    '                              concentrations
                    iConc = BDT.MS(sno)
                    ' The component range is either all components or only the one whose output
                    ' fraction is exactly 1.
                    FindFix100(iConc, CompFix1, CompFix2)
                    For i = CompFix1 To CompFix2
                        If blnNextRun Then
                            ' On the balance-basis pass, concentrations are skipped when their
                            ' basis already equals BalBas; only the flow row may appear.
                            If BDT.ConcBas(BDT.MS(sno)) = BDT.BalBas Then Exit For
                        End If
                        ' Concentrations use the module-level uFactC factor, not uFactMF.
                        InV = BDT.C.InV(iConc, i) / uFactC
                        OutV = BDT.C.OutV(iConc, i) / uFactC
                        AbsErr = BDT.C.AbsErr(iConc, i) / uFactC
                        linM1 = FmtNum(i, 4, 0, "", 0) & GetResLine("C", BDT.C.Tp(iConc, i), BDT.C.ID(i), InV, OutV, AbsErr)
                        linM1 = VB.Left(linM1 & VB.Space(len_List), len_List) & "  " & GetTaskUnit("C", False) & ConcUnitDesc

                        If i = iWater And Not blnNextRun Then
                            linM1 = FmtNum(i, 4, 0, "", 0) & GetResLine("C", ValTP.f, BDT.C.ID(i), 0, 0, 0)
                            linM1 = VB.Left(linM1 & VB.Space(len_List), len_List) & "  " & GetTaskUnit("C", False) & ConcUnitDesc
                        End If

                        ' On the first pass the water component's row is not printed; on the
                        ' second pass it is treated like any other component.
                        If i = iWater And Not blnNextRun Then
                        Else
                            ' A component row appears if its type is ValTP.M or any of its three
                            ' values is nonzero.
                            If BDT.C.Tp(iConc, i) = ValTP.M Or (IsNonZero(InV) Or IsNonZero(OutV) Or IsNonZero(AbsErr)) Then
                                ' Rows of a stream of type ValTP.f whose converted output flow is
                                ' zero are suppressed.
                                If BDT.Strm.Tp(sno) = ValTP.f And IsEQZero(BDT.Strm.OutV(sno) / uFactMF) Then
                                Else
                                    G_SB.PrintLine(FileNum, linM1)
                                End If
                            End If
                        End If
                    Next i

                    G_SB.PrintLine(FileNum, " ")

                    If blnNextRun Then
                        Call SwapVirtValues()
                        Exit Do
                    End If

                    ' The block ends after one pass only when both the flow and concentration
                    ' bases equal BalBas.
                    If BDT.FlowBas(sno) = BDT.BalBas Then
                        If BDT.ConcBas(BDT.MS(sno)) = BDT.BalBas Then
                            Exit Do
                        End If
                    End If

                    blnNextRun = True
                Loop
            End If
        Next

        ' Stock sections follow the same order as in SaveResSingle: BalTime2, then BalTime1, then
        ' stock streams.
        If BDT.nStS > 0 Then
            Call SaveResMulti_Stock(FileNum, False, BDT.BalTime2)
            Call SaveResMulti_Stock(FileNum, True, BDT.BalTime1)
            G_SB.PrintLine(FileNum, " ")
            G_SB.PrintLine(FileNum, " " & PutSpaces(Msg(86, -1)))
            G_SB.PrintLine(FileNum, " ")
            Call SaveResMulti_StockStream(FileNum)
        End If
        '
    End Sub

    ''' <summary>
    ''' Returns True when some non-energy stream has at least two components with nonzero output
    ''' values in its composition set; one component always gives False.
    ''' </summary>
    Public Function IsTaskReallyMulti() As Boolean

        Dim j, k As Integer
        Dim val1 As Double
        Dim idx1() As Integer

        If BDT.C.n = 1 Then
            Return False
        End If

        ' idx1 is indexed by composition-set number MS(j), so MS values must lie in 0..Strm.n.
        ReDim idx1(BDT.Strm.n) 'as Integer

        For j = 1 To BDT.Strm.n
            If BDT.EnS(j) = 0 Then
                ' The counter is reset for each stream, so counts do not add up across streams
                ' sharing a set; for example, outputs 0.3, 0.7, 0 give 2 and return True.
                idx1(BDT.MS(j)) = 0
                For k = 1 To BDT.C.n
                    Dim iiii = BDT.MS(j)
                    val1 = BDT.C.OutV(BDT.MS(j), k)
                    If IsNonZero(val1) Then
                        idx1(BDT.MS(j)) = idx1(BDT.MS(j)) + 1
                        If idx1(BDT.MS(j)) > 1 Then
                            Return True
                        End If
                    End If
                Next
            End If
        Next
        ''
        Return False
    End Function


    ''' <summary>
    ''' Same test as IsTaskReallyMulti, but over virtual auxiliary entries, which follow the regular
    ''' ones in BDT.A.
    ''' </summary>
    Public Function IsTaskReallyMultiVirt() As Boolean

        Dim crossRef As Integer

        If BDT.C.n = 1 Then GoTo Ex10

        Dim j, k, ptr, sno As Integer
        Dim val1 As Double
        Dim idx1() As Integer

        ReDim idx1(BDT.Strm.n) 'as Integer

        ' Only positions A.n + 1 to A.n + nViA are checked.
        ptr = BDT.A.n + 1
        For j = ptr To BDT.A.n + BDT.nViA

            Call AnalVirtAux(BDT.A.ID(j), sno, crossRef)
            ' AnalVirtAux derives the stream number and crossRef from the entry ID; entries with
            ' crossRef <= 0 are skipped.
            If crossRef <= 0 Then Continue For

            val1 = BDT.A.OutV(j)
            If IsNonZero(val1) Then
                ' Unlike IsTaskReallyMulti the counts are never reset, so two nonzero entries on
                ' different streams with the same composition set also return True.
                idx1(BDT.MS(sno)) = idx1(BDT.MS(sno)) + 1
                If idx1(BDT.MS(sno)) > 1 Then
                    Return True
                End If
            End If
        Next

        ''
Ex10:
        Return False
    End Function


    ''' <summary>
    ''' Prints energy streams (EnS = 1) with values divided by uFactHF and the short heat-flow unit.
    ''' </summary>
    Public Sub SaveResEnerg(ByVal FileNum As Integer)
        '
        Dim i, j, sno, pos1, len_List As Integer
        Dim AbsErr, InV, OutV As Double
        Dim linX As String
        '
        '                              header row energy
        If BDT.nEnS > 0 Then
            G_SB.PrintLine(FileNum, " ")
            G_SB.PrintLine(FileNum, " " & PutSpaces(Msg(71, -1).ToUpper))
            G_SB.PrintLine(FileNum, " ")
            linX = GetHeadLine("S", Msg(1870, -1), Msg(1074, -1))
            G_SB.PrintUnderlined(FileNum, linX, "-")
            ' len_List is set only when energy streams exist; otherwise the loop exits before
            ' using it.
            len_List = VB.Len(linX)
        End If
        '
        '                              component row

        For i = 1 To BDT.Strm.n
            If BDT.nEnS = 0 Then Exit For
            sno = SPOS(i)

            If BDT.EnS(sno) = 1 Then
                InV = BDT.Strm.InV(sno) / uFactHF
                OutV = BDT.Strm.OutV(sno) / uFactHF
                AbsErr = BDT.Strm.AbsErr(sno) / uFactHF
                linX = GetResLine("S", BDT.Strm.Tp(sno), BDT.Strm.ID(sno), InV, OutV, AbsErr)
                linX = VB.Left(linX & VB.Space(len_List), len_List) & "  " & GetShortUnitJ(GetStreamUnit("HF", -1, False))
                G_SB.PrintLine(FileNum, linX)
            End If

        Next i
        '
        If BDT.nEnS > 0 Then G_SB.PrintLine(FileNum, " ")
        '
    End Sub

    Public Sub SaveResExch(ByVal FileNum As Integer)

        ' Nothing is printed when there are no exchangers or SLV.BilTep is zero.
        If BDT.Exch.n = 0 Then Exit Sub
        '
        If SLV.BilTep = 0 Then Exit Sub
        '
        Dim i, j, AO, k, ColWid, n1 As Integer
        Dim sUnitHF, sUnitT, sUnitHTC, linX As String
        '
        Dim IDX() As Integer
        ' IDX receives an ordering of the exchanger IDs, and the rows are printed in that order.
        Call SortVector(1, BDT.Exch.ID, IDX)
        '
        linX = PutSpaces(Msg(68, -1))
        G_SB.PrintLine(FileNum, " ")
        G_SB.PrintLine(FileNum, " " & linX)
        G_SB.PrintLine(FileNum, " ")
        '
        ColWid = GetMaxInt(10, GetActMaxLength(BDT.Exch.ID))
        linX = Msg(1082, -1)
        ' n1 is the length of the heading's first word; for a 5-letter first word and ColWid 10,
        ' 11 + 8 = 19 spaces go before the heading text; with no space n1 is -1.
        n1 = InStr(linX, " ") - 1
        linX = Space(ColWid + 1) & Space(10 - n1 + 3) & linX
        ' Mid$ overwrites the leading blanks with the ID column heading without changing the line
        ' length.
        Mid$(linX, 1) = Msg(1870, -1)
        G_SB.PrintLine(FileNum, " " & linX)
        ' n1 is reused as the header length, which sets the length of the dash rule below.
        n1 = VB.Len(linX)
        '
        sUnitHF = GetShortUnitJ(GetTaskUnit("HF", True))
        sUnitT = GetTaskUnit("T", True)
        sUnitHTC = GetShortUnitJ(GetTaskUnit("HTC", True))
        ' The unit line matches the data columns: blank ID column, three heat-flow units (14, 14,
        ' 15 wide), then temperature and heat-transfer-coefficient units (11 each).
        linX = FmtTxt(" ", ColWid + 0, True, "", 0) & FmtTxt(sUnitHF, 14, False, "", 0) & FmtTxt(sUnitHF, 14, False, "", 0) & FmtTxt(sUnitHF, 15, False, "", 0) & FmtTxt(sUnitT, 11, False, "", 0) & FmtTxt(sUnitHTC, 11, False, "", 0)
        G_SB.PrintLine(FileNum, " " & linX)
        '        
        G_SB.PrintLine(FileNum, " " & New String("-"c, n1))
        '
        For i = 1 To BDT.Exch.n
            AO = IDX(i)
            linX = GetExchLine(AO)
            G_SB.PrintLine(FileNum, " " & linX)
        Next
        '
        G_SB.PrintLine(FileNum, " ")
        G_SB.PrintLine(FileNum, " ")
        '
    End Sub

    ''' <summary>
    ''' Stamps Dtm.Created with the current time and prints the run's elapsed time (Dtm.start to
    ''' Dtm.Finish) and the creation time, each with a label.
    ''' </summary>
    Public Sub PrintClosingInfo(ByVal FileNum As Integer)

        Dtm.Created = Date.Now
        Dim s1 As Date = Dtm.start
        Dim f1 As Date = Dtm.Finish
        Dim r1 As String
        Dim mili As Double
        '
        r1 = GetTimeSpan(s1, f1, mili)

        G_SB.PrintLine(0, " " & Msg(1089, -1))
        G_SB.PrintLine(0, " ")

        G_SB.PrintLine(0, FmtTxt(r1, 12, False, " " & Msg(1246, -1), 32))
        G_SB.PrintLine(0, FmtTxt(GetAppDateTime(Dtm.Created, True), 19, False, " " & Msg(1247, -1), 25))
        G_SB.PrintLine(0, " ")


    End Sub


    ''' <summary>
    ''' Converts the difference between two dates to text via GetTimeString in seconds and returns
    ''' the raw milliseconds in MiliSec; for example, start 10:00:00.000 and end 10:00:02.500 give
    ''' MiliSec = 2500 and GetTimeString(2.5).
    ''' </summary>
    Public Function GetTimeSpan(ByVal dtmStart As Date, ByVal dtmEnd As Date, Optional ByRef MiliSec As Double = 0) As String

        Dim st As TimeSpan = dtmEnd.Subtract(dtmStart)
        Dim vv As Double = st.TotalMilliseconds
        Dim ret As String = GetTimeString(vv / 1000)
        MiliSec = vv
        Return ret

    End Function


    ''' <summary>
    ''' Sets k1..k2 to the component range for composition set iii: all components by default, or
    ''' the first component whose output value equals 1.
    ''' </summary>
    Public Sub FindFix100(iii As Integer, ByRef k1 As Integer, ByRef k2 As Integer)

        Dim j As Integer
        Dim val1 As Double
        Dim AA As String

        k1 = 1
        k2 = BDT.C.n
        For j = 1 To BDT.C.n
            AA = BDT.C.Tp(iii, j)
            val1 = BDT.C.OutV(iii, j)
            ' IsEQZero on val1 - 1 tests equality with a tolerance; for outputs 0, 1, 0 the range
            ' becomes 2..2.
            If IsEQZero(val1 - 1) Then
                k1 = j
                k2 = k1
                Exit Sub
            End If
        Next
    End Sub


    ''' <summary>
    ''' Prints a stream parameter table for mass streams, but only when at least one of them has a
    ''' nonzero density in RHC.
    ''' </summary>
    Public Sub SaveResSingle_Params(ByVal FileNum As Integer, ByRef SPOS() As Integer)

        If BDT.Strm.n - BDT.nEnS - BDT.nStS = 0 Then Exit Sub
        '
        Dim i, j, sno, ColWid As Integer
        Dim radek As String
        Dim ParamsExist As Boolean = False

        ' Density alone decides whether the table appears; the rows below depend on GetStrmParams
        ' returning non-empty text.
        For i = 1 To BDT.Strm.n
            sno = SPOS(i)
            If BDT.EnS(sno) = 0 And BDT.StS(sno) = 0 Then
                If IsNonZero(RHC(sno).Dens) Then
                    ParamsExist = True
                    Exit For
                End If
            End If
        Next

        ' Without parameters two blank lines are still printed, so the spacing of the following
        ' output stays the same.
        If Not ParamsExist Then
            G_SB.PrintLine(FileNum, " ")
            G_SB.PrintLine(FileNum, " ")
            Exit Sub
        End If
        '
        G_SB.PrintLine(FileNum, " ")
        G_SB.PrintLine(FileNum, " ")
        G_SB.PrintLine(FileNum, " " & PutSpaces(UCase(Msg(84, -1))))
        G_SB.PrintLine(FileNum, " ")
        radek = GetHeadLine("S", Msg(132, -1), Msg(85, -1))
        G_SB.PrintUnderlined(FileNum, radek, "-")
        Dim len_List = VB.Len(radek)
        ' ColWid is the stream ID column width, at least 10.
        ColWid = GetMaxInt(10, GetMaxLength("S"))

        For i = 1 To BDT.Strm.n
            sno = SPOS(i)
            If BDT.EnS(sno) = 0 And BDT.StS(sno) = 0 Then
                radek = GetStrmParams(RHC(sno))
                ' Streams whose parameter text is empty get no row; IDs are padded to ColWid + 1
                ' so the parameters line up.
                If radek <> "" Then G_SB.PrintLine(FileNum, " " & FmtTxt(BDT.Strm.ID(sno), ColWid + 1, True, "", 0) & radek)
            End If
        Next
        G_SB.PrintLine(FileNum, " ")
        ''
    End Sub

End Module
End Namespace
