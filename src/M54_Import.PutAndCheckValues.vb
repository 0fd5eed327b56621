' Builds and checks the string grids in which the import and export setup of model variables is
' edited, and reads a tag's unit from a data source. The Put_ routines read the shared BDT data
' and return one row per variable, stream component or reaction: ten columns for import (name,
' value type, input value, error, target, tag, error unit, error type, error, misc) and seven for
' export. MarkExcluded and MarkExcludedC append a column holding "x" where the OutOfExp flag is 1,
' and set PAR.VarTP, which the Check_ functions then read to decide which rules apply. The Check_
' functions report the offending column through WrongCol. IsUnitRead dispatches on the source type
' to a reader that builds a SQL query for the unit.
Namespace Torlafen.Net
Partial Module M54_Import

    ''' <summary>
    ''' Adds one column to ArrR and fills it with "" or "x" by indexing s with BDT.OutOfExp, so
    ''' every flag looked up must be 0 or 1. Column 0 of each row must hold the variable name.
    ''' PAR.VarTP is set to QTP at the end, and the Check_ functions depend on that.
    ''' </summary>
    Public Sub MarkExcluded(ByVal QTP As String, ByRef ArrR(,) As String)
        Dim i As Integer
        Dim j As Integer
        Dim Pos As Integer
        Dim k As Integer
        Dim s(1) As String
        s(0) = ""
        s(1) = "x"
        ' ReDim Preserve may only grow the last dimension, so the mark goes in a new last column j
        ' and every existing column keeps its contents.
        j = UBound(ArrR, 2) + 1
        ReDim Preserve ArrR(UBound(ArrR, 1), j)
        Dim blnOk(0) As Boolean
        Dim TheVar As String
        Select Case QTP
            Case "S"
                ReDim blnOk(2)
                k = -1
                For i = 0 To UBound(ArrR, 1)
                    ArrR(i, j) = s(0)
                    k = -1
                    ' Stream rows are resolved one by one, because the kind of lookup depends on
                    ' the stream's own EnS and StS flags.
                    Pos = GetVarPos(QTP, ArrR(i, 0), "")
                    ' EnS = 1 selects the HF flag, StS = 1 selects the M flag, and any other
                    ' stream uses the MF flag.
                    If BDT.EnS(Pos) = 1 Then
                        k = GetVarVectorIdx(0, VarTP.HF, G_OutOfExp)
                        ArrR(i, j) = s(BDT.OutOfExp(k))
                    ElseIf BDT.StS(Pos) = 1 Then
                        If InStr(BDT.Strm.ID(Pos), "&PZ") = 0 Then
                            k = GetVarVectorIdx(0, VarTP.M, G_OutOfExp)
                            ArrR(i, j) = s(BDT.OutOfExp(k))
                        End If
                    Else
                        k = GetVarVectorIdx(0, VarTP.MF, G_OutOfExp)
                        ArrR(i, j) = s(BDT.OutOfExp(k))
                    End If
                    ' The mark depends on k as set for this row. A row whose stream ID contains "&PZ"
                    ' does no lookup, so k stays -1 and the row gets an empty mark.
                    If k < 0 Then
                        ArrR(i, j) = s(0)
                    Else
                        ArrR(i, j) = s(BDT.OutOfExp(k))
                    End If
                Next
            Case "T", "P", "X", "EPS", "V"
                ' These types use one flag for the whole type, so every row gets the same mark.
                k = GetVarVectorIdx(0, QTP, G_OutOfExp)
                For i = 0 To UBound(ArrR, 1)
                    ArrR(i, j) = s(BDT.OutOfExp(k))
                Next
            ' Rows of these types never get an "x".
            Case "RE", "Q", "HTC", "IMB"
                For i = 0 To UBound(ArrR, 1)
                    ArrR(i, j) = s(0)
                Next
            Case "QMIN"
                k = GetVarVectorIdx(0, QTP, G_OutOfExp)
                ' QMIN has a single row, so only row 0 is marked.
                ArrR(0, j) = s(BDT.OutOfExp(k))
        End Select
        TheVar = QTP
        PAR.VarTP = ""
        PAR.VarTP = QTP
    End Sub
    ''' <summary>
    ''' Appends one column to the concentration grid ArrC and fills it from a single OutOfExp flag:
    ''' kind "C" when the screen shows streams, or "RE" for reactions. For IMB and for unknown types
    ''' it returns after the column has been added, leaving that column's elements as Nothing and
    ''' PAR.VarTP unchanged. An unknown type also beeps.
    ''' </summary>
    Public Sub MarkExcludedC(ByVal QTP As String, ByRef ArrC(,) As String)
        Dim j As Integer
        Dim i As Integer
        Dim k As Integer
        Dim b As Boolean
        Dim s(1) As String
        s(0) = ""
        s(1) = "x"
        i = UBound(ArrC, 2) + 1
        ReDim Preserve ArrC(UBound(ArrC, 1), i)
        Dim TheVar As String
        Select Case QTP
            Case "S"
                ' A single flag covers all components, so every concentration row gets the same
                ' mark.
                k = GetVarVectorIdx(0, "C", G_OutOfExp)
                ArrC(0, i) = s(0)
                For j = 0 To UBound(ArrC, 1)
                    ArrC(j, i) = s(BDT.OutOfExp(k))
                Next
            Case "RE"
                k = GetVarVectorIdx(0, QTP, G_OutOfExp)
                b = (BDT.OutOfExp(k) <> 0)
                For j = 0 To UBound(ArrC, 1)
                    ArrC(j, i) = s(BDT.OutOfExp(k))
                Next
            Case "IMB"
                Exit Sub
            Case Else
                ErrBeep()
                Exit Sub
        End Select
        TheVar = QTP

        PAR.VarTP = ""
        PAR.VarTP = QTP
    End Sub
    ''' <summary>
    ''' Fills Arr2D with one grid row per variable of type VarTP (Put_Rates2): those of the object VarIdx
    ''' when the screen edits one stream, node or exchanger (PAR.TabIdx 1-3), else all of IDs. Import rows
    ''' have ten columns, export rows seven.
    ''' </summary>
    Public Sub Put_Rates(ByVal blnImport As Boolean, ByVal VarTP As String, ByVal VarIdx As Integer, ByVal IDs() As String, ByRef Arr2D(,) As String)
        Dim Names() As String = New String(0) {}
        Dim Rows As New List(Of String)
        Dim i As Integer, n As Integer
        ' Tabs 1 to 3 show one object, and its own variable list gives the names.
        Select Case PAR.TabIdx
            Case 1 : StrmVarList(VarIdx, VarTP, Names)
            Case 2 : NodeVarList(VarIdx, VarTP, Names)
            Case 3 : ExchVarList(VarIdx, VarTP, Names)
            Case Else
                Select Case VarTP
                    Case "S" : n = BDT.Strm.n
                    Case "T" : n = BDT.T.n
                    Case "P" : n = BDT.P.n
                    Case "X" : n = BDT.X.n
                    Case "EPS" : n = BDT.Eps.n
                    Case "V" : n = BDT.A.n
                    Case "RE", "IMB" : n = BDT.Node.n
                    Case "Q", "HTC" : n = BDT.Exch.n
                End Select
                ' Slot 0 stays empty and names go in from index 1. If IDs is shorter than n, the
                ' trailing slots stay empty and are dropped by the loop below.
                ReDim Names(n)
                For i = 1 To Math.Min(n, UBound(IDs))
                    Names(i) = IDs(i)
                    ' Only nodes with reactions (or with a balance) have rows of these kinds.
                    If VarTP = "RE" Or VarTP = "IMB" Then
                        Dim NV() As String = New String(0) {}
                        NodeVarList(i, VarTP, NV, False)
                        ' An NV with nothing past slot 0 means the node has no rows of this kind,
                        ' so its name is blanked and the node gets no grid row.
                        If UBound(NV) = 0 Then Names(i) = ""
                    End If
                Next i
        End Select
        ' An object's list comes sorted from 0; the task's list leaves 0 empty.
        For i = 0 To UBound(Names)
            If Trim(Names(i)) <> "" Then Rows.Add(Names(i))
        Next i
        ' Always at least one row. For example, with no names an export grid is (0, 6) and its row
        ' stays Nothing. With three names it is (2, 6).
        ReDim Arr2D(Math.Max(Rows.Count - 1, 0), If(blnImport, 9, 6))
        For i = 0 To Rows.Count - 1
            Dim C(9) As String
            Put_Rates2(blnImport, VarTP, Rows(i), C(0), C(1), C(2), C(3), C(4), C(5), C(6), C(7), C(8), C(9))
            ' Put_Rates2 always fills ten cells, but an export grid copies only C(0) to C(6).
            For k As Integer = 0 To UBound(Arr2D, 2)
                Arr2D(i, k) = C(k)
            Next k
        Next i
    End Sub
    ''' <summary>
    ''' Clears all ten outputs, finds the variable's position k by name, and fills columns 1 to 3
    ''' from that type's arrays. Columns 4 to 9 come from the import reference or the export tag. A
    ''' column that has no source stays "".
    ''' </summary>
    Public Sub Put_Rates2(ByVal blnImport As Boolean, ByVal VarTP As String, ByVal TheName As String, ByRef Col0 As String, ByRef Col1 As String, ByRef Col2 As String, ByRef Col3 As String, ByRef Col4 As String, ByRef Col5 As String, ByRef Col6 As String, ByRef Col7 As String, ByRef Col8 As String, ByRef Col9 As String)
        Dim k As Integer
        Dim TagImS As String = "", TagExS As String = ""
        Dim TheTarget As String = ""
        Dim TheExpU As String = "", TheExpTag As String = ""
        Dim TheErrU As String = "", TheErrTP As String = ""
        Dim TheErr As String = "", TheMisc As String = ""
        Col0 = ""
        Col1 = ""
        Col2 = ""
        Col3 = ""
        Col4 = ""
        Col5 = ""
        Col6 = ""
        Col7 = ""
        Col8 = ""
        Col9 = ""
        ' A blank name returns ten empty cells.
        If Trim(TheName) = "" Then Exit Sub
        Col0 = TheName
        k = GetVarPos(VarTP, TheName, "")
        Select Case VarTP
            Case "S"
                TagImS = BDT.Strm.ImpRef(k)
                TagExS = BDT.Strm.ExpTag(k)
                Col1 = BDT.Strm.Tp(k)
                ' The value passes through Single and Str, so it has Single precision and Str's
                ' period as decimal separator. Trim removes the leading space Str puts before
                ' positive numbers.
                Col2 = Trim(Str(CSng(BDT.Strm.InV(k))))
                Col3 = GetErrStr(BDT.Strm.Tp(k), BDT.Strm.MErr(k))
            Case "T"
                TagImS = BDT.T.ImpRef(k)
                TagExS = BDT.T.ExpTag(k)
                Col1 = BDT.T.Tp(k)
                Col2 = Trim(Str(CSng(BDT.T.InV(k))))
                Col3 = GetErrStr(BDT.T.Tp(k), BDT.T.MErr(k))
            Case "P"
                TagImS = BDT.P.ImpRef(k)
                TagExS = BDT.P.ExpTag(k)
                Col1 = BDT.P.Tp(k)
                Col2 = Trim(Str(CSng(BDT.P.InV(k))))
                Col3 = GetErrStr(BDT.P.Tp(k), BDT.P.MErr(k))
            Case "X"
                TagImS = BDT.X.ImpRef(k)
                TagExS = BDT.X.ExpTag(k)
                Col1 = BDT.X.Tp(k)
                Col2 = Trim(Str(CSng(BDT.X.InV(k))))
                Col3 = GetErrStr(BDT.X.Tp(k), BDT.X.MErr(k))
            Case "EPS"
                TagImS = BDT.Eps.ImpRef(k)
                TagExS = BDT.Eps.ExpTag(k)
                Col1 = BDT.Eps.Tp(k)
                Col2 = Trim(Str(CSng(BDT.Eps.InV(k))))
                Col3 = GetErrStr(BDT.Eps.Tp(k), BDT.Eps.MErr(k))
            Case "V"
                TagImS = BDT.A.ImpRef(k)
                TagExS = BDT.A.ExpTag(k)
                Col1 = BDT.A.Tp(k)
                Col2 = Trim(Str(CSng(BDT.A.InV(k))))
                Col3 = GetErrStr(BDT.A.Tp(k), BDT.A.MErr(k))
            ' Reaction rows show only their name, for both import and export.
            Case "RE"
                TagImS = ""
                TagExS = ""
                Col1 = ""
                Col2 = ""
                Col3 = ""
                Exit Sub
            Case "Q"
                TagImS = ""
                TagExS = BDT.Exch.ExpTagQ(k)
                ' Heat rates and coefficients are always of value type ValTP.n. Their import
                ' reference is "", so an import returns at the ":" test below.
                Col1 = ValTP.n
                Col2 = Trim(Str(CSng(BDT.Exch.Q(k))))
                Col3 = ""
            Case "HTC"
                TagImS = ""
                TagExS = BDT.Exch.ExpTagHTC(k)
                Col1 = ValTP.n
                Col2 = Trim(Str(CSng(BDT.Exch.HTC(k))))
                Col3 = ""
        End Select
        If blnImport Then
            ' An import reference without ":" counts as absent, and columns 4 to 9 stay empty.
            If InStr(TagImS, ":") = 0 Then
                Exit Sub
            Else
                TheExpU = GetVarUnit(VarTP, k)
                IMP_Unpack(TagImS, TheExpU, TheTarget, TheExpTag, TheErrU, TheErrTP, TheErr, TheMisc, False)
                ' A target of "?" leaves target and tag empty and clears the error fields, but
                ' Col9 still gets the misc text.
                If TheTarget <> "?" Then
                    Col4 = TheTarget
                    Col5 = TheExpTag
                Else
                    TheErrU = ""
                    TheErrTP = ""
                    TheErr = ""
                End If
                Col9 = TheMisc
            End If
        Else
            ' An export tag without "[" counts as absent.
            If InStr(TagExS, "[") = 0 Then
                Exit Sub
            Else
                ' Export has no error type or error value, so Col7 and Col8 end up empty.
                TheErrTP = ""
                TheErr = ""
                TheExpU = GetVarUnit(VarTP, k)
                EXP_Unpack(TagExS, TheExpU, TheExpTag, TheErrU, False)
                If VarTP = "V" And TheExpU = "1" Then
                    IMP_Unpack(BDT.A.ImpRef(k), "1", "", "", TheExpU, "", "", "", False)
                    If TheExpU = "" Then TheExpU = "1"
                End If
                If VarTP = "HTC" Then
                    ' For HTC the error unit is shortened with GetShortUnitJ before it is shown.
                    TheErrU = GetShortUnitJ(TheErrU)
                End If
                ' The target comes from the single shared BDT.ExpTarget, not from the variable, so
                ' every exported row shows the same target.
                Col4 = BDT.ExpTarget
                Col5 = TheExpTag
            End If
        End If
        Col6 = TheErrU
        Col7 = TheErrTP
        Col8 = TheErr
    End Sub
    ''' <summary>
    ''' Returns one QMIN row of seven columns. On import it holds only the name and value type. On
    ''' export, target, tag and error unit are added only when BDT.ExpQmin contains "[".
    ''' </summary>
    Public Sub Put_Qmin(ByVal blnImport As Boolean, ByRef Array2D(,) As String)
        Dim ExpTag As String = ""
        Dim TheExpTag As String = ""
        Dim TheExpUnit As String
        Dim TheErr As String = ""
        Array2D = New String(0, 6) {}
        Array2D(0, 0) = "QMIN"
        Array2D(0, 1) = ValTP.n
        Array2D(0, 2) = ""
        Array2D(0, 3) = ""
        Array2D(0, 4) = ""
        Array2D(0, 5) = ""
        Array2D(0, 6) = ""
        ExpTag = BDT.ExpQmin
        If blnImport Then
            Exit Sub
        Else
            If InStr(ExpTag, "[") = 0 Then Exit Sub
        End If
        TheExpUnit = GetVarUnit("QMIN", 0)
        ' The fourth argument of EXP_Unpack returns the error unit, which is why TheErr lands in
        ' column 6.
        EXP_Unpack(ExpTag, TheExpUnit, TheExpTag, TheErr, False)
        Array2D(0, 4) = BDT.ExpTarget
        Array2D(0, 5) = TheExpTag
        Array2D(0, 6) = TheErr
    End Sub
    ''' <summary>
    ''' Gives one row per component for the stream at RatePos. Type, value, error and import
    ''' reference are read at BDT.MS(RatePos), but the export tag is read at RatePos itself.
    ''' </summary>
    Public Sub Put_Concs(ByVal blnImport As Boolean, ByVal RatePos As Integer, ByRef Arr2D(,) As String)
        Dim i As Integer
        Dim ConcI As Integer
        Dim nComp As Integer
        Dim ImpTgt As String = "", ImpTag As String = ""
        Dim ImpErrU As String = "", ImpErrTP As String = "", ImpErr As String = "", Misc As String = ""
        If blnImport Then
            ReDim Arr2D(0, 9)
        Else
            ReDim Arr2D(0, 6)
        End If
        ' Each early exit leaves a single empty row of the right width.
        If BDT.Strm.n = 0 Then Exit Sub
        If RatePos = 0 Then Exit Sub
        If BDT.EnS(RatePos) = 1 Then Exit Sub
        ' Component IDs start at index 1. For example, nComp = 4 gives rows 0 to 3, and component
        ' i goes in row i - 1.
        nComp = UBound(BDT.C.ID)
        If nComp > 0 Then ReDim Arr2D(nComp - 1, UBound(Arr2D, 2))
        For i = 1 To nComp
            ConcI = i
            Arr2D(i - 1, 0) = BDT.C.ID(ConcI)
            Arr2D(i - 1, 1) = UCase(BDT.C.Tp(BDT.MS(RatePos), ConcI))
            Arr2D(i - 1, 2) = BDT.C.InV(BDT.MS(RatePos), ConcI).ToString
            Arr2D(i - 1, 3) = GetErrStr(BDT.C.Tp(BDT.MS(RatePos), ConcI), BDT.C.MErr(BDT.MS(RatePos), ConcI))
            If blnImport Then
                IMP_Unpack(BDT.C.ImpRef(BDT.MS(RatePos), ConcI), BDT.U.Conc, ImpTgt, ImpTag, ImpErrU, ImpErrTP, ImpErr, Misc, False)
                Arr2D(i - 1, 4) = ImpTgt
                Arr2D(i - 1, 5) = ImpTag
                Arr2D(i - 1, 6) = ImpErrU
                Arr2D(i - 1, 7) = ImpErrTP
                Arr2D(i - 1, 8) = ImpErr
                Arr2D(i - 1, 9) = Misc
            Else
                EXP_Unpack(BDT.C.ExpTag(RatePos, ConcI), BDT.U.Conc, ImpTag, ImpErrU, False)
                ' The shared target is shown only when the component has an export tag.
                If ImpTag <> "" Then Arr2D(i - 1, 4) = BDT.ExpTarget
                Arr2D(i - 1, 5) = ImpTag
                Arr2D(i - 1, 6) = ImpErrU
            End If
        Next i
    End Sub
    ''' <summary>
    ''' Gives one row per reaction of the node at NodePos, which is mapped to its reacting-node
    ''' entry by ID. Import rows carry no source columns.
    ''' </summary>
    Public Sub Put_Reacs(ByVal blnImport As Boolean, ByVal NodePos As Integer, ByRef Arr2D(,) As String)
        Dim i As Integer
        Dim node As Integer
        Dim reac As Integer
        Dim THE_RE As String = ""
        Dim TheErr As String = ""
        If blnImport Then
            ReDim Arr2D(0, 9)
        Else
            ReDim Arr2D(0, 6)
        End If
        If BDT.RNode.n = 0 Then Exit Sub
        If NodePos = 0 Then Exit Sub
        node = GetRNodePos(BDT.Node.ID(NodePos))
        ' A node with no reacting-node entry, or with no reactions, returns the single empty row.
        If node = 0 Then Exit Sub
        If BDT.RNode.NR(node) = 0 Then Exit Sub
        ReDim Arr2D(BDT.RNode.NR(node) - 1, UBound(Arr2D, 2))
        For i = 1 To BDT.RNode.NR(node)
            reac = i
            Arr2D(i - 1, 0) = BDT.Reac.ID(BDT.RNode.Reac(node, reac))
            Arr2D(i - 1, 1) = ValTP.n
            ' The extent is rounded to 6 places by RoundAdv before Str converts it.
            Arr2D(i - 1, 2) = Trim(Str(RoundAdv(BDT.RNode.RExt(node, i), 6)))
            Arr2D(i - 1, 3) = ""
            If Not blnImport Then
                If InStr(BDT.RNode.ExpTagRE(node, reac), "[") = 0 Then
                    Arr2D(i - 1, 4) = ""
                    Arr2D(i - 1, 5) = ""
                    Arr2D(i - 1, 6) = ""
                Else
                    ' The unit passed is the extent unit derived from the flow unit in BDT.U.Flow.
                    EXP_Unpack(BDT.RNode.ExpTagRE(node, reac), GetRExtentUnit(BDT.U.Flow), THE_RE, TheErr, False)
                    Arr2D(i - 1, 4) = BDT.ExpTarget
                    Arr2D(i - 1, 5) = THE_RE
                    Arr2D(i - 1, 6) = TheErr
                End If
            End If
        Next i
    End Sub
    ''' <summary>
    ''' Always returns a single empty row of the width that fits import or export.
    ''' </summary>
    Public Sub Put_Imbals(blnImport As Boolean, ByVal NodePos As Integer, ByRef Arr2D(,) As String)
        If blnImport Then
            ReDim Arr2D(0, 9)
        Else
            ReDim Arr2D(0, 6)
        End If
        If BDT.Node.n = 0 Then Exit Sub
        If NodePos = 0 Then Exit Sub
        ErrBeep()
    End Sub
    ''' <summary>
    ''' Tests the value and error of the variable at RatePos. The type to skip and the stream
    ''' exemption come from PAR.VarTP, but the lookups use the VarTP argument. A value of type
    ''' ValTP.n that is zero fails with WrongCol 2, and a type-M error that is zero fails with
    ''' WrongCol 3, unless PAR.VarTP is a stream type. For example, a "T" row of type n with value 0
    ''' returns False and WrongCol 2. WrongCol is changed even when the result is True.
    ''' </summary>
    Public Function Check_ValErr(ByVal VarTP As String,
                                  ByVal RatePos As Integer,
                                  ByRef WrongCol As Integer) As Boolean
        Dim strValTP As String
        Dim dblValue As Double
        Dim dblError As Double
        Select Case PAR.VarTP
            ' Reactions, heat rates and coefficients have no value or error to test, so they
            ' always pass.
            Case "RE", "Q", "HTC" : Return True
            Case Else
        End Select
        strValTP = GetValType(VarTP, RatePos, 0).ToUpper
        WrongCol = 2
        dblValue = GetVarInpValue(VarTP, RatePos, 0)
        If strValTP = ValTP.n Then
            If IsEQZero(dblValue) Then
                If Not IsVarStream(PAR.VarTP) Then
                    Return False
                End If
            End If
        End If
        WrongCol = 3
        dblError = GetVarError(VarTP, RatePos, 0)
        If strValTP = ValTP.M Then
            If IsEQZero(dblError) Then
                If Not IsVarStream(PAR.VarTP) Then
                    Return False
                End If
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' The same zero tests for one component of one stream, without the stream exemption. The value
    ''' type is compared in upper case.
    ''' </summary>
    Public Function CheckC_ValErr(ByVal RatePos As Integer, ByVal ConcPos As Integer, ByRef WrongCol As Integer) As Boolean
        Dim strValTP As String
        Dim dblValue As Double
        Dim dblError As Double
        If PAR.VarTP = "S" Then
            ' A stream whose BDT.MS entry is not itself shows another stream's concentrations (see
            ' Put_Concs), so its own are not checked.
            If RatePos <> BDT.MS(RatePos) Then
                Return True
            End If
        ElseIf PAR.VarTP = "RE" Then
            Return True
        End If
        strValTP = BDT.C.Tp(RatePos, ConcPos)
        dblValue = BDT.C.InV(RatePos, ConcPos)
        dblError = BDT.C.MErr(RatePos, ConcPos)
        WrongCol = 2
        If UCase(strValTP) = ValTP.n Then
            If IsEQZero(dblValue) Then
                Return False
            End If
        End If
        WrongCol = 3
        If UCase(strValTP) = ValTP.M Then
            If IsEQZero(dblError) Then Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' A tag (column 5) goes unquoted into the sources' SQL and into the reference strings, so it may not hold
    ''' a quote, a semicolon or square brackets. ErrMsg is left for the caller to complete.
    ''' </summary>
    Public Function Check_TagName(ByVal VarTP As String, ByVal RatePos As Integer, ByRef WrongCol As Integer, ByRef ErrMsg As String) As Boolean
        Dim ImpTag As String = "", ExpTag As String = "", Dummy As String = ""
        ErrMsg = ""
        WrongCol = 5
        Select Case VarTP
            Case "S", "T", "P", "X", "EPS", "V"
                ' The import tag is taken from the reference by AnalImpRef and the export tag by
                ' EXP_Unpack. Other types keep both tags "" and therefore pass.
                AnalImpRef(VarTP, RatePos, 0, "", ImpTag, "", "", "", "")
                EXP_Unpack(GetExpTagRef(VarTP, RatePos, 0), "", ExpTag, Dummy, True)
        End Select
        Return IsTagNameOK(ImpTag) AndAlso IsTagNameOK(ExpTag)
    End Function

    Public Function CheckC_TagName(ByVal RatePos As Integer, ByVal ConcPos As Integer, ByRef WrongCol As Integer, ByRef ErrMsg As String) As Boolean
        Dim ImpTag As String = "", ExpTag As String = "", Dummy As String = ""
        ErrMsg = ""
        WrongCol = 5
        ' Positions below 1 have nothing to check and pass.
        If RatePos < 1 Or ConcPos < 1 Then Return True
        ' Concentration tags are checked only when the screen shows streams. Otherwise both tags
        ' stay "" and pass.
        If PAR.VarTP = "S" Then
            AnalImpRef("C", RatePos, ConcPos, "", ImpTag, "", "", "", "")
            EXP_Unpack(BDT.C.ExpTag(RatePos, ConcPos), "", ExpTag, Dummy, True)
        End If
        Return IsTagNameOK(ImpTag) AndAlso IsTagNameOK(ExpTag)
    End Function

    Private Function IsTagNameOK(ByVal Tag As String) As Boolean
        ' Appending "" turns a Nothing tag into "", which passes. "FI'101" fails because of its
        ' quote.
        Return (Tag & "").IndexOfAny(New Char() {"'"c, ";"c, "["c, "]"c}) < 0
    End Function

    ''' <summary>
    ''' Returns the export tag of the variable, or "" for a type not listed.
    ''' </summary>
    Private Function GetExpTagRef(ByVal VarTP As String, ByVal Idx As Integer, ByVal Idx2 As Integer) As String
        Select Case VarTP
            Case "S" : Return BDT.Strm.ExpTag(Idx)
            Case "T" : Return BDT.T.ExpTag(Idx)
            Case "P" : Return BDT.P.ExpTag(Idx)
            Case "X" : Return BDT.X.ExpTag(Idx)
            Case "EPS" : Return BDT.Eps.ExpTag(Idx)
            Case "V" : Return BDT.A.ExpTag(Idx)
            Case "C" : Return BDT.C.ExpTag(Idx, Idx2)
        End Select
        Return ""
    End Function

    Public Function IsUnitRead(ByVal Idx As Integer, ByVal TheTag As String, ByRef strMUnit As String) As Boolean
        Dim Success As Boolean
        ' A source type not listed here leaves Success False, so the result is False.
        Select Case src.src(Idx)
            Case SourceTP.Oracle : ReadOracleUnit(Idx, TheTag, strMUnit, Success)
            Case SourceTP.SQLServer : ReadSQLServerUnit(Idx, TheTag, strMUnit, Success)
            Case SourceTP.Access : ReadAccessUnit(Idx, TheTag, strMUnit, Success)
            Case SourceTP.Excel : ReadExcelUnit(Idx, TheTag, strMUnit, Success)
            Case SourceTP.DBF : ReadDBFUnit(Idx, TheTag, strMUnit, Success)
            Case SourceTP.INServer : ReadINServerUnit(Idx, TheTag, strMUnit, Success)
            Case SourceTP.PIServer : ReadPIServerUnit(Idx, TheTag, strMUnit, Success)
            Case SourceTP.PHDServer : ReadPHDServerUnit(Idx, TheTag, strMUnit, Success)
            Case SourceTP.OPCServer : ReadOPCServerUnit(Idx, TheTag, strMUnit, Success)
            Case SourceTP.IP21Server : ReadIP21ServerUnit(Idx, TheTag, strMUnit, Success)
            Case SourceTP.LIMSServer : ReadLIMSServerUnit(Idx, TheTag, strMUnit, Success)
            Case SourceTP.OPHServer : ReadOPHServerUnit(Idx, TheTag, strMUnit, Success)
            Case SourceTP.MySQLServer : ReadMySQLServerUnit(Idx, TheTag, strMUnit, Success)
        End Select
        IsUnitRead = Success
    End Function
    ''' <summary>
    ''' Looks for the unit with one of two queries. The first reads the unit column of the tag
    ''' table. If that column is not set, the second joins the unit table through the key columns.
    ''' Tables are qualified by src.SRV, and quotes in the tag are doubled. Without an open
    ''' connection, or when neither query can be built, it returns "" and False.
    ''' </summary>
    Public Sub ReadOracleUnit(ByVal Idx As Integer, ByVal strTag As String, ByRef strMUnit As String, ByRef blnSuccess As Boolean)
        Dim LeStr As String = ""
        strMUnit = ""
        blnSuccess = False
        If Not IsOracleOpen(Idx, "", "") Then Exit Sub
        If src.UCOLT(Idx) <> "" Then
            If OraTabPresent(src.Ole(Idx), src.TTAB(Idx)) Then
                LeStr = "SELECT " & src.UCOLT(Idx) & " FROM " & src.SRV(Idx) & "." & src.TTAB(Idx) & " WHERE " & src.TCOLT(Idx) & "='" & Replace(strTag, "'", "''") & "' "
            End If
        End If
        If LeStr = "" And src.UCOLU(Idx) <> "" Then
            If OraTabPresent(src.Ole(Idx), src.TTAB(Idx)) Then
                If OraTabPresent(src.Ole(Idx), src.UTAB(Idx)) Then
                    LeStr = "SELECT " & src.UCOLU(Idx) & " FROM " & src.SRV(Idx) & "." & src.TTAB(Idx) & " T, " &
                src.SRV(Idx) & "." & src.UTAB(Idx) & " U WHERE " & src.TCOLT(Idx) & "='" & Replace(strTag, "'", "''") & "' AND " &
                src.UKCOLT(Idx) & "=" & src.UKCOLU(Idx) & " "
                End If
            End If
        End If
        If LeStr = "" Then Exit Sub
        strMUnit = RetrieveStrValue(src.Ole(Idx), LeStr, False, blnSuccess)
    End Sub
    ''' <summary>
    ''' Builds the same two queries as the Oracle reader, with the column name in brackets and a
    ''' LEFT OUTER JOIN. Unlike that reader, it tests the connection before resetting its outputs,
    ''' so a closed connection leaves strMUnit and blnSuccess as passed in. IsUnitRead passes a
    ''' fresh False.
    ''' </summary>
    Public Sub ReadSQLServerUnit(ByVal Idx As Integer, ByVal strTag As String, ByRef strMUnit As String, ByRef blnSuccess As Boolean)
        Dim LeStr As String = ""
        If Not IsSQLServerOpen(Idx, "", "") Then Exit Sub
        strMUnit = ""
        blnSuccess = False
        If src.UCOLT(Idx) <> "" Then
            If SqlTabPresent(src.Ole(Idx), src.TTAB(Idx)) Then
                LeStr = "SELECT [" & src.UCOLT(Idx) & "] FROM " & src.TTAB(Idx) & " WHERE " & src.TCOLT(Idx) & "='" & Replace(strTag, "'", "''") & "' "
            End If
        End If
        If LeStr = "" And src.UCOLU(Idx) <> "" Then
            If SqlTabPresent(src.Ole(Idx), src.TTAB(Idx)) Then
                If SqlTabPresent(src.Ole(Idx), src.UTAB(Idx)) Then
                    LeStr = "SELECT [" & src.UCOLU(Idx) & "] FROM " & src.TTAB(Idx) & " LEFT OUTER JOIN " & src.UTAB(Idx) & " ON " &
                src.TTAB(Idx) & "." & src.UKCOLT(Idx) & "=" & src.UTAB(Idx) & "." & src.UKCOLU(Idx) & " WHERE" &
                " " & src.TCOLT(Idx) & "='" & Replace(strTag, "'", "''") & "' "
                End If
            End If
        End If
        If LeStr = "" Then Exit Sub
        strMUnit = RetrieveStrValue(src.Ole(Idx), LeStr, False, blnSuccess)
    End Sub

End Module
End Namespace
