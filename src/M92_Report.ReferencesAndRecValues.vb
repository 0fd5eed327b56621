' Scans every worksheet for reference cells, turns each cell's colon-separated text into an entry
' in the shared RFR array, and fills the cells of "R" references with values read for each
' referenced task. Ref_Apply finds the cells and passes a running index to Ref_ApplyCell.
' Ref_ApplyCell uses DemountReferText to split the text, then grows RFR and the InUse tables in
' step with that index. ProcessRecValues then walks the "R" entries, loading each referenced task
' when its file changes. ProcessRecValues2 reduces the values read to one result and writes it to
' the cell.
Imports Excel = Microsoft.Office.Interop.Excel

Namespace Torlafen.Net
Partial Module M92_Report
    '
    '

    Public Sub Ref_Apply()
        ' Appends an RFR entry for every matching cell on every sheet, continuing from the entries
        ' already in RFR.
        Dim CellObj As Excel.Range
        Dim ActSheet As Object
        Dim mCount As Integer
        Dim sW1 As String
        Dim iSheet As Integer
        '
        mCount = UBound(RFR)
        ' Sheets come from the workbook application's Worksheets collection, so the loop walks the
        ' application's sheets rather than a fixed sheet.
        For iSheet = 1 To G_Wkb.Application.Worksheets.Count
            ActSheet = G_Wkb.Application.Worksheets(iSheet)
            CellObj = SetCellObj(ActSheet, RefHead)
            If Not CellObj Is Nothing Then
                Ref_ApplyCell(CellObj, mCount)
                ' FindNext wraps around to the first hit, so the loop ends when the first address
                ' comes back or when no match remains.
                sW1 = CellObj.Address
                Do
                    CellObj = ActSheet.Cells.FindNext(CellObj)
                    If CellObj Is Nothing Then Exit Do
                    If CellObj.Address = sW1 Then Exit Do
                    Ref_ApplyCell(CellObj, mCount)
                Loop
            End If
            CellObj = Nothing
        Next iSheet
    End Sub

    ''' <summary>
    ''' Parses one reference cell and, when its type letter is D, E, S, R or U, adds it at index
    ''' iCell + 1; iCell is ByRef so the caller's counter moves with RFR.
    ''' </summary>
    Public Sub Ref_ApplyCell(ByRef CellObj As Excel.Range, ByRef iCell As Integer)
        Dim xContent() As String = {}
        Dim sR1, TypeCurs As String
        '
        sR1 = ""
        TypeCurs = ""
        '
        sR1 = Trim(UCase(CellObj.Value))
        ' Surrounding # marks are dropped, so "# r:rpa:plant #" becomes "R:RPA:PLANT".
        If Left(sR1, 1) = "#" Then sR1 = Trim(Mid(sR1, 2))
        If Right(sR1, 1) = "#" Then sR1 = Trim(Left(sR1, Len(sR1) - 1))
        DemountReferText(sR1, xContent)
        ' Padding the array to index 7 lets the cases below read elements 3 to 7 even when the
        ' text has fewer fields.
        ReDim Preserve xContent(7)
        '
        iCell = iCell + 1
        ReDim Preserve RFR(iCell)
        RFR(iCell).Initialize()
        ' InUse arrays grow only in their last dimension, since ReDim Preserve can resize only
        ' that one; column iCell matches RFR(iCell).
        ReDim Preserve InUse.E(1, iCell)
        ReDim Preserve InUse.S(1, iCell)
        ReDim Preserve InUse.R(1, iCell)
        ReDim Preserve InUse.U(1, iCell)
        '
        InUse.E(1, iCell).ThePath = ""
        InUse.E(1, iCell).TheBook = ""
        InUse.E(1, iCell).TheSheet = ""
        InUse.E(1, iCell).TheRow = 0
        InUse.E(1, iCell).FilledD = False
        InUse.S(1, iCell).TheTag = ""
        InUse.S(1, iCell).FilledD = False
        InUse.S(1, iCell).FilledH = False
        InUse.R(1, iCell).TheFn = ""
        InUse.R(1, iCell).ThePath = ""
        InUse.R(1, iCell).TheTask = ""
        InUse.R(1, iCell).TheTag = ""
        InUse.R(1, iCell).FilledD = False
        InUse.R(1, iCell).FilledH = False
        InUse.U(1, iCell).TheFn = ""
        InUse.U(1, iCell).ThePath = ""
        InUse.U(1, iCell).TheTask = ""
        InUse.U(1, iCell).TheTag = ""
        InUse.U(1, iCell).FilledD = False
        InUse.U(1, iCell).FilledH = False
        '
        RFR(iCell).Addr = CellObj
        ' Only the first letter of field 1 chooses the case below, so "REF" counts as "R".
        TypeCurs = Left(xContent(1), 1)
        RFR(iCell).Type = TypeCurs
        RFR(iCell).No = 1
        RFR(iCell).FN = GetAlias(xContent(2), False, "")
        RFR(iCell).Template = G_Template
        '
        Select Case TypeCurs
            Case "D"
                RFR(iCell).Cell = UBound(RFR)
                Exit Sub
            Case "E"
                ' Field 6 falls back to field 5, so an E reference with no target reuses its From
                ' text.
                If xContent(6) = "" Then xContent(6) = xContent(5) ' to be used as "Into"
                ' A bare name is looked up in the current workbook folder; a name with a backslash
                ' is split into its folder and file name.
                If InStr(xContent(3), "\") = 0 Then
                    RFR(iCell).tag = G_PathToXlsAct
                    RFR(iCell).Mater = xContent(3)
                Else
                    RFR(iCell).tag = SlashAddition(BasePath(xContent(3)))
                    RFR(iCell).Mater = BaseName(xContent(3))
                End If
                RFR(iCell).Txt = xContent(4)
                RFR(iCell).From = xContent(5)
                RFR(iCell).Into = xContent(6)
                RFR(iCell).Dbl = 0
                RFR(iCell).str = ""
                RFR(iCell).Count = 0
                RFR(iCell).Times = GetTimes(xContent(7))
                RFR(iCell).Attr = "E"
                Src_E(1).Used = True
                RFR(iCell).Cell = UBound(RFR)
                List_E(iCell, 1, RFR(iCell).tag, RFR(iCell).Mater, RFR(iCell).Txt)
                Exit Sub
            Case "S"
                ' The source list is read on first use; a source ID that is not found leaves No at
                ' or below zero, and Src_S stays unused.
                If Src.N = 0 Then ReadSources("", "")
                RFR(iCell).No = GetVectorIdx(1, xContent(3), Src.ID)
                RFR(iCell).Mater = ""
                RFR(iCell).From = ""
                RFR(iCell).Into = ""
                RFR(iCell).tag = xContent(4)
                RFR(iCell).Dbl = 0
                RFR(iCell).str = ""
                RFR(iCell).Count = 0
                RFR(iCell).Times = GetTimes(xContent(5))
                RFR(iCell).Txt = ""
                RFR(iCell).Attr = "E"
                If RFR(iCell).No > 0 Then Src_S(1).Used = True
                RFR(iCell).Cell = UBound(RFR)
                List_S(iCell, RFR(iCell).No, RFR(iCell).tag)
                Exit Sub
            Case "R"
                ' A blank or "*" file name means the current task, and "*" as the From field means
                ' none.
                If xContent(3) = "" Or xContent(3) = "*" Then xContent(3) = WRK.JustName
                If xContent(4) = "*" Then xContent(4) = ""
                If InStr(xContent(3), "\") = 0 Then
                    RFR(iCell).tag = WRK.Path
                    RFR(iCell).Mater = xContent(3)
                Else
                    RFR(iCell).tag = SlashAddition(BasePath(xContent(3)))
                    RFR(iCell).Mater = BaseName(xContent(3))
                End If
                RFR(iCell).No = GetTaskIdx(1, RFR(iCell).tag & RFR(iCell).Mater)
                ' Beeps when no task index is found, but the entry is still kept and listed.
                If RFR(iCell).No < 1 Then ErrBeep()
                RFR(iCell).From = xContent(4)
                RFR(iCell).Txt = xContent(5)
                RFR(iCell).Into = xContent(6)
                RFR(iCell).Dbl = 0
                RFR(iCell).str = ""
                RFR(iCell).Count = 0
                RFR(iCell).Times = GetTimes(xContent(7))
                RFR(iCell).Attr = "E"
                Src_R(1).Used = True
                RFR(iCell).Cell = UBound(RFR)
                List_R(iCell, RFR(iCell).No, RFR(iCell).FN, RFR(iCell).tag, RFR(iCell).Mater, RFR(iCell).Txt)
                Exit Sub
            Case "U"
                ' U references keep only fields 1 to 3, with field 3 as the multiplier and field 2
                ' used as FN without alias lookup.
                ReDim Preserve xContent(3)
                With G_Wkb.Application.ActiveSheet
                    ' The captions go into the active sheet, not the sheet that holds the cell,
                    ' and only when its B3 carries that marker.
                    If .Range("B3").Value = "#D:BTS" Then
                        .Range("A1").Value = GetAppCapt()
                        .Range("A2").Value = GetTaskCapt()
                        If Trim(BDT.BalTime2) <> "" Then .Range("A3").Value = Msg(482) & ": "
                    End If
                End With
                RFR(iCell).FN = xContent(2)
                RFR(iCell).tag = WRK.Path
                RFR(iCell).Mater = WRK.JustName
                RFR(iCell).Times = GetTimes(xContent(3))
                RFR(iCell).Txt = ""
                RFR(iCell).From = ""
                RFR(iCell).Into = ""
                RFR(iCell).Dbl = 0
                RFR(iCell).str = ""
                RFR(iCell).Count = 0
                RFR(iCell).Attr = "E"
                Src_U(1).Used = True
                RFR(iCell).Cell = UBound(RFR)
                List_U(iCell, RFR(iCell).FN)
                Exit Sub
            Case Else
                ' Unknown type letters undo the increment and shrink RFR back, so the cell leaves
                ' no RFR entry.
                iCell = iCell - 1
                ReDim Preserve RFR(iCell)
                Exit Sub
        End Select
    End Sub

    ''' <summary>
    ''' Splits reference text on colons into Content, so that a quoted span, or a bracketed span
    ''' holding angle brackets with a colon inside, stays one field.
    ''' </summary>
    Public Sub DemountReferText(ReferTxt As String, ByRef Content() As String)
        Dim U1, L, p3, p4 As Integer
        Dim sW2, sW1, sR1 As String
        '
        L = 0
        p3 = 0
        p4 = 0
        sW2 = ""
        sW1 = ""
        sR1 = ""
        '
        sW2 = GetSubstring2(ReferTxt, Chr(34), p3, p4)
        If sW2 <> "" Then
            ' The quoted span becomes the placeholder ";;;" while splitting; its colons therefore
            ' cannot split it, and the first field equal to the placeholder gets the quoted text
            ' back.
            sW1 = Left(ReferTxt, p3 - 1) & ";;;" & Mid(ReferTxt, p4 + 1)
            LineDemount(sW1, Content, ":", "")
            For U1 = 1 To UBound(Content)
                If Content(U1) = ";;;" Then
                    Content(U1) = sW2
                    Exit For
                End If
            Next U1
            Exit Sub
        End If
        ' Without brackets the text is split plainly.
        sW1 = GetShallowSubstring(ReferTxt, ChrW(91), ChrW(93), p3, p4)
        If sW1 = "" Then
            LineDemount(ReferTxt, Content, ":", "")
            Exit Sub
        End If
        sW2 = GetShallowSubstring(sW1, "<", ">", p3, p4)
        If sW2 = "" Then
            ' Brackets without angle brackets are passed to LineDemount as an extra argument along
            ' with the colon separator.
            LineDemount(ReferTxt, Content, ":", ChrW(91) & ChrW(93))
            Exit Sub
        End If
        ' A bracketed span with no colon inside cannot be split, so a plain split is enough.
        If InStr(sW1, ":") = 0 Then
            LineDemount(ReferTxt, Content, ":", "")
            Exit Sub
        End If
        ' From here the field holding "[...>]" is wrapped in double quotes and the result is
        ' parsed again, so the quoted-span branch keeps it whole.
        sR1 = GetShallowSubstring(ReferTxt, ChrW(91), ">" & ChrW(93), p3, p4)
        If sR1 = "" Then Exit Sub
        ' U1 is the colon before the bracket and L the colon after it; the appended ":" lets a
        ' final field end at the string end.
        U1 = InStrRev(Left(ReferTxt, p3), ":")
        L = InStr(Mid(ReferTxt & ":", p4 + 1), ":")
        L = L + p4
        ' For R:X:[a<b:c>]:Y this builds R:X:"[a<b:c>]":Y, which the recursive call splits into R,
        ' X, [a<b:c>] and Y.
        sR1 = Left(ReferTxt, U1) & Chr(34)
        sR1 = sR1 & Mid(ReferTxt, U1 + 1, L - U1 - 1)
        sR1 = sR1 & Chr(34) & Mid(ReferTxt, L)
        DemountReferText(sR1, Content)
    End Sub


    Public Function GetTimes(theString As String) As Double
        Dim dInFil As Double
        '
        If Not IsAppDbl(theString, dInFil) Then dInFil = 1.0
        GetTimes = dInFil
    End Function

    ''' <summary>
    ''' Fills every R reference that has a Txt field, switching tasks as needed, then puts the saved
    ''' state back.
    ''' </summary>
    Public Sub ProcessRecValues()
        Dim U1, Idx As Integer
        Dim sV1, sV2, sN1, sL1, sW1, sW2 As String
        Dim Prev_BDT As TypeBDT = New TypeBDT
        Dim Prev_GUI As TypeGUI
        Dim Prev_DHCR As TypeDHCR
        Dim sPrevF As String
        Dim curStep As Integer
        Dim Values() As String = {}
        '
        sV1 = ""
        sV2 = ""
        sN1 = ""
        sL1 = ""
        '
        If Count_R < 1 Then Exit Sub
        If Not Src_R(1).Used Then Exit Sub
        ' BDT, GUI and WRK are changed while tasks are loaded, so copies are kept and restored
        ' after the loop.
        Prev_BDT = CloneObj(BDT)
        Prev_GUI = CloneObj(GUI)
        WRK_Prev = CloneObj(WRK)
        sPrevF = ""
        curStep = 0
        CloseHistory(False)
        CursorWait2Current()
        MessBar(G_CurForm, Msg(1013, -1), 4)
        For U1 = 1 To UBound(RFR)
            If RFR(U1).Type = "R" Then
                sV1 = UCase(Trim(RFR(U1).Txt))
                ' Entries with blank Txt are skipped, but the history object is still closed at
                ' NextCall.
                If sV1 = "" Then GoTo NextCall
                Idx = RFR(U1).No
                sV2 = UCase(Trim(RFR(U1).tag))
                sN1 = UCase(Trim(RFR(U1).Mater))
                WRK.Path = sV2
                WRK.JustName = sN1
                CutOffVID(WRK.JustName, 0)
                sL1 = sV2 & sN1 & ".BDT"
                ' A task is loaded only when the file key changes; a changed file with blank From
                ' and Into after a first load is not loaded and keeps the step already found.
                If sL1 <> sPrevF Then
                    CloseHistory(False)
                    sW1 = RFR(U1).From
                    sW2 = RFR(U1).Into
                    If sW1 <> "" Or sW2 <> "" Or curStep = 0 Then
                        Prev_DHCR = CloneObj(DHCR)
                        ' If the load fails, the beep is skipped in automatic, report or DLL
                        ' modes, and BDT and GUI return to their saved state.
                        If Not Task_Load() Then   'Check for New Task to process
                            If TSK.AutoRep OrElse TSK.AutoMode OrElse TSK.DLLMode Then
                            Else
                                ErrBeep()
                            End If
                            BDT = CloneObj(Prev_BDT)
                            GUI = CloneObj(Prev_GUI)
                        Else
                            curStep = BDT.BalStep
                        End If
                        ' DHCR is restored after every load attempt, so loading a task does not
                        ' change it.
                        DHCR = CloneObj(Prev_DHCR)
                    End If
                End If
                ' Each entry is read at the step of the last task that loaded.
                BDT.BalStep = curStep
                ' H2OV and H2OL are tested before H2O because both also contain "H2O"; a plain H2O
                ' reference picks its mode from P|, X| or T| markers.
                If InStr(RFR(U1).From, "H2OV") > 0 Then
                    Values = GetRecValuesASME(RFR(U1), -5)
                ElseIf InStr(RFR(U1).From, "H2OL") > 0 Then
                    Values = GetRecValuesASME(RFR(U1), -4)
                ElseIf InStr(RFR(U1).From, "H2O") > 0 Then
                    If InStr(RFR(U1).Txt, "P|") > 0 Then
                        Values = GetRecValuesASME(RFR(U1), -1)
                    ElseIf InStr(RFR(U1).Into, "X|") > 0 Then
                        Values = GetRecValuesASME(RFR(U1), -2)
                    ElseIf InStr(RFR(U1).Txt, "T|") > 0 Then
                        Values = GetRecValuesASME(RFR(U1), -3)
                    Else
                        Values = Nothing
                    End If
                Else
                    Values = GetRecValues(RFR(U1), "")
                End If
                ' An empty result becomes a one-element array, so ProcessRecValues2 can always
                ' read index 0.
                If Values Is Nothing OrElse Values.Length = 0 Then ReDim Values(0)
                ProcessRecValues2(RFR(U1), Values, "R")
NextCall:
                CloseObject(HDB.Dst)
                ' The file key is remembered only for entries that were processed, so skipped
                ' entries do not affect the next reload test.
                If sV1 <> "" Then sPrevF = sL1
            End If
        Next U1
        CloseHistory(False)
        HDB.Present = IsHistPresent("")
        ' The state saved at the start is put back, so task loading here does not change the
        ' caller's current task.
        BDT = CloneObj(Prev_BDT)
        GUI = CloneObj(Prev_GUI)
        WRK = CloneObj(WRK_Prev)
        MessBar(G_CurForm, "", 4)
        CursorDefault2Current()
    End Sub

    ''' <summary>
    ''' Reduces vntVals to one value by the FN code, scales it by the cell's Times, and writes it to
    ''' the cell or returns it in vntValue.
    ''' </summary>
    Public Sub ProcessRecValues2( _
         ByRef cellRFR As TypeRFR, _
         ByVal vntVals() As String, _
         ByVal strMissType As String, _
         Optional ByRef vntValue As String = Nothing _
      )
        Dim blnHourly As Boolean
        Dim TimeFactr As Double
        Dim lngObs As Integer
        Dim strFN As String
        Dim dblValue As Double
        Dim bNumeric As Boolean
        '
        strFN = UCase(Trim(cellRFR.FN))
        ' A trailing "24" is removed before matching, so "RDV24" is handled as "RDV".
        If Right(strFN, 2) = "24" Then
            strFN = Left(strFN, Len(strFN) - 2)
            blnHourly = True
        End If
        TimeFactr = cellRFR.Times
        ' Only the first value is parsed; RD and RS codes scale it only when it is numeric.
        bNumeric = IsAppDbl(vntVals(0), dblValue)
        vntValue = ""
        '
        If strFN Like "USER" Then
            vntValue = gstrUserName   ' User Name
        ElseIf strFN Like "RD?*" Then
            ' With FN "RDV24", Times 2 and first value "5", the result is 5 * 2 = 10; a blank
            ' value becomes "*".
            vntValue = vntVals(0)
            If bNumeric Then vntValue = dblValue * TimeFactr
            If Trim(vntValue & "") = "" Then vntValue = "*"
        ElseIf strFN Like "RP*" Then
            '
            ' "RPA...", "RPX...", "RPN...", "RPS...", "RPL..."
            '
            If strFN Like "RPA*" Then
                ' RPA, RPX, RPN, RPS and RPL differ only in the reduction; scaling is applied only
                ' when observations were counted.
                vntValue = GetVectAvg(0, vntVals, lngObs)
                If lngObs > 0 Then vntValue = vntValue * TimeFactr
            ElseIf strFN Like "RPX*" Then
                vntValue = GetVectMax(0, vntVals, lngObs)
                If lngObs > 0 Then vntValue = vntValue * TimeFactr
            ElseIf strFN Like "RPN*" Then
                vntValue = GetVectMin(0, vntVals, lngObs)
                If lngObs > 0 Then vntValue = vntValue * TimeFactr
            ElseIf strFN Like "RPS*" Then
                vntValue = GetVectSum(0, vntVals, lngObs)
                If lngObs > 0 Then vntValue = vntValue * TimeFactr
            ElseIf strFN Like "RPL*" Then
                vntValue = GetVectLast(UBound(vntVals), vntVals, lngObs)
                If lngObs > 0 Then vntValue = vntValue * TimeFactr
            End If
            ' A code of just "RP", or a reduction with no observations, gives "*".
            If lngObs = 0 Then vntValue = "*"
            If Trim(vntValue & "") = "" Then vntValue = "*"
        ElseIf strFN Like "RS?*" Then
            vntValue = vntVals(0)
            If bNumeric Then vntValue = dblValue * TimeFactr
            If Trim(vntValue & "") = "" Then vntValue = "*"
        ElseIf strFN Like "??RD?*" Then
            ' Codes with two leading letters before RD or RP go to their own routines, which write
            ' their results there; RD?* and RS?* are tested first.
            ProcessRecValuesRD(cellRFR, vntVals)
            Exit Sub
        ElseIf strFN Like "??RP?*" Then
            ProcessRecValuesRP(cellRFR, vntVals)
            Exit Sub
        Else
            ' Unrecognised codes are marked with the caller's miss type and shown as "*".
            cellRFR.Type = strMissType
            vntValue = "*"
        End If
        '
        If IsNothing(cellRFR.Addr) Then
            ' A reference with no cell returns "N" for an empty result instead of writing.
            If Trim(vntValue & "") = "" Then vntValue = "N"
        Else
            ' The factor is 1.0 because Times has already been applied above.
            WVal(cellRFR, 0, 0, vntValue, 1.0)
        End If

    End Sub
    '----------------------------------------------------------------------------

End Module
End Namespace
