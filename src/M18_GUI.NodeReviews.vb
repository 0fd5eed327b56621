' Builds string tables of node, exchange, stream-component and hydraulic-stream data, plus column
' headings and formats for the two review functions. GetNodeReview and GetExchReview fill ColDesc
' and ColForm by reference, using 1-based indexes. They then get a data array whose first index is
' the column, one less than the ColDesc index, and whose second index is the row. Next they drop
' trailing column blocks that hold no data, keeping all three arrays aligned. GetStrmVarArray and
' GetHydrVarArray build such arrays for streams, walking them in SPOS order after SortStreams. ID
' cells carry a leading apostrophe, and the review checks treat a cell holding only that
' apostrophe as empty.
Imports System.Math

Namespace Torlafen.Net
Partial Module M18_GUI

    ''' <summary>
    ''' Returns Nothing when there are no nodes, but ColDesc and ColForm are still sized and filled
    ''' by then, so callers must check the result. Column c of ColDesc and ColForm matches row c-1
    ''' of the returned array's first dimension, which is why each delete below passes VarArr a
    ''' start one lower.
    ''' </summary>
    Function GetNodeReview(ByRef ColDesc() As String, ByRef ColForm() As String) As String(,)

        ' Upper bound 58 gives usable columns 1 to 58; index 0 is left Nothing and is never read
        ' here.
        ReDim ColDesc(58), ColForm(58)

        ' Assign Column Descriptions:
        ColDesc(1) = Msg(50, -1)
        ColDesc(2) = Msg(124, -1)
        ColDesc(3) = Msg(1668, -1)
        ColDesc(4) = Msg(1669, -1)
        ColDesc(5) = Msg(1670, -1)
        ColDesc(6) = Msg(1671, -1)
        ColDesc(7) = Msg(1809, -1)
        ' Columns 29 to 38, 39 to 48 and 49 to 58 are three ten-column groups headed by VarTP.T,
        ' VarTP.P and VarTP.X, which is why whole blocks of ten are removed later.
        ColDesc(8) = Msg(132, -1) + "(" + VarTP.s + ")"
        ColDesc(9) = VarTP.s + "-" + Msg(124, -1)
        ColDesc(10) = VarTP.s + "-" + Msg(1672, -1)
        ColDesc(11) = VarTP.s + "-" + Msg(1673, -1) + "/..."
        ColDesc(12) = VarTP.s + "-" + Msg(121, -1)
        ColDesc(13) = VarTP.s + "-" + Msg(1626, -1)
        ColDesc(14) = VarTP.s + "-" + Msg(1663, -1)
        ColDesc(15) = VarTP.s + "-" + Msg(998, -1)
        ColDesc(16) = VarTP.s + "-" + Msg(1665, -1)
        ColDesc(17) = VarTP.s + "-" + Msg(721, -1)
        ColDesc(18) = VarTP.s + "-" + Msg(1666, -1)
        ColDesc(19) = VarTP.s + "-" + Msg(1667, -1)
        ColDesc(20) = VarTP.s + "-" + Msg(1705, -1)
        ColDesc(21) = VarTP.s + "-" + Msg(1700, -1)
        ColDesc(22) = VarTP.s + "-" + Msg(1706, -1)
        ColDesc(23) = VarTP.s + "-" + Msg(1704, -1)
        ColDesc(24) = VarTP.s + "-" + Msg(1703, -1)
        ColDesc(25) = VarTP.s + "-" + Msg(1709, -1)
        ColDesc(26) = VarTP.s + "-" + Msg(1714, -1)
        ColDesc(27) = Msg(133, -1) + "(" + Msg(1765, 0) + ")"
        ColDesc(28) = Msg(1765, 0) + "-" + Msg(124, -1)
        ColDesc(29) = Msg(134, -1) + "(" + VarTP.T + ")"
        ColDesc(30) = VarTP.T + "-" + Msg(124, -1)
        ColDesc(31) = VarTP.T + "-" + Msg(121, -1)
        ColDesc(32) = VarTP.T + "-" + Msg(1626, -1)
        ColDesc(33) = VarTP.T + "-" + Msg(1663, -1)
        ColDesc(34) = VarTP.T + "-" + Msg(998, -1)
        ColDesc(35) = VarTP.T + "-" + Msg(1665, -1)
        ColDesc(36) = VarTP.T + "-" + Msg(721, -1)
        ColDesc(37) = VarTP.T + "-" + Msg(1666, -1)
        ColDesc(38) = VarTP.T + "-" + Msg(1667, -1)
        ColDesc(39) = Msg(135, -1) + "(" + VarTP.P + ")"
        ColDesc(40) = VarTP.P + "-" + Msg(124, -1)
        ColDesc(41) = VarTP.P + "-" + Msg(121, -1)
        ColDesc(42) = VarTP.P + "-" + Msg(1626, -1)
        ColDesc(43) = VarTP.P + "-" + Msg(1663, -1)
        ColDesc(44) = VarTP.P + "-" + Msg(998, -1)
        ColDesc(45) = VarTP.P + "-" + Msg(1665, -1)
        ColDesc(46) = VarTP.P + "-" + Msg(721, -1)
        ColDesc(47) = VarTP.P + "-" + Msg(1666, -1)
        ColDesc(48) = VarTP.P + "-" + Msg(1667, -1)
        ColDesc(49) = Msg(136, -1) + "(" + VarTP.X + ")"
        ColDesc(50) = VarTP.X + "-" + Msg(124, -1)
        ColDesc(51) = VarTP.X + "-" + Msg(121, -1)
        ColDesc(52) = VarTP.X + "-" + Msg(1626, -1)
        ColDesc(53) = VarTP.X + "-" + Msg(1663, -1)
        ColDesc(54) = VarTP.X + "-" + Msg(998, -1)
        ColDesc(55) = VarTP.X + "-" + Msg(1665, -1)
        ColDesc(56) = VarTP.X + "-" + Msg(721, -1)
        ColDesc(57) = VarTP.X + "-" + Msg(1666, -1)
        ColDesc(58) = VarTP.X + "-" + Msg(1667, -1)

        Dim j As Integer, i As Integer

        ' Assign Column Formats for important columns:
        For i = 1 To UBound(ColForm)
            ' Columns in the listed ranges get the "@" text format and the rest an empty format
            ' string; for example ColForm(30) = "@" but ColForm(32) = "".
            Select Case i
                Case 1 To 12, 17 To 24, 27 To 31, 36 To 41, 46 To 51, 56 To 58
                    ColForm(i) = "@"
                Case Else
                    ColForm(i) = ""
            End Select
        Next

        ' Export Variables array based on selected ColIndex() columns selection:
        '-----------------------------------------------------------------------
        If BDT.Node.n = 0 Then
            Return Nothing
        End If
        ' Passed the column count 58, the same value the stream and hydraulic builders below turn
        ' into a first-dimension upper bound of intColCount - 1.
        Dim VarArr(,) As String = GetNodeVarArray(UBound(ColForm))

        ' Verify Enthalpy array (if no enthalpy data then delete the columns):
        j = 0
        For i = 0 To UBound(VarArr, 2)
            ' Row 26 is column 27's data, the first column after the VarTP.s group. This loop
            ' counts every non-empty cell, while the later checks stop at the first one; only zero
            ' versus nonzero matters.
            If Trim(VarArr(26, i)) = "'" Or Trim(VarArr(26, i)) = vbNullString Then
            Else
                j = j + 1
            End If
        Next i
        If j = 0 Then
            ' With column 27 empty, everything from column 27 on is cut: ColForm and ColDesc keep
            ' indexes up to 26 and VarArr keeps rows 0 to 25, so the three blocks need no separate
            ' check.
            ReDim Preserve ColForm(26), ColDesc(26)
            RedimPreserveStr2(VarArr, 25, UBound(VarArr, 2))
        Else

            ' Verify Entropy array (if no entropy data then delete the columns):
            j = 0
            For i = 0 To UBound(VarArr, 2)
                If Trim(VarArr(48, i)) = "'" Or Trim(VarArr(48, i)) = vbNullString Then
                Else
                    j = j + 1
                    Exit For
                End If
            Next i
            If j = 0 Then
                ' Blocks go from the highest start down (49, then 39, then 29) so each later start
                ' still names the same columns; deleting 29 to 38 first would shift the VarTP.X
                ' data, and the row 48 check would read other data. Each block is judged only by
                ' its first column.
                DelItemsVect(ColForm, 49, 10)
                DelItemsVect(ColDesc, 49, 10)
                DelRowsArray2D(VarArr, 48, 10)
            End If

            ' Verify Chemical potential array (if no chemical potential data then delete the columns):
            j = 0
            For i = 0 To UBound(VarArr, 2)
                If Trim(VarArr(38, i)) = "'" Or Trim(VarArr(38, i)) = vbNullString Then
                Else
                    j = j + 1
                    Exit For
                End If
            Next i
            If j = 0 Then
                DelItemsVect(ColForm, 39, 10)
                DelItemsVect(ColDesc, 39, 10)
                DelRowsArray2D(VarArr, 38, 10)
            End If

            ' Verify Gibbs energy array (if no Gibbs energy data then delete the columns):
            j = 0
            For i = 0 To UBound(VarArr, 2)
                If Trim(VarArr(28, i)) = "'" Or Trim(VarArr(28, i)) = vbNullString Then
                Else
                    j = j + 1
                    Exit For
                End If
            Next i
            If j = 0 Then
                ' With all three blocks empty, the column count drops 58, 48, 38, 28, leaving
                ' columns 27 and 28 in place.
                DelItemsVect(ColForm, 29, 10)
                DelItemsVect(ColDesc, 29, 10)
                DelRowsArray2D(VarArr, 28, 10)
            End If

        End If

        ' Either Nothing, when there are no nodes, or an array whose first dimension is one
        ' shorter than the possibly trimmed ColDesc and ColForm.
        Return VarArr
    End Function

    'V6.3.3:
    Function GetExchReview(ByRef ColDesc() As String, ByRef ColForm() As String) As String(,)

        ' Same pattern as the node review but with 51 columns: the VarTP.s group ends at 19, and
        ' the ten-column blocks sit at 22 to 31, 32 to 41 and 42 to 51.
        ReDim ColDesc(51), ColForm(51)

        ' Assign Column Descriptions:
        ColDesc(1) = Msg(542, -1)
        ColDesc(2) = Msg(124, -1)
        ColDesc(3) = Msg(1668, -1)
        ColDesc(4) = Msg(1681, -1)
        ColDesc(5) = Msg(1682, -1)
        ColDesc(6) = Msg(1683, -1)
        ColDesc(7) = Msg(1684, -1) + "/" + Msg(1685, -1)
        ColDesc(8) = Msg(132, -1) + "(" + VarTP.s + ")"
        ColDesc(9) = VarTP.s + "-" + Msg(124, -1)
        ColDesc(10) = VarTP.s + "-" + Msg(1672, -1)
        ColDesc(11) = VarTP.s + "-" + Msg(1673, -1) + "/..."
        ColDesc(12) = VarTP.s + "-" + Msg(121, -1)
        ColDesc(13) = VarTP.s + "-" + Msg(1626, -1)
        ColDesc(14) = VarTP.s + "-" + Msg(1663, -1)
        ColDesc(15) = VarTP.s + "-" + Msg(998, -1)
        ColDesc(16) = VarTP.s + "-" + Msg(1665, -1)
        ColDesc(17) = VarTP.s + "-" + Msg(721, -1)
        ColDesc(18) = VarTP.s + "-" + Msg(1666, -1)
        ColDesc(19) = VarTP.s + "-" + Msg(1667, -1)
        ColDesc(20) = Msg(133, -1) + "(" + Msg(1765, 0) + ")"
        ColDesc(21) = Msg(1765, 0) + "-" + Msg(124, -1)
        ColDesc(22) = Msg(134, -1) + "(" + VarTP.T + ")"
        ColDesc(23) = VarTP.T + "-" + Msg(124, -1)
        ColDesc(24) = VarTP.T + "-" + Msg(121, -1)
        ColDesc(25) = VarTP.T + "-" + Msg(1626, -1)
        ColDesc(26) = VarTP.T + "-" + Msg(1663, -1)
        ColDesc(27) = VarTP.T + "-" + Msg(998, -1)
        ColDesc(28) = VarTP.T + "-" + Msg(1665, -1)
        ColDesc(29) = VarTP.T + "-" + Msg(721, -1)
        ColDesc(30) = VarTP.T + "-" + Msg(1666, -1)
        ColDesc(31) = VarTP.T + "-" + Msg(1667, -1)
        ColDesc(32) = Msg(135, -1) + "(" + VarTP.P + ")"
        ColDesc(33) = VarTP.P + "-" + Msg(124, -1)
        ColDesc(34) = VarTP.P + "-" + Msg(121, -1)
        ColDesc(35) = VarTP.P + "-" + Msg(1626, -1)
        ColDesc(36) = VarTP.P + "-" + Msg(1663, -1)
        ColDesc(37) = VarTP.P + "-" + Msg(998, -1)
        ColDesc(38) = VarTP.P + "-" + Msg(1665, -1)
        ColDesc(39) = VarTP.P + "-" + Msg(721, -1)
        ColDesc(40) = VarTP.P + "-" + Msg(1666, -1)
        ColDesc(41) = VarTP.P + "-" + Msg(1667, -1)
        ColDesc(42) = Msg(136, -1) + "(" + VarTP.X + ")"
        ColDesc(43) = VarTP.X + "-" + Msg(124, -1)
        ColDesc(44) = VarTP.X + "-" + Msg(121, -1)
        ColDesc(45) = VarTP.X + "-" + Msg(1626, -1)
        ColDesc(46) = VarTP.X + "-" + Msg(1663, -1)
        ColDesc(47) = VarTP.X + "-" + Msg(998, -1)
        ColDesc(48) = VarTP.X + "-" + Msg(1665, -1)
        ColDesc(49) = VarTP.X + "-" + Msg(721, -1)
        ColDesc(50) = VarTP.X + "-" + Msg(1666, -1)
        ColDesc(51) = VarTP.X + "-" + Msg(1667, -1)

        Dim j As Integer, i As Integer

        'Assign Column Formats for important columns:
        For i = 1 To UBound(ColForm)
            ' The Select has only Case Else, so every one of the 51 columns gets the "@" text
            ' format.
            Select Case i
                Case Else
                    ColForm(i) = "@"
            End Select
        Next


        ' Export Variables array based on selected ColIndex() columns selection:
        '-----------------------------------------------------------------------
        If BDT.Exch.n = 0 Then
            Return Nothing
        End If

        ' Returns Nothing above when there are no exchange entries, after ColDesc and ColForm have
        ' already been filled.
        Dim VarArr(,) As String = GetExchVarArray(UBound(ColForm))

        ' Verify Enthalpy array (if no enthalpy data then delete the columns):
        '   physical enthalpy (TP)
        j = 0
        For i = 0 To UBound(VarArr, 2)
            ' Row 19 is column 20; if no row has data there, everything from column 20 on is
            ' dropped and VarArr keeps rows 0 to 18.
            If Trim(VarArr(19, i)) = "'" Or Trim(VarArr(19, i)) = vbNullString Then
            Else
                j = j + 1
            End If
        Next i
        If j = 0 Then
            ReDim Preserve ColForm(19), ColDesc(19)
            RedimPreserveStr2(VarArr, 18, UBound(VarArr, 2))
        Else

            'Verify Chemical Potential array (if no Chemical Potential data then delete the columns):
            j = 0
            For i = 0 To UBound(VarArr, 2)
                If Trim(VarArr(41, i)) = "'" Or Trim(VarArr(41, i)) = vbNullString Then
                Else
                    j = j + 1
                    Exit For
                End If
            Next i

            If j = 0 Then
                ' Highest block first again (42, 32, 22) so the remaining start indexes stay
                ' valid; checks use rows 41, 31 and 21, each block's first column.
                DelItemsVect(ColForm, 42, 10)
                DelItemsVect(ColDesc, 42, 10)
                DelRowsArray2D(VarArr, 41, 10)
            End If

            ' Verify Gibbs Energy array (if no Gibbs energy potential data then delete the columns):
            '       total Gibbs energy:
            j = 0
            For i = 0 To UBound(VarArr, 2)
                If Trim(VarArr(31, i)) = "'" Or Trim(VarArr(31, i)) = vbNullString Then
                Else
                    j = j + 1
                    Exit For
                End If
            Next i

            If j = 0 Then
                DelItemsVect(ColForm, 32, 10)
                DelItemsVect(ColDesc, 32, 10)
                DelRowsArray2D(VarArr, 31, 10)
            End If

            ' Verify Gibbs energy array (if no Gibbs energy data then delete the columns):
            j = 0
            For i = 0 To UBound(VarArr, 2)
                If Trim(VarArr(21, i)) = "'" Or Trim(VarArr(21, i)) = vbNullString Then
                Else
                    j = j + 1
                    Exit For
                End If
            Next i
            If j = 0 Then
                DelItemsVect(ColForm, 22, 10)
                DelItemsVect(ColDesc, 22, 10)
                DelRowsArray2D(VarArr, 21, 10)
            End If

        End If

        Return VarArr
    End Function

    ''' <summary>
    ''' Builds one row per component for each stream whose EnS is 0, with one value-less row ahead
    ''' of every stream's group.
    ''' </summary>
    Function GetStrmVarArray(ByVal intColCount As Integer) As String(,)

        ' Export Variables array based on selected ColIndex() columns selection:
        '-----------------------------------------------------------------------
        Dim VarArr(,) As String
        ' Number of stream-component rows; when it is 0 the function skips SortStreams and returns
        ' a single empty row instead of Nothing.
        Dim VarCount As Integer = (BDT.Strm.n - BDT.nEnS) * BDT.C.n
        If VarCount = 0 Then
            ReDim VarArr(intColCount - 1, 0)
            Return VarArr
        End If
        ' SortStreams runs before SPOS is read, since the loop maps position i to a stream index
        ' through SPOS.
        SortStreams()
        ' Leaves room for one leading row per stream on top of the component rows; if nEnS counts
        ' streams with nonzero EnS, e.g. 3 streams, 1 excluded and 2 components, gives VarCount 4
        ' and upper bound 7, filling rows 0 to 6 and leaving row 7 empty.
        ReDim VarArr(intColCount - 1, VarCount + BDT.Strm.n)

        'Fill Containment array:
        VarCount = -1
        For i = 1 To BDT.Strm.n
            ' Incremented before the EnS test, so each stream, excluded or not, gets one row with
            ' no values at the head of its group.
            VarCount = VarCount + 1
            Dim s As Integer = SPOS(i)
            If BDT.EnS(s) = 0 Then
                ' The unit comes from the concentration basis of stream MS(s), not of s itself.
                Dim k As Integer = BDT.ConcBas(BDT.MS(s))
                Dim Unit As String = GetConcUnitsDesc(k)
                For j = 1 To BDT.C.n
                    VarCount = VarCount + 1
                    VarArr(0, VarCount) = "'" + BDT.Strm.ID(s)
                    VarArr(1, VarCount) = BDT.Strm.Desc(s)
                    VarArr(2, VarCount) = "'" + BDT.Node.ID(BDT.SN1(s))
                    VarArr(3, VarCount) = "'" + BDT.Node.ID(BDT.SN2(s))
                    VarArr(5, VarCount) = "'" + BDT.C.ID(j)
                    VarArr(6, VarCount) = BDT.C.Desc(j)
                    ' A stream whose MS points elsewhere names that stream in column 4 and leaves
                    ' measurement columns 7 to 14 empty; only a stream that is its own MS gets
                    ' values.
                    If s <> BDT.MS(s) Then
                        VarArr(4, VarCount) = "'" + BDT.Strm.ID(BDT.MS(s))
                    Else
                        VarArr(7, VarCount) = BDT.C.Tp(s, j)
                        VarArr(8, VarCount) = BDT.C.InV(s, j)
                        ' Columns 9 and 11 stay empty until BDT.Solved is set.
                        If BDT.Solved Then VarArr(9, VarCount) = BDT.C.OutV(s, j)
                        'Convert the range between 0 and 1 to percent (empty string otherwise
                        VarArr(10, VarCount) = GetErrStr(BDT.C.Tp(s, j), BDT.C.MErr(s, j))
                        ' A percent error string gets the same apostrophe prefix as the ID
                        ' columns.
                        If Right(VarArr(10, VarCount), 1) = "%" Then VarArr(10, VarCount) = "'" & VarArr(10, VarCount)
                        If BDT.Solved Then VarArr(11, VarCount) = BDT.C.AbsErr(s, j).ToString
                        VarArr(12, VarCount) = GetVarUnit("C", 0) + Unit
                        VarArr(13, VarCount) = BDT.C.ImpRef(s, j)
                        VarArr(14, VarCount) = BDT.C.ExpTag(s, j)
                    End If
                Next j
            End If
        Next i

        Return VarArr
    End Function

    ''' <summary>
    ''' One row per stream with HyS = 1, in SPOS order; the columns cover both end nodes, density
    ''' and viscosity choices, pipe data, the linked Eps entry, solved results and pump data.
    ''' </summary>
    Function GetHydrVarArray(ByVal intColCount As Integer) As String(,)
        Dim i As Integer, j As Integer, k As Integer
        Dim VarCount As Integer
        Dim ModelSel(,) As String = New String(,) {}
        Dim VarArr(,) As String

        ' Export Variables array based on selected ColIndex() columns selection:
        '-----------------------------------------------------------------------
        VarCount = BDT.nHyS
        ' No hydraulic streams returns a single empty row rather than Nothing.
        If VarCount = 0 Then
            ReDim VarArr(intColCount - 1, 0)
            Return VarArr
        End If
        SortStreams()
        ' ModelSel is filled once here and read below with SModel(j).Var - 1, mapping a 1-based
        ' model number onto its 0-based first index.
        FillModelArray(ModelSel)

        ' Upper bound nHyS gives nHyS + 1 rows filled from row 0, so if nHyS equals the number of
        ' streams with HyS = 1, the last row stays empty.
        ReDim VarArr(intColCount - 1, VarCount)

        'Fill hydraulic array:
        VarCount = -1
        For i = 1 To BDT.Strm.n
            j = SPOS(i)
            If BDT.HyS(j) = 1 Then
                VarCount = VarCount + 1
                VarArr(0, VarCount) = "'" + BDT.Strm.ID(j)
                VarArr(1, VarCount) = BDT.Strm.Desc(j)
                VarArr(2, VarCount) = "'" + BDT.Node.ID(BDT.SN1(j))
                ' Each end node's pressure ID is reached through that node's Pres index into
                ' BDT.P.
                VarArr(3, VarCount) = "'" + BDT.P.ID(BDT.Node.Pres(BDT.SN1(j)))
                VarArr(4, VarCount) = (BDT.Node.HyH(BDT.SN1(j))).ToString
                VarArr(5, VarCount) = "'" + BDT.Node.ID(BDT.SN2(j))
                VarArr(6, VarCount) = "'" + BDT.P.ID(BDT.Node.Pres(BDT.SN2(j)))
                VarArr(7, VarCount) = (BDT.Node.HyH(BDT.SN2(j))).ToString
                'V4.0: Advanced Stream types:
                If BDT.PRPipe(j) = 1 Then
                    ' Column 8 follows PRPipe while column 9 follows SModel(j).Var, so they can
                    ' differ: Var 1 to 5 gives the Msg(1686) text, above 5 the Msg(1687) text, and
                    ' 0 or less leaves column 9 empty.
                    VarArr(8, VarCount) = Msg(1686, -1) 'Pipe
                Else
                    VarArr(8, VarCount) = Msg(1687, -1) 'Cable
                End If
                If BDT.SModel(j).Var >= 1 And BDT.SModel(j).Var <= 5 Then
                    VarArr(9, VarCount) = Msg(1686, -1) 'Pipe
                ElseIf BDT.SModel(j).Var > 5 Then
                    VarArr(9, VarCount) = Msg(1687, -1) 'Cable
                End If
                'Variable or User defined density:
                If BDT.SDens(j).Var > 0 Then
                    VarArr(10, VarCount) = BDT.A.ID(BDT.SDens(j).Var)
                End If
                If BDT.SDens(j).UDE > 0 Then
                    VarArr(11, VarCount) = BDT.UDE.ID(BDT.SDens(j).UDE)
                End If
                If BDT.SModel(j).Var > 0 Then
                    ' Columns 12 and 15 both take ModelSel(Var - 1, 0), so the density and
                    ' viscosity model columns hold the same entry.
                    VarArr(12, VarCount) = ModelSel((BDT.SModel(j).Var - 1), 0)
                End If
                'Variable or User defined viscosity:
                If BDT.SVisc(j).Var > 0 Then
                    VarArr(13, VarCount) = BDT.A.ID(BDT.SVisc(j).Var)
                End If
                If BDT.SVisc(j).UDE > 0 Then
                    VarArr(14, VarCount) = BDT.UDE.ID(BDT.SVisc(j).UDE)
                End If
                If BDT.SModel(j).Var > 0 Then
                    VarArr(15, VarCount) = ModelSel((BDT.SModel(j).Var - 1), 0)
                End If
                VarArr(16, VarCount) = BDT.LPipe(j).ToString
                VarArr(17, VarCount) = BDT.DPipe(j).ToString
                VarArr(18, VarCount) = BDT.T.ID(BDT.T1Pipe(j))
                VarArr(19, VarCount) = BDT.T.ID(BDT.T2Pipe(j))
                ' Columns 20 to 29 follow the same order as stream-table columns 5 to 14 (ID,
                ' description, type, input, output, error, absolute error, unit, import reference,
                ' export tag). Streams sharing an EpsPipe value repeat that entry.
                k = BDT.EpsPipe(j)
                VarArr(20, VarCount) = "'" + BDT.Eps.ID(k)
                VarArr(21, VarCount) = BDT.Eps.Desc(k)
                VarArr(22, VarCount) = BDT.Eps.Tp(k)
                VarArr(23, VarCount) = BDT.Eps.InV(k).ToString
                If BDT.Solved Then VarArr(24, VarCount) = BDT.Eps.OutV(k).ToString
                'Convert the range between 0 and 1 to percent (empty string otherwise
                VarArr(25, VarCount) = GetErrStr(BDT.Eps.Tp(k), BDT.Eps.MErr(k))
                If Right(VarArr(25, VarCount), 1) = "%" Then VarArr(25, VarCount) = "'" & VarArr(25, VarCount)
                If BDT.Solved Then VarArr(26, VarCount) = BDT.Eps.AbsErr(k).ToString
                VarArr(27, VarCount) = GetVarUnit("EPS", 0)
                VarArr(28, VarCount) = BDT.Eps.ImpRef(k)
                VarArr(29, VarCount) = BDT.Eps.ExpTag(k)
                ' Density, viscosity, drop and accumulation come from RHC(j) and are written only
                ' when solved.
                If BDT.Solved Then
                    VarArr(30, VarCount) = RHC(j).Dens.ToString
                    VarArr(31, VarCount) = RHC(j).Visc.ToString
                    VarArr(32, VarCount) = RHC(j).Drop.ToString
                    VarArr(33, VarCount) = RHC(j).Accum.ToString
                End If
                ' Pump columns 34 to 38 are filled only when the pump count or any of the four
                ' PPump values is nonzero; otherwise they stay empty rather than showing zeros.
                If BDT.NPump(j) > 0 Or BDT.PPump(j, 0) <> 0 Or BDT.PPump(j, 1) <> 0 _
                    Or BDT.PPump(j, 2) <> 0 Or BDT.PPump(j, 3) <> 0 Then
                    VarArr(34, VarCount) = (BDT.NPump(j)).ToString
                    VarArr(35, VarCount) = (BDT.PPump(j, 0)).ToString
                    VarArr(36, VarCount) = (BDT.PPump(j, 1)).ToString
                    VarArr(37, VarCount) = (BDT.PPump(j, 2)).ToString
                    VarArr(38, VarCount) = (BDT.PPump(j, 3)).ToString
                End If

            End If
        Next i

        Return VarArr
    End Function

End Module
End Namespace
