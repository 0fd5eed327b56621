' Builds, saves and logs spreadsheet report groups. IsRepGroupOpen copies a group template to a
' random name, opens it into a new slot of G_NewRepGroup and trims its sheets. WriteData_VectTH
' fills RFR-described cells with hourly values. SaveRepGroups walks the selected groups and calls
' RepGroupSave, which names, saves, prints and closes each book and deletes its temporary copy.
' Module-level globals carry the state between these calls (NewRepName, BookFullNameAct,
' G_NewRepGroup, G_MultiRep), and messages go to dialogs or, in multi-report mode, to the message
' log that ErrGroupSave writes out.
Namespace Torlafen.Net
Partial Module M92_Report


#Region "Data"
    ''' <summary>
    ''' Writes 24 hourly values of day intRepDay - 1 into one report cell, but only when the source
    ''' letter's InUse entry has hourly data and the cell's RFR entry names this same source and
    ''' path. The function code picks the layout: for "RR24" hour 1 goes to first offset 23 and hour
    ''' 24 to first offset 0, "SR24" does the same on the second offset, and the "-" variants run
    ''' forward with hour 1 at offset 0.
    ''' </summary>
    Public Sub WriteData_VectTH(ByVal SourceChr As String, ByVal PathIdx As Integer, ByVal intRepDay As Integer, ByVal iCell As Integer, ByVal strData_TH(,) As String)
        ' Place data to the report
        ' NEW VERSION !!
        Dim iH As Integer
        Dim strHH As String
        ' "E" and any unknown letter both beep and return without writing; S, R and U each check
        ' slot 1 of their own InUse array for this cell.
        Select Case SourceChr
            Case "E"
                ErrBeep()
                Exit Sub

            Case "S"
                If Not InUse.s(1, iCell).FilledH Then Exit Sub
            Case "R"
                If Not InUse.R(1, iCell).FilledH Then Exit Sub
            Case "U"
                If Not InUse.U(1, iCell).FilledH Then Exit Sub
            Case Else
                ErrBeep()
                Exit Sub
        End Select

        ' A cell defined for another source type or path number is skipped silently, so each cell
        ' is written only from the path it belongs to.
        If SourceChr = RFR(iCell).Type And PathIdx = RFR(iCell).No Then
            ' Defined in the same path
            If UsedFunction_TH(RFR(iCell).FN, intRepDay, False) Then
                Select Case RFR(iCell).FN
                    Case "RR24", "RR24V"
                        For iH = 1 To 24
                            ' Each hour is read through HourlyValue from strData_TH and written
                            ' with a fixed last argument of 1.
                            strHH = HourlyValue(SourceChr, PathIdx, iCell, intRepDay - 1, iH, strData_TH, Nothing)
                            WVal(RFR(iCell), 24 - iH, 0, strHH, 1)
                        Next iH
                    Case "SR24", "SR24V"
                        For iH = 1 To 24
                            strHH = HourlyValue(SourceChr, PathIdx, iCell, intRepDay - 1, iH, strData_TH, Nothing)
                            WVal(RFR(iCell), 0, 24 - iH, strHH, 1)
                        Next iH
                    Case "-RR24", "-RR24V"
                        For iH = 1 To 24
                            strHH = HourlyValue(SourceChr, PathIdx, iCell, intRepDay - 1, iH, strData_TH, Nothing)
                            WVal(RFR(iCell), iH - 1, 0, strHH, 1)
                        Next iH
                    Case "-SR24", "-SR24V"
                        For iH = 1 To 24
                            strHH = HourlyValue(SourceChr, PathIdx, iCell, intRepDay - 1, iH, strData_TH, Nothing)
                            WVal(RFR(iCell), 0, iH - 1, strHH, 1)
                        Next iH
                    Case Else
                        ErrBeep()
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reports an Excel error with the current error name and the active sheet. For error 1004 a
    ''' repeat of the same name and sheet pair as last time is suppressed, using the pair remembered
    ''' in gcErrNamePom and gcErrListPom. Other error numbers are always reported. With TSK.AutoRep
    ''' set, the text only goes to AddMess and no dialog is shown.
    ''' </summary>
    Public Sub Excel_1004(ByVal ErrNum As Integer, ByVal ErrDesc As String)
        ' Explanation of possible errors
        Dim strMess As String = ""
        Dim strListName As String = ""

        ' Reading the active sheet name may fail when no book is active; the error is ignored and
        ' strListName stays empty.
        On Error Resume Next
        strListName = G_Wkb.Parent.Activesheet.Name
        On Error GoTo 0

        strMess = Msg(1917, -1) & " """ & gcErrName & """"
        strMess &= " / " & Msg(1916, -1) & " """ & strListName & """: "

        Select Case ErrNum
            Case 1004
                If Not (gcErrName = gcErrNamePom And strListName = gcErrListPom) Then
                    strMess &= Msg(1931, -1)
                    AddMess(strMess)
                    strMess &= Chr(13) & Msg(1931, -1)
                    If Not TSK.AutoRep Then ShowError(strMess, Msg(806, -1) & " " & CStr(ErrNum))
                End If
                ' The pair is stored even when suppressed, so a run of identical 1004 errors
                ' yields one message; IsRepGroupOpen clears gcErrListPom when it opens a group.
                gcErrNamePom = gcErrName
                gcErrListPom = strListName
                Exit Sub
        End Select
        strMess &= Msg(1932, -1)
        AddMess(strMess)
        strMess &= Chr(13) & Msg(1932, -1)

        If Not TSK.AutoRep Then ShowError(strMess, Msg(806, -1) & " " & CStr(ErrNum))
    End Sub

    Public Sub ClearTemp()
        Return

        On Error GoTo err_

        CursorWait2Current()

        Dim idx As Integer
        Dim vRef As Object
        Dim strRef As String
        For idx = 1 To UBound(RFR)
            vRef = RFR(idx).Addr.Offset(0, 0)
            If vRef Is Nothing Then Continue For
            strRef = vRef.ToString & Space(4)
            If Left(strRef, 1) = "#" And Mid(strRef, 4, 1) = ":" Then
                WVal(RFR(idx), 0, 0, "*", 1)
            End If
        Next idx

        CursorDefault2Current()

        Exit Sub
err_:
        Excel_1004(Err.Number, Err.Description)
        Resume Next
    End Sub
#End Region

    ''' <summary>
    ''' Saves every selected group. G_SelGroup is zero-based while G_GroupName is one-based, hence
    ''' iGr - 1. RepGroupSave receives a running count rather than iGr, used as the G_NewRepGroup
    ''' index. Example: selecting groups 2 and 5 saves books 1 and 2.
    ''' </summary>
    Public Sub SaveRepGroups()
        CursorDefault2Current()

        Dim iGr As Integer
        Dim intRepGroupSaved As Integer = 0
        For iGr = 1 To UBound(G_GroupName)
            If G_SelGroup(iGr - 1) Then
                NewRepName = Trim(G_GroupName(iGr))
                intRepGroupSaved += 1
                RepGroupSave(intRepGroupSaved)
            End If
            ' RepGroupSave resets G_NewRepGroup to a single slot when the user discards the book
            ' or a single-report save fails, which ends the loop.
            If UBound(G_NewRepGroup) < 1 Then Exit For
        Next iGr

    End Sub

    Public Sub RepGroupSave(ByVal j As Integer)
        Dim gstrMess As String
        Dim gstrListName As String
        Dim LongName As String
        Dim CurrentPath As String = CurDir()
        ' ---------------------------------------------------------------------------------------
        NewRepName = GetCodedName(AppendDateCode, NewRepName, G_PeriodEnd)
        NewRepName = MinusFirst(NewRepName, "~")
        ' From here to the end, a failing file or Excel call just continues with the next
        ' statement.
        On Error Resume Next

        Dim REPday As Date
        ' Every branch leaves with Exit Do except one: no file name was obtained and the answer
        ' was not No. In that case the name is asked for again.
        Do
            ' ---------------------------------------------------------------------------------------
            If Not G_MultiRep Then
                ' Ask for the name of the report
                Dim CapText As String
                If PAR.wMode <> 8 Then CapText = GetTaskCapt(False, True) Else CapText = "PDIS: " & Msg(1961, -1)
                LongName = BaseName(InputBox(Msg(37, -1), CapText, NewRepName))
                If LongName <> "" Then
                    NewRepName = BaseName(LongName)
                    NewRepName = MinusFirst(NewRepName, "~")
                    gstrListName = GetDecodedName(NewRepName, REPday)
                    ' REPday left at the default Date means the entered name carried no date code,
                    ' so the code for G_PeriodEnd is added.
                    If REPday = Nothing Then
                        NewRepName = GetCodedName(AppendDateCode, NewRepName, G_PeriodEnd)
                    End If
                    LongName = G_PathToXlsAct & NewRepName & ".XLS"
                    ' An existing file is deleted if the user agrees; otherwise LongName is
                    ' cleared, which leads to the cancel question below.
                    If FilePresent(LongName) Then
                        If AnswerIsYes("", Msg(1917, -1) & " '" & NewRepName & ".XLS' " & Msg(426, -1) & Chr(13) & Msg(892, -1), 1) Then
                            KillFile(LongName)
                        Else
                            LongName = ""
                        End If
                    End If
                End If
            Else
                ' Delete an existing report
                LongName = G_PathToXlsAct & NewRepName & ".XLS"
                KillFile(LongName)
            End If
            gstrListName = NewRepName & ".XLS"
            ' ---------------------------------------------------------------------------------------
            If LongName = "" Then
                ' No file name - ask whether to cancel report storing
                gstrMess = Msg(1930, -1) & Chr(13)
                gstrMess &= Msg(932, -1)
                ' Answering No discards the book: Saved = True lets it close without a prompt, and
                ' the temporary copy is deleted. G_NewRepGroup is reset to one slot and the
                ' workbooks are closed.
                If MessSplit(gstrMess, MsgBoxStyle.YesNo Or MsgBoxStyle.Information Or MsgBoxStyle.DefaultButton2) = MsgBoxResult.No Then
                    MessBar(G_CurForm, gstrListName & ": " & Msg(1433, -1), 4)
                    BookFullNameAct = G_NewRepGroup(j).FullName
                    G_NewRepGroup(j).Saved = True
                    G_NewRepGroup(j).Close()
                    G_NewRepGroup(j) = Nothing
                    KillFile(BookFullNameAct)
                    BookFullNameAct = ""
                    ReDim G_NewRepGroup(0)
                    CloseWBooks(G_Excel)
                    MessBar(G_CurForm, "", 4)
                    Exit Do
                End If
            Else
                ' Save the book
                MessBar(G_CurForm, gstrListName & ": " & Msg(1519, -1), 4)
                If Not G_CurForm Is Nothing Then
                    CursorWait2Current()
                End If
                ' BookFullNameAct keeps the temporary copy's path so it can be deleted once the
                ' book is stored under LongName.
                BookFullNameAct = G_NewRepGroup(j).FullName
                ProtectSheets(G_NewRepGroup(j), GetPass(0, True))
                SaveBookAs(G_NewRepGroup(j), LongName, 51, "", "")
                ' Saved still True after SaveBookAs is taken as success; the book is then printed
                ' according to G_AutoRepPrint and closed.
                If G_NewRepGroup(j).Saved Then
                    PrintBookOut(G_AutoRepPrint, G_NewRepGroup(j), RepPrinter)
                    G_NewRepGroup(j).Saved = True
                    G_NewRepGroup(j).Close()
                    G_NewRepGroup(j) = Nothing
                Else
                    MessBar(G_CurForm, gstrListName & ": " & Msg(1433, -1), 4)
                    LongName = ""
                    G_NewRepGroup(j).Saved = True
                    G_NewRepGroup(j).Close()
                    G_NewRepGroup(j) = Nothing
                    ' A failed single report resets the book list, which stops SaveRepGroups; in
                    ' multi-report mode an info message is shown and the next group continues.
                    If Not G_MultiRep Then
                        ReDim G_NewRepGroup(0)
                    Else
                        MessInfo(gstrListName & ": " & Msg(1433, -1), 64)
                    End If
                End If
                ' The temporary copy is deleted on both outcomes; BookFullNameAct ends as the
                ' saved path, or "" after a failure.
                KillFile(BookFullNameAct)
                BookFullNameAct = LongName
                MessBar(G_CurForm, "", 4)
                If Not G_CurForm Is Nothing Then
                    CursorDefault2Current()
                End If
                Exit Do
            End If
            ' ---------------------------------------------------------------------------------------
        Loop
        On Error GoTo 0
    End Sub

    ''' <summary>
    ''' Returns the MsgBox result interactively. In multi-report mode it logs the text plus a blank
    ''' line and returns 0, so callers testing for MsgBoxResult.No take it as not No. An empty
    ''' message returns 0 and does nothing.
    ''' </summary>
    Public Function MessSplit(ByVal Mess As String, ByVal TheParam As Integer) As Integer
        MessSplit = 0
        If Mess = "" Then Exit Function
        If Not G_MultiRep Then
            MessSplit = MsgBox(Mess, TheParam)
        Else
            ' "Store report" - do not show the message, but write it to the global log
            AddMess(Mess)
            AddMess("")
        End If
    End Function

    ''' <summary>
    ''' Lists the selected groups as new report names in G_Books2. TheBool is zero-based against
    ''' one-based G_GroupName. Leading "~" is stripped, the names are sorted, and each gets the date
    ''' code for G_PeriodEnd. The current .XLS file attributes are stored in G_FileAttrOld, and tab
    ''' 2 is selected when the list is not empty.
    ''' </summary>
    Public Sub Rep_New(ByVal ThePath As String, ByVal TheBool() As Boolean, ByVal AddCapt As String)

        If Not PathPresent(ThePath) Then Exit Sub
        ' ======================= Making the list ======================================
        Dim iIdxList As Integer
        Dim iIdx As Integer
        Dim StrList() As String
        ReDim StrList(0)
        ' Load new array in alphabetic order
        iIdxList = -1
        For iIdx = 1 To UBound(G_GroupName)
            If TheBool(iIdx - 1) Then
                iIdxList += 1
                ReDim Preserve StrList(iIdxList)
                Dim TheStr As String
                TheStr = G_GroupName(iIdx)
                StrList(iIdxList) = MinusFirst(TheStr, "~")
            End If
        Next iIdx

        SortAndOrderVector(0, StrList)

        ' Store the list in G_Books2-object
        NewReportsOnly = True
        ' NewReportsOnly is set even when there is no form and the list is not shown.
        If G_CurForm Is Nothing Then Exit Sub
        For iIdx = 1 To iIdxList + 1
            Dim strListName As String
            strListName = GetCodedName(ListAllRep, StrList(iIdx - 1), G_PeriodEnd)
            G_Books2.Items.Add(strListName)
        Next iIdx
        ReDim G_FileAttrOld(0)
        ' Added - used if you wanted to print and overwrite the same report
        GetFileAttr(G_PathToXlsAct, Nothing, ".XLS", G_FileAttrOld)
        If G_Books2.Items.Count > 0 Then
            G_Sheets2.Items.Clear()
            PAR.TabIdx = 2
        End If
        ' ==============================================================================
    End Sub

    ''' <summary>
    ''' Removes TheFirst once from the start and trims what remains. Example: ("~Daily", "~") gives
    ''' "Daily", while (" ~Daily", "~") is returned unchanged because of the leading space. A blank
    ''' string or blank prefix returns the input as given.
    ''' </summary>
    Public Function MinusFirst(ByVal theString As String, ByVal TheFirst As String) As String
        MinusFirst = theString
        If Trim(theString) = "" Then Exit Function
        If Trim(TheFirst) = "" Then Exit Function
        If Left(theString, Len(TheFirst)) = TheFirst Then
            MinusFirst = Trim(Mid(theString, Len(TheFirst) + 1))
        End If
    End Function

    ''' <summary>
    ''' Writes a report log: period, selected groups, then every line collected in MessLine, or a
    ''' placeholder when there are none. Interactively the log is RF.Err started by StartError;
    ''' under TSK.AutoRep it comes from CreateRepLOG for today and is never shown.
    ''' </summary>
    Public Sub ErrGroupSave()
        If Not TSK.AutoRep Then
            RF.LOG = RF.Err
            StartError(RF.LOG, True, "")
        Else
            CreateRepLOG(Now.Date, "REPORT")
        End If
        Dim OldLen As Long = FileLen(RF.LOG)

        CursorWait2Current()
        If Not TSK.AutoRep Then
            AppendToFile(RF.LOG, Msg(1942, -1))
            AppendToFile(RF.LOG, "")
        End If
        AppendToFile(RF.LOG, Msg(279, -1) & ": " & G_PeriodStart)
        AppendToFile(RF.LOG, Msg(280, -1) & ": " & G_PeriodEnd)
        AppendToFile(RF.LOG, "")
        AppendToFile(RF.LOG, Msg(1943, -1))
        Dim iIdx As Integer
        Dim TheString As String
        For iIdx = 1 To UBound(G_GroupName)
            If G_SelGroup(iIdx - 1) Then
                TheString = G_GroupName(iIdx)
                AppendToFile(RF.LOG, TheString)
            End If
        Next iIdx
        AppendToFile(RF.LOG, "")
        AppendToFile(RF.LOG, Msg(455, -1))
        OldLen = FileLen(RF.LOG)
        ' MessLine is read from index 1, so slot 0 never reaches the log.
        If UBound(MessLine) > 0 Then
            For iIdx = 1 To UBound(MessLine)
                AppendToFile(RF.LOG, MessLine(iIdx))
            Next iIdx
        Else
            AppendToFile(RF.LOG, Msg(1399, -1))
        End If
        AppendToFile(RF.LOG, "")
        AppendToFile(RF.LOG, Msg(1247, -1) & ": " & GetAppDateTime(Now, True))

        CursorDefault2Current()

        If TSK.AutoRep Then Exit Sub

        If Not FilePresent(RF.LOG) Then Exit Sub
        If OldLen = FileLen(RF.LOG) Then Exit Sub

        ' And binds tighter than Or: the log is shown in multi-report mode, or in single mode only
        ' when G_SeriousErr is set.
        If G_MultiRep Or Not G_MultiRep And G_SeriousErr Then
            BrowseText(RF.LOG)
        End If
    End Sub

#Region "Group reports"
    ''' <summary>
    ''' Opens a fresh copy of group GroupIdx's template and keeps only the selected template sheets.
    ''' Returns True once the copy is open, and False for an index below 1, an empty temporary name,
    ''' a failed copy or a failed open.
    ''' </summary>
    Public Function IsRepGroupOpen(ByVal GroupIdx As Integer) As Boolean
        If GroupIdx < 1 Then Exit Function
        NewRepName = Trim(G_GroupName(GroupIdx))
        ' ---------------------------------------------------------------------
        ' Copy the template to a unique name
        ' ---------------------------------------------------------------------
        Dim MainPath As String = G_PathToXltAct & NewRepName & ".XLSX"
        gcErrName = NewRepName
        gcErrListPom = ""
        ' Working on a randomly named copy leaves the template file itself unchanged.
        Dim TempPath As String = GetRandomName(G_PathToXltAct, ".XLSX")
        If Trim(TempPath) = "" Then Exit Function
        Dim CurrentPath As String = CurDir()
        If IsFileCopied(MainPath, TempPath, "") = False Then
            Exit Function
        End If
        ' ----------------------------------------------------------------------
        ' Open 'G_Wkb' by using the temporary template name
        ' ----------------------------------------------------------------------
        Dim i As Integer
        ' A new slot is appended for the book and is removed again if opening fails.
        i = UBound(G_NewRepGroup) + 1
        ReDim Preserve G_NewRepGroup(i)
        AddWBook(G_Wkb)
        G_Failed = Not IsWBookOpen2(TempPath, 0, G_Wkb, G_NewRepGroup(i))
        If G_Failed Then
            ReDim Preserve G_NewRepGroup(i - 1)
            G_Wkb = Nothing
            Exit Function
        End If
        IsRepGroupOpen = True
        ' ----------------------------------------------------------------------
        ' Delete all sheets that are not among the selected templates
        ' ----------------------------------------------------------------------
        G_Wkb.Application.DisplayAlerts = False
        G_NewRepGroup(i).Application.DisplayAlerts = False
        Dim lSheets As Integer
        Dim iSheet As Integer
        Dim iSelTempl As Integer
        Dim strSheet As Object
        If UBound(G_SelTemplates) > 0 Then
            lSheets = G_NewRepGroup(i).Sheets.Count
            ' Runs backwards so deleting a sheet does not shift the indexes still to be checked;
            ' names are compared case-insensitively against the one-based G_SelTemplates.
            For iSheet = lSheets To 1 Step -1
                Dim AreGood As Boolean = False
                For iSelTempl = 1 To UBound(G_SelTemplates)
                    strSheet = UCase(G_NewRepGroup(i).Sheets(iSheet).Name)
                    If strSheet = UCase(G_SelTemplates(iSelTempl)) Then
                        AreGood = True
                        Exit For
                    End If
                Next iSelTempl
                If Not AreGood Then
                    G_Wkb.Application.Sheets(iSheet).Delete()
                End If
            Next iSheet
        Else
            ' No templates selected - list all sheets
            If Not G_CurForm Is Nothing Then
                G_Sheets0.Items.Clear()
                lSheets = G_NewRepGroup(i).Sheets.Count
                For iSheet = 1 To lSheets
                    G_Sheets0.Items.Add(G_NewRepGroup(i).Sheets(iSheet).Name)
                    G_Sheets0.SetSelected(G_Sheets0.Items.Count - 1, True)
                Next iSheet
                SortList(G_Sheets0)
            End If
        End If
        G_Wkb.Application.DisplayAlerts = True
        G_NewRepGroup(i).Application.DisplayAlerts = True
        G_NewRepGroup(i).Sheets(1).Select()
        ' The code "G_Excel.Range("A1").Select" fails on some Win environments
        On Error Resume Next
        G_NewRepGroup(i).Sheets(1).Range("A1").Select()
        On Error GoTo 0
        ' ----------------------------------------------------------------------------------------
    End Function
#End Region
End Module
End Namespace
