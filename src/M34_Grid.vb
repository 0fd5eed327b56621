' Validates single cells edited in data grids and writes accepted values into the matching slots
' of the shared BDT arrays, with the target chosen by a variable-type code and the column index.
' IsGridCellOK drives each edit. For ClsDataGridView it hands the per-type work to
' GridValuesTaken, and for a plain DataGridView it does the work inline; both then reselect the
' cell and show a message box when a message is left and ShowError is set. The IsVar*OK checks
' build that message from the grid's column headers and Msg texts, so grids keep ID, type, value
' and error in columns 0, 2, 3 and 4. Other helpers build typed columns, size grids, move the
' current cell on Enter and arrow keys, copy grid rows into string arrays and back into typed
' records, and reset the shared grid-edit state.
Imports System.Windows.Forms
Namespace Torlafen.Net
Module M34_Grid
    'For controlling entered values in new DGVs
    Public Function IsGridCellOK(ByRef Grd As ClsDataGridView, ByVal VarTP As String, ByVal Capt As String,
                                 ByVal RowIdx As Integer, ByVal ColIdx As Integer, Optional ByVal ShowError As Boolean = True, Optional ByVal VarPos As Integer = 0) As Boolean
        ' Entry point for ClsDataGridView grids. The cell text becomes strID and is stored at slot
        ' VarIdx, which is RowIdx + 1 by default, so grid row 0 maps to slot 1. Returns True when
        ' GridValuesTaken left no message or asked for an early exit.
        Dim Val As Integer 'used for returning extracted values or absolute integer position in array
        Dim strID As String = "" 'contains the string second time after the variable type (e.g. 'COMP')
        ' A cell holding Nothing gives an empty strID, which IsVarIdOK reports as a blank ID when
        ' the column is 0.
        If Not IsNothing(Grd.Rows(RowIdx).Cells(ColIdx).Value) Then strID = Grd.Rows(RowIdx).Cells(ColIdx).Value.ToString
        Dim VarIdx As Integer = RowIdx + 1 'Absolute position pointer
        ' Example: with RowIdx 2 and VarPos 0 the slot is 3; with VarPos 7 it is 7, whatever the
        ' row.
        If VarPos > 0 Then VarIdx = VarPos 'Absolute position pointer can be defined by the programmer in case of parameters being followed by the block variables

        Dim Mess As String = "" 'Error message
        Dim blnExitSub As Boolean = False 'For rest of possible errors
        ' GridValuesTaken does all per-type validation and storage and returns both the message
        ' and the early-exit flag by reference; nothing here inspects VarTP itself.
        GridValuesTaken(Grd, VarTP, RowIdx, ColIdx, VarIdx, strID, ShowError, Mess, blnExitSub)
        ' The early exit returns True before the cell is deselected or any message is shown;
        ' GridValuesTaken sets the flag only in its "C" branch.
        If blnExitSub Then Return True

        ' The cell is deselected first so no highlight stays on success. On error it is reselected
        ' and the current cell, if any, is scrolled into view before the blocking message box.
        Grd.Rows(RowIdx).Cells(ColIdx).Selected = False
        If Mess <> "" And ShowError Then
            Grd.Rows(RowIdx).Cells(ColIdx).Selected = True
            If Grd.CurrentCell IsNot Nothing Then Grd.FirstDisplayedCell = Grd.CurrentCell
            ErrBeep()
            MsgBox(Mess, MsgBoxStyle.Critical, Capt)
        End If
        ' False whenever a message is left, even when ShowError is False and no box was shown, so
        ' callers can get the check result without a dialog.
        Return Mess = ""
    End Function

    Public Function IsGridCellOK(ByRef Grd As System.Windows.Forms.DataGridView, ByVal VarTP As String, ByVal Capt As String,
                                 ByVal RowIdx As Integer, ByVal ColIdx As Integer, Optional ByVal ShowError As Boolean = True) As Boolean
        ' Plain DataGridView overload doing the same job inline. Each VarTP branch picks a BDT
        ' record and each ColIdx picks a field; columns 0 to 4 take ID, description, type, value
        ' and error, and column 5 takes a GetVarPos result. The slot is RowIdx + 1 unless a branch
        ' switches to PAR.VarIdx.
        Dim intVal As Integer 'used for returning extracted values or absolute integer position in array
        Dim dblValD As Double 'used for checking input double values
        Dim strID As String = "" 'contains the string second time after the variable type (e.g. 'COMP')
        If Not IsNothing(Grd.Rows(RowIdx).Cells(ColIdx).Value) Then strID = Grd.Rows(RowIdx).Cells(ColIdx).Value.ToString
        Dim VarIdx As Integer = RowIdx + 1 'Absolute position pointer
        Dim Mess As String = "" 'Error message


        'a nice case based start of the universal value taking and error detection
        Select Case VarTP
            Case "COMP"
                Select Case ColIdx
                    Case 0
                        'for just random select or for taking a value of a cell that cannot have empty value, it is a security/comfort issue
                        '(e.g. it sets 'ID 0' to its 0 variable= 'C0'). this ID has  priority before checking empty value
                        '...because of an alarm to user that this cell cannot have empty value
                        'first of all, set to new random ID, then try to change it but if error, then let the new ID there or else change it regardless of the error? no
                        Dim NewID As String = GetVarID("C", 0, VarIdx) 'sets a new random ID
                        ' A fresh ID is drawn on every call, before the check. It replaces the
                        ' typed text only when IsVarIdOK rejects the text as blank or repeated in
                        ' BDT.C.ID. GetVarID gets the slot as its third argument here, but as its
                        ' second in the REAC, FUNC and later branches.
                        If Not IsVarIdOK(Grd, BDT.C.ID, strID, Mess) Then BDT.C.ID(VarIdx) = NewID Else BDT.C.ID(VarIdx) = strID
                        ' With ShowError False the typed text overwrites the fresh ID anyway. Mess
                        ' keeps any error, so the function still returns False.
                        If Not ShowError Then BDT.C.ID(VarIdx) = strID
                    Case 1 'Tring to not correct zeroish values back to NewID because of the RBDT.txt file
                        BDT.C.Desc(VarIdx) = strID
                    Case 2
                        BDT.C.DtbID(VarIdx) = strID
                End Select
            Case "REAC"
                Select Case ColIdx
                    Case 0
                        Dim NewID As String = GetVarID("R", VarIdx, 0)
                        If Not IsVarIdOK(Grd, BDT.Reac.ID, strID, Mess) Then BDT.Reac.ID(VarIdx) = NewID Else BDT.Reac.ID(VarIdx) = strID
                        If Not ShowError Then BDT.Reac.ID(VarIdx) = strID
                    Case 1
                        BDT.Reac.Desc(VarIdx) = strID
                End Select
            Case "FUNC"
                Select Case ColIdx
                    Case 0
                        Dim NewID As String = GetVarID("F", VarIdx, 0)
                        If Not IsVarIdOK(Grd, BDT.F.ID, strID, Mess) Then BDT.F.ID(VarIdx) = NewID Else BDT.F.ID(VarIdx) = strID
                        If Not ShowError Then BDT.F.ID(VarIdx) = strID
                    Case 1
                        BDT.F.Desc(VarIdx) = strID
                    Case 2
                        ' Val reads the leading number of the text and gives 0 when there is none,
                        ' so a non-numeric coefficient is stored as 0 with no message.
                        BDT.F.Coef(VarIdx, 0) = Val(strID)
                End Select
            Case "S"
                ' Stream cells ignore the row-derived slot and write to PAR.VarIdx, so every row
                ' of this grid targets the same slot.
                VarIdx = PAR.VarIdx
                Select Case ColIdx
                    Case 0
                        Dim NewID As String = GetVarID(VarTP, VarIdx, 0)
                        If Not IsVarIdOK(Grd, BDT.Strm.ID, strID, Mess) Then BDT.Strm.ID(VarIdx) = NewID Else BDT.Strm.ID(VarIdx) = strID
                        If Not ShowError Then BDT.Strm.ID(VarIdx) = strID
                    Case 1
                        BDT.Strm.Desc(VarIdx) = strID
                    Case 2
                        ' With ShowError True an invalid type leaves the stored type unchanged and
                        ' Mess holds the error; with False the text is stored anyway.
                        If IsVarTpOK(Grd, strID, Mess) Or Not ShowError Then BDT.Strm.Tp(VarIdx) = strID
                    Case 3
                        ' The value is judged against the type already stored in BDT.Strm.Tp, not
                        ' against the current text of the type column.
                        If IsVarValOK(Grd, BDT.Strm.Tp(VarIdx), strID, Mess) Or Not ShowError Then BDT.Strm.InV(VarIdx) = Val(strID)
                        If Mess <> "" And ShowError Then
                            ' IsVarValOK rejects zero for the ValTP.n type; this block clears that
                            ' message and stores 0, so zero passes for streams. Example: type
                            ' ValTP.n and text "0" give CSng 0, so Mess is cleared and InV becomes
                            ' 0. Val gives 0 for text it cannot read, so such text of that type
                            ' also ends here as 0.
                            If BDT.Strm.Tp(VarIdx) = ValTP.n AndAlso CSng(Val(strID)) = 0 Then
                                Mess = ""
                                BDT.Strm.InV(VarIdx) = 0D 'only n-type components can have 0 basic value
                            End If
                        End If
                    Case 4
                        ' MErr gets GetErrVal of the text for the stored type, so setting the type
                        ' column before the error column decides which rule IsVarErrOK applies.
                        If IsVarErrOK(Grd, BDT.Strm.Tp(VarIdx), strID, Mess) Or Not ShowError Then BDT.Strm.MErr(VarIdx) = GetErrVal(BDT.Strm.Tp(VarIdx), strID)
                End Select
            Case "C"
                'blank could be allowed
                If PAR.VarIdx <> BDT.MS(PAR.VarIdx) Then Return True
                VarIdx = PAR.VarIdx
                ' The first index of the 2-D arrays is PAR.VarIdx, and RowInside makes grid row 0
                ' land on second index 1.
                Dim RowInside As Integer = RowIdx + 1 'For: streams and conc-aux-...
                Select Case ColIdx
                    ' Columns 0 and 1 are accepted without storing anything.
                    Case 0
                    Case 1
                    Case 2
                        If IsVarTpOK(Grd, strID, Mess) Or Not ShowError Then BDT.C.Tp(VarIdx, RowInside) = strID
                    Case 3
                        ' ZeroConcAdded turns a blank value into "0" for the ValTP.f and ValTP.n
                        ' types. IsVarValOK then rejects that zero for ValTP.n, so a blank passes
                        ' as 0 only for ValTP.f.
                        strID = ZeroConcAdded(BDT.C.Tp(VarIdx, RowInside), strID)
                        If IsVarValOK(Grd, BDT.C.Tp(VarIdx, RowInside), strID, Mess) Or Not ShowError Then BDT.C.InV(VarIdx, RowInside) = Val(strID)
                    Case 4 'in BDT.txt
                        If IsVarErrOK(Grd, BDT.C.Tp(VarIdx, RowInside), strID, Mess) Or Not ShowError Then BDT.C.MErr(VarIdx, RowInside) = GetErrVal(BDT.C.Tp(VarIdx, RowInside), strID)
                End Select
            Case "PIPE"
                ' Mess starts with Msg 3 and the column header for every pipe column, and each
                ' accepted branch clears it. A rejected entry, or any column index not listed
                ' below, keeps the message, so the result is False.
                Mess += Msg(3, -1) + Grd.Columns(ColIdx).HeaderText + "' !"
                Select Case ColIdx
                    Case 0 'Length:
                        ' Text that does not parse, or for which IsLTZero is true, gets Msg 7 and
                        ' 367 appended; otherwise the message is cleared. Length uses IsLTZero
                        ' here, while GridValuesTaken uses IsLEZero.
                        If Not IsAppDbl(strID, dblValD) OrElse IsLTZero(dblValD) Then 'starts spreadsheet style evaluating
                            Mess += vbCrLf + vbCrLf + Msg(7, -1) + " " + Msg(367, -1) + "."
                        Else
                            Mess = ""
                            BDT.LPipe(VarIdx) = Val(strID)
                        End If
                        ' With ShowError False the length is stored whatever it is, but Mess is
                        ' kept, so the return value still reports the error.
                        If Not ShowError Then BDT.LPipe(VarIdx) = Val(strID)
                    Case 1 'diameter
                        If Not IsAppDbl(strID, dblValD) OrElse IsLEZero(dblValD) Then
                            Mess += vbCrLf + vbCrLf + Msg(7, -1) + " " + Msg(397, -1) + "."
                        Else
                            Mess = ""
                            BDT.DPipe(VarIdx) = Val(strID)
                        End If
                        If Not ShowError Then BDT.DPipe(VarIdx) = Val(strID)
                    Case 2
                        ' GetVarPos("EPS", text) gives a position, and a result above 0 is
                        ' accepted and stored as the pipe's reference. A result of 0 or less keeps
                        ' the Msg 3 prefix as the error.
                        intVal = GetVarPos("EPS", strID, "")
                        ' With ShowError False any result, even 0 or less, is stored and the
                        ' message cleared, so the function returns True.
                        If intVal > 0 Or Not ShowError Then 'can not correct rightly to original values
                            Mess = ""
                            BDT.EpsPipe(VarIdx) = intVal 'conversion
                        End If
                    Case 3
                        ' Both temperature columns resolve the text through GetVarPos with "T";
                        ' column 3 fills T1Pipe and column 4 fills T2Pipe.
                        intVal = GetVarPos("T", strID, "")
                        If intVal > 0 Or Not ShowError Then 'can not correct rightly to original values
                            Mess = ""
                            BDT.T1Pipe(VarIdx) = intVal 'conversion
                        End If
                    Case 4
                        intVal = GetVarPos("T", strID, "")
                        If intVal > 0 Or Not ShowError Then 'can not correct rightly to original values
                            Mess = ""
                            BDT.T2Pipe(VarIdx) = intVal 'conversion
                        End If
                End Select
            Case "PUMP" 'always start with the second column, and '.Columns(0)=first'
                ' As with pipes, the prefix message stands until a branch accepts the value. Every
                ' pump row writes to slot PAR.VarIdx.
                Mess += Msg(3, -1) + Grd.Columns(ColIdx).HeaderText + "' !"
                VarIdx = PAR.VarIdx
                Select Case ColIdx
                    Case 0 'Number of points on Q-H
                        ' Column 0 needs text IsAppInt accepts with a value of at least 0; a
                        ' negative entry keeps the message.
                        If IsAppInt(strID, intVal) AndAlso Not intVal < 0 Then
                            Mess = "" : BDT.NPump(VarIdx) = intVal
                        End If
                        ' With ShowError False the count is stored even when invalid, but Mess
                        ' keeps the error and the result is False.
                        If Not ShowError Then BDT.NPump(VarIdx) = intVal
                    Case Else 'q1,h1,...
                        If Not IsAppDbl(strID, dblValD) Then
                            Mess += vbCrLf + vbCrLf + Msg(7, -1) + "."
                        Else
                            Mess = ""
                            ' Point values sit one position left of their column, so column 1
                            ' writes PPump(slot, 0) and column 4 writes PPump(slot, 3).
                            BDT.PPump(VarIdx, ColIdx - 1) = dblValD
                        End If
                        If Not ShowError Then
                            ' With ShowError False dblValD is stored even after a failed parse,
                            ' holding whatever it had after the IsAppDbl call.
                            BDT.PPump(VarIdx, ColIdx - 1) = dblValD
                        End If
                End Select
            Case "T"
                Select Case ColIdx
                    Case 0
                        Dim NewID As String = GetVarID(VarTP, VarIdx, 0)
                        ' For T, P, X, EPS and V rows a rejected ID is written through SetVarID,
                        ' not by the direct assignment the COMP, REAC, FUNC and S branches use.
                        If Not IsVarIdOK(Grd, BDT.T.ID, strID, Mess) Then SetVarID(VarTP, VarIdx, 0, NewID) Else BDT.T.ID(VarIdx) = strID
                        If Not ShowError Then BDT.T.ID(VarIdx) = strID
                    Case 1
                        BDT.T.Desc(VarIdx) = strID
                    Case 2
                        If IsVarTpOK(Grd, strID, Mess) Or Not ShowError Then BDT.T.Tp(VarIdx) = strID
                    Case 3
                        If IsVarValOK(Grd, BDT.T.Tp(VarIdx), strID, Mess) Or Not ShowError Then BDT.T.InV(VarIdx) = Val(strID)
                    Case 4
                        If IsVarErrOK(Grd, BDT.T.Tp(VarIdx), strID, Mess) Or Not ShowError Then BDT.T.MErr(VarIdx) = GetErrVal(BDT.T.Tp(VarIdx), strID)
                    Case 5
                        ' Column 5 stores the GetVarPos("UDE") result with no check, so a result
                        ' of 0 or less is kept as it is. GridValuesTaken instead stores 0 for a
                        ' blank cell without a lookup.
                        BDT.PrepT(VarIdx).UDE = GetVarPos("UDE", strID, "")
                End Select
            Case "P"
                Select Case ColIdx
                    Case 0
                        Dim NewID As String = GetVarID(VarTP, VarIdx, 0)
                        If Not IsVarIdOK(Grd, BDT.P.ID, strID, Mess) Then SetVarID(VarTP, VarIdx, 0, NewID) Else BDT.P.ID(VarIdx) = strID
                        If Not ShowError Then BDT.P.ID(VarIdx) = strID
                    Case 1
                        BDT.P.Desc(VarIdx) = strID
                    Case 2
                        If IsVarTpOK(Grd, strID, Mess) Or Not ShowError Then BDT.P.Tp(VarIdx) = strID
                    Case 3
                        If IsVarValOK(Grd, BDT.P.Tp(VarIdx), strID, Mess) Or Not ShowError Then BDT.P.InV(VarIdx) = Val(strID)
                    Case 4
                        If IsVarErrOK(Grd, BDT.P.Tp(VarIdx), strID, Mess) Or Not ShowError Then BDT.P.MErr(VarIdx) = GetErrVal(BDT.P.Tp(VarIdx), strID)
                    Case 5
                        BDT.PrepP(VarIdx).UDE = GetVarPos("UDE", strID, "")
                End Select
            Case "X"
                Select Case ColIdx
                    Case 0
                        Dim NewID As String = GetVarID(VarTP, VarIdx, 0)
                        If Not IsVarIdOK(Grd, BDT.X.ID, strID, Mess) Then SetVarID(VarTP, VarIdx, 0, NewID) Else BDT.X.ID(VarIdx) = strID
                        If Not ShowError Then BDT.X.ID(VarIdx) = strID
                    Case 1
                        BDT.X.Desc(VarIdx) = strID
                    Case 2
                        If IsVarTpOK(Grd, strID, Mess) Or Not ShowError Then BDT.X.Tp(VarIdx) = strID
                    Case 3
                        If IsVarValOK(Grd, BDT.X.Tp(VarIdx), strID, Mess) Or Not ShowError Then BDT.X.InV(VarIdx) = Val(strID)
                    Case 4
                        If IsVarErrOK(Grd, BDT.X.Tp(VarIdx), strID, Mess) Or Not ShowError Then BDT.X.MErr(VarIdx) = GetErrVal(BDT.X.Tp(VarIdx), strID)
                    Case 5
                        BDT.PrepX(VarIdx).UDE = GetVarPos("UDE", strID, "")
                End Select
            Case "EPS"
                Select Case ColIdx
                    Case 0
                        Dim NewID As String = GetVarID(VarTP, VarIdx, 0)
                        If Not IsVarIdOK(Grd, BDT.Eps.ID, strID, Mess) Then SetVarID(VarTP, VarIdx, 0, NewID) Else BDT.Eps.ID(VarIdx) = strID
                        If Not ShowError Then BDT.Eps.ID(VarIdx) = strID
                    Case 1
                        BDT.Eps.Desc(VarIdx) = strID
                    Case 2
                        If IsVarTpOK(Grd, strID, Mess) Or Not ShowError Then BDT.Eps.Tp(VarIdx) = strID
                    Case 3
                        If IsVarValOK(Grd, BDT.Eps.Tp(VarIdx), strID, Mess) Or Not ShowError Then BDT.Eps.InV(VarIdx) = Val(strID)
                    Case 4
                        If IsVarErrOK(Grd, BDT.Eps.Tp(VarIdx), strID, Mess) Or Not ShowError Then BDT.Eps.MErr(VarIdx) = GetErrVal(BDT.Eps.Tp(VarIdx), strID)
                    Case 5
                        BDT.PrepEps(VarIdx).UDE = GetVarPos("UDE", strID, "")
                End Select
            Case "V"
                Select Case ColIdx
                    Case 0
                        Dim NewID As String = GetVarID(VarTP, VarIdx, 0)
                        ' V rows store into BDT.A and BDT.PrepAux.
                        If Not IsVarIdOK(Grd, BDT.A.ID, strID, Mess) Then SetVarID(VarTP, VarIdx, 0, NewID) Else BDT.A.ID(VarIdx) = strID
                        If Not ShowError Then BDT.A.ID(VarIdx) = strID
                    Case 1
                        BDT.A.Desc(VarIdx) = strID
                    Case 2
                        If IsVarTpOK(Grd, strID, Mess) Or Not ShowError Then BDT.A.Tp(VarIdx) = strID
                    Case 3
                        If IsVarValOK(Grd, BDT.A.Tp(VarIdx), strID, Mess) Or Not ShowError Then BDT.A.InV(VarIdx) = Val(strID)
                    Case 4
                        If IsVarErrOK(Grd, BDT.A.Tp(VarIdx), strID, Mess) Or Not ShowError Then BDT.A.MErr(VarIdx) = GetErrVal(BDT.A.Tp(VarIdx), strID)
                    Case 5
                        BDT.PrepAux(VarIdx).UDE = GetVarPos("UDE", strID, "")
                End Select
        End Select
        Grd.Rows(RowIdx).Cells(ColIdx).Selected = False
        If Mess <> "" And ShowError Then
            Grd.Rows(RowIdx).Cells(ColIdx).Selected = True
            If Grd.CurrentCell IsNot Nothing Then Grd.FirstDisplayedCell = Grd.CurrentCell
            ErrBeep()
            MsgBox(Mess, MsgBoxStyle.Critical, Capt)
        End If
        ' As in the other overload, the result is False whenever Mess is non-empty, whether or not
        ' a box was shown.
        Return Mess = ""
    End Function

    ''' <summary>
    ''' Checks an ID against the whole ID array of its type. An empty ID gives Msg 729. Otherwise an
    ''' error is raised only when the ID occurs at two or more positions, since only then do IndexOf
    ''' and LastIndexOf differ. Example: {"", "A", "B", "A"} with ID "A" gives 1 and 3, so Msg 864
    ''' follows the column 0 header and the ID. ID "C" gives -1 and -1 and passes.
    ''' </summary>
    Public Function IsVarIdOK(ByRef Grd As System.Windows.Forms.DataGridView, ByVal VectID() As String, ByVal ID As String, ByRef Mess As String) As Boolean
        Mess = ""
        If ID = "" Then 'if ID is empty
            Mess = Msg(729, -1) 'give an error message but don't allow leaving the edit mode
        Else
            Dim idx As Integer = Array.IndexOf(VectID, ID)
            Dim lidx As Integer = Array.LastIndexOf(VectID, ID)
            If idx < lidx Then
                Mess = Grd.Columns(0).HeaderText + " '" + ID + "':" + vbCrLf
                Mess += Msg(864, -1)
            End If
        End If
        Return Mess = ""
    End Function

    ''' <summary>
    ''' Same check for ClsDataGridView grids; the grid is used only for the column 0 header text.
    ''' </summary>
    Public Function IsVarIdOK(ByRef Grd As ClsDataGridView, ByVal VectID() As String, ByVal ID As String, ByRef Mess As String) As Boolean
        Mess = ""
        If ID = "" Then 'if ID is empty
            Mess = Msg(729, -1) 'give an error message but don't allow leaving the edit mode
        Else
            Dim idx As Integer = Array.IndexOf(VectID, ID)
            Dim lidx As Integer = Array.LastIndexOf(VectID, ID)
            If idx < lidx Then
                Mess = Grd.Columns(0).HeaderText + " '" + ID + "':" + vbCrLf
                Mess += Msg(864, -1)
            End If
        End If
        Return Mess = ""
    End Function

    ''' <summary>
    ''' Accepts exactly ValTP.M, ValTP.n, ValTP.f and ValTP.z, compared with the = operator. The
    ''' message quotes the column 2 header, so the type belongs in column 2.
    ''' </summary>
    Public Function IsVarTpOK(ByRef Grd As System.Windows.Forms.DataGridView, ByVal TP As String, ByRef Mess As String) As Boolean
        Mess = ""
        If TP <> ValTP.M AndAlso TP <> ValTP.n AndAlso TP <> ValTP.f AndAlso TP <> ValTP.z Then
            Mess = Grd.Columns(2).HeaderText + " '" + TP + "':" + vbCrLf
            Mess += Msg(3, -1) + Grd.Columns(2).HeaderText + "' !"
            Mess += vbCrLf + vbCrLf + Msg(4, -1)
        End If
        Return Mess = ""
    End Function

    ''' <summary>
    ''' ClsDataGridView twin of the type check above.
    ''' </summary>
    Public Function IsVarTpOK(ByRef Grd As ClsDataGridView, ByVal TP As String, ByRef Mess As String) As Boolean
        Mess = ""
        If TP <> ValTP.M AndAlso TP <> ValTP.n AndAlso TP <> ValTP.f AndAlso TP <> ValTP.z Then
            Mess = Grd.Columns(2).HeaderText + " '" + TP + "':" + vbCrLf
            Mess += Msg(3, -1) + Grd.Columns(2).HeaderText + "' !"
            Mess += vbCrLf + vbCrLf + Msg(4, -1)
        End If
        Return Mess = ""
    End Function

    ''' <summary>
    ''' Fails in two cases: text IsAppDbl cannot read, giving Msg 3 and 7; or a value for which
    ''' IsEQZero is true when the type is ValTP.n, giving Msg 5, 7 and 8. Any other readable number
    ''' passes, negatives included, and other types accept zero. Messages quote the column 3 header.
    ''' </summary>
    Public Function IsVarValOK(ByRef Grd As System.Windows.Forms.DataGridView, ByVal TP As String, ByVal strVal As String, ByRef Mess As String) As Boolean
        Mess = ""
        Dim dblVal As Double
        If Not IsAppDbl(strVal, dblVal) Then 'the value is not appropriate
            Mess = Grd.Columns(3).HeaderText + " '" + strVal + "':" + vbCrLf
            Mess += Msg(3, -1) + Grd.Columns(3).HeaderText + "' !"
            Mess += vbCrLf + vbCrLf + Msg(7, -1) + "."
        ElseIf IsEQZero(dblVal) Then
            If TP = ValTP.n Then
                Mess = Grd.Columns(3).HeaderText + " '" + strVal + "':" + vbCrLf
                Mess += Msg(5, -1) + Grd.Columns(3).HeaderText + "' !"
                Mess += vbCrLf + vbCrLf + Msg(7, -1) + " " + Msg(8, -1) + "."
            End If
        End If
        Return Mess = ""
    End Function

    ''' <summary>
    ''' ClsDataGridView twin of the value check above.
    ''' </summary>
    Public Function IsVarValOK(ByRef Grd As ClsDataGridView, ByVal TP As String, ByVal strVal As String, ByRef Mess As String) As Boolean
        Mess = ""
        Dim dblVal As Double
        If Not IsAppDbl(strVal, dblVal) Then 'the value is not appropriate
            Mess = Grd.Columns(3).HeaderText + " '" + strVal + "':" + vbCrLf
            Mess += Msg(3, -1) + Grd.Columns(3).HeaderText + "' !"
            Mess += vbCrLf + vbCrLf + Msg(7, -1) + "."
        ElseIf IsEQZero(dblVal) Then
            If TP = ValTP.n Then
                Mess = Grd.Columns(3).HeaderText + " '" + strVal + "':" + vbCrLf
                Mess += Msg(5, -1) + Grd.Columns(3).HeaderText + "' !"
                Mess += vbCrLf + vbCrLf + Msg(7, -1) + " " + Msg(8, -1) + "."
            End If
        End If
        Return Mess = ""
    End Function

    ''' <summary>
    ''' Only rows of type ValTP.M are checked, and every other type passes whatever the text. For
    ''' ValTP.M the text goes through MinusChar with "%" and must then read as a number for which
    ''' IsLEZero is false; otherwise Msg 3, 7 and 6 are joined under the column 4 header.
    ''' </summary>
    Public Function IsVarErrOK(ByRef Grd As System.Windows.Forms.DataGridView, ByVal TP As String, ByVal strErr As String, ByRef Mess As String) As Boolean
        Mess = ""
        If TP = ValTP.M Then 'the error must be a positive DP
            Dim dblErr As Double
            If Not IsAppDbl(MinusChar(strErr, "%"), dblErr) OrElse IsLEZero(dblErr) Then
                Mess = Grd.Columns(4).HeaderText + " '" + strErr + "':" + vbCrLf
                Mess += Msg(3, -1) + Grd.Columns(4).HeaderText + "' !"
                Mess += vbCrLf + vbCrLf + Msg(7, -1) + " " + Msg(6, -1) + "."
            End If
        End If
        Return Mess = ""
    End Function

    ''' <summary>
    ''' ClsDataGridView twin of the error check above.
    ''' </summary>
    Public Function IsVarErrOK(ByRef Grd As ClsDataGridView, ByVal TP As String, ByVal strErr As String, ByRef Mess As String) As Boolean
        Mess = ""
        If TP = ValTP.M Then 'the error must be a positive DP
            Dim dblErr As Double
            ' IsLEZero also runs after a failed parse, but Not ParsedOK already makes the condition
            ' true, so the result is unchanged.
            Dim ParsedOK As Boolean = IsAppDbl(MinusChar(strErr, "%"), dblErr)
            If Not ParsedOK Or IsLEZero(dblErr) Then
                Mess = Grd.Columns(4).HeaderText + " '" + strErr + "':" + vbCrLf
                Mess += Msg(3, -1) + Grd.Columns(4).HeaderText + "' !"
                Mess += vbCrLf + vbCrLf + Msg(7, -1) + " " + Msg(6, -1) + "."
            End If
        End If
        Return Mess = ""
    End Function

    ''' <summary>
    ''' Builds a String-typed text column named ColID, for grids whose columns are added in code
    ''' rather than bound to data.
    ''' </summary>
    Public Function GetTextColumn(ByVal ColID As String, ByVal ColHeader As String, ByVal ColTip As String) As DataGridViewColumn
        Dim ret As DataGridViewColumn = New DataGridViewColumn()
        ret.Name = ColID
        ret.HeaderText = ColHeader
        ret.ToolTipText = ColTip
        ret.ValueType = GetType(String)
        ret.CellTemplate = New DataGridViewTextBoxCell()
        Return ret
    End Function

    ''' <summary>
    ''' A DataGridViewTextBoxCell template is set here, as in GetTextColumn. A DataGridView needs one before it can
    ''' take the column.
    ''' </summary>
    Public Function GetDoubleColumn(ByVal ColID As String, ByVal ColHeader As String, ByVal ColTip As String) As DataGridViewColumn
        Dim ret As DataGridViewColumn = New DataGridViewColumn()
        ret.Name = ColID
        ret.HeaderText = ColHeader
        ret.ToolTipText = ColTip
        ' With ValueType Double the grid parses typed text into a Double on commit, so text that
        ' cannot be parsed raises the grid's DataError event instead of being stored.
        ret.ValueType = GetType(Double)
        ret.CellTemplate = New DataGridViewTextBoxCell()
        Return ret
    End Function

    ''' <summary>
    ''' Combo column offering ValTP.M, ValTP.n and ValTP.f. ValTP.z, which IsVarTpOK also accepts,
    ''' is not in Items, and a combo cell whose value is missing from Items makes the grid raise
    ''' DataError.
    ''' </summary>
    Public Function GetComboColumn(ByVal ColID As String, ByVal ColHeader As String, ByVal ColTip As String) As DataGridViewComboBoxColumn
        Dim ret As DataGridViewComboBoxColumn = New DataGridViewComboBoxColumn()
        ret.Name = ColID
        ret.HeaderText = ColHeader
        ret.ToolTipText = ColTip
        ret.Items.Add(ValTP.M)
        ret.Items.Add(ValTP.n)
        ret.Items.Add(ValTP.f)
        ret.FlatStyle = FlatStyle.Flat
        Return ret
    End Function

    ''' <summary>
    ''' Same combo column with empty Items, for callers that fill the list themselves.
    ''' </summary>
    Public Function GetComboColumnNoItem(ByVal ColID As String, ByVal ColHeader As String, ByVal ColTip As String) As DataGridViewComboBoxColumn
        Dim ret As DataGridViewComboBoxColumn = New DataGridViewComboBoxColumn()
        ret.Name = ColID
        ret.HeaderText = ColHeader
        ret.ToolTipText = ColTip
        ret.FlatStyle = FlatStyle.Flat
        Return ret
    End Function

    Public Function GetCheckColumn(ByVal ColID As String, ByVal ColHeader As String, ByVal ColTip As String) As DataGridViewCheckBoxColumn
        Dim ret As DataGridViewCheckBoxColumn = New DataGridViewCheckBoxColumn()
        ret.Name = ColID
        ret.HeaderText = ColHeader
        ret.ToolTipText = ColTip
        ret.FlatStyle = FlatStyle.Flat
        Return ret
    End Function

    ''' <summary>
    ''' Text is set to "&lt;None&gt;", but UseColumnTextForButtonValue stays False, so each button
    ''' shows its own cell value and the column text is not displayed.
    ''' </summary>
    Public Function GetButtonColumn(ByVal ColID As String, ByVal ColHeader As String, ByVal ColTip As String) As DataGridViewButtonColumn
        Dim Ret As DataGridViewButtonColumn = New DataGridViewButtonColumn()
        Ret.Name = ColID
        Ret.HeaderText = ColHeader
        Ret.ToolTipText = ColTip
        Ret.Text = "<None>"
        Ret.UseColumnTextForButtonValue = False
        Ret.FlatStyle = FlatStyle.Popup
        Return Ret
    End Function

    ''' <summary>
    ''' Reports the current cell through AbsRow and AbsCol, which are both -1 when there is none.
    ''' Returns True exactly when a current cell exists.
    ''' </summary>
    Public Function Grid_RowIsSet(ByVal Grd As System.Windows.Forms.DataGridView, ByRef AbsRow As Integer, ByRef AbsCol As Integer) As Boolean
        AbsRow = -1
        AbsCol = -1
        Dim Cel As DataGridViewCell = Grd.CurrentCell
        If Not Cel Is Nothing Then
            AbsRow = Cel.RowIndex
            AbsCol = Cel.ColumnIndex
        End If
        Return AbsRow > -1
    End Function

    ''' <summary>
    ''' Gives the pixel height that shows nRows rows: header height (0 when hidden), plus nRows
    ''' times the first row's height, plus one. BorderStyle None takes one off. Example: header 23,
    ''' row 22 and nRows 5 give 23 + 110 + 1 = 134, or 133 without a border. Every row is assumed as
    ''' tall as row 0, and an empty grid gives 0.
    ''' </summary>
    Public Function GetGridHeight(ByVal Grd As System.Windows.Forms.DataGridView, ByVal nRows As Integer) As Integer
        If Grd.Rows.Count = 0 Then Return 0
        Dim th As Integer = Grd.ColumnHeadersHeight
        If Not Grd.ColumnHeadersVisible Then th = 0
        Dim ret As Integer = th + Grd.Rows(0).Height * nRows + 1
        If Grd.BorderStyle = BorderStyle.None Then ret -= 1
        Return ret
    End Function

    ''' <summary>
    ''' Rough inverse of GetGridHeight. It divides the height by the first row's height and
    ''' subtracts one row for a visible header, treating the header as one row tall. The Double
    ''' result is rounded to the nearest Integer on assignment. Example: 134 pixels, rows of 22 and
    ''' a border give 134 / 22 = 6.09; minus 1 is 5.09, which becomes 5.
    ''' </summary>
    Public Function GetGridRows(ByVal Grd As System.Windows.Forms.DataGridView, ByVal sngHeight As Integer) As Integer
        If Grd.Rows.Count = 0 Then Return 0

        Dim n As Integer
        Dim t As Integer = 1
        If Not Grd.ColumnHeadersVisible Then t = 0
        If Grd.BorderStyle = BorderStyle.None Then
            n = (sngHeight + 1) / Grd.Rows(0).Height - t
        Else
            n = (sngHeight + 0) / Grd.Rows(0).Height - t
        End If
        Return n
    End Function

    ''' <summary>
    ''' Enter or Right moves the current cell to the next cell and Left to the previous one, reading
    ''' rows left to right from column LeftCol. Past the last cell the move wraps to row 0, and
    ''' before the first it wraps to the last row. ColIdx gets the final column; for other keys that
    ''' is just the current column, and with no current cell it stays unchanged.
    ''' </summary>
    Public Sub Grid_KeyDownInside(ByVal Grd As System.Windows.Forms.DataGridView, ByVal LeftCol As Integer,
                                  ByVal e As System.Windows.Forms.KeyEventArgs,
                                  ByRef ColIdx As Integer)
        ' A negative LeftCol is treated as 0.
        If LeftCol < 0 Then LeftCol = 0
        With Grd
            If IsNothing(.CurrentCell) Then Exit Sub
            Dim i As Integer = .CurrentCell.RowIndex
            Dim j As Integer = .CurrentCell.ColumnIndex
            Select Case e.KeyCode
                Case Keys.Enter, Keys.Right
                    j += 1
                    ' Starting left of LeftCol jumps straight to LeftCol. Example with 4 columns
                    ' and LeftCol 1: from (2, 3), j becomes 4, past the last column, so the move
                    ' goes to (3, 1).
                    If j < LeftCol Then j = LeftCol
                    If j > .Columns.Count - 1 Then
                        j = LeftCol
                        i += 1
                    End If
                    If i > .Rows.Count - 1 Then i = 0
                    If .Rows(i).Cells(j).Visible Then
                        .Rows(i).Cells(j).Selected = True
                        .CurrentCell = .Rows(i).Cells(j)
                    ElseIf j < Grd.Columns.Count - 1 Then
                        j += 1
                        .Rows(i).Cells(j).Selected = True
                        .CurrentCell = .Rows(i).Cells(j)
                    End If
                    ' SuppressKeyPress stops the grid's own Enter and arrow handling, which would
                    ' otherwise move the cell a second time.
                    e.SuppressKeyPress = True
                Case Keys.Left
                    j -= 1
                    ' Going left of LeftCol wraps to the last column of the previous row, and
                    ' above row 0 to the last row.
                    If j < LeftCol Then
                        j = .Columns.Count - 1
                        i -= 1
                    End If
                    If i < 0 Then i = .Rows.Count - 1

                    If .Rows(i).Cells(j).Visible Then
                        .Rows(i).Cells(j).Selected = True
                        .CurrentCell = .Rows(i).Cells(j)
                    ElseIf j > LeftCol Then
                        j -= 1
                        .Rows(i).Cells(j).Selected = True
                        .CurrentCell = .Rows(i).Cells(j)
                    End If
                    e.SuppressKeyPress = True
            End Select
            ColIdx = j
        End With
    End Sub

    ''' <summary>
    ''' Same moves as Grid_KeyDownInside except at the two ends. Instead of wrapping, it sets
    ''' BottomRight or UpperLeft, swallows the key and returns without moving or setting ColIdx, so
    ''' the caller can move focus outside the grid.
    ''' </summary>
    Public Sub Grid_KeyDownAcross(ByVal Grd As System.Windows.Forms.DataGridView, ByVal LeftCol As Integer,
                                  ByVal e As System.Windows.Forms.KeyEventArgs,
                                  ByRef ColIdx As Integer, ByRef UpperLeft As Boolean, ByRef BottomRight As Boolean)
        ' Both flags are reset on every call, so a True value belongs to this key press.
        UpperLeft = False : BottomRight = False
        If LeftCol < 0 Then LeftCol = 0
        With Grd
            If IsNothing(.CurrentCell) Then Exit Sub
            Dim i As Integer = .CurrentCell.RowIndex
            Dim j As Integer = .CurrentCell.ColumnIndex
            Select Case e.KeyCode
                Case Keys.Enter, Keys.Right
                    j += 1
                    If j < LeftCol Then j = LeftCol
                    If j > .Columns.Count - 1 Then
                        j = LeftCol
                        i += 1
                    End If
                    ' Example: Right on the last cell of the last row makes i equal Rows.Count, so
                    ' BottomRight is set and the current cell stays.
                    If i > .Rows.Count - 1 Then
                        e.SuppressKeyPress = True
                        BottomRight = True
                        Exit Sub
                    End If
                    If .Rows(i).Cells(j).Visible Then
                        .Rows(i).Cells(j).Selected = True
                        .CurrentCell = .Rows(i).Cells(j)
                    ElseIf j < Grd.Columns.Count - 1 Then
                        j += 1
                        .Rows(i).Cells(j).Selected = True
                        .CurrentCell = .Rows(i).Cells(j)
                    End If
                    e.SuppressKeyPress = True
                Case Keys.Left
                    j -= 1
                    If j < LeftCol Then
                        j = .Columns.Count - 1
                        i -= 1
                    End If
                    If i < 0 Then
                        e.SuppressKeyPress = True
                        UpperLeft = True
                        Exit Sub
                    End If
                    If .Rows(i).Cells(j).Visible Then
                        .Rows(i).Cells(j).Selected = True
                        .CurrentCell = .Rows(i).Cells(j)
                    ElseIf j > LeftCol Then
                        j -= 1
                        .Rows(i).Cells(j).Selected = True
                        .CurrentCell = .Rows(i).Cells(j)
                    End If
                    e.SuppressKeyPress = True
            End Select
            ColIdx = j
        End With
    End Sub

    'Basically it works, but could be a correction or criterion for it in extreme cases
    Public Sub RemoveZeroConc(ByRef Conc2D(,) As String)
        ' Blanks the value column 3 of each row whose type column 2 is ValTP.f or ValTP.n and
        ' whose value is "0" or has IsLEZero true for its Val. Other rows are left alone. UBound
        ' gives the last row index, so every row is visited. Example: a ValTP.n row holding "0" is
        ' blanked, and ZeroConcAdded turns it back into "0" when the cell is checked.
        Dim UB As Integer = UBound(Conc2D)
        For i As Integer = 0 To UB
            Dim strTP As String = Conc2D(i, 2)
            If strTP = ValTP.f OrElse strTP = ValTP.n Then
                Dim strVal As String = Conc2D(i, 3)
                Dim dblVal As Double = Val(strVal)
                If strVal = "0" Or IsLEZero(dblVal) Then
                    Conc2D(i, 3) = "" 'ZeroConc
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reverses RemoveZeroConc for one cell: a blank value with type ValTP.f or ValTP.n becomes
    ''' "0", and any other input comes back unchanged.
    ''' </summary>
    Public Function ZeroConcAdded(ByVal strTP As String, ByVal strVal As String) As String
        If strTP = ValTP.f Or strTP = ValTP.n Then
            If strVal = "" Then strVal = "0"
        End If
        Return strVal
    End Function

    ''' <summary>
    ''' Checks one column of a string table for blank and repeated names and reports only the first
    ''' problem. A single-row table with a blank name succeeds as having no names. Otherwise a blank
    ''' name gives Msg 729 at its row. Each name also goes to GetArrayIdx with start row + 1, and a
    ''' result above the current row counts as a repeat, reported with Msg 864 under the column
    ''' header.
    ''' </summary>
    Public Sub Grid_CheckNames(ByRef Grd As System.Windows.Forms.DataGridView, ByVal Arr2D(,) As String, ByVal ColIdx As Integer, ByRef Success As Boolean)
        Success = False
        Dim row As Integer, idx As Integer
        Dim Err1 As String
        If UBound(Arr2D) = 0 And Trim(Arr2D(0, ColIdx)) = "" Then 'leave it if empty
        Else
            For row = 0 To UBound(Arr2D)
                ' Trim makes names made only of spaces count as blank.
                If Trim(Arr2D(row, ColIdx)) = "" Then
                    idx = row : Err1 = Msg(729, -1)
                    GoTo Err
                End If
                idx = GetArrayIdx(row + 1, Arr2D(row, ColIdx), Arr2D, ColIdx)
                If idx > row Then
                    Err1 = Grd.Columns(ColIdx).HeaderText + " '" + Arr2D(row, ColIdx) + "':" + vbCrLf
                    Err1 += Msg(864, -1)
                    GoTo Err
                End If
            Next row
        End If
        Success = True 'if equals, success==true
        Exit Sub
' Error exit: shows Err1 through ShowError, selects the cell at idx, scrolls the current cell into
' view and returns focus to the grid, with Success left False. For a repeat, idx is the later row
' GetArrayIdx returned, not the row being checked.
Err:
        ShowError(Err1, "")
        Grd.Rows(idx).Cells(ColIdx).Selected = True
        If Grd.CurrentCell IsNot Nothing Then Grd.FirstDisplayedCell = Grd.CurrentCell
        Grd.Focus()
    End Sub

    '''''''''''''''''VARIABLES''''''''''''''''''
    Public Sub Grid_Stop()
        ' Clears the shared grid-edit state: variable type, edit flag, row and column, SQL text,
        ' and Grid2D. Grid2D becomes a new 1 by 1 array, so Grid2D(0, 0) exists rather than
        ' Nothing.
        PAR.VarTP = ""
        GridEdit = False
        GridRow = 0 : GridCol = 0
        GridSQL = ""
        Grid2D = New String(0, 0) {}
    End Sub

    ''' <summary>
    ''' Reallocates Var2D to one row per grid row, keeping its existing number of columns, then
    ''' fills it from the grid; the old contents are dropped. Example: 3 grid rows and an incoming
    ''' Var2D sized (0, 5) give (2, 5).
    ''' </summary>
    Public Sub UpdateVarArray(ByVal Grd As System.Windows.Forms.DataGridView, ByRef Var2D(,) As String)
        'ALWAYS necessaryly for the first time copying the data into the array, although not needed to use but admitted to reserve for future
        Dim n As Integer = UBound(Var2D, 2)
        ' An empty grid still gets a single row, so index 0 exists.
        If Grd.Rows.Count = 0 Then
            Var2D = New String(0, n) {}
        Else
            Var2D = New String(Grd.Rows.Count - 1, n) {}
        End If
        ' The new array holds Nothing. Concatenating with "" and trimming leaves an empty string
        ' at (0, 0), so that cell reads as a string even with no grid rows.
        Var2D(0, 0) = (Var2D(0, 0) & "").Trim 'To avoid "error 9" when user types into the first column of the first (empty) row
        'Can't add a line to Grd.Rows(-1).cells(0).value() 
        For i As Integer = 0 To Grd.Rows.Count - 1
            UpdateVarRow(i, Grd, Var2D)
        Next
    End Sub

    ''' <summary>
    ''' Copies the first six cells of grid row i into Var2D row i as text, so the grid needs at
    ''' least six columns and Var2D a second bound of at least 5. EditedFormattedValue gives the
    ''' text of a cell still in edit mode, and &amp; "" turns a Nothing result into an empty string.
    ''' </summary>
    Public Sub UpdateVarRow(ByVal i As Integer, ByVal Grd As System.Windows.Forms.DataGridView, ByRef Var2D(,) As String)
        'ALWAYS necessaryly perfect for adding variables but may have mistakes when used like other occasions
        With Grd.Rows(i) 'Value is Error: "Type(Object) has no value"
            Var2D(i, 0) = CStr(.Cells(0).EditedFormattedValue) & ""
            Var2D(i, 1) = CStr(.Cells(1).EditedFormattedValue) & ""
            Var2D(i, 2) = CStr(.Cells(2).EditedFormattedValue) & ""
            Var2D(i, 3) = CStr(.Cells(3).EditedFormattedValue) & ""
            Var2D(i, 4) = CStr(.Cells(4).EditedFormattedValue) & ""
            Var2D(i, 5) = CStr(.Cells(5).EditedFormattedValue) & ""
        End With
    End Sub

    ''' <summary>
    ''' Moves row GridPos of a string table into slot VarPos of TypV. ID, description and type go in
    ''' as text, the value through Val, the error through GetErrVal for the type just stored, and
    ''' column 5 through GetVarPos("UDE") into PrepUDE. An exception stops the copy at the failing
    ''' field; fields already set keep their new values and the caller gets no signal.
    ''' </summary>
    Public Sub UseVarArray(ByVal GridPos As Integer, ByVal Var2D(,) As String, ByVal VarPos As Integer, ByRef TypV As TypeV, ByRef PrepUDE As Integer)
        Dim VarIdx As Integer = GridPos 'position in array
        Dim VarNo As Integer = VarPos 'position in data structure
        Try
            TypV.ID(VarNo) = Var2D(VarIdx, 0)
            TypV.Desc(VarNo) = Var2D(VarIdx, 1)
            TypV.Tp(VarNo) = Var2D(VarIdx, 2)
            TypV.InV(VarNo) = Val(Var2D(VarIdx, 3))
            TypV.MErr(VarNo) = GetErrVal(TypV.Tp(VarNo), Var2D(VarIdx, 4))
            PrepUDE = GetVarPos("UDE", Var2D(VarIdx, 5), "")
        Catch ex As Exception
            Dim ExMessage As String = ex.Message
        End Try
    End Sub

    'Modifyed form of IsGridCellOK, only sticking on bringing the grid values
    Public Sub GridValuesTaken(ByRef Grd As ClsDataGridView, ByVal VarTP As String, ByVal RowIdx As Integer, ByVal ColIdx As Integer, ByVal VarIdx As Integer, ByVal strVal As String, ByVal ShowError As Boolean, ByRef Mess As String, ByRef blnExitSub As Boolean)
        Dim intVal As Integer 'used for returning extracted values or absolute integer position in array
        Dim dblValD As Double 'used for checking input double values
        Dim strVarChar As String = "" 'used for shaping the message
        Mess = ""
        blnExitSub = False
        'The content is very much the same as the original IsGridCellOK, only code is shortened and 2 changes are made for the neng-storage-function to give the correct results
        Select Case VarTP
            Case "COMP"
                Select Case ColIdx
                    Case 0
                        ' A fresh ID is drawn only when the typed one is rejected.
                        If Not IsVarIdOK(Grd, BDT.C.ID, strVal, Mess) Then
                            Dim NewID As String = GetVarID("C", 0, VarIdx) 'sets a new random ID
                            BDT.C.ID(VarIdx) = NewID
                        Else
                            BDT.C.ID(VarIdx) = strVal
                        End If
                        If Not ShowError Then BDT.C.ID(VarIdx) = strVal
                    Case 1
                        BDT.C.Desc(VarIdx) = strVal
                    Case 2
                        BDT.C.DtbID(VarIdx) = strVal
                End Select
            Case "REAC"
                Select Case ColIdx
                    Case 0
                        If Not IsVarIdOK(Grd, BDT.Reac.ID, strVal, Mess) Then
                            Dim NewID As String = GetVarID("R", VarIdx, 0)
                            BDT.Reac.ID(VarIdx) = NewID
                        Else
                            BDT.Reac.ID(VarIdx) = strVal
                        End If
                        If Not ShowError Then BDT.Reac.ID(VarIdx) = strVal
                    Case 1
                        BDT.Reac.Desc(VarIdx) = strVal
                End Select
            Case "FUNC"
                Select Case ColIdx
                    Case 0
                        If Not IsVarIdOK(Grd, BDT.F.ID, strVal, Mess) Then
                            Dim NewID As String = GetVarID("F", VarIdx, 0)
                            BDT.F.ID(VarIdx) = NewID
                        Else
                            BDT.F.ID(VarIdx) = strVal
                        End If
                        If Not ShowError Then BDT.F.ID(VarIdx) = strVal
                    Case 1
                        BDT.F.Desc(VarIdx) = strVal
                    Case 2
                        BDT.F.Coef(VarIdx, 0) = Val(strVal)
                End Select
            Case "S"
                strVarChar = GetVarTypeDesc(PAR.VarTP, VarIdx) + ": " + vbCrLf + vbCrLf
                Select Case ColIdx
                    Case 0
                        If Not IsVarIdOK(Grd, BDT.Strm.ID, strVal, Mess) Then
                            Dim NewID As String = GetVarID(VarTP, VarIdx, 0)
                            BDT.Strm.ID(VarIdx) = NewID
                        Else
                            BDT.Strm.ID(VarIdx) = strVal
                        End If
                        If Not ShowError Then BDT.Strm.ID(VarIdx) = strVal
                    Case 1
                        BDT.Strm.Desc(VarIdx) = strVal
                    Case 2
                        If IsVarTpOK(Grd, strVal, Mess) Or Not ShowError Then BDT.Strm.Tp(VarIdx) = strVal
                    Case 3
                        ' No clearing step follows this value check, so a zero for the ValTP.n
                        ' type stays rejected for streams here.
                        If IsVarValOK(Grd, BDT.Strm.Tp(VarIdx), strVal, Mess) Or Not ShowError Then BDT.Strm.InV(VarIdx) = Val(strVal)
                    Case 4
                        If IsVarErrOK(Grd, BDT.Strm.Tp(VarIdx), strVal, Mess) Or Not ShowError Then BDT.Strm.MErr(VarIdx) = GetErrVal(BDT.Strm.Tp(VarIdx), strVal)
                End Select
            Case "C"
                'second change after copying from IsGridCellOK, here the conversion experimentaly gives too much unnecessary entries
                ' - no exit if BDT.C.ID='0'
                If PAR.VarIdx <> BDT.MS(PAR.VarIdx) Then blnExitSub = True : Exit Sub
                VarIdx = PAR.VarIdx
                Dim RowInside As Integer = RowIdx + 1 'For: streams and conc-aux-...
                Select Case ColIdx
                    Case 0
                    Case 1
                    Case 2
                        If IsVarTpOK(Grd, strVal, Mess) Or Not ShowError Then BDT.C.Tp(VarIdx, RowInside) = strVal
                    Case 3
                        strVal = ZeroConcAdded(BDT.C.Tp(VarIdx, RowInside), strVal)
                        If IsVarValOK(Grd, BDT.C.Tp(VarIdx, RowInside), strVal, Mess) Or Not ShowError Then BDT.C.InV(VarIdx, RowInside) = Val(strVal)
                    Case 4
                        If IsVarErrOK(Grd, BDT.C.Tp(VarIdx, RowInside), strVal, Mess) Or Not ShowError Then BDT.C.MErr(VarIdx, RowInside) = GetErrVal(BDT.C.Tp(VarIdx, RowInside), strVal)
                End Select
            Case "PIPE"
                Mess += Msg(3, -1) + Grd.Columns(ColIdx).HeaderText + "' !"
                Select Case ColIdx
                    Case 0 'Length:
                        ' Pipe length and diameter both reject text for which IsLEZero is true,
                        ' appending Msg 7 and 8 after the prefix.
                        If Not IsAppDbl(strVal, dblValD) OrElse IsLEZero(dblValD) Then
                            Mess += vbCrLf + vbCrLf + Msg(7, -1) + " " + Msg(8, -1) + "." 'starts spreadsheet style evaluating
                        Else
                            Mess = ""
                            BDT.LPipe(VarIdx) = Val(strVal)
                        End If
                        If Not ShowError Then BDT.LPipe(VarIdx) = Val(strVal)
                    Case 1 'diameter
                        If Not IsAppDbl(strVal, dblValD) OrElse IsLEZero(dblValD) Then
                            Mess += vbCrLf + vbCrLf + Msg(7, -1) + " " + Msg(8, -1) + "."
                        Else
                            Mess = ""
                            BDT.DPipe(VarIdx) = Val(strVal)
                        End If
                        If Not ShowError Then BDT.DPipe(VarIdx) = Val(strVal)
                    Case 2
                        intVal = GetVarPos("EPS", strVal, "")
                        If intVal > 0 Or Not ShowError Then 'can not correct rightly to original values
                            Mess = ""
                            BDT.EpsPipe(VarIdx) = intVal 'conversion
                        End If
                    Case 3
                        intVal = GetVarPos("T", strVal, "")
                        If intVal > 0 Or Not ShowError Then 'can not correct rightly to original values
                            Mess = ""
                            BDT.T1Pipe(VarIdx) = intVal 'conversion
                        End If
                    Case 4
                        intVal = GetVarPos("T", strVal, "")
                        If intVal > 0 Or Not ShowError Then 'can not correct rightly to original values
                            Mess = ""
                            BDT.T2Pipe(VarIdx) = intVal 'conversion
                        End If
                End Select
            Case "PUMP" 'always start with the second column, and '.Columns(0)=first'
                Mess += Msg(3, -1) + Grd.Columns(ColIdx).HeaderText + "' !"
                VarIdx = PAR.VarIdx
                Select Case ColIdx
                    Case 0 'Number of points on Q-H
                        If IsAppInt(strVal, intVal) AndAlso Not intVal < 0 Then
                            Mess = "" : BDT.NPump(VarIdx) = intVal
                        End If
                        If Not ShowError Then BDT.NPump(VarIdx) = intVal
                    Case Else 'q1,h1,...
                        If Not IsAppDbl(strVal, dblValD) Then
                            Mess += vbCrLf + vbCrLf + Msg(7, -1) + "."
                        Else
                            Mess = ""
                            BDT.PPump(VarIdx, ColIdx - 1) = dblValD
                        End If
                        If Not ShowError Then
                            BDT.PPump(VarIdx, ColIdx - 1) = dblValD
                        End If
                End Select
            Case "T"
                '3rd change after copying, sticking empty values in RBDT.txt FOR BDT.PrepT
                Select Case ColIdx
                    Case 0
                        If Not IsVarIdOK(Grd, BDT.T.ID, strVal, Mess) Then
                            Dim NewID As String = GetVarID(VarTP, VarIdx, 0)
                            SetVarID(VarTP, VarIdx, 0, NewID)
                        Else
                            BDT.T.ID(VarIdx) = strVal
                        End If
                        If Not ShowError Then BDT.T.ID(VarIdx) = strVal
                    Case 1
                        BDT.T.Desc(VarIdx) = strVal
                    Case 2
                        If IsVarTpOK(Grd, strVal, Mess) Or Not ShowError Then BDT.T.Tp(VarIdx) = strVal
                    Case 3
                        If IsVarValOK(Grd, BDT.T.Tp(VarIdx), strVal, Mess) Or Not ShowError Then BDT.T.InV(VarIdx) = Val(strVal)
                    Case 4
                        If IsVarErrOK(Grd, BDT.T.Tp(VarIdx), strVal, Mess) Or Not ShowError Then BDT.T.MErr(VarIdx) = GetErrVal(BDT.T.Tp(VarIdx), strVal)
                    Case 5 'could be modified, restrict value taking just when it has value; important for BDT.txt modification
                        ' The UDE reference is set to 0 first and looked up only when the cell is
                        ' not blank, so clearing the cell stores 0.
                        BDT.PrepT(VarIdx).UDE = 0
                        If strVal <> "" Then BDT.PrepT(VarIdx).UDE = GetVarPos("UDE", strVal, "")
                End Select
            Case "P"
                Select Case ColIdx
                    Case 0
                        If Not IsVarIdOK(Grd, BDT.P.ID, strVal, Mess) Then
                            Dim NewID As String = GetVarID(VarTP, VarIdx, 0)
                            SetVarID(VarTP, VarIdx, 0, NewID)
                        Else
                            BDT.P.ID(VarIdx) = strVal
                        End If
                        If Not ShowError Then BDT.P.ID(VarIdx) = strVal
                    Case 1
                        BDT.P.Desc(VarIdx) = strVal
                    Case 2
                        If IsVarTpOK(Grd, strVal, Mess) Or Not ShowError Then BDT.P.Tp(VarIdx) = strVal
                    Case 3
                        If IsVarValOK(Grd, BDT.P.Tp(VarIdx), strVal, Mess) Or Not ShowError Then BDT.P.InV(VarIdx) = Val(strVal)
                    Case 4
                        If IsVarErrOK(Grd, BDT.P.Tp(VarIdx), strVal, Mess) Or Not ShowError Then BDT.P.MErr(VarIdx) = GetErrVal(BDT.P.Tp(VarIdx), strVal)
                    Case 5
                        BDT.PrepP(VarIdx).UDE = 0
                        If strVal <> "" Then BDT.PrepP(VarIdx).UDE = GetVarPos("UDE", strVal, "")
                End Select
            Case "X"
                Select Case ColIdx
                    Case 0
                        If Not IsVarIdOK(Grd, BDT.X.ID, strVal, Mess) Then
                            Dim NewID As String = GetVarID(VarTP, VarIdx, 0)
                            SetVarID(VarTP, VarIdx, 0, NewID)
                        Else
                            BDT.X.ID(VarIdx) = strVal
                        End If
                        If Not ShowError Then BDT.X.ID(VarIdx) = strVal
                    Case 1
                        BDT.X.Desc(VarIdx) = strVal
                    Case 2
                        If IsVarTpOK(Grd, strVal, Mess) Or Not ShowError Then BDT.X.Tp(VarIdx) = strVal
                    Case 3
                        If IsVarValOK(Grd, BDT.X.Tp(VarIdx), strVal, Mess) Or Not ShowError Then BDT.X.InV(VarIdx) = Val(strVal)
                    Case 4
                        If IsVarErrOK(Grd, BDT.X.Tp(VarIdx), strVal, Mess) Or Not ShowError Then BDT.X.MErr(VarIdx) = GetErrVal(BDT.X.Tp(VarIdx), strVal)
                    Case 5
                        BDT.PrepX(VarIdx).UDE = 0
                        If strVal <> "" Then BDT.PrepX(VarIdx).UDE = GetVarPos("UDE", strVal, "")
                End Select
            Case "EPS"
                Select Case ColIdx
                    Case 0
                        If Not IsVarIdOK(Grd, BDT.Eps.ID, strVal, Mess) Then
                            Dim NewID As String = GetVarID(VarTP, VarIdx, 0)
                            SetVarID(VarTP, VarIdx, 0, NewID)
                        Else
                            BDT.Eps.ID(VarIdx) = strVal
                        End If
                        If Not ShowError Then BDT.Eps.ID(VarIdx) = strVal
                    Case 1
                        BDT.Eps.Desc(VarIdx) = strVal
                    Case 2
                        If IsVarTpOK(Grd, strVal, Mess) Or Not ShowError Then BDT.Eps.Tp(VarIdx) = strVal
                    Case 3
                        If IsVarValOK(Grd, BDT.Eps.Tp(VarIdx), strVal, Mess) Or Not ShowError Then BDT.Eps.InV(VarIdx) = Val(strVal)
                    Case 4
                        If IsVarErrOK(Grd, BDT.Eps.Tp(VarIdx), strVal, Mess) Or Not ShowError Then BDT.Eps.MErr(VarIdx) = GetErrVal(BDT.Eps.Tp(VarIdx), strVal)
                    Case 5
                        BDT.PrepEps(VarIdx).UDE = 0
                        If strVal <> "" Then BDT.PrepEps(VarIdx).UDE = GetVarPos("UDE", strVal, "")
                End Select
            Case "V"
                Select Case ColIdx
                    Case 0
                        If Not IsVarIdOK(Grd, BDT.A.ID, strVal, Mess) Then
                            Dim NewID As String = GetVarID(VarTP, VarIdx, 0)
                            SetVarID(VarTP, VarIdx, 0, NewID)
                        Else
                            BDT.A.ID(VarIdx) = strVal
                        End If
                        If Not ShowError Then BDT.A.ID(VarIdx) = strVal
                    Case 1
                        BDT.A.Desc(VarIdx) = strVal
                    Case 2
                        If IsVarTpOK(Grd, strVal, Mess) Or Not ShowError Then BDT.A.Tp(VarIdx) = strVal
                    Case 3
                        If IsVarValOK(Grd, BDT.A.Tp(VarIdx), strVal, Mess) Or Not ShowError Then BDT.A.InV(VarIdx) = Val(strVal)
                    Case 4
                        If IsVarErrOK(Grd, BDT.A.Tp(VarIdx), strVal, Mess) Or Not ShowError Then BDT.A.MErr(VarIdx) = GetErrVal(BDT.A.Tp(VarIdx), strVal)
                    Case 5
                        BDT.PrepAux(VarIdx).UDE = 0
                        If strVal <> "" Then BDT.PrepAux(VarIdx).UDE = GetVarPos("UDE", strVal, "")
                End Select
        End Select
    End Sub

    'New modifications for ClsDataGridView
    Public Sub ResizeWiqGrid(ByRef Grd As ClsDataGridView, ByRef MaxLen() As Integer)
        'sets datagridview column sizes to match values' maximal text lengths in characters
        ' - W = Grd.Width
        ' - T = O + = Width of a text with length 1
        ' - R = O + Lx + M + M or
        ' -     O + Lx +M; V = V + R  = Width of a column with header heading H(i) and the longest matching value.
        ' - Ox/O = Offset
        ' - Lx = Length of the longest vallue
        ' - M = Width of a blank
        ' W = O + Sum(V(i);i=0 To nC-1)) = Width needed to display all columns
        ' W > Sum(V(i);i=0 To nC-1) = Some padding need to be set
        ' W - Sum(V(i);i=0 To nC-1) = Padding needed to be devided
        ' W - O - Sum(V(i);i=0 To nC-1) = Formatting Frame, where every column could be located
        ' R(0) = V(0) + R(i) + .. + R(n-1) or R(i) = W/nC;
        Dim nC As Integer = Grd.Columns.Count - 1
        ' Sizes the columns of a ClsDataGridView in proportion to MaxLen. FaktorMax is the usable
        ' width divided by maxT, and each column gets FaktorMax times its MaxLen entry, but at
        ' least its MinimumWidth. Columns whose entry is 0 are hidden, and every column gets a
        ' fixed header from sHeaders and becomes read-only. MaxLen and sHeaders need an entry for
        ' every column, so at most eight columns fit.
        Dim FaktorMax As Single
        Dim maxW As Integer = Grd.Width 'iow form.clientsize.width
        ' Seventeen pixels are kept back when IsScrollbarVisible finds a visible vertical bar.
        If IsScrollbarVisible(Grd) Then maxW = Grd.Width - 17
        Dim maxT As Integer = GetVectSum(0, MaxLen, 0) 'The current empty spaces counting
        If Grd.RowHeadersVisible Then 'RowHeaderWidth 40 or 38
            ' Another 38 pixels are kept for row headers. Example: width 600, no scroll bar, row
            ' headers shown and maxT 56 give (600 - 38) / 56 ≈ 10.04, so a MaxLen of 12 yields
            ' CInt(120.4) = 120 pixels.
            FaktorMax = (maxW - 38) / maxT 'could be migrated using DataGrid2.Width for maxW...
            '...but bettrr thing is the "form.clientsize.width" because of scrollbar
        Else
            FaktorMax = (maxW) / maxT
        End If
        ' Headers are placed by position: column i gets sHeaders(i).
        Dim sHeaders() As String = {Msg(121, -1), Msg(184, -1), Msg(124, -1), Msg(1626, -1), Msg(205, -1), "MaxDif", "NewVal", "Dif"}
        For i As Integer = 0 To nC
            Grd.Columns(i).Width = Math.Max(Grd.Columns(i).MinimumWidth, CInt(FaktorMax * MaxLen(i)))
            Grd.Columns(i).HeaderText = sHeaders(i)
            Grd.Columns(i).Visible = MaxLen(i) > 0
        Next
        Dim headerStyle As New DataGridViewCellStyle()
        headerStyle.Font = New Font("Verdana", 10, FontStyle.Bold)
        For i As Integer = 0 To nC
            Grd.Columns(i).ReadOnly = True
        Next
    End Sub

    ''' <summary>
    ''' Searches the grid's child controls for a VScrollBar and returns True when one is visible;
    ''' horizontal bars are not checked.
    ''' </summary>
    Public Function IsScrollbarVisible(ByVal grd As DataGridView) As Boolean
        Dim isVisible As Boolean = False
        For Each item As ScrollBar In grd.Controls.OfType(Of VScrollBar)()
            If item.Visible Then
                isVisible = True
                Exit For
            End If
        Next
        Return isVisible
    End Function

End Module
End Namespace
