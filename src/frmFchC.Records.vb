' Manages editing and saving for a form with a master grid (Grid, part 0), a detail grid (Grid2,
' part 1) and further field groups (parts 3 to 6), each part chosen by an integer. SetEnabled
' colours the active part's fields. IsRecordOK validates required and numeric fields, and
' IsRecordSame with IsRecordNew decides whether anything changed and whether a name belongs to
' another row. The add and update routines write through SaveRecNew or SaveRecOld against
' RFCH.ACCDB, then refill the grids and reselect the row by name. Detail changes end in UpdateMW,
' which saves the lblSumaVal value into the master record; shared state lives in form fields such
' as L_RowIdx, L_Array and L_Part.
Imports System.Data.OleDb

Namespace Torlafen.Net
Partial Public Class frmFchC
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Paints every editable field and grid cell of all parts with L_PasiveColor, then repaints
    ''' only the fields of intPart with L_ActiveColor, so at most one part looks editable. The reset
    ''' loops take their bounds from the Label arrays, so each Label array must have the same upper
    ''' bound as the Text array it is paired with. Ends by calling SetButtons.
    ''' </summary>
    Sub SetEnabled(ByVal intPart As Integer)
        Dim i As Integer
        Dim Row As DataGridViewRow

        For i = 0 To Grid.Rows.Count - 1
            Row = Grid.Rows(i)
            ' Columns 1, 2, 4 and 5 are the editable Grid columns; GetGridArray copies the same
            ' four.
            Row.Cells(1).Style.BackColor = L_PasiveColor
            Row.Cells(2).Style.BackColor = L_PasiveColor
            Row.Cells(4).Style.BackColor = L_PasiveColor
            Row.Cells(5).Style.BackColor = L_PasiveColor
            Row = Nothing
        Next

        For i = 0 To Grid2.Rows.Count - 1
            Row = Grid2.Rows(i)
            Row.Cells(1).Style.BackColor = L_PasiveColor
            Row.Cells(2).Style.BackColor = L_PasiveColor
            Row = Nothing
        Next

        For i = 0 To Label1.GetUpperBound(0)
            Text1(i).BackColor = L_PasiveColor
        Next

        For i = 0 To Label3.GetUpperBound(0)
            Text3(i).BackColor = L_PasiveColor
        Next

        For i = 0 To Label4.GetUpperBound(0)
            Text4(i).BackColor = L_PasiveColor
        Next

        Text51.BackColor = L_PasiveColor
        TextA51.BackColor = L_PasiveColor
        TextB51.BackColor = L_PasiveColor

        For i = 0 To Label6.GetUpperBound(0)
            Text6(i).BackColor = L_PasiveColor
        Next

        Select Case intPart

            Case 0

                ' Part 0 owns Text1(0) to Text1(5), and part 1 owns Text1(6) to Text1(8).
                For i = 0 To 5
                    Text1(i).BackColor = L_ActiveColor
                Next

                For i = 0 To Grid.Rows.Count - 1
                    Row = Grid.Rows(i)
                    Row.Cells(1).Style.BackColor = L_ActiveColor
                    Row.Cells(2).Style.BackColor = L_ActiveColor
                    Row.Cells(4).Style.BackColor = L_ActiveColor
                    Row.Cells(5).Style.BackColor = L_ActiveColor
                    Row = Nothing
                Next

            Case 1

                For i = 6 To 8
                    Text1(i).BackColor = L_ActiveColor
                Next

                For i = 0 To Grid2.Rows.Count - 1
                    Row = Grid2.Rows(i)
                    Row.Cells(1).Style.BackColor = L_ActiveColor
                    Row.Cells(2).Style.BackColor = L_ActiveColor
                    Row = Nothing
                Next

            Case 2

                ' Part 2 has no fields of its own; it only beeps and leaves everything passive.
                ErrBeep()

            Case 3

                For i = 0 To Text3.GetUpperBound(0)
                    Text3(i).BackColor = L_ActiveColor
                Next

            Case 4

                For i = 0 To Text4.GetUpperBound(0)
                    Text4(i).BackColor = L_ActiveColor
                Next

            Case 5

                ' Text51 is always editable in part 5, while the A and B inputs follow their
                ' option buttons and focus moves to the checked one. If neither option is checked,
                ' both stay passive and focus does not move.
                Label50.Enabled = True
                Text51.Enabled = True
                Text51.BackColor = L_ActiveColor

                lblUnitsA5.Enabled = optCalculateA5.Checked
                LabelA50.Enabled = optCalculateA5.Checked
                TextA51.Enabled = optCalculateA5.Checked
                CommandA52.Enabled = optCalculateA5.Checked

                lblUnitsB5.Enabled = optCalculateB5.Checked
                LabelB50.Enabled = optCalculateB5.Checked
                TextB51.Enabled = optCalculateB5.Checked
                CommandB52.Enabled = optCalculateB5.Checked

                If optCalculateA5.Checked Then
                    TextA51.BackColor = L_ActiveColor
                    TextB51.BackColor = L_PasiveColor
                    TextA51.Focus()
                ElseIf optCalculateB5.Checked Then
                    TextA51.BackColor = L_PasiveColor
                    TextB51.BackColor = L_ActiveColor
                    TextB51.Focus()
                End If

            Case 6

                For i = 0 To Text6.GetUpperBound(0)
                    Text6(i).BackColor = L_ActiveColor
                Next

        End Select

        ' Combo14 copies Text1(4)'s colour, so it turns active and passive together with part 0.
        Combo14.BackColor = Text1(4).BackColor

        SetButtons()
    End Sub

    ''' <summary>
    ''' Resets only the part 0 inputs; ClearTexts2 handles Text1(6) to Text1(8).
    ''' </summary>
    Sub ClearTexts()
        Text1(0).Text = ""
        Text1(1).Text = ""
        Text1(2).Text = ""
        Text1(3).Text = CStr(0)
        Text1(4).Text = Msg(1844, 0)
        Text1(5).Text = CStr(0)
    End Sub

    Sub ClearTexts2()

        Text1(6).Text = ""
        Text1(7).Text = ""
        Text1(8).Text = CStr(0)

    End Sub

    Sub ClearTexts3()

        Text3(0).Text = ""
        Text3(1).Text = ""
        Text3(2).Text = ""
        Text3(3).Text = ""
        Text3(4).Text = ""

    End Sub

    Sub ClearTexts4()

        Text4(0).Text = ""
        Text4(1).Text = ""
        Text4(2).Text = ""
        Text4(3).Text = ""

    End Sub

    Sub ClearTexts5()

        Text51.Text = ""

    End Sub

    Sub ClearTexts6()

        Text6(0).Text = ""
        Text6(1).Text = ""
        Text6(2).Text = ""
        Text6(3).Text = ""

    End Sub

    Sub ClearLabels2()

        lblSumaVal.Text = ""

    End Sub

    Sub ShowLabels2(ByVal blnShow As Boolean)

        lblSuma.Visible = blnShow
        lblSumaVal.Visible = blnShow

    End Sub

    ''' <summary>
    ''' Checks the fields of intPart in two passes: required fields through GetMissing_Txt, then
    ''' numeric bounds through GetBadNum_Txt. Only the first problem is reported. The message is
    ''' Msg(3, -1) plus the field's label and "' !", focus goes to that field, and the function
    ''' returns False. It returns True when both passes find nothing.
    ''' </summary>
    Function IsRecordOK(ByVal intPart As Integer) As Boolean
        Dim i As Integer
        Dim intIdx As Integer
        Dim blnEmpty As Boolean
        Dim blnBadNum As Boolean

        ' Zero-length arrays (upper bound -1), so for part 2, which fills neither, both loops are
        ' skipped and the function returns True after beeping.
        Dim vntMissing(-1) As String
        Dim vntBadNum(-1) As String

        ' The error title defaults to the part's Title caption, and strError starts from Msg(3,
        ' -1) with the field's label appended later.
        Dim strPartTitle As String = Title(intPart).Text
        Dim strError As String = Msg(3, -1)

        Select Case intPart

            Case 0

                ' For part 0 the title names the record: with Text1(1) holding abc it becomes
                ' Msg(445) followed by :  'abc'.
                If Trim(Text1(1).Text) <> "" Then strPartTitle = Msg(445, -1) & ":  '" & Text1(1).Text & "'"

                ' Only Text1(1) and Text1(3) are required for part 0. The returned strings are
                ' used as control indexes, converted back with Val below.
                vntMissing = GetMissing_Txt(Text1, New Integer() {1, 3}, blnEmpty)

            Case 1

                vntMissing = GetMissing_Txt(Text1, New Integer() {7, 8}, blnEmpty)

            Case 2

                ErrBeep()

            Case 3

                vntMissing = GetMissing_Txt(Text3, New Integer() {0, 1, 2, 3, 4}, blnEmpty)

            Case 4

                vntMissing = GetMissing_Txt(Text4, New Integer() {0, 1, 2, 3}, blnEmpty)

            Case 5

                ' Parts 5 and 6 have no required-field check: a one-element array with blnEmpty
                ' False lets the loop run once and do nothing.
                ReDim vntMissing(0)
                blnEmpty = False

            Case 6

                ReDim vntMissing(0)
                blnEmpty = False

        End Select

        ' blnEmpty is one flag for the whole array, so when it is set the first element is
        ' reported and the function returns at once.
        For i = 0 To UBound(vntMissing)
            If blnEmpty Then
                intIdx = CInt(Val(vntMissing(i)))
                Select Case intPart
                    Case 0
                        strError = strError & Label1(intIdx).Text & "' !"
                        ShowError(strError, strPartTitle)
                        Text1(intIdx).Focus()
                    Case 1
                        strError = strError & Label1(intIdx).Text & "' !"
                        ShowError(strError, strPartTitle)
                        Text1(intIdx).Focus()
                    Case 2
                        ErrBeep()
                    Case 3
                        strError = strError & Label3(intIdx).Text & "' !"
                        ShowError(strError, strPartTitle)
                        Text3(intIdx).Focus()
                    Case 4
                        strError = strError & Label4(intIdx).Text & "' !"
                        ShowError(strError, strPartTitle)
                        Text4(intIdx).Focus()
                    Case 5
                        strError = strError & Label50.Text & "' !"
                        ShowError(strError, strPartTitle)
                        Text4(intIdx).Focus()
                    Case 6
                        strError = strError & Label6(intIdx).Text & "' !"
                        ShowError(strError, strPartTitle)
                        Text6(intIdx).Focus()
                End Select
                Return False
            End If
        Next i

        Select Case intPart

            Case 0

                ' Part 0 skips the numeric check in the same way.
                ReDim vntBadNum(0)
                vntBadNum(0) = ""
                blnBadNum = False

            Case 1

                ' Lower and upper bounds are parallel arrays matching the index list; here
                ' Text1(8) is checked against 0 and 100.
                vntBadNum = GetBadNum_Txt(Text1, New Integer() {8}, New Object() {0}, New Object() {100}, blnBadNum)

            Case 2

                ErrBeep()

            Case 3

                vntBadNum = GetBadNum_Txt(Text3, New Integer() {0, 1, 2, 3, 4}, New Object() {"", "", "", "", ""}, New Object() {"", "", "", "", ""}, blnBadNum)

            Case 4

                ' Each index pairs with the bounds at the same position: Text4(0) with 0 to 5000,
                ' Text4(1) with 0 to 100, and Text4(2) and Text4(3) with 0 to 10.
                vntBadNum = GetBadNum_Txt(Text4, New Integer() {0, 1, 2, 3}, New Object() {0, 0, 0, 0}, New Object() {5000, 100, 10, 10}, blnBadNum)

            Case 5

                ' Text51 is wrapped in a one-element array so the same helper can check it, at
                ' index 0, with bounds of minus and plus 100000000.
                vntBadNum = GetBadNum_Txt(New TextBox() {Text51}, New Integer() {0}, New Object() {-100000000}, New Object() {100000000}, blnBadNum)

            Case 6

                ' Text6(0) is bounded by 0 and 20, and Text6(1) to Text6(3) by 0 and 1000.
                vntBadNum = GetBadNum_Txt(Text6, New Integer() {0, 1, 2, 3}, New Object() {0, 0, 0, 0}, New Object() {20, 1000, 1000, 1000}, blnBadNum)

        End Select

        ' The numeric pass reports the first out-of-range field the same way as the missing-field
        ' pass.
        For i = 0 To UBound(vntBadNum)
            If blnBadNum Then
                intIdx = CInt(Val(vntBadNum(i)))
                Select Case intPart
                    Case 0
                        strError = strError & Label1(intIdx).Text & "' !"
                        ShowError(strError, strPartTitle)
                        Text1(intIdx).Focus()
                    Case 1
                        strError = strError & Label1(intIdx).Text & "' !"
                        ShowError(strError, strPartTitle)
                        Text1(intIdx).Focus()
                    Case 2
                        ErrBeep()
                    Case 3
                        strError = strError & Label3(intIdx).Text & "' !"
                        ShowError(strError, strPartTitle)
                        Text3(intIdx).Focus()
                    Case 4
                        strError = strError & Label4(intIdx).Text & "' !"
                        ShowError(strError, strPartTitle)
                        Text4(intIdx).Focus()
                    Case 5
                        strError = strError & Label50.Text & "' !"
                        ShowError(strError, strPartTitle)
                        Text51.Focus()
                    Case 6
                        strError = strError & Label6(intIdx).Text & "' !"
                        ShowError(strError, strPartTitle)
                        Text6(intIdx).Focus()
                End Select
                Return False
            End If
        Next i

        Return True

    End Function

    ''' <summary>
    ''' Decides whether the edited values of intPart match the stored ones. GetFullString_Txt joins
    ''' the text boxes into one string and fills NewVals through ByRef. The stored side comes from
    ''' the selected grid row for parts 0 and 1, or from row 0 of the part's L_Array for parts 3 to
    ''' 6. The comparison ignores case, so abc and ABC count as the same. Two blank strings give
    ''' False, so an empty form never counts as unchanged.
    ''' </summary>
    Function IsRecordSame(ByVal intPart As Integer, ByRef NewVals() As String) As Boolean
        Dim blnSame As Boolean
        Dim strOldVals As String = ""
        Dim strNewVals As String = ""
        Dim blnUpdate As Boolean

        Select Case intPart

            Case 0

                ' If IsRecordNew rejects the name, both strings stay empty and NewVals is not
                ' filled. The stored row is read only when blnUpdate reports an existing row; for
                ' a new name strOldVals stays empty, so any non-blank input counts as changed.
                If IsRecordNew(0, blnUpdate) Then

                    strNewVals = GetFullString_Txt(Text1, 1, 5, NewVals, False)
                    If blnUpdate Then strOldVals = GetFullString_Rst(Grid, L_RowIdx, 1, 5, Nothing, False)

                End If

            Case 1

                If IsRecordNew(1, blnUpdate) Then

                    strNewVals = GetFullString_Txt(Text1, 6, 8, NewVals, False)
                    ' Text1(6) to Text1(8) line up with Grid2 columns 0 to 2, while Text1(1) to
                    ' Text1(5) line up with Grid columns 1 to 5.
                    If blnUpdate Then strOldVals = GetFullString_Rst(Grid2, L_RowIdx2, 0, 2, Nothing, False)

                End If

            Case 2

                ErrBeep()

            Case 3

                strNewVals = GetFullString_Txt(Text3, 0, 4, NewVals, False)
                strOldVals = GetFullString_Arr(L_Array3, 0, 0, 4, Nothing, False)

            Case 4

                strNewVals = GetFullString_Txt(Text4, 0, 3, NewVals, False)
                strOldVals = GetFullString_Arr(L_Array4, 0, 0, 3, Nothing, False)

            Case 5

                strNewVals = GetFullString_Txt(New TextBox() {Text51}, 0, 0, NewVals, False)
                strOldVals = GetFullString_Arr(L_Array5, 0, 0, 0, Nothing, False)

            Case 6

                strNewVals = GetFullString_Txt(Text6, 0, 3, NewVals, False)
                strOldVals = GetFullString_Arr(L_Array6, 0, 0, 3, Nothing, False)

        End Select

        If Trim(strNewVals) = "" And Trim(strOldVals) = "" Then
            blnSame = False
        ElseIf UCase(strNewVals) = UCase(strOldVals) Then
            blnSame = True
        End If

        Return blnSame

    End Function

    ''' <summary>
    ''' Copies the counter and name boxes of both parts into L_Counter, L_Name, L_Counter2 and
    ''' L_Name2 on every call, whatever intPart is. For parts 0 and 1 it looks up the typed name in
    ''' L_Array or L_Array2 and checks the grid row at the same index, so those arrays must stay in
    ''' grid row order. It returns True for an unknown name (blnUpdate False) or a matching row
    ''' (blnUpdate True), and False after an error message otherwise. Parts 3 to 6 always return
    ''' True with blnUpdate False.
    ''' </summary>
    Function IsRecordNew(ByVal intPart As Integer, ByRef blnUpdate As Boolean) As Boolean
        Dim intIdx As Integer
        Dim strHeader As String
        Dim strErrMsg As String

        blnUpdate = False

        L_Counter = Text1(0).Text
        L_Name = Text1(1).Text

        L_Counter2 = Text1(6).Text
        L_Name2 = Text1(7).Text

        Select Case intPart

            Case 0

                If Grid.Rows.Count > 0 Then

                    intIdx = GetArrayIdx(0, L_Name, L_Array, 1)

                    ' A negative index means the name is not in the array, so the record is new.
                    If intIdx >= 0 Then

                        If L_Name = Grid.Rows(intIdx).Cells(1).Value.ToString Then

                            blnUpdate = True

                        Else

                            ' Text here is the form's own caption.
                            strHeader = Text

                            strErrMsg = Msg(445, -1) & " '" & L_Name & "' " & Msg(426, -1)
                            strErrMsg = strErrMsg & vbCrLf & Msg(273, -1)

                            ShowError(strErrMsg, strHeader)

                            Return False

                        End If

                    End If

                End If

            Case 1

                If Grid2.Rows.Count > 0 Then

                    intIdx = GetArrayIdx(0, L_Name2, L_Array2, 1)

                    If intIdx >= 0 Then

                        If L_Name2 = Grid2.Rows(intIdx).Cells(1).Value.ToString Then

                            blnUpdate = True

                        Else

                            strHeader = Title(1).Text

                            strErrMsg = Msg(1179, -1) & " '" & L_Name2 & "' " & Msg(426, -1)
                            strErrMsg = strErrMsg & vbCrLf & Msg(273, -1)

                            ShowError(strErrMsg, strHeader)

                            Return False

                        End If

                    End If

                End If

            Case 2

                ErrBeep()

            Case 3

            Case 4

            Case 5

            Case 6

        End Select

        Return True

    End Function

    ''' <summary>
    ''' Writes one record of intPart by trying the INSERT first and falling back to the UPDATE built
    ''' from the same values when the insert fails. It returns 0 on success, 1 when both statements
    ''' fail, and 2 when a runtime error jumps to the handler. The connection is closed in every
    ''' case, and a message is shown for 1 and 2.
    ''' </summary>
    Function SaveRecNew(ByVal intPart As Integer, ByVal strCCounter As String, ByVal strCCounter2 As String, ByVal vntVal() As String) As Integer
        On Error GoTo Err_fSaveRecNew

        Dim strSQL As String = ""
        Dim strSQL2 As String = ""
        Dim strErrMsg As String = ""

        Dim cnn As OleDbConnection

        SaveRecNew = 0

        ' Each call opens its own connection to RFCH.ACCDB in the PathTo.Data folder and closes it
        ' before returning.
        cnn = GetOleDbConnection("MDB", PathTo.Data & "RFCH.ACCDB", "", "", "", Nothing)

        Select Case intPart

            Case 1

                ' Only part 1 passes the second counter; the other parts pass an empty string for
                ' it.
                strSQL = GetInsertFchSQL(1, True, strCCounter, strCCounter2, vntVal)
                strSQL2 = GetUpdateFchSQL(1, True, strCCounter, strCCounter2, vntVal)

            Case 2

                ErrBeep()

            Case Else

                strSQL = GetInsertFchSQL(intPart, True, strCCounter, "", vntVal)
                strSQL2 = GetUpdateFchSQL(intPart, True, strCCounter, "", vntVal)

        End Select

        If ExecuteDML(cnn, strSQL, False) Then

        Else

            If ExecuteDML(cnn, strSQL2, False) Then

                ' OK

            Else

                SaveRecNew = 1

            End If

        End If

' Normal fall-through also reaches this label, so Err.Number is what tells the two paths apart.
Err_fSaveRecNew:

        If Err.Number > 0 Then

            strErrMsg = Msg(2016, -1)
            SaveRecNew = 2

        End If

        cnn.Close()
        cnn.Dispose()
        cnn = Nothing

        ' A result of 2 has already set Msg(2016) as the message; a result of 1 uses the part's
        ' title with Msg(273).
        If SaveRecNew = 1 Then strErrMsg = Title(intPart).Text & ":" & vbCrLf & Msg(273, -1)

        If strErrMsg <> "" Then ShowError(strErrMsg, "")

    End Function

    ''' <summary>
    ''' Works like SaveRecNew with the order swapped: the UPDATE is tried first and the INSERT is
    ''' the fallback, with the same return codes 0, 1 and 2.
    ''' </summary>
    Function SaveRecOld(ByVal intPart As Integer, ByVal strCCounter As String, ByVal strCCounter2 As String, ByVal vntVal() As String) As Integer
        On Error GoTo Err_fSaveRecOld

        Dim strSQL As String = ""
        Dim strSQL2 As String = ""
        Dim strErrMsg As String = ""

        Dim cnn As OleDbConnection

        SaveRecOld = 0

        cnn = GetOleDbConnection("MDB", PathTo.Data & "RFCH.ACCDB", "", "", "", Nothing)

        Select Case intPart

            Case 1

                strSQL = GetUpdateFchSQL(1, True, strCCounter, strCCounter2, vntVal)
                strSQL2 = GetInsertFchSQL(1, True, strCCounter, strCCounter2, vntVal)

            Case 2

                ErrBeep()

            Case Else

                strSQL = GetUpdateFchSQL(intPart, True, strCCounter, "", vntVal)
                strSQL2 = GetInsertFchSQL(intPart, True, strCCounter, "", vntVal)

        End Select

        If ExecuteDML(cnn, strSQL, False) Then

        Else

            If ExecuteDML(cnn, strSQL2, False) Then

                ' OK

            Else

                SaveRecOld = 1

            End If

        End If

Err_fSaveRecOld:

        If Err.Number > 0 Then

            strErrMsg = Msg(2016, -1)
            SaveRecOld = 2

        End If

        cnn.Close()
        cnn.Dispose()
        cnn = Nothing

        If SaveRecOld = 1 Then strErrMsg = Title(intPart).Text & ":" & vbCrLf & Msg(273, -1)

        If strErrMsg <> "" Then ShowError(strErrMsg, "")

    End Function

    ''' <summary>
    ''' Deletes the record of intPart through GetDeleteFchSQL on its own connection. Part 1 is keyed
    ''' by both counters, and the other parts pass the literal NULL as the second counter. It
    ''' returns 0, 1 when the statement fails, or 2 on a runtime error. Setting blnShowInfo to False
    ''' hides the message but still returns the code.
    ''' </summary>
    Function DeleteMix(ByVal intPart As Integer, ByVal strCCounter As String, ByVal strCCounter2 As String, Optional ByVal blnShowInfo As Boolean = True) As Integer
        On Error GoTo Err_fDeleteMix

        Dim strSQL As String = ""
        Dim strErrMsg As String = ""

        Dim cnn As OleDbConnection

        DeleteMix = 0

        cnn = GetOleDbConnection("MDB", PathTo.Data & "RFCH.ACCDB", "", "", "", Nothing)

        Select Case intPart

            Case 1

                strSQL = GetDeleteFchSQL(1, strCCounter, strCCounter2)

                If Not ExecuteDML(cnn, strSQL, False) Then DeleteMix = 1

            Case 2

                ErrBeep()

            Case Else

                strSQL = GetDeleteFchSQL(intPart, strCCounter, "NULL")

                If Not ExecuteDML(cnn, strSQL, False) Then DeleteMix = 1

        End Select

Err_fDeleteMix:

        If Err.Number > 0 Then

            strErrMsg = Msg(2016, -1)
            DeleteMix = 2

        End If

        cnn.Close()
        cnn.Dispose()
        cnn = Nothing

        If DeleteMix = 1 Then strErrMsg = Title(intPart).Text & ":" & vbCrLf & Msg(891, -1)

        If strErrMsg <> "" And blnShowInfo Then ShowError(strErrMsg, "")

    End Function

    ''' <summary>
    ''' Saves a new part 0 record, then refreshes Grid and moves the selection to it by name.
    ''' NewVals is passed ByVal and ReDim Preserve allocates a new array, so the appended element
    ''' and the change to element 4 do not reach the caller's array.
    ''' </summary>
    Sub AddNewItem(ByVal strMCounter As String, ByVal strMName As String, ByVal NewVals() As String)

        Dim Len0 As Integer
        Dim intRet As Integer
        Dim strErrMsg As String

        Len0 = UBound(NewVals) + 1

        ' With five values at indexes 0 to 4, Len0 is 5, "-1" goes into index 5, and index 4 is
        ' then forced to "0".
        ReDim Preserve NewVals(Len0)

        NewVals(Len0) = "-1"
        NewVals(4) = "0"

        ' An empty grid makes the master counter the literal NULL.
        If Grid.Rows.Count = 0 Then strMCounter = "NULL"

        intRet = SaveRecNew(0, strMCounter, "NULL", NewVals)

        If intRet <> 0 Then Exit Sub

        ' Columns 2 and 3 of the selected row are read before FillGrid rebuilds L_Array, so they
        ' describe the previously selected record.
        Dim intColOld As String = L_Array(L_RowIdx, 2)
        Dim intSortColOld As String = L_Array(L_RowIdx, 3)

        Call FillGrid()

        ' The new row is found by name in the rebuilt L_Array, so L_RowIdx points at it when
        ' UpdateGrid runs.
        L_RowIdx = GetArrayIdx(0, strMName, L_Array, 1)
        L_ColIdx = 1

        Call UpdateGrid()

        L_Counter = Text1(0).Text
        L_Name = Text1(1).Text

        Dim intColNew As String = L_Array(L_RowIdx, 2)
        Dim intSortColNew As String = L_Array(L_RowIdx, 3)

        ' When the new record's column 3 value is "1" or "2" and equals the previous record's, the
        ' user is asked whether to run CopyPreviousParams. Answering yes returns early and skips
        ' ClearGrid2, and a "2" adds the Msg(957) line to the question.
        If intSortColNew = "1" OrElse intSortColNew = "2" Then

            If intSortColNew = intSortColOld Then

                strErrMsg = Msg(2269, -1) & ":" & vbCrLf
                strErrMsg = strErrMsg & " - " & Msg(1837, -1) & vbCrLf
                strErrMsg = strErrMsg & " - " & Msg(1842, -1) & vbCrLf
                If intSortColNew = "2" Then strErrMsg = strErrMsg & " - " & Msg(957, -1) & vbCrLf

                strErrMsg = strErrMsg & vbCrLf
                strErrMsg = strErrMsg & Msg(895, -1)

                If AnswerIsYes(Label21.Text & ": " & Text1(1).Text, strErrMsg, 1) Then

                    CopyPreviousParams(intSortColNew)

                    Exit Sub

                End If

            End If

        End If

        ClearGrid2()

    End Sub

    ''' <summary>
    ''' Adds a Grid2 record under the master given by strMCounter; nothing is saved while Grid has
    ''' no rows. After a successful insert Grid2 is reloaded for that master and the new row is
    ''' reselected by strCName. UpdateMW then writes the lblSumaVal value back into the master
    ''' record if it changed.
    ''' </summary>
    Sub AddNewItem2(ByVal strMCounter As String, ByVal strMName As String, ByVal strCCounter As String, ByVal strCName As String, ByVal NewVals() As String)

        Dim intRet As Integer

        If Grid.Rows.Count = 0 Then Exit Sub

        intRet = SaveRecNew(1, strMCounter, strCCounter, NewVals)

        If intRet <> 0 Then Exit Sub

        FillGrid2(strMCounter, strMName)

        L_RowIdx2 = GetArrayIdx(0, strCName, L_Array2, 1)
        L_ColIdx2 = 1

        Call UpdateGrid2()

        UpdateMW(strMCounter)

    End Sub

    ''' <summary>
    ''' Saves edits to the selected part 0 record and does nothing while L_Part is 1. The
    ''' GetCompUserDef value is appended as the last element of NewVals. With an empty grid the
    ''' values are inserted with counter NULL; otherwise a changed name must be confirmed with OK
    ''' before SaveRecOld writes it. Grid is then refilled and reselected by the new name.
    ''' </summary>
    Sub UpdateRec(ByVal strMCounter As String, ByVal strMName As String, ByVal NewVals() As String)

        Dim Len0 As Integer
        Dim intRet As Integer
        Dim strNameOld As String
        Dim intIsCompound As Integer

        Dim blnNameDif As Boolean

        Dim strHeader As String

        If L_Part = 1 Then Exit Sub

        Len0 = UBound(NewVals) + 1

        ReDim Preserve NewVals(Len0)

        intIsCompound = GetCompUserDef(strMCounter)
        NewVals(Len0) = intIsCompound.ToString

        If Grid.Rows.Count = 0 Then

            intRet = SaveRecNew(0, "NULL", "", NewVals)
            ' After a successful insert the array is erased before the IsArrayOK test that guards
            ' SaveRecOld below; a failed insert keeps the values for that second attempt.
            If intRet = 0 Then Erase NewVals

        Else

            strNameOld = Grid.Rows(L_RowIdx).Cells(1).Value.ToString
            blnNameDif = strMName <> strNameOld

            If blnNameDif Then

                strHeader = Msg(284, -1) & " " & strNameOld & vbCrLf
                strHeader = strHeader & Msg(225, -1) & " " & strMName & vbCrLf & vbCrLf
                strHeader = strHeader & Msg(1851, -1)

                ErrBeep()

                ' Cancel leaves both the database and the grid unchanged.
                If MsgBox(strHeader, vbOKCancel Or vbQuestion, Text) <> MsgBoxResult.Ok Then Exit Sub

            End If
        End If

        If IsArrayOK(NewVals) Then

            intRet = SaveRecOld(0, strMCounter, "", NewVals)

            If intRet <> 0 Then Exit Sub

        End If

        Call FillGrid()

        L_RowIdx = GetArrayIdx(0, strMName, L_Array, 1)
        L_ColIdx = 1

        Call UpdateGrid()

    End Sub

    ''' <summary>
    ''' Part 1 counterpart of UpdateRec, which does nothing unless L_Part is 1. An empty Grid2 gets
    ''' an insert and the array is then erased. Otherwise the selected Grid2 row supplies the old
    ''' detail counter (column 0) and name (column 1), and a rename needs OK. SaveRecOld is keyed by
    ''' that old counter, not by strCCounter.
    ''' </summary>
    Sub UpdateRec2(ByVal strMCounter As String, ByVal strMName As String, ByVal strCCounter As String, ByVal strCName As String, ByVal NewVals() As String)

        Dim intRet As Integer
        Dim strCCounterOld As String = ""
        Dim strNameOld As String

        Dim blnNameDif As Boolean

        Dim strErrMsg As String
        Dim strHeader As String

        If L_Part <> 1 Then Exit Sub

        If Grid2.Rows.Count = 0 Then

            intRet = SaveRecNew(1, strMCounter, strCCounter, NewVals)

            If intRet <> 0 Then Exit Sub

            Erase NewVals

        Else

            strCCounterOld = Grid2.Rows(L_RowIdx2).Cells(0).Value.ToString
            strNameOld = Grid2.Rows(L_RowIdx2).Cells(1).Value.ToString
            blnNameDif = strCName <> strNameOld

            If blnNameDif Then

                strHeader = Title(1).Text

                strErrMsg = Msg(284, -1) & " " & strNameOld & vbCrLf
                strErrMsg = strErrMsg & Msg(225, -1) & " " & strCName & vbCrLf & vbCrLf
                strErrMsg = strErrMsg & Msg(1851, -1)

                ErrBeep()

                If MsgBox(strErrMsg, vbOKCancel Or vbQuestion, strHeader) <> MsgBoxResult.Ok Then Exit Sub

            End If

        End If

        If IsArrayOK(NewVals) Then

            intRet = SaveRecOld(L_Part, strMCounter, strCCounterOld, NewVals)

            If intRet <> 0 Then Exit Sub

        End If

        ' After saving, Grid2 is reloaded and reselected by the new name, the master is refreshed
        ' through UpdateMW, and the part's colours are reapplied.
        FillGrid2(strMCounter, strMName)

        L_RowIdx2 = GetArrayIdx(0, strCName, L_Array2, 1)
        L_ColIdx2 = 1

        UpdateGrid2()
        UpdateMW(strMCounter)
        SetEnabled(L_Part)

    End Sub

    ''' <summary>
    ''' Copies lblSumaVal into Text1(5), using "0" when the label is empty, and saves the part 0
    ''' record only if IsRecordSame reports a change. IsRecordSame fills vntVal with the Text1
    ''' values, and the GetCompUserDef result is appended before SaveRecOld, as in UpdateRec. Its
    ''' callers pass the master counter.
    ''' </summary>
    Sub UpdateMW(ByVal strCCounter As String)

        Dim Len0 As Integer
        Dim intRet As Integer
        Dim intIdx As Integer

        Dim vntVal() As String
        ReDim vntVal(-1)

        Text1(5).Text = lblSumaVal.Text

        If Text1(5).Text = "" Then Text1(5).Text = CStr(0)

        If Not IsRecordSame(0, vntVal) Then

            Len0 = UBound(vntVal) + 1

            ReDim Preserve vntVal(Len0)

            intIdx = GetCompUserDef(strCCounter)
            ' Str puts a leading space before non-negative numbers, so Trim turns 1 into "1"
            ' instead of " 1".
            vntVal(Len0) = Trim(Str(intIdx))

            intRet = SaveRecOld(0, strCCounter, "", vntVal)
            If intRet = 0 Then

                Call FillGrid()
                Call UpdateGrid()
                SetEnabled(L_Part)

            End If

        End If

    End Sub

    ''' <summary>
    ''' Transposes Arr2D into an array indexed column first. Row i's columns 1, 2, 4 and 5 go to
    ''' SSA(0, i) through SSA(3, i); for example Arr2D(2, 4) ends up in SSA(2, 2). The loop always
    ''' writes four rows, so intColCount must be at least 4. Below 1 it returns an empty one-row
    ''' array sized to Arr2D.
    ''' </summary>
    Function GetGridArray(ByVal intColCount As Integer, ByRef Arr2D(,) As String) As String(,)
        Dim i As Integer
        Dim intIdx As Integer
        Dim SSA(0, UBound(Arr2D)) As String

        If intColCount < 1 Then GetGridArray = SSA : Exit Function
        ReDim SSA(intColCount - 1, UBound(Arr2D))

        For i = 0 To UBound(Arr2D)
            intIdx = i
            SSA(0, i) = Arr2D(intIdx, 1)
            SSA(1, i) = Arr2D(intIdx, 2)
            SSA(2, i) = Arr2D(intIdx, 4)
            SSA(3, i) = Arr2D(intIdx, 5)
        Next i

        GetGridArray = SSA
    End Function

    ''' <summary>
    ''' Returns the array from GetGridGrid2Array2(1). Arrays are reference types, so the function
    ''' result already shares SSA, and the blanking done for part 1 shows in the result. Other parts
    ''' return it untouched, and part 2 also beeps.
    ''' </summary>
    Function GetGridGrid2Array(ByVal intPart As Integer) As String(,)
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim vntLast As String
        Dim SSA(,) As String

        SSA = GetGridGrid2Array2(1)
        GetGridGrid2Array = SSA

        Select Case intPart

            Case 0

            Case 1

                If IsArrayOK(SSA) Then

                    ' k is the last index of the first dimension. Blanking runs only with at least
                    ' four entries there (k above 2) and clears entries 0 to k-2, leaving the last
                    ' two.
                    k = UBound(SSA, 1)

                    If k > 2 Then

                        vntLast = ""

                        For j = 0 To UBound(SSA, 2)

                            ' Consecutive columns with the same first entry form a group, and only
                            ' the first column of each group keeps its leading entries; first
                            ' entries A, A, B blank column 1 only. vntLast starts as "", so a
                            ' column 0 whose first entry is empty is blanked too.
                            If vntLast <> SSA(0, j) Then

                                vntLast = SSA(0, j)

                            Else

                                For i = 0 To k - 2
                                    SSA(i, j) = ""
                                Next i

                            End If

                        Next j

                    End If

                End If

            Case 2

                ErrBeep()

            Case 3

            Case 4

            Case 5

            Case 6

        End Select

    End Function

End Class
End Namespace
