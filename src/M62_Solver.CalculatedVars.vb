' Lists the model quantities the solver computes, maps solver positions back to model entities,
' builds their text labels and propagates uncertainty into variances. All routines read shared
' state in SLV (solver indices, iteration matrices) and BDT (model entities). CalculatedVars and
' FindCalculated search the categories in the same order: streams with their concentrations,
' reaction quantities, temperatures, pressures, qualities, efficiencies, then areas/roughness.
' GetItemDesc builds the labels that GetIndependParPos matches and DemountItemDesc parses back.
' PropErr fills SLV.SV and SLV.SY from the packed matrix GRS and the sparse GX/IX data.
Imports VB = Microsoft.VisualBasic

Namespace Torlafen.Net
Partial Module M62_Solver

    ''' <summary>
    ''' For each solver slot e in 1..SLV.nSP, adds a row for every entity of type ValTP.n whose
    ''' solver index equals SLV.iPY(e). nPar returns the number of rows written.
    ''' </summary>
    Public Sub CalculatedVars(ByRef nPar As Integer, ByRef ParName(,) As String)
        Dim e As Integer, f As Integer, i As Integer, ItemDesc As String, m As Integer
        Dim intCount As Integer = 0
        ' Row 0 is kept for the count and rows 1..nSP for entries. Column 0 holds the label,
        ' column 1 the description and column 2 the slot e.
        ReDim ParName(SLV.nSP, 2)

        For e = 1 To SLV.nSP

            For f = 1 To BDT.Strm.n
                'Esterne 
                If Left(BDT.Strm.Tp(f), 1) = ValTP.n And SLV.iPY(e) = SLV.iHmot(f) Then
                    ItemDesc = GetItemDesc("S", f, 0)
                    CalculatedVars_Redim(intCount, e, ItemDesc, BDT.Strm.Desc(f), ParName)
                End If
                'Concentrazioni
                If SLV.BilSlo = 1 Then
                    ' Concentrations are searched only under SLV.BilSlo = 1, and only for streams
                    ' where AreCompsBalanced holds.
                    If AreCompsBalanced(f) Then
                        For i = 1 To BDT.C.n
                            If Left(BDT.C.Tp(f, i), 1) = ValTP.n And SLV.iPY(e) = SLV.iKonc(f, i) Then
                                ItemDesc = GetItemDesc("C", f, i)
                                CalculatedVars_Redim(intCount, e, ItemDesc, BDT.C.Desc(i), ParName)
                            End If
                        Next i
                    End If
                End If
            Next f

            'Grandezze di REAZIONE
            If SLV.BilSlo = 1 And BDT.Reac.n > 0 Then
                For f = 1 To BDT.RNode.n
                    For m = 1 To BDT.RNode.NR(f)
                        ' Reaction quantities match on SLV.IRPOS alone, with no ValTP.n test on a
                        ' type code.
                        If SLV.iPY(e) = SLV.IRPOS(f, m) Then
                            ItemDesc = GetItemDesc("NR", f, m)
                            CalculatedVars_Redim(intCount, e, ItemDesc, BDT.Reac.Desc(BDT.RNode.Reac(f, m)), ParName)
                        End If
                    Next m
                Next f
            End If

            'Temperature
            For f = 1 To BDT.T.n
                If Left(BDT.T.Tp(f), 1) = ValTP.n And SLV.iPY(e) = SLV.iTep(f) Then
                    ItemDesc = GetItemDesc("T", f, 0)
                    CalculatedVars_Redim(intCount, e, ItemDesc, BDT.T.Desc(f), ParName)
                End If
            Next f
            'Pressioni
            For f = 1 To BDT.P.n
                If Left(BDT.P.Tp(f), 1) = ValTP.n And SLV.iPY(e) = SLV.iTlak(f) Then
                    ItemDesc = GetItemDesc("P", f, 0)
                    CalculatedVars_Redim(intCount, e, ItemDesc, BDT.P.Desc(f), ParName)
                End If
            Next f
            'Titoli
            For f = 1 To BDT.X.n
                If Left(BDT.X.Tp(f), 1) = ValTP.n And SLV.iPY(e) = SLV.iVlh(f) Then
                    ItemDesc = GetItemDesc("X", f, 0)
                    CalculatedVars_Redim(intCount, e, ItemDesc, BDT.X.Desc(f), ParName)
                End If
            Next f
            'Efficienze
            For f = 1 To BDT.Eps.n
                If Left(BDT.Eps.Tp(f), 1) = ValTP.n And SLV.iPY(e) = SLV.iEps(f) Then
                    ItemDesc = GetItemDesc("EPS", f, 0)
                    CalculatedVars_Redim(intCount, e, ItemDesc, BDT.Eps.Desc(f), ParName)
                End If
            Next f
            'Aree/Rugosita'
            For f = 1 To BDT.A.n + BDT.nViA
                If Left(BDT.A.Tp(f), 1) = ValTP.n And SLV.iPY(e) = SLV.iRuz(f) Then
                    ItemDesc = GetItemDesc("V", f, 0)
                    CalculatedVars_Redim(intCount, e, ItemDesc, BDT.A.Desc(f), ParName)
                End If
            Next f

        Next e
        ' A row count that differs from nSP beeps and trims ParName to intCount rows, keeping all
        ' three columns.
        If intCount <> SLV.nSP Then
            ErrBeep()
            RedimPreserveStr2(ParName, intCount, UBound(ParName, 2))
        End If

        nPar = intCount
        ' With no rows, row 0 stays empty and nPar is 0.
        If intCount = 0 Then Exit Sub
        ParName(0, 0) = Trim(intCount.ToString)

    End Sub

    ''' <summary>
    ''' Increments intCount first, so rows fill from 1 upward. The label is padded with one space on
    ''' each side, and the slot number is stored as text.
    ''' </summary>
    Public Sub CalculatedVars_Redim(ByRef intCount As Integer, ByVal Idx As Integer, ByVal Item As String, ByVal ItemDesc As String, ByRef NamePar(,) As String)
        intCount = intCount + 1
        NamePar(intCount, 0) = Space(1) & Item & Space(1)
        NamePar(intCount, 1) = ItemDesc
        NamePar(intCount, 2) = Trim(Idx.ToString)
    End Sub

    ''' <summary>
    ''' Gives the first entity, in search order, whose solver index equals SLV.iPY(i). strType is
    ''' the category code and intPos the entity; intPosC is set for a concentration and intPosR for
    ''' a reaction.
    ''' </summary>
    Public Sub FindCalculated(ByVal i As Integer, ByRef strType As String, ByRef intPos As Integer, ByRef intPosC As Integer, ByRef intPosR As Integer)
        Dim j As Integer, k As Integer
        ' Only the secondary positions are reset. When nothing matches, strType and intPos keep
        ' whatever the caller passed in.
        intPosC = 0 : intPosR = 0

        'Esterne 
        For j = 1 To BDT.Strm.n
            If Left(BDT.Strm.Tp(j), 1) = ValTP.n And SLV.iPY(i) = SLV.iHmot(j) Then
                strType = "S" : intPos = j : Exit Sub
            End If
            'Concentrazioni
            If SLV.BilSlo = 1 Then
                If AreCompsBalanced(j) Then
                    For k = 1 To BDT.C.n
                        If Left(BDT.C.Tp(j, k), 1) = ValTP.n And SLV.iPY(i) = SLV.iKonc(j, k) Then
                            strType = "C" : intPos = j : intPosC = k : Exit Sub
                        End If
                    Next k
                End If
            End If
        Next j
        'Grandezze di REAZIONE
        If SLV.BilSlo = 1 And BDT.Reac.n > 0 Then
            For j = 1 To BDT.RNode.n
                For k = 1 To BDT.RNode.NR(j)
                    If SLV.iPY(i) = SLV.IRPOS(j, k) Then
                        strType = "NR" : intPos = j : intPosR = k : Exit Sub
                    End If
                Next k
            Next j
        End If
        'Temperature
        For j = 1 To BDT.T.n
            If Left(BDT.T.Tp(j), 1) = ValTP.n And SLV.iPY(i) = SLV.iTep(j) Then
                strType = "T" : intPos = j : Exit Sub
            End If
        Next j
        'Pressioni
        For j = 1 To BDT.P.n
            If Left(BDT.P.Tp(j), 1) = ValTP.n And SLV.iPY(i) = SLV.iTlak(j) Then
                strType = "P" : intPos = j : Exit Sub
            End If
        Next j
        'Titoli
        For j = 1 To BDT.X.n
            If Left(BDT.X.Tp(j), 1) = ValTP.n And SLV.iPY(i) = SLV.iVlh(j) Then
                strType = "X" : intPos = j : Exit Sub
            End If
        Next j
        'Efficienze, rapporti ad 1
        For j = 1 To BDT.Eps.n
            If Left(BDT.Eps.Tp(j), 1) = ValTP.n And SLV.iPY(i) = SLV.iEps(j) Then
                strType = "EPS" : intPos = j : Exit Sub
            End If
        Next j
        'Aree/Rugosita'
        For j = 1 To BDT.A.n + BDT.nViA
            If Left(BDT.A.Tp(j), 1) = ValTP.n And SLV.iPY(i) = SLV.iRuz(j) Then
                strType = "V" : intPos = j : Exit Sub
            End If
        Next j
    End Sub

    ''' <summary>
    ''' Builds a three-line header: a message text over the trimmed menu item, an optional second
    ''' column holding a message text over the variable description, and a dashed rule as wide as
    ''' the longer line.
    ''' </summary>
    Public Sub EntitleVar(ByVal strMenuItem As String, ByVal VarTP As String, ByVal VarIdx As Integer, ByVal VarIdxC As Integer, ByVal VarIdxR As Integer,
                          ByRef Line1 As String, ByRef Line2 As String, ByRef Line3 As String)
        Dim LinLen1 As Integer, LinLen3 As Integer, LinMax As Integer, StrItem As String
        Line1 = Msg(1151, -1) & Space(4) : Line2 = "" : Line3 = Space(1) & Trim(strMenuItem) & Space(4)
        LinLen1 = Len(Line1) : LinLen3 = Len(Line3) : LinMax = GetMax(LinLen1, LinLen3)
        StrItem = GetVarDesc(VarTP, VarIdx, VarIdxC)
        If VarTP = "NR" Then
            ' Reaction quantities take their second index from VarIdxR rather than VarIdxC.
            StrItem = GetVarDesc(VarTP, VarIdx, VarIdxR)
        End If
        If StrItem <> "" Then
            ' Left(… & Space(LinMax), LinMax) pads both lines to the same width so the second
            ' column lines up. With Line1 at 10 characters and Line3 at 9, Line3 gets one extra
            ' space before StrItem.
            Line1 = Left(Line1 & Space(3) & Space(LinMax), LinMax) & Msg(124, -1)
            Line3 = Left(Line3 & Space(3) & Space(LinMax), LinMax) & StrItem
        End If
        LinLen1 = Len(Line1) : LinLen3 = Len(Line3) : LinMax = GetMax(LinLen1, LinLen3)
        ' Widths are measured again after the second column is added, so the rule covers the
        ' longer final line.
        Line2 = "".PadRight(LinMax, "-"c)
    End Sub

    ''' <summary>
    ''' Returns the entry of SLV.iSP whose SLV.iPY index equals the variable's solver index. It
    ''' returns 0 when the variable is not of type ValTP.n, when the balance or component and
    ''' reaction counts rule it out, or when no slot matches.
    ''' </summary>
    Public Function GetDependParPos(ByVal VarTP As String, ByVal VarPos As Integer, ByVal ConcPos As Integer, Optional ByVal ReacPos As Integer = 0) As Integer
        Dim j As Integer, i As Integer, k As Integer, n As Integer, intPos As Integer = 0
        i = VarPos : j = ConcPos : k = ReacPos
        Select Case VarTP
            Case "S"    'Portate
                If Left(BDT.Strm.Tp(i), 1) = ValTP.n Then
                    ' j starts out holding ConcPos but is reused as the loop counter here. Only
                    ' the "C" case reads ConcPos, and it uses its own counter n.
                    For j = 1 To SLV.nSP
                        If SLV.iHmot(i) = SLV.iPY(SLV.iSP(j)) Then
                            intPos = SLV.iSP(j) : Exit For
                        End If
                    Next j
                End If
            Case "C"    'Concentrazioni
                ' VarPos is mapped through BDT.MS to give the row of the concentration tables, and
                ' ConcPos selects the component.
                If Left(BDT.C.Tp(BDT.MS(i), j), 1) = ValTP.n Then
                    If SLV.BilSlo = 1 Then
                        If BDT.C.n = 0 Then GoTo ExitSub
                        For n = 1 To SLV.nSP
                            If SLV.iKonc(BDT.MS(i), j) = SLV.iPY(SLV.iSP(n)) Then
                                intPos = SLV.iSP(n) : Exit For
                            End If
                        Next n
                    End If
                End If
            Case "NR"
                If SLV.BilSlo = 1 Then
                    If BDT.Reac.n = 0 Then GoTo ExitSub
                    For j = 1 To SLV.nSP
                        ' Like CalculatedVars, the reaction case applies no type-code test.
                        If SLV.IRPOS(i, k) = SLV.iPY(SLV.iSP(j)) Then intPos = SLV.iSP(j) : Exit For
                    Next j
                End If
            Case "T"
                If Left(BDT.T.Tp(i), 1) = ValTP.n Then
                    For j = 1 To SLV.nSP
                        If SLV.iTep(i) = SLV.iPY(SLV.iSP(j)) Then
                            intPos = SLV.iSP(j) : Exit For
                        End If
                    Next j
                End If
            Case "P"
                If Left(BDT.P.Tp(i), 1) = ValTP.n Then
                    For j = 1 To SLV.nSP
                        If SLV.iTlak(i) = SLV.iPY(SLV.iSP(j)) Then
                            intPos = SLV.iSP(j) : Exit For
                        End If
                    Next j
                End If
            Case "X"
                If Left(BDT.X.Tp(i), 1) = ValTP.n Then
                    For j = 1 To SLV.nSP
                        If SLV.iVlh(i) = SLV.iPY(SLV.iSP(j)) Then
                            intPos = SLV.iSP(j) : Exit For
                        End If
                    Next j
                End If
            Case "EPS"
                If Left(BDT.Eps.Tp(i), 1) = ValTP.n Then
                    For j = 1 To SLV.nSP
                        If SLV.iEps(i) = SLV.iPY(SLV.iSP(j)) Then
                            intPos = SLV.iSP(j) : Exit For
                        End If
                    Next j
                End If
            Case "V"
                If Left(BDT.A.Tp(i), 1) = ValTP.n Then
                    For j = 1 To SLV.nSP
                        If SLV.iRuz(i) = SLV.iPY(SLV.iSP(j)) Then
                            intPos = SLV.iSP(j) : Exit For
                        End If
                    Next j
                End If
        End Select
ExitSub:
        GetDependParPos = intPos
    End Function

    ''' <summary>
    ''' Finds the row of strPrint whose trimmed column 0 equals the label GetItemDesc builds for the
    ''' variable, or returns -1. A positive CompPos takes priority over ReacPos.
    ''' </summary>
    Public Function GetIndependParPos(ByVal VarTP As String, ByVal VarPos As Integer, ByVal CompPos As Integer, ByVal ReacPos As Integer, ByVal strPrint(,) As String) As Integer
        Dim strVarDesc As String = "", intIndex As Integer = -1, i As Integer, iSP As Integer, iNP As Integer

        If CompPos = 0 And ReacPos = 0 Then
            strVarDesc = GetItemDesc(VarTP, VarPos, 0)
        ElseIf CompPos > 0 Then
            strVarDesc = GetItemDesc("C", VarPos, CompPos)
        ElseIf ReacPos > 0 Then
            ' Here VarPos is a node index. It is turned into a reaction-node position, and the
            ' reaction into its slot within that node, both looked up by ID.
            iNP = GetRNodePos(BDT.Node.ID(VarPos))
            iSP = GetNReacPos(iNP, BDT.Reac.ID(ReacPos))
            strVarDesc = GetItemDesc("NR", iNP, iSP)
        End If

        For i = 0 To UBound(strPrint, 1)
            If strVarDesc = Trim(strPrint(i, 0)) Then
                intIndex = i : Exit For
            End If
        Next i
        GetIndependParPos = intIndex

    End Function

    ''' <summary>
    ''' Computes two quadratic forms with the packed symmetric matrix GRS. SV gets one value per
    ''' first block of X variables, and SY gets one value per calculated slot.
    ''' </summary>
    Public Sub PropErr()
        Dim i As Integer, j As Integer, k As Integer, m As Integer, p As Integer, q As Integer, w As Integer, w1 As Integer, n As Integer
        Dim A As Double, aij As Double, GP() As Double

        ReDim SLV.SV(SLV.NX)
        For j = 1 To SLV.NX - SLV.nNOV
            A = 0
            For m = 1 To SLV.IterX
                For k = 1 To SLV.IterX
                    q = k + SLV.HMY : p = m + SLV.HMY
                    ' IX gives positions into GX, and 0 marks an absent coefficient, so those
                    ' terms are skipped.
                    If SLV.IX(q, j) = 0 Then GoTo NextK
                    If SLV.IX(p, j) = 0 Then GoTo NextK
                    If m >= k Then
                        ' GRS stores the lower triangle row by row, with (m,k), m ≥ k, at k +
                        ' m(m−1)/2: (1,1)→1, (2,1)→2, (2,2)→3, (3,2)→5. The product m(m−1) is
                        ' always even, so the index is whole.
                        aij = SLV.GRS(k + (m - 1) * m / 2)
                    Else
                        aij = SLV.GRS(m + (k - 1) * k / 2)
                    End If
                    A = A + SLV.GX(SLV.IX(q, j)) * aij * SLV.GX(SLV.IX(p, j))
NextK:          Next k
            Next m
            ' The sum is scaled by the square of s at that variable's iPX position.
            SLV.SV(SLV.iPX(j)) = A * SLV.s(SLV.iPX(j)) * SLV.s(SLV.iPX(j))
        Next j

        'VARIANCE
        ReDim SLV.SY(SLV.nSP)
        For i = 1 To SLV.nSP
            ReDim GP(SLV.IterX)
            For k = 1 To SLV.IterX
                For m = SLV.IterX + 1 To SLV.NX - SLV.nNOV
                    If SLV.IX(SLV.iSP(i), m) = 0 Then GoTo NextM
                    If SLV.IX(SLV.HMY + k, m) = 0 Then GoTo NextM
                    ' GP(k) collects s-weighted products over the columns from IterX+1 to NX−nNOV
                    ' between slot i's row and row HMY+k.
                    GP(k) = GP(k) + SLV.s(SLV.iPX(m)) * SLV.GX(SLV.IX(SLV.iSP(i), m)) * SLV.GX(SLV.IX(SLV.HMY + k, m))
NextM:          Next m
            Next k

            For w = SLV.IterX + 1 To SLV.NX
                If SLV.IX(SLV.iSP(i), w) = 0 Then GoTo NextW
                ' Adds the squared coefficients of slot i's row over every column beyond IterX,
                ' each weighted by s.
                SLV.SY(i) = SLV.SY(i) + SLV.GX(SLV.IX(SLV.iSP(i), w)) * SLV.GX(SLV.IX(SLV.iSP(i), w)) * SLV.s(SLV.iPX(w))
NextW:      Next w

            For w = 1 To SLV.IterX
                For w1 = 1 To SLV.IterX
                    If w >= w1 Then
                        aij = SLV.GRS(w1 + (w - 1) * w / 2)
                    Else
                        aij = SLV.GRS(w + (w1 - 1) * w1 / 2)
                    End If
                    ' Subtracts GPᵀ·GRS·GP, reading GRS with the same packed index as above.
                    SLV.SY(i) = SLV.SY(i) - GP(w) * GP(w1) * aij
                Next w1
            Next w
        Next i

        For n = 1 To SLV.nSP
            ' Negative results are replaced by their magnitude, so every SY is non-negative.
            If SLV.SY(n) < 0 Then SLV.SY(n) = Math.Abs(SLV.SY(n))
        Next n

    End Sub

    Public Sub DenormalizeS()
        Dim i As Integer, K As Integer, strVarTP As String
        Dim i1 As Integer, i2 As Integer, ValidStream As Boolean
        Dim m As Integer, n As Integer, ValidComp As Boolean

    End Sub

    ''' <summary>
    ''' Returns a 4-character symbol field followed by a name. The field holds VarTP, or for flow
    ''' types the stream's symbol. Concentration names become compID&lt;streamID&gt; and reaction
    ''' names reacID&lt;nodeID&gt;.
    ''' </summary>
    Public Function GetItemDesc(ByVal VarTP As String, ByVal Idx As Integer, Optional ByVal Idx2 As Integer = 0) As String
        Dim CmpSmb As String, ItemDesc As String
        ItemDesc = New String(" "c, 4) : CmpSmb = VarTP
        Dim VarSmb As String = GetVarName(VarTP, Idx, Idx2)

        Select Case VarTP
            Case "S", "MF", "HF", "M" : CmpSmb = GetStrmSymbol(Idx)
            Case "C" : VarSmb = BDT.C.ID(Idx2) & "<" & BDT.Strm.ID(Idx) & ">"
            Case "NR", "RE" : VarSmb = BDT.Reac.ID(BDT.RNode.Reac(Idx, Idx2)) & "<" & BDT.Node.ID(BDT.RNode.Node(Idx)) & ">"
            Case Else
        End Select
        ' The Mid statement overwrites in place without changing the length. A symbol shorter than
        ' 4 is space-padded, and one longer than 4 is cut to 4, as with "EPS " + name.
        Mid(ItemDesc, 1) = CmpSmb
        GetItemDesc = ItemDesc & VarSmb

    End Function

    ''' <summary>
    ''' Parses a label back into a type, an ID and a position. Empty input yields "", "" and 0.
    ''' </summary>
    Public Sub DemountItemDesc(ByVal ItemDesc As String, ByRef VarTP As String, ByRef VarID As String, ByRef VarIdx As Integer)
        Dim strItemDesc As String
        VarTP = "" : VarID = "" : VarIdx = 0

        ' The text is upper-cased, so IDs are looked up in upper case.
        strItemDesc = UCase(Trim(ItemDesc))
        If strItemDesc = "" Then Exit Sub

        LineSplitting(strItemDesc, " ", VarTP, VarID)
        If VarTP = "C" Then
            ' For a concentration or reaction label only the ID inside the angle brackets is kept,
            ' and the lookup switches to stream or node. For example, "C   A1<B2>" becomes type
            ' "S" with ID "B2".
            VarTP = "S" : VarID = GetSubstring(VarID, "<", ">", 0, 0)
        ElseIf VarTP = "NR" Or VarTP = "RE" Then
            VarTP = "N" : VarID = GetSubstring(VarID, "<", ">", 0, 0)
        End If
        VarIdx = GetVarPos(VarTP, VarID, "")

    End Sub

    ''' <summary>
    ''' Evaluates a quartic polynomial in dblVal. At 0 it returns 3.84114, and at 1 it returns
    ''' 3.84114+2.02791+1.7886−0.578127+0.261261 ≈ 7.3408.
    ''' </summary>
    Public Function GetChiCrit(ByVal dblVal As Double) As Double
        Dim dblChi2 As Double
        dblChi2 = 3.84114 + 2.02791 * dblVal + 1.7886 * dblVal ^ 2.0 - 0.578127 * dblVal ^ 3.0 + 0.261261 * dblVal ^ 4.0
        GetChiCrit = dblChi2
    End Function

End Module
End Namespace
