' Builds and shows messages about where cases, variables and other objects are referenced,
' compares the module-level source table `src` with an earlier copy, checks that element and
' radiative-heat results can be produced, and reports elapsed times. The usage routines all rely
' on GetVarUsed, which returns a 2D array whose first index selects a field and whose second index
' selects one user. WhereVarUsed shows that list in a dialog, UsageMessage returns it as text, and
' GetUsedArray merges it with a grid of variables. Project data is read from the shared BDT
' structure.
Namespace Torlafen.Net
Partial Module M33_Tests
    ''' <summary>
    ''' Chooses a heading by type code, then appends the ID, a closing quote, the reference phrase,
    ''' an optional bracketed location and the cancellation note. An unknown type code beeps and
    ''' returns without showing anything.
    ''' </summary>
    Public Sub VariableInUse(ByVal TheType As String, ByVal TheID As String, ByVal WhereUsed As String)
        Dim Mess As String, Ref As String
        Mess = ""
        Ref = Msg(990, -1) 'is referenced in
        Select Case TheType
            ' When exactly one case exists, both the heading and the reference phrase are
            ' replaced, so the text explains why the case is not listed.
            Case "C" : If BDT.C.n = 1 Then
                    Mess = Msg(421, -1) 'There is 1 case defined.
                    Ref = Msg(435, -1) & vbCrLf & Msg(451, -1) & vbCrLf 'Cases associated to Steady states or Mixed type transients are not tabulated.
                Else
                    Mess = Msg(951, -1) 'There are cases defined.
                End If
            Case "R" : Mess = Msg(985, -1) 'Radiation Environments
            Case "F" : Mess = Msg(987, -1) 'User-defined functions
            Case "T" : Mess = Msg(986, -1) 'Thermocouple codes
            Case "P" : Mess = Msg(988, -1) 'Post-processing files
            Case "X" : Mess = Msg(991, -1) 'XY Plots
            Case "EPS" : Mess = Msg(989, -1) 'User-defined material properties
            Case "V" : Mess = Msg(456, -1) 'Variant material properties
            Case Else : ErrBeep() : Exit Sub
        End Select
        Mess = Mess & TheID & "' " & Ref & vbCrLf
        ' An empty location adds nothing. A non-empty one is followed by a blank line before the
        ' closing sentence.
        If WhereUsed <> "" Then
            Mess = Mess & "[" & WhereUsed & "]" & vbCrLf & vbCrLf 'There are other objects containing a specified characteristics id, e.g. 'Transient case 2'
        End If
        Mess = Mess & Msg(422, -1) 'Therefore, the current process will be canceled.
        ShowError(Mess, GetTaskCapt(False, True))
    End Sub


    '19 Jun 18
    Public Function IsSrcChanged(ByVal SRC_Old As TypeSRC) As Boolean
        Dim i As Integer

        ' The flag is set to True first, so every early exit returns True and leaves `src.Changed`
        ' set.
        src.Changed = True
        IsSrcChanged = src.Changed
        ' A different count returns True at once, before any per-item comparison. Example: 2
        ' sources against 3 returns True without indexing either table.
        If src.n <> SRC_Old.n Then
            IsSrcChanged = True
        Else
            ' The items are 1-based. The first field that differs ends the function. The flag is
            ' cleared only when all items match on every field.
            For i = 1 To src.n
                If src.ID(i) <> SRC_Old.ID(i) Then IsSrcChanged = True : Exit Function
                If src.Cnn(i) <> SRC_Old.Cnn(i) Then IsSrcChanged = True : Exit Function
                If src.SRV(i) <> SRC_Old.SRV(i) Then IsSrcChanged = True : Exit Function
                If src.USR(i) <> SRC_Old.USR(i) Then IsSrcChanged = True : Exit Function
                If src.PSW(i) <> SRC_Old.PSW(i) Then IsSrcChanged = True : Exit Function
                If src.VTAB(i) <> SRC_Old.VTAB(i) Then IsSrcChanged = True : Exit Function
                If src.TCOL(i) <> SRC_Old.TCOL(i) Then IsSrcChanged = True : Exit Function
                If src.DCOL(i) <> SRC_Old.DCOL(i) Then IsSrcChanged = True : Exit Function
                If src.VCOL(i) <> SRC_Old.VCOL(i) Then IsSrcChanged = True : Exit Function
                If src.UKCOL(i) <> SRC_Old.UKCOL(i) Then IsSrcChanged = True : Exit Function
                If src.QCOL(i) <> SRC_Old.QCOL(i) Then IsSrcChanged = True : Exit Function
                If src.QVAL(i) <> SRC_Old.QVAL(i) Then IsSrcChanged = True : Exit Function
                If src.TTAB(i) <> SRC_Old.TTAB(i) Then IsSrcChanged = True : Exit Function
                If src.TCOLT(i) <> SRC_Old.TCOLT(i) Then IsSrcChanged = True : Exit Function
                If src.UKCOLT(i) <> SRC_Old.UKCOLT(i) Then IsSrcChanged = True : Exit Function
                If src.UCOLT(i) <> SRC_Old.UCOLT(i) Then IsSrcChanged = True : Exit Function
                If src.UTAB(i) <> SRC_Old.UTAB(i) Then IsSrcChanged = True : Exit Function
                If src.UKCOLU(i) <> SRC_Old.UKCOLU(i) Then IsSrcChanged = True : Exit Function
                If src.UCOLU(i) <> SRC_Old.UCOLU(i) Then IsSrcChanged = True : Exit Function
                If src.TTP(i) <> SRC_Old.TTP(i) Then IsSrcChanged = True : Exit Function
                If src.DTP(i) <> SRC_Old.DTP(i) Then IsSrcChanged = True : Exit Function
                If src.VTP(i) <> SRC_Old.VTP(i) Then IsSrcChanged = True : Exit Function
                If src.QTP(i) <> SRC_Old.QTP(i) Then IsSrcChanged = True : Exit Function
                If src.src(i) <> SRC_Old.src(i) Then IsSrcChanged = True : Exit Function
                If src.FMT(i) <> SRC_Old.FMT(i) Then IsSrcChanged = True : Exit Function
                If src.BASIS(i) <> SRC_Old.BASIS(i) Then IsSrcChanged = True : Exit Function
                If src.STAMP(i) <> SRC_Old.STAMP(i) Then IsSrcChanged = True : Exit Function
            Next i
            src.Changed = False
            IsSrcChanged = src.Changed
        End If
    End Function


    Public Function IsElemAndRHeatAvail(ByRef Mess As String) As Boolean
        Dim i As Integer, myMess As String
        ' The result starts as True. With no nodes in BDT.RNode, the function returns True with an
        ' empty message.
        IsElemAndRHeatAvail = True
        Mess = ""
        If BDT.RNode.n = 0 Then Exit Function
        ' From here on, any runtime error jumps to ErrHandler and turns the result into False.
        On Error GoTo ErrHandler
        If Not PrepareOutV() Then Exit Function
        ' Only the first node with InvR = 1 triggers a single IsElemAvail check. One flagged node
        ' is enough, so the loop stops there.
        For i = 1 To BDT.RNode.n
            If BDT.RNode.InvR(i) = 1 Then
                If Not IsElemAvail(Mess) Then IsElemAndRHeatAvail = False
                Exit For
            End If
        Next i
        ' The same single check runs for the first node with ReH = 1. Its text is joined to any
        ' earlier message with a line break.
        For i = 1 To BDT.RNode.n
            If BDT.RNode.ReH(i) = 1 Then
                myMess = ""
                If Not IsRHeatAvail(myMess) Then
                    If Mess <> "" Then Mess = Mess & vbCrLf
                    Mess = Mess & myMess
                    IsElemAndRHeatAvail = False
                End If
                Exit For
            End If
        Next i
' The normal path also falls through to this label. Err.Number is 0 then, so the result is
' unchanged.
ErrHandler:
        If Err.Number <> 0 Then IsElemAndRHeatAvail = False
    End Function


    Public Sub SaveElapsedTime(ByVal strProcess As String, ByVal dStart As Date)
    End Sub

    '21 Feb 13
    Public Sub ViewElapsedTime(ByVal Process As String, ByVal dtmStart As Date)
        Dim i As Double, s As String, dtmEnd As Date
        ' GetTimeSpan fills `i`, which the branches below treat as milliseconds. Its returned
        ' string is used only for spans of one minute or more.
        s = GetTimeSpan(dtmStart, Now, i)
        If i < 1000 Then
            ' Example: 523.4 prints as "523 ms", and 12345 prints as "12 345 ms" in the next
            ' branch.
            s = Format(i, "0") & " ms"
        ElseIf i < 1000 * 60 Then
            s = Format(i, "0 000") & " ms"
        Else
            s = s & " s"
        End If
        MsgBox(Process & " = " & s)
    End Sub


    Public Function GetUsedArray(ByVal VarTP As String, ByRef myGrid2D As String(,)) As String(,)
        Dim Arr As String(,), MaxUBound4 As Integer, Ubound0 As Integer, i As Integer, j As Integer, n As Integer, VarPos As Integer
        ' Each grid row gives an ID in column 0 and a second value in column 1. The buffer starts
        ' at ten rows per grid row.
        Ubound0 = UBound(myGrid2D, 1)
        ReDim Arr((Ubound0 + 1) * 10, 4)
        i = -1
        For n = 0 To Ubound0
            ' For type "C", the grid value is passed as the third argument of GetVarPos instead of
            ' the second.
            If VarTP <> "C" Then
                VarPos = GetVarPos(VarTP, myGrid2D(n, 0), "")
            Else
                VarPos = GetVarPos(VarTP, "", myGrid2D(n, 0))
            End If
            If VarPos <= 0 Then Continue For
            ' Stepping by two leaves a blank row before each variable group. Example: the first
            ' variable sits at row 1, so row 0 stays empty.
            i = i + 2
            Arr(i, 0) = myGrid2D(n, 0)
            Arr(i, 1) = myGrid2D(n, 1)
            Dim Used2D(,) As String = GetVarUsed(VarTP, VarPos, 0, False, False)
            If Not IsArrayOK(Used2D) Then
                Arr(i, 2) = Msg(1875, -1) 'There are no objects using this variable.
            Else
                ' Stepping back one lets the first user overwrite the row just written. The blank
                ' separator row is kept.
                i = i - 1
                MaxUBound4 = UBound(Used2D, 2)
                ' Before copying, the buffer is checked for room for this variable's users plus
                ' slack, and grown when needed.
                If i + MaxUBound4 + 1 + (Ubound0 + 1) * 2 > UBound(Arr, 1) Then
                    RedimPreserveStr2(Arr, i + MaxUBound4 + 1 + (Ubound0 + 1) * 10, 4)
                End If
                For j = 0 To MaxUBound4
                    i = i + 1
                    Arr(i, 0) = myGrid2D(n, 0)
                    Arr(i, 1) = myGrid2D(n, 1)
                    ' Rows 0 to 2 of Used2D become columns 2 to 4 of the output, one output row
                    ' per user.
                    Arr(i, 2) = Used2D(0, j)
                    Arr(i, 3) = Used2D(1, j)
                    Arr(i, 4) = Used2D(2, j)
                Next j
            End If
        Next
        ' The final width is at least 5 columns. If no variable was found, a single empty row is
        ' returned.
        MaxUBound4 = GetMax({4, UBound(myGrid2D, 2) - 2})
        If i < 0 Then
            ReDim Arr(0, MaxUBound4)
        Else
            RedimPreserveStr2(Arr, i, MaxUBound4)
        End If
        Arr = GetTranspArray(Arr)
        Return Arr
    End Function


    Public Sub WhereVarUsed(ByVal VarTP As String, ByVal VarPos As Integer)
        Dim Mess As String, Msg2 As String, UBound4 As Integer, i As Integer, Used2D As String(,)
        Dim Count As Integer

        Msg2 = Msg(1875, -1) 'There are no objects using this variable.
        Mess = ""
        Select Case VarTP
            ' For user-defined expressions and functions, Used(VarPos) picks the heading. -1 and 0
            ' share one text, 3 uses another, and any other value beeps and returns.
            Case "UE", "UDE", "UF", "UDF"
                Select Case BDT.UDE.Used(VarPos)
                    Case -1, 0
                        Mess = Msg(2088, -1) & ": " & Msg(133, -1) & " '" & BDT.UDE.ID(VarPos) & "'"
                    Case 3
                        Mess = Msg(2107, -1) & ": " & Msg(133, -1) & " '" & BDT.UDE.ID(VarPos) & "'"
                    Case Else : ErrBeep() : Exit Sub
                End Select
                ' A value of -1 shows the "no objects" notice at once, without querying users.
                If BDT.UDE.Used(VarPos) = -1 Then
                    ShowInfo(Msg2 & Space(50), Mess & " :") : Exit Sub
                End If
            Case Else
                Mess = GetVarTypeDesc(VarTP, VarPos)
        End Select
        Used2D = GetVarUsed(VarTP, VarPos, Count, False, False)
        ' With no users, the notice is shown, except for type "C" when only one case exists; then
        ' nothing is shown.
        If Not IsArrayOK(Used2D) OrElse Count = 0 Then
            If VarTP = "C" And
                BDT.C.n = 1 Then

            Else
                ShowInfo(Msg2 & Space(20), Mess & ":")
            End If
        Else
            Msg2 = ""
            ' Only the first Count users are listed. Each line joins fields 0 and 1 with three
            ' spaces.
            UBound4 = Count - 1
            For i = 0 To UBound4
                Msg2 = Msg2 & Used2D(0, i) & "   "
                Msg2 = Msg2 & Used2D(1, i) & "   " 'Content
                Msg2 = Msg2 & vbCrLf
            Next
            Msg2 = Msg(2277, -1) & ":" & vbCrLf & vbCrLf & Msg2
            ShowInfo(Msg2, Mess & ":")
        End If
    End Sub

    '13 May 13
    Public Sub UsageMessage(ByVal VarTP As String, ByVal VarPos As Integer,
                            ByRef Mess As String, ByRef Count As Integer,
                            Optional ByRef InPreproc As Boolean = False,
                            Optional ByRef InPostproc As Boolean = False)
        Dim Used2D As String(,), UBound4 As Integer, i As Integer

        ' All outputs are reset first, so an early exit leaves an empty message, a zero count and
        ' both flags False.
        Mess = ""
        Count = 0
        InPreproc = False
        InPostproc = False
        If VarPos = 0 Then Exit Sub
        ' The two flags go to GetVarUsed by reference, so its settings reach the caller.
        Used2D = GetVarUsed(VarTP, VarPos, Count, InPreproc, InPostproc)
        If Not IsArrayOK(Used2D) Or Count = 0 Then Exit Sub
        UBound4 = Count - 1
        For i = 0 To UBound4
            Mess = Mess & Used2D(0, i) & "   "
            Mess = Mess & Used2D(1, i) & "   "
            Mess = Mess & vbCrLf
        Next
        ' The heading is added last, only when at least one user was listed.
        Mess = Msg(2277, -1) & ":" & vbCrLf & vbCrLf & Mess
    End Sub


End Module
End Namespace
