Namespace Torlafen.Net
Partial Module M62_Solver

    ' Rows of the last property estimation and sensitivity reports, for PropExcel and SenExcel.
    Public PropRows(,) As String
    Public SenRows(,) As String
    Public PropTitle() As String
    Public SenTitle() As String

    ''' <summary>
    ''' Fills ELM with the elements of the task's components from the chemical database: ID, atomic
    ''' weight, mass fraction of each element in each component (Frac) and the auxiliary variable
    ''' that gives it (Aux). Nothing is done while ELM is filled; Solve3 empties it every iteration.
    ''' </summary>
    Public Sub ProvideELM(ByRef ErrNum As Integer)
        Dim c As Integer, e As Integer, k As Integer, n As Integer, EiPos As Integer
        Dim Found As Boolean
        ErrNum = 0
        If ELM.n > 0 Then Exit Sub
        If BDT.C.n = 0 Then Exit Sub
        Try
            ProvideMW(ErrNum)
            If ErrNum <> 0 Then Exit Sub
            If Not IsFchOpen() Then ErrNum = 1 : Exit Sub
            Dim Tmp As New TypeELM
            Dim ElemIdx(0, 0) As String
            Dim MW(BDT.C.n) As Double
            RedimPresElems(BDT.C.n, 0, Tmp)
            For c = 1 To BDT.C.n
                CalcCompElems(FCH.Dbs, BDT.C.DtbID(c), BDT.C.DtbTp(c), BDT.C.NEC(c), c, Tmp, ElemIdx, MW)
            Next c
            n = 0
            For e = 1 To UBound(Tmp.Idx)
                Found = False
                For c = 1 To BDT.C.n
                    If IsNonZero(Tmp.Atom(c, e)) Then Found = True
                Next c
                If Found Then n += 1
            Next e
            RedimPresElems(BDT.C.n, n, ELM)
            k = 0
            For e = 1 To UBound(Tmp.Idx)
                Found = False
                For c = 1 To BDT.C.n
                    If IsNonZero(Tmp.Atom(c, e)) Then Found = True
                Next c
                If Not Found Then Continue For
                k += 1
                ELM.ID(k) = Tmp.ID(e)
                ELM.Idx(k) = e
                ELM.AW(k) = Tmp.AW(e)
                For c = 1 To BDT.C.n
                    ELM.CName(c) = BDT.C.DtbID(c)
                    ELM.Atom(c, k) = Tmp.Atom(c, e)
                    ' Custom compositions are mass % of the element; pure compounds give atom
                    ' counts, weighed by the atomic weight over the molar mass.
                    If BDT.C.DtbTp(c) > 0 AndAlso BDT.C.NEC(c) > 0 Then
                        ELM.Frac(c, k) = Tmp.Atom(c, e) / 100
                    ElseIf IsGTZero(BDT.C.MW(c)) Then
                        ELM.Frac(c, k) = Tmp.Atom(c, e) * Tmp.AW(e) / BDT.C.MW(c)
                    End If
                Next c
            Next e
            ELM.n = n
            For c = 1 To BDT.C.n
                For k = 1 To ELM.n
                    ELM.Aux(c, k) = GetAuxElemPos(k, c, EiPos)
                Next k
            Next c
        Catch ex As Exception
            ErrNum = -1
            ELM.n = 0
        End Try
    End Sub

    ''' <summary>
    ''' Auxiliary variable that gives the content of element ElemPos (ELM position) in component
    ''' CompPos, from the component's element list (EC names, ECX "[V&lt;k&gt;]"); EiPos is the
    ''' position in that list. 0 when the element content is not given by a variable.
    ''' </summary>
    Public Function GetAuxElemPos(ByVal ElemPos As Integer, ByVal CompPos As Integer, ByRef EiPos As Integer) As Integer
        EiPos = 0
        If ElemPos < 1 OrElse ElemPos > ELM.n Then Return 0
        For k As Integer = 1 To Math.Abs(BDT.C.NEC(CompPos))
            If UCase(Trim(BDT.C.EC(CompPos, k))) = UCase(Trim(ELM.ID(ElemPos))) Then
                EiPos = k
                Dim AuxPos As Integer = CInt(Val(GetSubstring(BDT.C.ECX(CompPos, k), "<", ">", 0, 0)))
                If AuxPos < 1 OrElse AuxPos > UBound(BDT.A.ID) Then Return 0
                Return AuxPos
            End If
        Next k
        Return 0
    End Function

    ''' <summary>
    ''' Mole fractions to mass fractions (index 1 to C.n). MW is the molar mass of the mixture; a
    ''' zero MW on entry is computed here.
    ''' </summary>
    Public Sub MolToMasFract(ByVal xMole() As Double, ByRef xMas() As Double, ByRef MW As Double, ByRef CError As Boolean)
        Dim i As Integer
        CError = False
        ReDim xMas(BDT.C.n)
        If IsEQZero(MW) Then
            For i = 1 To BDT.C.n
                MW += xMole(i) * BDT.C.MW(i)
            Next i
        End If
        If IsLEZero(MW) Then CError = True : Exit Sub
        For i = 1 To BDT.C.n
            xMas(i) = xMole(i) * BDT.C.MW(i) / MW
        Next i
    End Sub

    ''' <summary>
    ''' Puts a virtual concentration auxiliary (CreateVirtAuxs) and the concentration it stands for
    ''' back in their places, as SwapVirtFlow does for flows.
    ''' </summary>
    Public Sub SwapVirtConc(ByVal AuxPos As Integer, ByVal StrmPos As Integer, ByVal CompPos As Integer)
        Dim M As Integer = BDT.MS(StrmPos)
        Swap(BDT.C.Tp(M, CompPos), BDT.A.Tp(AuxPos))
        Swap(BDT.C.InV(M, CompPos), BDT.A.InV(AuxPos))
        Swap(BDT.C.OutV(M, CompPos), BDT.A.OutV(AuxPos))
        Swap(BDT.C.MErr(M, CompPos), BDT.A.MErr(AuxPos))
        Swap(BDT.C.AbsErr(M, CompPos), BDT.A.AbsErr(AuxPos))
    End Sub

    ''' <summary>
    ''' Notes under an analysis report: one row per kind of variable met in column Col of Arr2D (the
    ''' symbol that starts each entry, as GetItemDesc writes it), with its name and task unit.
    ''' </summary>
    Public Sub NotesOnTypes(ByVal Arr2D(,) As String, ByVal Col As Integer, ByRef Notes(,) As String)
        Dim Kinds As New List(Of String)
        Dim i As Integer, Sym As String
        If Arr2D IsNot Nothing AndAlso Arr2D.Length > 0 Then
            For i = 0 To UBound(Arr2D, 1)
                Sym = Trim(Arr2D(i, Col) & "")
                If Sym.Contains(" ") Then Sym = Sym.Substring(0, Sym.IndexOf(" "))
                If Sym <> "" AndAlso Not Kinds.Contains(Sym) Then Kinds.Add(Sym)
            Next i
        End If
        Kinds.Sort()
        ReDim Notes(Math.Max(Kinds.Count - 1, 0), 1)
        Notes(0, 0) = "" : Notes(0, 1) = ""
        For i = 0 To Kinds.Count - 1
            Dim Desc As String, Unit As String = GetTaskUnit(Kinds(i), True)
            Select Case Kinds(i)
                Case "S" : Desc = Msg(132, -1) : Unit = GetTaskUnit("MF", True)
                Case "MF" : Desc = Msg(118, -1)
                Case "HF" : Desc = Msg(221, -1)
                Case "M" : Desc = Msg(87, -1)
                Case "C" : Desc = Msg(188, -1)
                Case "T" : Desc = Msg(134, -1)
                Case "P" : Desc = Msg(135, -1)
                Case "X" : Desc = Msg(136, -1)
                Case "EPS" : Desc = Msg(191, -1)
                Case "V" : Desc = Msg(833, -1)
                Case "NR", "RE" : Desc = Msg(54, -1) : Unit = GetTaskUnit("RE", True)
                Case Else : Desc = "" : Unit = ""
            End Select
            Notes(i, 0) = Left(Kinds(i) & Space(4), Math.Max(4, Len(Kinds(i)) + 1))
            Notes(i, 1) = "= " & Trim(Desc & " " & Unit)
        Next i
    End Sub

    ''' <summary>
    ''' Whole-task check before a run (Solver > start, System > errors, variants): the task must
    ''' hold equations and fit the limits, every value type must be M, n, f or z, the used user
    ''' equations must evaluate, and reaction nodes need their element and heat data. Each fault is
    ''' appended to strFile; Mess gets the last one.
    ''' </summary>
    Public Function IsTaskOK(ByVal strFile As String, Optional ByRef Mess As String = "", Optional ByVal Frm As Form = Nothing) As Boolean
        Dim i As Integer, j As Integer, ErrNum As Integer, Txt As String = ""
        Dim OK As Boolean = True
        Mess = ""
        Try
            If IsTaskEmpty(BDT) OrElse BDT.Node.n = 0 Then
                Mess = Msg(972, -1)
                AppendToFile(strFile, Mess)
                Return False
            End If
            If IsTaskTooBig() Then
                Mess = Msg(168, -1)
                AppendToFile(strFile, Mess)
                OK = False
            End If
            For i = 1 To BDT.Strm.n
                If Not IsValTpProper(Left(BDT.Strm.Tp(i), 1)) Then OK = TypeFault(strFile, "S", i, 0, BDT.Strm.Tp(i), Mess)
                If AreCompsBalanced(i) Then
                    For j = 1 To BDT.C.n
                        If Not IsValTpProper(Left(BDT.C.Tp(i, j), 1)) Then OK = TypeFault(strFile, "C", i, j, BDT.C.Tp(i, j), Mess)
                    Next j
                End If
            Next i
            For i = 1 To BDT.T.n
                If Not IsValTpProper(Left(BDT.T.Tp(i), 1)) Then OK = TypeFault(strFile, "T", i, 0, BDT.T.Tp(i), Mess)
            Next i
            For i = 1 To BDT.P.n
                If Not IsValTpProper(Left(BDT.P.Tp(i), 1)) Then OK = TypeFault(strFile, "P", i, 0, BDT.P.Tp(i), Mess)
            Next i
            For i = 1 To BDT.X.n
                If Not IsValTpProper(Left(BDT.X.Tp(i), 1)) Then OK = TypeFault(strFile, "X", i, 0, BDT.X.Tp(i), Mess)
            Next i
            For i = 1 To BDT.Eps.n
                If Not IsValTpProper(Left(BDT.Eps.Tp(i), 1)) Then OK = TypeFault(strFile, "EPS", i, 0, BDT.Eps.Tp(i), Mess)
            Next i
            For i = 1 To BDT.A.n
                If Not IsValTpProper(Left(BDT.A.Tp(i), 1)) Then OK = TypeFault(strFile, "V", i, 0, BDT.A.Tp(i), Mess)
            Next i
            For i = 1 To BDT.UDE.n
                If BDT.UDE.Used(i) <> 1 Then Continue For
                ErrNum = 0
                PutValues(BDT.UDE.Body(i), False, True, True, ErrNum, Txt)
                If ErrNum <> 0 Then
                    Mess = "UDE " & BDT.UDE.ID(i) & ": " & Txt
                    AppendToFile(strFile, Mess)
                    OK = False
                End If
            Next i
            If Not IsElemAndRHeatAvail(Txt) Then
                Mess = Txt
                AppendToFile(strFile, Mess)
                OK = False
            End If
        Catch ex As Exception
            Mess = ex.Message
            AppendToFile(strFile, "IsTaskOK: " & Mess)
            OK = False
        End Try
        Return OK
    End Function

    Private Function TypeFault(strFile As String, VarTP As String, Idx As Integer, Idx2 As Integer, Tp As String, ByRef Mess As String) As Boolean
        Mess = GetVarTypeDesc(VarTP, If(VarTP = "C", Idx2, Idx)) & ": " & Msg(3, -1) & Msg(121, -1) & "' (" & Tp & "). " & Msg(4, -1)
        AppendToFile(strFile, Mess)
        Return False
    End Function

    ' Writes the rows of a report (property estimation or sensitivity) to the Excel workbook of the
    ' task's print folder.
    Private Sub ReportRowsToExcel(ByVal Title() As String, ByVal Rows(,) As String, ByVal Sheet As String)
        If Rows Is Nothing OrElse Rows.Length = 0 Then ErrBeep() : Exit Sub
        ' Column j of the sheet is field j of Data and takes header and format j + 1 (entry 0 is
        ' not used); a field without a header is left out.
        Dim nCols As Integer = UBound(Rows, 2)
        Dim Heads(nCols + 1) As String, Formats(nCols + 1) As String
        Dim Data(nCols, UBound(Rows, 1)) As String
        For i As Integer = 0 To UBound(Rows, 1)
            For j As Integer = 0 To nCols
                Data(j, i) = Trim(Rows(i, j) & "")
            Next j
        Next i
        For j As Integer = 0 To nCols
            Heads(j + 1) = If(j < Title.Length - 1, Title(j + 1), "")
            Formats(j + 1) = "@"
        Next j
        PrepareExcelPath("PRINT")
        SaveExcelSheets(G_CurForm, {Title(0)}, {Sheet}, {Heads}, {Formats}, {Data}, 7)
    End Sub

    ''' <summary>
    ''' Property estimation report (REPORT.PRP) of the last AnalProp run, to Excel.
    ''' </summary>
    Public Sub PropExcel()
        If PropTitle Is Nothing Then ErrBeep() : Exit Sub
        ReportRowsToExcel(PropTitle, PropRows, "PRP")
    End Sub

    ''' <summary>
    ''' Sensitivity report (REPORT.SEN) of the last AnalSen run, to Excel.
    ''' </summary>
    Public Sub SenExcel()
        If SenTitle Is Nothing Then ErrBeep() : Exit Sub
        ReportRowsToExcel(SenTitle, SenRows, "SEN")
    End Sub

End Module
End Namespace
