' Renumbers index references inside encoded strings after an item is removed at a given position,
' and fills two-dimensional string arrays for pick lists. Each array row holds an ID or code in
' column 0 and, where a second column exists, its description in column 1. The data comes from the
' global BDT collections, the import tag store (src, ImpTag) and fixed code lists. BDT collections
' are read from index 1, while output rows start at 0, so item i lands in row i - 1. Most builders
' hand back a single blank row when nothing qualifies, so callers can always index row 0. Arrays
' are shrunk or grown through RedimPreserveStr2.
Namespace Torlafen.Net
Partial Module M05_Common

    ''' <summary>
    ''' Shifts down the indices in a colon-split reference after the item at VarPos is removed.
    ''' Part(1) and Part(4) are type codes, Part(2)/Part(3) and Part(5)/Part(6) are their two index
    ''' fields. Only indices above VarPos drop by one, and the parts are then rejoined with ":". For
    ''' example, with VarTP "S", VarPos 3 and Part = x,S,5,0,C,2,1, Part(2) goes from 5 to 4, while
    ''' the C entry's 2 stays because 3 &lt; 2 is false.
    ''' </summary>
    Public Function UpdateIndicesSenUDE(ByVal Part() As String, ByVal VarTP As String, ByVal VarPos As Integer) As String
        Dim VarS, VarN As Integer, VarR As Integer, VarC As Integer


        ' Pads the array to seven slots, so short inputs can still be read at indices 2 to 6
        ' without going out of range.
        ReDim Preserve Part(6)
        ' Val reads only the leading number, so a blank or non-numeric field gives 0 and is never
        ' decremented for a non-negative VarPos.
        VarS = CInt(Val(Part(2)))
        VarN = CInt(Val(Part(3)))
        VarC = CInt(Val(Part(5)))
        VarR = CInt(Val(Part(6)))
        Select Case VarTP
            Case "S"
                ' Str puts a leading space before positive numbers, hence the Trim. All four tests
                ' compare against values read before any change, so one call lowers each field at
                ' most once.
                If Part(1) = "S" And VarPos < VarS Then Part(2) = Trim(Str(VarS - 1))
                If Part(4) = "S" And VarPos < VarC Then Part(5) = Trim(Str(VarC - 1))

                ' Removing an S item also lowers the first index of references typed C.
                If Part(1) = "C" And VarPos < VarS Then Part(2) = Trim(Str(VarS - 1))
                If Part(4) = "C" And VarPos < VarC Then Part(5) = Trim(Str(VarC - 1))
            Case "C"
                ' For C, the second index fields (Part(3), Part(6)) are adjusted rather than the
                ' first.
                If Part(1) = "C" And VarPos < VarN Then Part(3) = Trim(Str(VarN - 1))
                If Part(4) = "C" And VarPos < VarR Then Part(6) = Trim(Str(VarR - 1))
            Case "N"
                If Part(1) = "NR" And VarPos < VarS Then Part(2) = Trim(Str(VarS - 1))
                If Part(4) = "NR" And VarPos < VarC Then Part(5) = Trim(Str(VarC - 1))
            Case "R"
                If Part(1) = "NR" And VarPos < VarN Then Part(3) = Trim(Str(VarN - 1))
                If Part(4) = "NR" And VarPos < VarR Then Part(6) = Trim(Str(VarR - 1))
            Case Else
                ' Any other type code only adjusts the first index of references whose type
                ' matches VarTP exactly.
                If Part(1) = VarTP And VarPos < VarS Then Part(2) = Trim(Str(VarS - 1))
                If Part(4) = VarTP And VarPos < VarC Then Part(5) = Trim(Str(VarC - 1))
        End Select

        UpdateIndicesSenUDE = JoinStrings3(":", Part)
    End Function

    ''' <summary>
    ''' Walks uppercased code token by token in the form [ID&lt;data&gt;], copying each token back
    ''' with the text before it. Only V references are renumbered: the numeric start of the data
    ''' drops by one when it is above VarPos, and any ":suffix" is kept. For example, with VarPos 2,
    ''' [V&lt;5:A&gt;] becomes [V&lt;4:A&gt;] and [V&lt;1&gt;] stays. The output is uppercase
    ''' because the input is.
    ''' </summary>
    Public Function UpdateIndicesComp(ByVal strCode As String, ByVal VarTP As String, ByVal VarPos As Integer) As String
        Dim VarID As String
        Dim DataTP As String, DataID As String
        Dim t1 As Integer, t2 As Integer
        Dim t1Val As Integer, t2Val As Integer
        Dim t1Val2 As Integer
        Dim ColonPos As Integer
        Dim strTag As String
        Dim strRet As String

        strCode = UCase(Trim(strCode))
        strRet = ""
        Do
            VarID = GetSubstring(strCode, "[", "<", t1, 0)
            ' The loop stops when either delimiter pair is no longer found, and whatever text is
            ' left is appended unchanged after the loop.
            If VarID = "" Then Exit Do
            DataID = GetSubstring(strCode, "<", ">", t1Val, t2Val)
            If DataID = "" Then Exit Do
            ColonPos = InStr(DataID, ":")
            strTag = DataID
            Select Case VarTP
                Case "V"
                    If VarID = VarTP Then
                        t1Val2 = CInt(Val(DataID))
                        If VarPos < t1Val2 Then
                            strTag = CStr(t1Val2 - 1).Trim
                            ' Mid from ColonPos keeps the colon itself, so the suffix is
                            ' reattached exactly.
                            If ColonPos > 0 Then strTag = strTag & Mid(DataID, ColonPos)
                        End If
                    End If
            End Select
            strRet = strRet & Left(strCode, t1 - 1) & "[" & VarID & "<" & strTag & ">]"
            ' Scanning continues after the end position returned by the second search, so each
            ' token is handled once.
            strCode = Mid(strCode, t2Val + 1)
        Loop
        If strCode <> "" Then strRet = strRet & strCode

        UpdateIndicesComp = strRet
    End Function

    ''' <summary>
    ''' Rewrites the formula of each import tag entry after an item of type strVarTP at VarPos is
    ''' removed. Each formula is converted to its internal reference form, renumbered, converted
    ''' back, repacked with the entry's source, tag, unit and limit fields, and stored again through
    ''' SetVarImpRef.
    ''' </summary>
    Public Sub UpdateIndicesImpRef(ByVal strVarTP As String, ByVal VarPos As Integer, Optional ByVal RNodePos As Integer = 0)
        Dim i As Integer, Idx2 As Integer
        Dim strCode As String, strCode2 As String
        Dim SrcID() As String, TagID() As String, Pos() As Integer, ConcPos() As Integer
        Dim VarTP() As String, Tp() As String
        Dim MValue() As Double, RValue() As Double, EValue() As Double
        Dim Unit() As String, MinVal() As String, LastVal() As String
        Dim MasterTag() As String
        Dim j As Integer

        strCode = ""
        strCode2 = ""
        ReDim SrcID(-1)
        ReDim TagID(-1)
        ReDim Pos(-1)
        ReDim ConcPos(-1)
        ReDim VarTP(-1)
        ReDim Tp(-1)
        ReDim MValue(-1)
        ReDim RValue(-1)
        ReDim EValue(-1)
        ReDim Unit(-1)
        ReDim MinVal(-1)
        ReDim LastVal(-1)
        ReDim MasterTag(-1)
        Idx2 = RetrieveITagParams(SrcID, TagID, Pos, ConcPos, VarTP, Tp, MValue, RValue, EValue, Unit, False, MinVal, LastVal, MasterTag)
        ' The loop relies on all arrays from RetrieveITagParams being parallel to MasterTag.
        j = UBound(MasterTag)
        For i = 0 To j
            strCode = Trim(MasterTag(i) & "")
            ' The renumbering works on the converted form. Entries whose formula is empty after
            ' conversion are skipped, so their stored reference is left as it was.
            strCode = ConvertReferences(strCode, True)
            If strCode <> "" Then
                strCode = UpdateIndexesUDE(strCode, strVarTP, VarPos, 0)
                strCode = ConvertReferences(strCode, False)
                strCode2 = IMP_Pack(SrcID(i), TagID(i), Unit(i), MinVal(i) & "", LastVal(i) & "", strCode)
                SetVarImpRef(VarTP(i), Pos(i), ConcPos(i), strCode2)
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Lists the import tag entries that have no formula but do have a label (MinVal) and a tag ID.
    ''' Each row holds the entry's [type&lt;id&gt;] reference and its description. The reference of
    ''' the currently selected stream is left out.
    ''' </summary>
    Public Sub MasterVarArray(ByRef Array2D(,) As String)
        Dim SrcID() As String, TagID() As String, Pos() As Integer, ConcPos() As Integer
        Dim VarTP() As String, Tp() As String
        Dim MValue() As Double, RValue() As Double, EValue() As Double
        Dim Unit() As String, MinVal() As String, LastVal() As String
        Dim MasterTag() As String
        Dim Idx2 As Integer, j As Integer
        Dim CurrIdx As Integer
        Dim strLb As String, strAux As String
        Dim strID2 As String, strID As String
        Dim strCode As String, strCode2 As String

        ReDim Array2D(1, 1)
        ReDim SrcID(-1)
        ReDim Pos(-1)
        ReDim ConcPos(-1)
        ReDim VarTP(-1)
        ReDim Tp(-1)
        ReDim MValue(-1)
        ReDim RValue(-1)
        ReDim EValue(-1)
        ReDim Unit(-1)
        ReDim LastVal(-1)
        Idx2 = RetrieveITagParams(SrcID, TagID, Pos, ConcPos, VarTP, Tp, MValue, RValue, EValue, Unit, False, MinVal, LastVal, MasterTag)
        j = UBound(MasterTag)
        ' CurrIdx counts the rows written so far. Array2D keeps its initial 2x2 shape until the
        ' first row is added.
        CurrIdx = -1

        strID = GetStrmSymbol(SEL.SelPos)
        strID2 = GetVarID(strID, SEL.SelPos, 0)
        ' Built in the same [type<id>] form as the row references, so that a plain string
        ' comparison can spot the selected item.
        strAux = "[" & strID & "<" & strID2 & ">]"
        For Idx2 = 0 To j
            strCode = Trim$(MasterTag(Idx2) & "")
            strCode = UpdateStrmSymbol(strCode, True)
            strCode2 = ConvertReferences(strCode, True)
            strLb = Trim$(MinVal(Idx2) & "")
            strID = TagID(Idx2)
            ' A row is added only when the formula is empty, the label is set and the tag is
            ' set.
            If strCode = "" Then
                If strLb <> "" Then
                    If strID <> "" Then
                        strID2 = "[" & VarTP(Idx2) & "<" & GetVarID(VarTP(Idx2), Pos(Idx2), 0) & ">]"
                        If strID2 <> strAux Then
                            CurrIdx = CurrIdx + 1
                            ' Grows by one row at a time, keeping the earlier rows.
                            RedimPreserveStr2(Array2D, CurrIdx, 1)
                            Array2D(CurrIdx, 0) = strID2
                            Array2D(CurrIdx, 1) = GetVarDesc(VarTP(Idx2), Pos(Idx2), 0)
                        End If
                    End If
                End If
            End If
        Next Idx2
    End Sub

    ''' <summary>
    ''' Fills one row per item of the chosen type, with its ID and description. For T, P, X, EPS and
    ''' V, the item's Tp value is put before the description. For example, Tp "A" with description
    ''' "feed" gives "A ;   feed". With no items the result is one empty row, and an unrecognized
    ''' type leaves all rows blank.
    ''' </summary>
    Public Sub Univ_Array(ByVal VarTP As String, ByRef Array2D(,) As String)
        Dim i As Integer, j As Integer, n As Integer
        Dim strAux As String

        strAux = ""
        ReDim Array2D(0, 1)
        n = GetVarCount(VarTP)
        If n > 0 Then ReDim Array2D(n - 1, 1)
        For i = 1 To n
            j = i - 1
            strAux = ""
            Select Case VarTP
                Case "C"
                    Array2D(j, 0) = BDT.C.ID(i)
                    Array2D(j, 1) = BDT.C.DtbID(i)
                Case "T"
                    Array2D(j, 0) = BDT.T.ID(i)
                    Array2D(j, 1) = BDT.T.Desc(i)
                    strAux = BDT.T.Tp(i)
                Case "P"
                    Array2D(j, 0) = BDT.P.ID(i)
                    Array2D(j, 1) = BDT.P.Desc(i)
                    strAux = BDT.P.Tp(i)
                Case "X"
                    Array2D(j, 0) = BDT.X.ID(i)
                    Array2D(j, 1) = BDT.X.Desc(i)
                    strAux = BDT.X.Tp(i)
                Case "EPS"
                    Array2D(j, 0) = BDT.Eps.ID(i)
                    Array2D(j, 1) = BDT.Eps.Desc(i)
                    strAux = BDT.Eps.Tp(i)
                Case "V"
                    Array2D(j, 0) = BDT.A.ID(i)
                    Array2D(j, 1) = BDT.A.Desc(i)
                    strAux = BDT.A.Tp(i)
                ' These three codes share the Exch collection, so they list the same items.
                Case "E", "HTC", "Q"
                    Array2D(j, 0) = BDT.Exch.ID(i)
                    Array2D(j, 1) = BDT.Exch.Desc(i)
                Case "F"
                    Array2D(j, 0) = BDT.F.ID(i)
                    Array2D(j, 1) = BDT.F.Desc(i)
                    ' An empty function description is replaced by a bracketed text message, so
                    ' the row is never blank.
                    If BDT.F.Desc(i) = "" Then Array2D(j, 1) = "[" & Msg(1886, -1) & "]"
                ' UE, UDE and UF all read the UDE collection.
                Case "UE", "UDE", "UF"
                    Array2D(j, 0) = BDT.UDE.ID(i)
                    Array2D(j, 1) = BDT.UDE.Desc(i)
                Case "R"
                    Array2D(j, 0) = BDT.Reac.ID(i)
                    Array2D(j, 1) = BDT.Reac.Desc(i)
                Case "N"
                    Array2D(j, 0) = BDT.Node.ID(i)
                    Array2D(j, 1) = BDT.Node.Desc(i)
            End Select
            If strAux <> "" Then
                If Array2D(j, 1) = "" Then
                    Array2D(j, 1) = strAux
                Else
                    Array2D(j, 1) = strAux & " ;   " & Array2D(j, 1)
                End If
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Lists the tag IDs known for one import source in column 0, leaving column 1 empty. Sources
    ''' are read first if none are loaded yet. The result is one blank row when the source ID is not
    ''' found or its tag list is empty.
    ''' </summary>
    Public Sub Tags_Array(ByVal SrcID As String, ByRef Array2D(,) As String)
        Dim i As Integer, j As Integer, SrcPos As Integer

        ReDim Array2D(0, 1)
        If src.n = 0 Then ReadSources("", "")
        SrcPos = GetVectorIdx(1, SrcID, src.ID)
        If SrcPos < 1 Then Exit Sub

        LoadTagList(SrcPos)
        j = UBound(ImpTag(SrcPos).XTAG)
        ' The first tag ID being non-empty is taken as the sign that the list is known, and the
        ' flag is stored on the source for later use.
        ImpTag(SrcPos).Known = (ImpTag(SrcPos).XTAG(0, 0) <> "")
        If Not ImpTag(SrcPos).Known Then Exit Sub
        ReDim Array2D(j, 1)
        For i = 0 To j
            Array2D(i, 0) = ImpTag(SrcPos).XTAG(i, 0)
        Next i
    End Sub

    ''' <summary>
    ''' Lists the node IDs of reaction nodes. RType 0 takes all of them, 1 only those with InvR = 0,
    ''' and any other value only those with InvR = 1. Rows are sized to the node count first and
    ''' then trimmed to the matches, or reduced to one cell when there are none.
    ''' </summary>
    Public Sub RNodes_CurrArray(ByRef Array2D(,) As String, Optional ByVal RType As Integer = 0)
        Dim i As Integer, n As Integer

        If BDT.Node.n = 0 Then
            ReDim Array2D(0, 0)
            Exit Sub
        End If

        ReDim Array2D(BDT.Node.n - 1, 0)
        n = -1
        For i = 1 To BDT.RNode.n
            Select Case RType
                Case 0
                    n = n + 1
                    Array2D(n, 0) = BDT.Node.ID(BDT.RNode.Node(i))
                Case 1
                    If BDT.RNode.InvR(i) = 0 Then
                        n = n + 1
                        Array2D(n, 0) = BDT.Node.ID(BDT.RNode.Node(i))
                    End If
                Case Else
                    If BDT.RNode.InvR(i) = 1 Then
                        n = n + 1
                        Array2D(n, 0) = BDT.Node.ID(BDT.RNode.Node(i))
                    End If
            End Select
        Next i
        If n < 0 Then
            ReDim Array2D(0, 0)
        Else
            RedimPreserveStr2(Array2D, n, UBound(Array2D, 2))
        End If
    End Sub

    ''' <summary>
    ''' Lists the node ID of every heat node. One spare row is allocated up front, and the array is
    ''' trimmed to the real count afterwards.
    ''' </summary>
    Public Sub HNodes_CurrArray(ByRef Array2D(,) As String)
        Dim i As Integer, n As Integer

        ReDim Array2D(BDT.Node.n, 0)
        n = -1
        For i = 1 To BDT.HNode.n
            n = n + 1
            Array2D(n, 0) = BDT.Node.ID(BDT.HNode.Node(i))
        Next i
        If n < 0 Then
            ReDim Array2D(0, 0)
        Else
            RedimPreserveStr2(Array2D, n, 0)
        End If
    End Sub

    ''' <summary>
    ''' Lists nodes that are not heat nodes and have nInS above 0. The caller must pass an allocated
    ''' array, because its second bound decides whether a description column is filled. With no
    ''' matches, the result stays a single blank row.
    ''' </summary>
    Public Sub HNodes_FreeArray(ByRef Array2D(,) As String)
        Dim i As Integer, n As Integer, m As Integer

        m = UBound(Array2D, 2)
        ReDim Array2D(0, m)
        n = -1
        For i = 1 To BDT.Node.n
            If Not IsHeatNode(i, 0) And BDT.Node.nInS(i) > 0 Then
                n = n + 1
                RedimPreserveStr2(Array2D, n, m)
                Array2D(n, 0) = BDT.Node.ID(i)
                If m > 0 Then Array2D(n, 1) = BDT.Node.Desc(i)
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Same as HNodes_FreeArray, but the test is only that the node is not a reaction node.
    ''' </summary>
    Public Sub RNodes_FreeArray(ByRef Array2D(,) As String)
        Dim i As Integer, n As Integer, m As Integer

        m = UBound(Array2D, 2)
        ReDim Array2D(0, m)
        n = -1
        For i = 1 To BDT.Node.n
            If Not IsReacNode(i, 0) Then
                n = n + 1
                RedimPreserveStr2(Array2D, n, m)
                Array2D(n, 0) = BDT.Node.ID(i)
                If m > 0 Then Array2D(n, 1) = BDT.Node.Desc(i)
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Lists the reactions that the reaction node does not yet hold, with ID and description. It is
    ''' empty when there are no reactions or the node already counts all of them. RNodePos below 1
    ''' lists every reaction. For example, with four reactions and the node holding R2, the rows are
    ''' R1, R3 and R4.
    ''' </summary>
    Public Sub NReacs_FreeArray(ByVal RNodePos As Integer, ByRef Array2D(,) As String)
        Dim i As Integer, j As Integer
        Dim Array2D_RNodes(,) As String

        ReDim Array2D(0, 1)
        If BDT.Reac.n < 1 Then Exit Sub
        If BDT.Reac.n = BDT.RNode.NR(RNodePos) Then Exit Sub

        ReDim Array2D(BDT.Reac.n - 1, 1)

        If RNodePos < 1 Then
            For i = 1 To BDT.Reac.n
                Array2D(i - 1, 0) = BDT.Reac.ID(i)
                Array2D(i - 1, 1) = BDT.Reac.Desc(i)
            Next i
            Exit Sub
        End If
        ReDim Array2D_RNodes(0, 0)
        NReacs_CurrArray(RNodePos, Array2D_RNodes)
        j = -1
        For i = 1 To BDT.Reac.n
            ' A negative index from the lookup on column 0 means the reaction is not among the
            ' node's current ones.
            If GetArrayIdx(0, BDT.Reac.ID(i), Array2D_RNodes, 0) < 0 Then
                j = j + 1
                Array2D(j, 0) = BDT.Reac.ID(i)
                Array2D(j, 1) = BDT.Reac.Desc(i)
            End If
        Next i
        If j < 0 Then
            ReDim Array2D(0, 1)
        Else
            RedimPreserveStr2(Array2D, j, 1)
        End If
    End Sub

    Public Function VirtWetnsCount() As Integer
        ' Counts the slots in BDT.X.ID beyond the first X.n entries, that is, positions X.n + 1 to
        ' the upper bound.
        VirtWetnsCount = UBound(BDT.X.ID) - BDT.X.n
    End Function

    ''' <summary>
    ''' Lists the reactions assigned to the reaction node, resolving each stored reaction index
    ''' through BDT.Reac. Positions outside 1 to RNode.n, or a node with no reactions, give one
    ''' blank row.
    ''' </summary>
    Public Sub NReacs_CurrArray(ByVal RNodePos As Integer, ByRef Arr2D(,) As String)
        Dim i As Integer

        ReDim Arr2D(0, 1)
        If RNodePos < 1 Then Exit Sub
        If RNodePos > BDT.RNode.n Then Exit Sub
        If BDT.RNode.NR(RNodePos) > 0 Then
            ReDim Arr2D(BDT.RNode.NR(RNodePos) - 1, 1)
            For i = 1 To BDT.RNode.NR(RNodePos)
                Arr2D(i - 1, 0) = BDT.Reac.ID(BDT.RNode.Reac(RNodePos, i))
                Arr2D(i - 1, 1) = BDT.Reac.Desc(BDT.RNode.Reac(RNodePos, i))
            Next i
        End If
    End Sub

    ''' <summary>
    ''' Lists streams other than StrmPos for which MS(i) equals i and EnS(i) is 0. Nothing is listed
    ''' when there is exactly one C item or no streams.
    ''' </summary>
    Public Sub MStrm_Array(ByVal StrmPos As Integer, ByRef Array2D(,) As String)
        Dim i As Integer, n As Integer

        ReDim Array2D(0, 1)
        If BDT.C.n = 1 Then Exit Sub
        If BDT.Strm.n = 0 Then Exit Sub
        ReDim Array2D(BDT.Strm.n - 1, 1)
        n = -1
        For i = 1 To BDT.Strm.n
            If BDT.MS(i) = i And i <> StrmPos And BDT.EnS(i) = 0 Then
                n = n + 1
                Array2D(n, 0) = BDT.Strm.ID(i)
                Array2D(n, 1) = BDT.Strm.Desc(i)
            End If
        Next i
        If n < 0 Then
            ReDim Array2D(0, 1)
        Else
            RedimPreserveStr2(Array2D, n, 1)
        End If
    End Sub

    ''' <summary>
    ''' Three fixed rows pair ValTP codes with message texts. Type_Array2 below adds a fourth row
    ''' for ValTP.z.
    ''' </summary>
    Public Sub Type_Array(ByRef Array2D(,) As String)

        ReDim Array2D(2, 1)
        Array2D(0, 0) = ValTP.f
        Array2D(0, 1) = Msg(131, -1)
        Array2D(1, 0) = ValTP.M
        Array2D(1, 1) = Msg(129, -1)
        Array2D(2, 0) = ValTP.n
        Array2D(2, 1) = Msg(130, -1)
    End Sub

    Public Sub Type_Array2(ByRef Array2D(,) As String)

        ReDim Array2D(3, 1)
        Array2D(0, 0) = ValTP.f
        Array2D(0, 1) = Msg(131, -1)
        Array2D(1, 0) = ValTP.M
        Array2D(1, 1) = Msg(129, -1)
        Array2D(2, 0) = ValTP.n
        Array2D(2, 1) = Msg(130, -1)
        Array2D(3, 0) = ValTP.z
        Array2D(3, 1) = Msg(123, -1)
    End Sub

    ''' <summary>
    ''' Codes are the strings "1" to "3" rather than ValTP values.
    ''' </summary>
    Public Sub FType_Array(ByRef Array2D(,) As String)

        ReDim Array2D(2, 1)
        Array2D(0, 0) = "1"
        Array2D(0, 1) = Msg(119, -1) & " " & Msg(120, 0)
        Array2D(1, 0) = "2"
        Array2D(1, 1) = Msg(203, -1)
        Array2D(2, 0) = "3"
        Array2D(2, 1) = Msg(113, -1)
    End Sub

    ''' <summary>
    ''' Twelve rows are allocated. Ten are always filled, plus the U row when InclUnspec is set, and
    ''' the final resize drops the unused ones.
    ''' </summary>
    Public Sub VType_Array(ByRef Array2D(,) As String, Optional ByVal InclUnspec As Boolean = False)
        Dim i As Integer

        ReDim Array2D(11, 1)
        i = -1

        i = i + 1 'Point mass
        Array2D(i, 0) = "M"
        Array2D(i, 1) = Msg(1780, -1)

        i = i + 1 'Point mass w line
        Array2D(i, 0) = "ML"
        Array2D(i, 1) = Msg(1715, -1)

        i = i + 1 'Volume w line
        Array2D(i, 0) = "VL"
        Array2D(i, 1) = Msg(1781, -1)

        i = i + 1 'Control Volume w line
        Array2D(i, 0) = "CT"
        Array2D(i, 1) = Msg(1858, -1)

        i = i + 1 'Distance
        Array2D(i, 0) = "L"
        Array2D(i, 1) = Msg(1782, -1)

        i = i + 1 'Diam d/Lx
        Array2D(i, 0) = "D"
        Array2D(i, 1) = Msg(1785, -1)

        i = i + 1 'diam V/Lx
        Array2D(i, 0) = "DV"
        Array2D(i, 1) = Msg(1786, -1)

        i = i + 1 'H
        Array2D(i, 0) = "H"
        Array2D(i, 1) = Msg(1787, -1)

        i = i + 1 ' Props change
        Array2D(i, 0) = "SE"
        Array2D(i, 1) = Msg(1105, -1)

        i = i + 1 ' HTC
        Array2D(i, 0) = "HTC"
        Array2D(i, 1) = Msg(1104, -1)
        If InclUnspec Then
            i = i + 1 'Unspecified
            Array2D(i, 0) = "U"
            Array2D(i, 1) = Msg(1788, -1)
        End If

        If i < 0 Then
            ReDim Array2D(0, 1)
        Else
            RedimPreserveStr2(Array2D, i, 1)
        End If
    End Sub

    ''' <summary>
    ''' Codes run from "0" to "3". Row 3 reuses row 2's text with an extra parenthesized message.
    ''' </summary>
    Public Sub SFlowType_Array(ByRef Array2D(,) As String)

        ReDim Array2D(3, 1)
        Array2D(0, 0) = "0"
        Array2D(0, 1) = Msg(2111, -1)
        Array2D(1, 0) = "1"
        Array2D(1, 1) = Msg(2112, -1)
        Array2D(2, 0) = "2"
        Array2D(2, 1) = Msg(2113, -1)
        Array2D(3, 0) = "3"
        Array2D(3, 1) = Msg(2113, -1) & "(" & Msg(2110, -1) & ")"
    End Sub

End Module
End Namespace
