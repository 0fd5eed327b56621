Namespace Torlafen.Net
Module M06_Common2

    'Lines:49
    Function OpenForAppend(ByVal strPath As String, ByVal strFileName As String, ByRef intFile As Integer) As Boolean

        'OPENS THE EXISTING SEQUENTIAL FILE FOR APPEND
        'IF FILE MISSING CREATE NEW FILE WITH APPEND

        'Test the read only attribute of directory
        If (My.Computer.FileSystem.GetDirectoryInfo(strPath).Attributes And _
                            IO.FileAttributes.ReadOnly) = 0 Then
            ' FileOpen in Append mode creates the file when it is missing and positions writes at
            ' its end.
            Try
                FileOpen(intFile, IO.Path.Combine(strPath, strFileName), OpenMode.Append)
                OpenForAppend = True
            Catch ex As Exception
                Dim strErr As String

                strErr = ex.Message

                ' The file number is closed on failure so the caller can retry with the same
                ' number.
                FileClose(intFile)
                OpenForAppend = False
            End Try
        Else
            ' A read-only directory returns False without any attempt to open, which the caller
            ' treats like a failed open.
            Exit Function
        End If

    End Function

    'Lines:55
    Sub Info_Append(ByVal blnBothValues As Boolean, ByVal strTab As String, ByVal strTxt As String, ByVal ParamArray vntVal() As String)

        'DEFINES ACTION SUMMARY STRING AND PRINTS IT TO THE LOGBOOK TEXT FILE

        Dim strInfo As String
        Dim strText As String

        ' A ParamArray passed an explicit Nothing arrives as Nothing, so nothing is logged for
        ' that table.
        If IsNothing(vntVal) Then Exit Sub
        'if this sub does not follow after the key event, exit
        'When tables errors diagnostics are called, some of
        'the tables will not be compared or it is not important
        'to log changes.
        'When Nothing is passed explicitely, except table name
        'and table description, also no value is passed. This
        'tells the sub that this table will not be logged.

        On Error Resume Next

        ' Under Resume Next, if vntVal holds fewer items than the layout below indexes, the whole
        ' strText assignment is skipped. The entry is then still written, with only this table
        ' prefix.
        strInfo = strTab & "; " & Trim(strTxt) & " : "

        Select Case strTab
            Case "TS00"
                ' With blnBothValues the values come in old/new pairs: 6 items for TS00 and 10 for
                ' SOURCES. Without it there is one value per field: 3 and 5.
                If blnBothValues Then
                    strText = Msg(1347, 0) & " '" & vntVal(0) & "' -> '" & vntVal(1) & _
                              "', " & Msg(1349, 0) & " '" & vntVal(2) & "' -> '" & _
                              vntVal(3) & ", " & Msg(1348, 0) & " '" & vntVal(4) & "' -> '" & _
                              vntVal(5) & "' "
                Else
                    strText = Msg(1347, 0) & " = '" & vntVal(0) & "', " & _
                                Msg(1349, 0) & " = '" & vntVal(1) & "', " & _
                                Msg(1348, 0) & " = '" & vntVal(2) & "' "
                End If
            Case "SOURCES"
                If blnBothValues Then
                    strText = Msg(781, 0) & " '" & vntVal(0) & "' -> '" & vntVal(1) & _
                              "', " & Msg(1485, 0) & " '" & vntVal(2) & "' -> '" & _
                              vntVal(3) & "', " & Msg(1482, 0) & " '" & vntVal(4) & "' -> '" & _
                              vntVal(5) & "', " & Msg(1483, 0) & " '" & vntVal(6) & "' -> '" & _
                              vntVal(7) & "', " & Msg(1484, 0) & " '" & vntVal(8) & "' -> '" & _
                              vntVal(9) & "' "
                Else
                    strText = Msg(781, 0) & " = '" & vntVal(0) & "', " & _
                                Msg(1485, 0) & " = '" & vntVal(1) & "', " & _
                                Msg(1482, 0) & " = '" & vntVal(2) & "', " & _
                                Msg(1483, 0) & " = '" & vntVal(3) & "', " & _
                                Msg(1484, 0) & " = '" & vntVal(4) & "' "
                End If
            ' Only TS00 and SOURCES have a layout. Any other table beeps and writes nothing.
            Case Else
                ErrBeep()
                Exit Sub
        End Select

        On Error GoTo 0

        Call Info_PrintToFile(strInfo & strText, PathTo.LogBook, "LOGBOOK", ".TXT")

    End Sub

    'Lines:76
    Sub Info_PrintToFile(ByVal strText As String, ByVal strPath As String, ByVal strName As String, ByVal strExt As String)

        'COLLECTS INCOMING EVENTS
        'EXPECTS A FORMATED STRING TO BE PASSED - SEE Info_Append(...)

        Dim strFile As String
        Dim VietJmeno As String
        Dim intFile As Integer
        Dim intCount As Integer
        Dim strBackup As String
        Dim strLine As String
        Dim strErr As String

        On Error GoTo lblEnd

        'Main body of the sub_______________________________________________
        strFile = strPath & strName & strExt
        ' strFile joins strPath and strName with no separator, while OpenForAppend uses
        ' Path.Combine. strPath must therefore end with a directory separator, or the size check
        ' below looks at a different file from the one just written.
        intFile = FreeFile()

        'Get user responsible for the value change
        VietJmeno = WhoAmI("")

        'Construct default line for printing
        strLine = Space(26)
        ' Mid never lengthens the 26-character prefix, so the name goes in columns 1-10 and the
        ' user ID in 14-23, each followed by " ; ". Of the four characters " ;  ", only three fit
        ' at column 24. Example: name "ABC" and ID "7" give "ABC       ; 7         ; " followed by
        ' the entry text.
        Mid(strLine, 1) = VietJmeno
        Mid(strLine, 11) = " ; "
        Mid(strLine, 14) = USR.ID
        Mid(strLine, 24) = " ;  "
        strLine = strLine & strText & " " & Msg(1365, 0) & " = '" & GetAppDateTime(Date.Now, True) & "' "

        'Open and write
        For intCount = 1 To 5
            ' OpenForAppend closes the handle when it fails, so the same file number can be reused
            ' on each of the five attempts. Cekacka(1000) runs between attempts.
            If OpenForAppend(strPath, strName & strExt, intFile) Then Exit For
            Cekacka(1000)
        Next
        ' This write runs even when all five opens failed. The error then jumps to lblEnd, which
        ' closes the handle, so the entry is lost and no size check is made.
        PrintLine(intFile, strLine)
        FileClose(intFile)

        'Kontrola velikosti Logbook-u
        If My.Computer.FileSystem.GetFileInfo(strFile).Length > 2E+06 Then
            ' Once the logbook passes 2,000,000 bytes it is copied to the first free numbered
            ' backup and then removed, so the next entry starts a new file.
            intCount = 0
            Do
                ' The last three characters of the path (the extension) are replaced by a
                ' three-digit counter. Example: "LOGBOOK.TXT" becomes "LOGBOOK.000", or
                ' "LOGBOOK.001" if .000 already exists.
                strBackup = Left(strFile, Len(strFile) - 3) & Format(intCount, "000")
                intCount = intCount + 1
            Loop While FilePresent(strBackup)
            ' The logbook is deleted only after a successful copy, so a failed copy leaves the
            ' oversized file in place.
            If Not KopirujSoubor(strFile, strBackup, 0, strErr) Then Exit Sub
            Call KillFile(strFile)
        End If

        Exit Sub
lblEnd:
        FileClose(intFile)

    End Sub

    'Lines:79
    Function Task_Open(ByVal Frm As Form) As Boolean

        Dim strAns As String
        Dim strTitle As String
        Dim strCurName As String
        Dim strCurPath As String
        Dim blnTSKopen As Boolean

        'SAVES PRESENT TASK IF CHANGED AND OPENS NEW TASK
        If TSK.TaskChanged Then
            strTitle = GetTaskCapt(False, True)
            If AnswerIsYes(strTitle, Msg(448, -1) & vbNewLine & Msg(932, -1), 1) Then
                Call Task_Save()
                GUI_MessBar("", 4)
            End If
            ' The flag is cleared whatever the answer, so unsaved changes are dropped when the
            ' user declines to save.
            TSK.TaskChanged = False
        End If

        strCurName = WRK.JustName
        strCurPath = WRK.Path
        ' With no current task path, the dialog starts in the task directory.
        If strCurPath = "" Then strCurPath = PathTo.Task
        If G_PrivTasks Then
            If PathTo.UserDir <> "" Then
                ' With private tasks on, a start path outside the user directory is replaced by
                ' the user directory and the name is cleared. The test is a case-insensitive
                ' substring match that takes "/" and "\" alike.
                If InStr(Replace(strCurPath.ToUpper, "/", "\"), Replace(PathTo.UserDir.ToUpper, "/", "\")) = 0 Then
                    strCurPath = PathTo.UserDir
                    strCurName = ""
                End If
            End If
        End If

        WRK.Pattern = ".BDT"
        WRK.CaptCheck = ""
        If USR.ID <> "" Then WRK.CaptCheck = Msg(1605, -1)
        WRK.PressedOK = False
        WRK.Checked = False
        ' The dialog fills WRK.JustName, WRK.Path and WRK.Checked. The check box caption is set
        ' only when a user is logged in.
        blnTSKopen = IsFileSelectedExt(Msg(31, -1), Msg(33, -1), strCurName, strCurPath, _
                                       ".BDT", "", Frm)
        If Not blnTSKopen Then Exit Function
        Frm.Refresh()
        ' An empty name after a confirmed dialog counts as no selection.
        If WRK.JustName = "" Then Return False
        If G_PrivTasks Then
            If PathTo.UserDir <> "" Then
                ' The selection is checked again because the user can browse out of the user
                ' directory in the dialog. A rejected selection clears WRK.JustName.
                If InStr(Replace(WRK.Path.ToUpper, "/", "\"), Replace(PathTo.UserDir.ToUpper, "/", "\")) = 0 Then
                    ErrBeep()
                    Dim strMsg As String = Msg(856, -1) & ": " & vbNewLine & WRK.Path
                    'Assume selected task from other directory than users Task directory
                    MsgBox(strMsg, MsgBoxStyle.Information, Msg(31, -1))
                    WRK.JustName = ""
                    Return False
                End If
            End If
        End If

        strTitle = Msg(770, -1)
        If Frm.Name.ToUpper = "frmGUI".ToUpper Then GUI_MessBar(strTitle, 4)

        'Open existing task
        blnTSKopen = Task_Load()
        ' ORI_Unpack runs only when the task loaded and the dialog check box was ticked. Checked
        ' is reset so the next open starts unticked.
        If blnTSKopen And WRK.Checked Then
            If Not ORI_Unpack() Then
            End If
            WRK.Checked = False
        End If

        ' These view settings are reset whether or not the load succeeded, and TaskChanged is
        ' cleared so the reset itself does not count as a change.
        ZM.MenuPres = 1
        ZM.Scrollbars = True
        ZM.GridLines = False
        ZM.TrackComp = 0
        ZM.StrmValues = False
        G_PermanentBubbles = False
        GUI_UncheckFlowsheetParams()  'set zoom mode # on, zoom to fit # on
        GUI_MessBar("", 4)
        TSK.TaskChanged = False

        Return blnTSKopen

    End Function

    'Lines:41
    Sub FillModelArray(ByRef Arr2D As String(,))

        'It is necessary to be consisted with DecodePropCode

        ReDim Arr2D(15, 1)

        Dim intIHF As Integer
        ' Row r holds entry r + 1: IHF entries first, then IHF3 entries from IHF.n + 1. IHF3.n
        ' must not exceed 16, the fixed row count.
        If IHF.n = 0 Then DefIHF()

        For intIHF = 1 To IHF.n
            Arr2D(intIHF - 1, 0) = IHF.ID(intIHF)
            Arr2D(intIHF - 1, 1) = IHF.Desc(intIHF)
        Next intIHF

        ' When IHF3.n is not above IHF.n this loop does nothing and the remaining rows stay empty.
        For intIHF = IHF.n + 1 To IHF3.n
            Arr2D(intIHF - 1, 0) = IHF3.ID(intIHF)
            Arr2D(intIHF - 1, 1) = IHF3.Desc(intIHF)
        Next intIHF

    End Sub

    'Lines:49
    Sub FillModelArray4(ByRef Arr2D As String(,))

        'Filling array for original data

        ReDim Arr2D(IHF4.n - 1, 1)

        If IHF.n = 0 Then DefIHF()

        Dim intIHF As Integer
        Dim intModel As Integer

        For intIHF = 1 To IHF.n
            Arr2D(intIHF - 1, 0) = IHF.ID(intIHF)
            Arr2D(intIHF - 1, 1) = IHF.Desc(intIHF)
        Next intIHF

        ' intModel is the last filled row index. Entries of IHF4 with an empty ID are skipped, so
        ' the rows stay packed.
        intModel = IHF.n - 1
        For intIHF = IHF.n + 1 To IHF4.n
            If IHF4.ID(intIHF) <> "" Then
                intModel = intModel + 1
                Arr2D(intModel, 0) = IHF4.ID(intIHF)
                Arr2D(intModel, 1) = IHF4.Desc(intIHF)
            End If
        Next intIHF

        ' The array is cut to intModel + 1 rows. Example: IHF.n = 3, IHF4.n = 6 and IHF4.ID(5) =
        ' "" give rows 0-2 from IHF and rows 3-4 from entries 4 and 6, so the upper bound is 4.
        RedimPreserveStr2(Arr2D, intModel, 1)

    End Sub

    'Lines:42
    Function IsTaskSaved() As Boolean

        Dim intSaved As Integer
        Dim strTitle As String
        Dim strText As String

        strTitle = GetTaskCapt(False, True)
        strText = Msg(808, -1) & vbNewLine & Msg(820, -1) & vbNewLine & vbNewLine & Msg(789, -1)
        If Not SugAccepted(strTitle, strText, "", "", intSaved) Then Return False
        ' The .BAK copy is taken only when the user chose option 1 and ORI_Pack succeeded. It is
        ' made before Task_Save overwrites the .BDT file.
        If intSaved = 1 Then If ORI_Pack() Then Call FileBackUp(WRK.Path & WRK.JustName & ".BDT", ".BAK")
        Call Task_Save()
        GUI_MessBar("", 4)
        TSK.TaskChanged = False
        BDT.Solved = False

        Return True

    End Function

    'Lines:142
    Sub DelAccessory(ByVal TheVar As String, ByVal VarPos As Integer)

        'T gives Right: Pipe -2 or Phase -4
        'used in CheckVarTP and in Yields processing

        'Disemploy and remove an accesory from vars, then
        'ressets all indices and whole blocks for reactions, functions
        'and phases if those were entered
        'Changes value only if accesory deleted is indexed

        Dim jFunc As Integer
        Dim jVar As Integer
        Dim jRow As Integer
        Dim intItem As Integer
        Dim intCount, intNeed As Integer

        ' History is removed while VarPos still points to the item being deleted. Functions ("F")
        ' keep their history.
        If TheVar <> "F" Then Call DelHistoryItem(TheVar, VarPos, 0)

        Select Case TheVar

            Case "C"
                DelAccessoryC(VarPos)

            Case "R"
                ' Every deletion below follows the same order: shift the entries above VarPos down
                ' by one, lower every stored index greater than VarPos, and only then decrement
                ' the count. The loops rely on the old count, and the last slot keeps a stale
                ' copy.
                For jVar = VarPos To BDT.Reac.n - 1
                    BDT.Reac.ID(jVar) = BDT.Reac.ID(jVar + 1)
                    BDT.Reac.Desc(jVar) = BDT.Reac.Desc(jVar + 1)
                    BDT.Reac.Heat(jVar) = BDT.Reac.Heat(jVar + 1)
                    BDT.Reac.HeatA(jVar) = BDT.Reac.HeatA(jVar + 1)
                    For jFunc = 1 To BDT.C.n
                        BDT.Reac.SC(jVar, jFunc) = BDT.Reac.SC(jVar + 1, jFunc)
                        BDT.Reac.SCA(jVar, jFunc) = BDT.Reac.SCA(jVar + 1, jFunc)
                    Next jFunc
                Next jVar

                'likvidace aktivity (r) na USTR
                For jVar = 1 To BDT.RNode.n
                    ' intNeed keeps the old reaction count of the ratio node, so the shift and
                    ' renumber loops below still cover the emptied last slot.
                    intNeed = BDT.RNode.NR(jVar)
                    intItem = 0
                    For jFunc = 1 To intNeed
                        If VarPos = BDT.RNode.Reac(jVar, jFunc) Then
                            BDT.RNode.NR(jVar) = BDT.RNode.NR(jVar) - 1
                            intItem = jFunc ' umisleny nazev
                            Exit For
                        End If
                    Next jFunc
                    If intItem > 0 Then
                        For jFunc = intItem To intNeed - 1
                            BDT.RNode.Reac(jVar, jFunc) = BDT.RNode.Reac(jVar, jFunc + 1)
                        Next jFunc
                        ' The freed last slot is set to 0. Zero is never greater than VarPos, so
                        ' the renumbering below leaves it alone.
                        BDT.RNode.Reac(jVar, intNeed) = 0
                    End If
                    For jFunc = 1 To intNeed
                        If VarPos < BDT.RNode.Reac(jVar, jFunc) Then BDT.RNode.Reac(jVar, jFunc) = BDT.RNode.Reac(jVar, jFunc) - 1
                    Next jFunc
                Next jVar

                'Remove ratio node
                For jVar = BDT.RNode.n To 1 Step -1
                    ' Ratio nodes with no reactions and InvR = 0 are removed. The loop runs from
                    ' the top down because DelRNode shifts the entries above the one it removes.
                    If BDT.RNode.NR(jVar) = 0 And BDT.RNode.InvR(jVar) = 0 Then
                        intCount = BDT.RNode.Node(jVar)
                        Call DelRNode(intCount)
                    End If
                Next jVar

                'Index group parameters
                For jVar = 1 To BDT.Group.n
                    Call UpdateIndicesGrp(jVar, "RE", "", Trim(VarPos.ToString), VarPos)
                Next

                'Update schema
                Call DrawSchema(False)
                ' The reaction count drops only after the group indices and the schema are
                ' updated, so those steps still see the old count.
                BDT.Reac.n = BDT.Reac.n - 1

            Case "F"
                For jVar = VarPos To BDT.F.n - 1
                    BDT.F.ID(jVar) = BDT.F.ID(jVar + 1)
                    BDT.F.Desc(jVar) = BDT.F.Desc(jVar + 1)
                    For jRow = 0 To 4
                        BDT.F.Coef(jVar, jRow) = BDT.F.Coef(jVar + 1, jRow)
                        BDT.F.CoefA(jVar, jRow) = BDT.F.CoefA(jVar + 1, jRow)
                    Next jRow
                Next jVar

                'likvidace funkci na USTR
                For jVar = 1 To BDT.HNode.n
                    ' HNode.Func has one row for each stream entering the node, so the row count
                    ' comes from nInS of the node it points to.
                    intCount = BDT.Node.nInS(BDT.HNode.Node(jVar))
                    For jRow = 1 To intCount
                        'Function is used
                        If BDT.HNode.Func(jVar, jRow, 0) > VarPos And BDT.HNode.Func(jVar, jRow, 0) > 0 Then
                            BDT.HNode.Func(jVar, jRow, 0) = BDT.HNode.Func(jVar, jRow, 0) - 1
                        End If
                    Next jRow
                Next jVar

                'likvidace funkci na vyemeniku
                For jVar = 1 To BDT.Exch.n
                    ' In the exchanger stream arrays, column 0 holds a function index, 1 a
                    ' temperature, 2 a pressure and 3 a wetness (X) index. Each deletion renumbers
                    ' only its own column.
                    If BDT.Exch.CI(jVar, 0) > VarPos And BDT.Exch.CI(jVar, 0) > 0 Then
                        BDT.Exch.CI(jVar, 0) = BDT.Exch.CI(jVar, 0) - 1
                    End If
                    If BDT.Exch.CO(jVar, 0) > VarPos And BDT.Exch.CO(jVar, 0) > 0 Then
                        BDT.Exch.CO(jVar, 0) = BDT.Exch.CO(jVar, 0) - 1
                    End If
                    If BDT.Exch.HI(jVar, 0) > VarPos And BDT.Exch.HI(jVar, 0) > 0 Then
                        BDT.Exch.HI(jVar, 0) = BDT.Exch.HI(jVar, 0) - 1
                    End If
                    If BDT.Exch.HO(jVar, 0) > VarPos And BDT.Exch.HO(jVar, 0) > 0 Then
                        BDT.Exch.HO(jVar, 0) = BDT.Exch.HO(jVar, 0) - 1
                    End If
                Next jVar

                'update UDE
                For jVar = 1 To BDT.UDE.n
                    BDT.UDE.Body(jVar) = UpdateIndexesUDE(BDT.UDE.Body(jVar), "F", VarPos, 0)
                Next jVar
                'no need to update index for bal groups
                BDT.F.n = BDT.F.n - 1

            Case "T"
                'to pevne spojit se stavem var odradkovanym na str 20 u dibr.
                Call IncidStreams()  'Synch Function of CI with CO

                ' IncidStreams runs before the temperatures shift.
                For jVar = VarPos To BDT.T.n - 1
                    BDT.T.ID(jVar) = BDT.T.ID(jVar + 1)
                    BDT.T.Desc(jVar) = BDT.T.Desc(jVar + 1)
                    BDT.T.Tp(jVar) = BDT.T.Tp(jVar + 1)
                    BDT.T.InV(jVar) = BDT.T.InV(jVar + 1)
                    BDT.T.OutV(jVar) = BDT.T.OutV(jVar + 1)
                    BDT.T.MErr(jVar) = BDT.T.MErr(jVar + 1)
                    BDT.T.AbsErr(jVar) = BDT.T.AbsErr(jVar + 1)
                    BDT.T.ImpRef(jVar) = BDT.T.ImpRef(jVar + 1)
                    BDT.T.ExpTag(jVar) = BDT.T.ExpTag(jVar + 1)
                    BDT.T.OrigSet(jVar) = BDT.T.OrigSet(jVar + 1)
                    BDT.T.Comm(jVar) = BDT.T.Comm(jVar + 1)
                    BDT.PrepT(jVar).UDE = BDT.PrepT(jVar + 1).UDE
                Next jVar

                'likvidace teplot na vymeniku
                For jVar = 1 To BDT.Exch.n
                    If BDT.Exch.CI(jVar, 1) > VarPos Then BDT.Exch.CI(jVar, 1) = BDT.Exch.CI(jVar, 1) - 1
                    If BDT.Exch.CO(jVar, 1) > VarPos Then BDT.Exch.CO(jVar, 1) = BDT.Exch.CO(jVar, 1) - 1
                    If BDT.Exch.HI(jVar, 1) > VarPos Then BDT.Exch.HI(jVar, 1) = BDT.Exch.HI(jVar, 1) - 1
                    If BDT.Exch.HO(jVar, 1) > VarPos Then BDT.Exch.HO(jVar, 1) = BDT.Exch.HO(jVar, 1) - 1
                Next jVar

                For jVar = 1 To BDT.HNode.n
                    intCount = BDT.Node.nInS(BDT.HNode.Node(jVar))
                    For jRow = 1 To intCount
                        'Temperature is used
                        If BDT.HNode.Func(jVar, jRow, 1) > VarPos Then BDT.HNode.Func(jVar, jRow, 1) = BDT.HNode.Func(jVar, jRow, 1) - 1
                    Next jRow
                Next jVar

                For jVar = 1 To BDT.Strm.n
                    ' T1Pipe and T2Pipe are renumbered only for streams with HyS = 1.
                    If BDT.HyS(jVar) = 1 Then
                        If BDT.T1Pipe(jVar) > VarPos Then BDT.T1Pipe(jVar) = BDT.T1Pipe(jVar) - 1
                        If BDT.T2Pipe(jVar) > VarPos Then BDT.T2Pipe(jVar) = BDT.T2Pipe(jVar) - 1
                    End If
                Next jVar

                'likvidace teplot proudu zavislych
                For jVar = 1 To BDT.Strm.n
                    If BDT.sTemp(jVar).Var > VarPos Then BDT.sTemp(jVar).Var = BDT.sTemp(jVar).Var - 1
                Next jVar

                'update UDE
                For jVar = 1 To BDT.UDE.n
                    BDT.UDE.Body(jVar) = UpdateIndexesUDE(BDT.UDE.Body(jVar), "T", VarPos, 0)
                Next jVar

                'index group parameters
                For jVar = 1 To BDT.Group.n
                    Call UpdateIndicesGrp(jVar, "T", "", "", VarPos)
                Next jVar

                Call UpdateIndicesImpRef("T", VarPos, 0)

                BDT.T.n = BDT.T.n - 1

            Case "P"
                'to pevne spojit se stavem var odradkovanym na str 20 u dibr.
                For jVar = VarPos To BDT.P.n - 1
                    BDT.P.ID(jVar) = BDT.P.ID(jVar + 1)
                    BDT.P.Desc(jVar) = BDT.P.Desc(jVar + 1)
                    BDT.P.Tp(jVar) = BDT.P.Tp(jVar + 1)
                    BDT.P.InV(jVar) = BDT.P.InV(jVar + 1)
                    BDT.P.OutV(jVar) = BDT.P.OutV(jVar + 1)
                    BDT.P.MErr(jVar) = BDT.P.MErr(jVar + 1)
                    BDT.P.AbsErr(jVar) = BDT.P.AbsErr(jVar + 1)
                    BDT.P.ImpRef(jVar) = BDT.P.ImpRef(jVar + 1)
                    BDT.P.ExpTag(jVar) = BDT.P.ExpTag(jVar + 1)
                    BDT.P.OrigSet(jVar) = BDT.P.OrigSet(jVar + 1)
                    BDT.P.Comm(jVar) = BDT.P.Comm(jVar + 1)
                    BDT.PrepP(jVar).UDE = BDT.PrepP(jVar + 1).UDE
                Next jVar

                'likvidace tlaku na vymeniku
                For jVar = 1 To BDT.Exch.n
                    ' Column 2 of the exchanger stream arrays holds pressure indices.
                    If BDT.Exch.CI(jVar, 2) > VarPos Then BDT.Exch.CI(jVar, 2) = BDT.Exch.CI(jVar, 2) - 1
                    If BDT.Exch.CO(jVar, 2) > VarPos Then BDT.Exch.CO(jVar, 2) = BDT.Exch.CO(jVar, 2) - 1
                    If BDT.Exch.HI(jVar, 2) > VarPos Then BDT.Exch.HI(jVar, 2) = BDT.Exch.HI(jVar, 2) - 1
                    If BDT.Exch.HO(jVar, 2) > VarPos Then BDT.Exch.HO(jVar, 2) = BDT.Exch.HO(jVar, 2) - 1
                Next jVar

                For jVar = 1 To BDT.HNode.n
                    intCount = BDT.Node.nInS(BDT.HNode.Node(jVar))
                    For jRow = 1 To intCount
                        'Pressure is used
                        If BDT.HNode.Func(jVar, jRow, 2) > VarPos Then BDT.HNode.Func(jVar, jRow, 2) = BDT.HNode.Func(jVar, jRow, 2) - 1
                    Next jRow
                Next jVar

                For jVar = 1 To BDT.Node.n
                    If BDT.Node.HyN(jVar) = 1 Then
                        If BDT.Node.Pres(jVar) > VarPos Then BDT.Node.Pres(jVar) = BDT.Node.Pres(jVar) - 1
                    End If
                Next jVar

                'likvidace tlakov proudu zavislych
                For jVar = 1 To BDT.Strm.n
                    If BDT.SPres(jVar).Var > VarPos Then BDT.SPres(jVar).Var = BDT.SPres(jVar).Var - 1
                Next jVar

                'update UDE
                For jVar = 1 To BDT.UDE.n
                    BDT.UDE.Body(jVar) = UpdateIndexesUDE(BDT.UDE.Body(jVar), "P", VarPos, 0)
                Next jVar

                'index group parameters
                For jVar = 1 To BDT.Group.n
                    Call UpdateIndicesGrp(jVar, "P", "", "", VarPos)
                Next jVar

                Call UpdateIndicesImpRef("P", VarPos, 0)

                BDT.P.n = BDT.P.n - 1

            Case "X"
                'to pevne spojit se stavem var odradkovanym na str 20 u dibr.
                For jVar = VarPos To BDT.X.n - 1
                    BDT.X.ID(jVar) = BDT.X.ID(jVar + 1)
                    BDT.X.Desc(jVar) = BDT.X.Desc(jVar + 1)
                    BDT.X.Tp(jVar) = BDT.X.Tp(jVar + 1)
                    BDT.X.InV(jVar) = BDT.X.InV(jVar + 1)
                    BDT.X.OutV(jVar) = BDT.X.OutV(jVar + 1)
                    BDT.X.MErr(jVar) = BDT.X.MErr(jVar + 1)
                    BDT.X.AbsErr(jVar) = BDT.X.AbsErr(jVar + 1)
                    BDT.X.ImpRef(jVar) = BDT.X.ImpRef(jVar + 1)
                    BDT.X.ExpTag(jVar) = BDT.X.ExpTag(jVar + 1)
                    BDT.X.OrigSet(jVar) = BDT.X.OrigSet(jVar + 1)
                    BDT.X.Comm(jVar) = BDT.X.Comm(jVar + 1)
                    BDT.PrepX(jVar).UDE = BDT.PrepX(jVar + 1).UDE
                Next jVar

                'likvidace zapach na vymeniku
                For jVar = 1 To BDT.Exch.n
                    ' Column 3 of the exchanger stream arrays holds wetness (X) indices.
                    If BDT.Exch.CI(jVar, 3) > VarPos Then BDT.Exch.CI(jVar, 3) = BDT.Exch.CI(jVar, 3) - 1
                    If BDT.Exch.CO(jVar, 3) > VarPos Then BDT.Exch.CO(jVar, 3) = BDT.Exch.CO(jVar, 3) - 1
                    If BDT.Exch.HI(jVar, 3) > VarPos Then BDT.Exch.HI(jVar, 3) = BDT.Exch.HI(jVar, 3) - 1
                    If BDT.Exch.HO(jVar, 3) > VarPos Then BDT.Exch.HO(jVar, 3) = BDT.Exch.HO(jVar, 3) - 1
                Next jVar

                For jVar = 1 To BDT.HNode.n
                    intCount = BDT.Node.nInS(BDT.HNode.Node(jVar))
                    For jRow = 1 To intCount
                        'Wetness is used
                        If BDT.HNode.Func(jVar, jRow, 3) > VarPos Then BDT.HNode.Func(jVar, jRow, 3) = BDT.HNode.Func(jVar, jRow, 3) - 1
                    Next jRow
                Next jVar

                'likvidace zapach proudu zavislych
                For jVar = 1 To BDT.Strm.n
                    If BDT.SWetn(jVar).Var > VarPos Then BDT.SWetn(jVar).Var = BDT.SWetn(jVar).Var - 1
                Next jVar

                'update UDE
                For jVar = 1 To BDT.UDE.n
                    BDT.UDE.Body(jVar) = UpdateIndexesUDE(BDT.UDE.Body(jVar), "X", VarPos, 0)
                Next jVar

                'index group parameters
                For jVar = 1 To BDT.Group.n
                    Call UpdateIndicesGrp(jVar, "X", "", "", VarPos)
                Next jVar

                Call UpdateIndicesImpRef("X", VarPos, 0)

                BDT.X.n = BDT.X.n - 1

            Case "EPS"
                'to pevne spojit se stavem var odradkovanym na str 20 u dibr.
                For jVar = VarPos To BDT.Eps.n - 1
                    BDT.Eps.ID(jVar) = BDT.Eps.ID(jVar + 1)
                    BDT.Eps.Desc(jVar) = BDT.Eps.Desc(jVar + 1)
                    BDT.Eps.Tp(jVar) = BDT.Eps.Tp(jVar + 1)
                    BDT.Eps.InV(jVar) = BDT.Eps.InV(jVar + 1)
                    BDT.Eps.OutV(jVar) = BDT.Eps.OutV(jVar + 1)
                    BDT.Eps.MErr(jVar) = BDT.Eps.MErr(jVar + 1)
                    BDT.Eps.AbsErr(jVar) = BDT.Eps.AbsErr(jVar + 1)
                    BDT.Eps.ImpRef(jVar) = BDT.Eps.ImpRef(jVar + 1)
                    BDT.Eps.ExpTag(jVar) = BDT.Eps.ExpTag(jVar + 1)
                    BDT.Eps.OrigSet(jVar) = BDT.Eps.OrigSet(jVar + 1)
                    BDT.Eps.Comm(jVar) = BDT.Eps.Comm(jVar + 1)
                    BDT.PrepEps(jVar).UDE = BDT.PrepEps(jVar + 1).UDE
                Next jVar

                For jVar = 1 To BDT.Strm.n
                    'Epsilon streams take only two indexes of epsilons, but
                    'V array is long enough
                    If BDT.HyS(jVar) = 1 Then
                        ' EpsPipe is renumbered only for streams with HyS = 1.
                        If BDT.EpsPipe(jVar) > VarPos Then BDT.EpsPipe(jVar) = BDT.EpsPipe(jVar) - 1
                    End If
                Next jVar

                'update UDE nema vliv na vnitrni data UDE
                For jVar = 1 To BDT.UDE.n
                    BDT.UDE.Body(jVar) = UpdateIndexesUDE(BDT.UDE.Body(jVar), "EPS", VarPos, 0)
                Next jVar

                'index group parameters
                For jVar = 1 To BDT.Group.n
                    Call UpdateIndicesGrp(jVar, "EPS", "", "", VarPos)
                Next jVar

                Call UpdateIndicesImpRef("EPS", VarPos, 0)

                BDT.Eps.n = BDT.Eps.n - 1

            Case "V"
                'to pevne spojit se stavem var odradkovanym na str 20 u dibr.
                For jVar = VarPos To BDT.A.n - 1
                    BDT.A.ID(jVar) = BDT.A.ID(jVar + 1)
                    BDT.A.Desc(jVar) = BDT.A.Desc(jVar + 1)
                    BDT.A.Tp(jVar) = BDT.A.Tp(jVar + 1)
                    BDT.A.InV(jVar) = BDT.A.InV(jVar + 1)
                    BDT.A.OutV(jVar) = BDT.A.OutV(jVar + 1)
                    BDT.A.MErr(jVar) = BDT.A.MErr(jVar + 1)
                    BDT.A.AbsErr(jVar) = BDT.A.AbsErr(jVar + 1)
                    BDT.A.ImpRef(jVar) = BDT.A.ImpRef(jVar + 1)
                    BDT.A.ExpTag(jVar) = BDT.A.ExpTag(jVar + 1)
                    BDT.A.OrigSet(jVar) = BDT.A.OrigSet(jVar + 1)
                    BDT.A.Comm(jVar) = BDT.A.Comm(jVar + 1)
                    BDT.PrepAux(jVar).UDE = BDT.PrepAux(jVar + 1).UDE
                Next jVar

                'likvidace vscosti na proudu
                For jVar = 1 To BDT.Strm.n
                    If BDT.SDens(jVar).Var > VarPos Then BDT.SDens(jVar).Var = BDT.SDens(jVar).Var - 1
                    If BDT.SVisc(jVar).Var > VarPos Then BDT.SVisc(jVar).Var = BDT.SVisc(jVar).Var - 1
                Next

                'update UDE
                For jVar = 1 To BDT.UDE.n
                    BDT.UDE.Body(jVar) = UpdateIndexesUDE(BDT.UDE.Body(jVar), "V", VarPos, 0)
                Next jVar

                'Index group parameters
                For jVar = 1 To BDT.Group.n
                    Call UpdateIndicesGrp(jVar, "V", "", "", VarPos)
                Next jVar

                Dim xLen As Integer
                'likvidace indexu v parametrech definujicich slozky
                For jVar = 1 To BDT.C.n
                    ' NEC may be negative, and its absolute value is the number of ECX entries
                    ' used by the component.
                    xLen = Math.Abs(BDT.C.NEC(jVar))
                    For jRow = 1 To xLen
                        BDT.C.ECX(jVar, jRow) = UpdateIndicesComp(BDT.C.ECX(jVar, jRow), "V", VarPos)
                    Next
                    BDT.C.CHL(jVar) = UpdateIndicesComp(BDT.C.CHL(jVar), "V", VarPos)
                Next jVar
                'likvidace indexu v parametrech definujicich reakce
                For jVar = 1 To BDT.Reac.n
                    ' Auxiliary variables are also referenced from reaction coefficients and
                    ' heats, so these indices shift too.
                    For jRow = 1 To BDT.C.n
                        If BDT.Reac.SCA(jVar, jRow) > VarPos Then BDT.Reac.SCA(jVar, jRow) = BDT.Reac.SCA(jVar, jRow) - 1
                    Next jRow
                    If BDT.Reac.HeatA(jVar) > VarPos Then BDT.Reac.HeatA(jVar) = BDT.Reac.HeatA(jVar) - 1
                Next jVar

                'likvidace indexu v parametrech definujicich funkce
                For jVar = 1 To BDT.F.n
                    ' Only CoefA columns 1 to 4 are renumbered here.
                    For jRow = 1 To 4
                        If BDT.F.CoefA(jVar, jRow) > VarPos Then BDT.F.CoefA(jVar, jRow) = BDT.F.CoefA(jVar, jRow) - 1
                    Next jRow
                Next jVar

                Call UpdateIndicesImpRef("V", VarPos, 0)

                BDT.A.n = BDT.A.n - 1

            ' An unknown type returns before UpdateArrays and before the task is marked changed.
            Case Else
                Exit Sub

        End Select

        ' UpdateArrays runs after the count has been decremented.
        Call UpdateArrays()
        TSK.TaskChanged = True

    End Sub

    'Lines:65
    Sub DelAccessoryC(ByVal CompPos As Integer)

        Dim jVar As Integer
        Dim jCol As Integer
        Dim jRow As Integer
        Dim intCount As Integer
        Dim intItem As Integer

        'likvidace slozek na USTR
        ', funkci Q a reakcich
        Dim xLen As Integer
        ' Component columns shift in every array that has one: the component's own data, the
        ' reaction coefficients, and the per-stream values.
        For jVar = CompPos To BDT.C.n - 1
            BDT.C.ID(jVar) = BDT.C.ID(jVar + 1)
            BDT.C.Desc(jVar) = BDT.C.Desc(jVar + 1)
            BDT.C.DtbID(jVar) = BDT.C.DtbID(jVar + 1)
            BDT.C.DtbPos(jVar) = BDT.C.DtbPos(jVar + 1)
            BDT.C.NEC(jVar) = BDT.C.NEC(jVar + 1)
            BDT.C.CHL(jVar) = BDT.C.CHL(jVar + 1)
            ' NEC is copied before xLen is taken, so the EC and ECX copy uses the length of the
            ' component that moved down.
            xLen = Math.Abs(BDT.C.NEC(jVar))
            For jCol = 1 To xLen
                BDT.C.EC(jVar, jCol) = BDT.C.EC(jVar + 1, jCol)
                BDT.C.ECX(jVar, jCol) = BDT.C.ECX(jVar + 1, jCol)
            Next
            BDT.C.MW(jVar) = BDT.C.MW(jVar + 1)
            BDT.C.DtbTp(jVar) = BDT.C.DtbTp(jVar + 1)
            BDT.C.FHeat(jVar) = BDT.C.FHeat(jVar + 1)
        Next jVar

        ' Reaction coefficient columns shift with the components, using the old component count.
        For jVar = 1 To BDT.Reac.n
            For jRow = CompPos To BDT.C.n - 1
                BDT.Reac.SC(jVar, jRow) = BDT.Reac.SC(jVar, jRow + 1)
                BDT.Reac.SCA(jVar, jRow) = BDT.Reac.SCA(jVar, jRow + 1)
            Next jRow
        Next jVar

        ' For each stream, the component columns above CompPos move down one place.
        For jVar = 1 To BDT.Strm.n
            For jRow = CompPos To BDT.C.n - 1
                BDT.C.Tp(jVar, jRow) = BDT.C.Tp(jVar, jRow + 1)
                BDT.C.InV(jVar, jRow) = BDT.C.InV(jVar, jRow + 1)
                BDT.C.OutV(jVar, jRow) = BDT.C.OutV(jVar, jRow + 1)
                BDT.C.MErr(jVar, jRow) = BDT.C.MErr(jVar, jRow + 1)
                BDT.C.AbsErr(jVar, jRow) = BDT.C.AbsErr(jVar, jRow + 1)
                BDT.C.ImpRef(jVar, jRow) = BDT.C.ImpRef(jVar, jRow + 1)
                BDT.C.ExpTag(jVar, jRow) = BDT.C.ExpTag(jVar, jRow + 1)
                BDT.C.OrigSet(jVar, jRow) = BDT.C.OrigSet(jVar, jRow + 1)
                BDT.C.Comm(jVar, jRow) = BDT.C.Comm(jVar, jRow + 1)
                BDT.PrepC(jVar, jRow).UDE = BDT.PrepC(jVar, jRow + 1).UDE
            Next jRow
        Next jVar

        ' The count drops only after all the column shifts above, which use the old count.
        BDT.C.n = BDT.C.n - 1

        ' With a single component left there is nothing to react or split. All ratio nodes and
        ' reactions are removed and each stream maps to itself, with its concentration basis set
        ' to its flow basis. This matches IsVarUnknown, which treats one component as none.
        If BDT.C.n = 1 Then
            ' The loop ends only because each DelRNode call lowers BDT.RNode.n.
            Do While BDT.RNode.n > 0
                intCount = BDT.RNode.Node(1)
                Call DelRNode(intCount)
            Loop
            BDT.Reac.n = 0
            Call UpdateArrays()
            For jVar = 1 To BDT.Strm.n
                BDT.MS(jVar) = jVar
                BDT.NDS(jVar) = 0
                BDT.ConcBas(jVar) = BDT.FlowBas(jVar)
            Next jVar
            Call DrawSchema(False)
        End If

        'likvidace slozek v parametrech definujicich funkce
        For jVar = 1 To BDT.UDE.n
            BDT.UDE.Body(jVar) = UpdateIndexesUDE(BDT.UDE.Body(jVar), "C", CompPos, 0)
        Next jVar

        'likvidace slozek v parametrech definujicich skupiny
        For jVar = 1 To BDT.Group.n
            Call UpdateIndicesGrp(jVar, "C", "", CStr(CompPos).Trim, CompPos)
        Next jVar

    End Sub

    'Lines:47
    Sub FillCompArray2(ByRef Array2D As String(,))

        'Compounds including heat of formation

        ReDim Array2D(0, 1)
        If Not FilePresent(PathTo.Data & "RFCH.ACCDB") Then Exit Sub
        Dim strSQL As String
        strSQL = GetCompsWithFHeatSQL()
        FileToArray(PathTo.Data, "RFCH.ACCDB", strSQL, Array2D)

    End Sub

    'Lines:47
    Sub FillCompArray3(ByRef Array2D As String(,))

        'All Compounds in table T_COMP

        ReDim Array2D(0, 1)
        If Not FilePresent(PathTo.Data & "RFCH.ACCDB") Then Exit Sub
        Dim strSQL As String
        strSQL = GetAllCompsSQL()
        FileToArray(PathTo.Data, "RFCH.ACCDB", strSQL, Array2D)

    End Sub

    'Lines:47
    Sub FillCompArray4(ByRef Array2D As String(,))

        'All Compounds in table T_COMP, except Mixtures and Blends

        ReDim Array2D(0, 1)
        If Not FilePresent(PathTo.Data & "RFCH.ACCDB") Then Exit Sub
        Dim strSQL As String
        strSQL = GetAllNonMixsSQL()
        FileToArray(PathTo.Data, "RFCH.ACCDB", strSQL, Array2D)

    End Sub

    'Lines:46
    Sub FillElemArray(ByRef Array2D As String(,))

        ReDim Array2D(0, 1)
        If Not FilePresent(PathTo.Data & "RFCH.ACCDB") Then Exit Sub
        Dim strSQL As String
        strSQL = GetElemsSQL()
        FileToArray(PathTo.Data, "RFCH.ACCDB", strSQL, Array2D)

    End Sub

    'Lines:43
    Sub FillStrapArray(ByVal strTab As String, ByRef Array2D As String(,))

        If Not FilePresent(PathTo.Data & "STRAPS.ACCDB") Then Exit Sub
        ReDim Array2D(0, 1)
        Dim strSQL As String
        strSQL = GetStrapTables_SQL(strTab, "ID,DESCR")
        FileToArray(PathTo.Data, "STRAPS.ACCDB", strSQL, Array2D)

    End Sub

    'Lines:49
    Function GetViewRows(ByVal Lvw As ListView, ByVal sngHeight As Integer) As Integer

        Dim itmLvw As ListViewItem
        Dim lngHeight As Integer
        Dim sngRows As Integer
        Dim Margin As Integer

        sngRows = 0
        If Lvw.Items.Count > 0 Then
            itmLvw = Lvw.Items(0)
            lngHeight = itmLvw.Bounds.Height
            ' CInt rounds to the nearest integer, with halves going to the even number. Example:
            ' 300 / 17 = 17.6 gives 18 rows.
            sngRows = CInt(sngHeight / lngHeight)
        Else
            ' With no items to measure, a row is taken as the font height plus 6.
            Margin = 6 'Constant is set for 24 rows in frmCompList
            sngRows = CInt(sngHeight / (Lvw.Font.Height + Margin))
        End If

        Return sngRows

    End Function

    'Lines:41
    Function GetViewHeight(ByVal Lvw As ListView, ByVal nRows As Integer) As Integer

        'Get the height of nRows rows of Lvw
        Dim sngHeight As Integer
        Dim Margin As Integer

        sngHeight = 0
        If Lvw.Items.Count > 0 Then
            Dim itmLvw As ListViewItem
            Dim lngHeight As Integer
            itmLvw = Lvw.Items(0)
            lngHeight = itmLvw.Bounds.Height
            ' This is the inverse of GetViewRows. Example: 17-pixel rows and nRows = 24 give 408.
            sngHeight = (lngHeight + 0) * nRows
        Else
            Margin = 6
            sngHeight = (Lvw.Font.Height + Margin) * nRows
        End If

        Return sngHeight

    End Function

    'Lines:72
    Sub DelExchanger(ByVal ExchPos As Integer)

        Dim jVar As Integer
        Dim jCol As Integer

        'likvidace kreslici zony
        Call DrawExchFrame(-ExchPos)
        'likvidace historie Q a HTC
        Call DelHistoryItem("Q", ExchPos, 0)
        Call DelHistoryItem("HTC", ExchPos, 0)

        ' DrawExchFrame and the history deletions run before this shift, while ExchPos still
        ' refers to the deleted exchanger.
        For jVar = ExchPos To BDT.Exch.n - 1
            BDT.Exch.ID(jVar) = BDT.Exch.ID(jVar + 1)
            BDT.Exch.Desc(jVar) = BDT.Exch.Desc(jVar + 1)
            BDT.Exch.BAL(jVar) = BDT.Exch.BAL(jVar + 1)
            BDT.Exch.Area(jVar) = BDT.Exch.Area(jVar + 1)
            BDT.Exch.Pass(jVar) = BDT.Exch.Pass(jVar + 1)
            BDT.Exch.HTC(jVar) = BDT.Exch.HTC(jVar + 1)
            BDT.Exch.QH(jVar) = BDT.Exch.QH(jVar + 1)
            BDT.Exch.QC(jVar) = BDT.Exch.QC(jVar + 1)
            BDT.Exch.Q(jVar) = BDT.Exch.Q(jVar + 1)
            BDT.Exch.LMTD(jVar) = BDT.Exch.LMTD(jVar + 1)
            BDT.Exch.ExpTagHTC(jVar) = BDT.Exch.ExpTagHTC(jVar + 1)
            BDT.Exch.ExpTagQ(jVar) = BDT.Exch.ExpTagQ(jVar + 1)
            BDT.Exch.HS(jVar) = BDT.Exch.HS(jVar + 1)
            BDT.Exch.CS(jVar) = BDT.Exch.CS(jVar + 1)
            For jCol = 0 To 3
                BDT.Exch.CI(jVar, jCol) = BDT.Exch.CI(jVar + 1, jCol)
                BDT.Exch.CO(jVar, jCol) = BDT.Exch.CO(jVar + 1, jCol)
                BDT.Exch.HI(jVar, jCol) = BDT.Exch.HI(jVar + 1, jCol)
                BDT.Exch.HO(jVar, jCol) = BDT.Exch.HO(jVar + 1, jCol)
            Next jCol
            GUI.xCTR(jVar) = GUI.xCTR(jVar + 1)
            GUI.yCTR(jVar) = GUI.yCTR(jVar + 1)
            GUI.rCirc(jVar) = GUI.rCirc(jVar + 1)
        Next jVar

        'update UDE
        For jVar = 1 To BDT.UDE.n
            BDT.UDE.Body(jVar) = UpdateIndexesUDE(BDT.UDE.Body(jVar), "Q", ExchPos, 0)
            BDT.UDE.Body(jVar) = UpdateIndexesUDE(BDT.UDE.Body(jVar), "HTC", ExchPos, 0)
        Next jVar

        For jVar = 1 To BDT.Group.n
            Call UpdateIndicesGrp(jVar, "Q", "", "", ExchPos)
            Call UpdateIndicesGrp(jVar, "HTC", "", "", ExchPos)
        Next jVar

        ' The count drops after the UDE and group updates, which take ExchPos as it was before the
        ' deletion.
        BDT.Exch.n = BDT.Exch.n - 1
        Call UpdateArrays()
        Call DrawSchema(False)
        TSK.TaskChanged = True
        ErrBeep()

    End Sub

    'Lines:83
    Sub DelNode(ByVal NodePos As Integer)

        Dim jVar As Integer
        Dim jCol As Integer
        Dim intCount As Integer
        Dim NeedDrawDes As Boolean
        Dim NodeInNR As Integer

        'OLD: U HISTORIE MUSI BYT INDEX PRVKU, KTERY BYL ZRUSEN
        'ALTERNATIVNI = -1

        ErrBeep()
        ' Drawing, heat-node, ratio-node and history cleanup all run before the shift, while
        ' NodePos still points to the deleted node.
        Call DrawNodeFrame(-NodePos)
        Call DelHNode(NodePos)
        Call DelRNode(NodePos)
        Call DelHistoryItem("N", NodePos, 0)

        'to pevne spojit se stavem var odradkovanym na str 20 u dibr.
        For jVar = NodePos To BDT.Node.n - 1
            BDT.Node.ID(jVar) = BDT.Node.ID(jVar + 1)
            BDT.Node.Desc(jVar) = BDT.Node.Desc(jVar + 1)
            BDT.Node.HyN(jVar) = BDT.Node.HyN(jVar + 1)
            BDT.Node.BaN(jVar) = BDT.Node.BaN(jVar + 1)
            BDT.Node.HyH(jVar) = BDT.Node.HyH(jVar + 1)
            BDT.Node.Pres(jVar) = BDT.Node.Pres(jVar + 1)
            BDT.Node.nInS(jVar) = BDT.Node.nInS(jVar + 1)
            ' nInS is copied first, so the NeN loop uses the incoming count of the node that moved
            ' down.
            For jCol = 1 To BDT.Node.nInS(jVar)
                BDT.Node.NeN(jVar, jCol) = BDT.Node.NeN(jVar + 1, jCol)
            Next jCol
            BDT.Node.Pict(jVar) = BDT.Node.Pict(jVar + 1)
            GUI.X1N(jVar) = GUI.X1N(jVar + 1)
            GUI.Y1N(jVar) = GUI.Y1N(jVar + 1)
            GUI.X2N(jVar) = GUI.X2N(jVar + 1)
            GUI.Y2N(jVar) = GUI.Y2N(jVar + 1)
        Next jVar

        For jVar = 1 To BDT.HNode.n
            If BDT.HNode.Node(jVar) > NodePos Then BDT.HNode.Node(jVar) = BDT.HNode.Node(jVar) - 1
        Next jVar

        For jVar = 1 To BDT.RNode.n
            If BDT.RNode.Node(jVar) > NodePos Then BDT.RNode.Node(jVar) = BDT.RNode.Node(jVar) - 1
        Next jVar

        'deleted node could be entered or exited node
        For jVar = 1 To BDT.Strm.n
            ' Only node numbers above NodePos are lowered.
            If BDT.SN2(jVar) > NodePos Then BDT.SN2(jVar) = BDT.SN2(jVar) - 1
            If BDT.SN1(jVar) > NodePos Then BDT.SN1(jVar) = BDT.SN1(jVar) - 1
        Next jVar

        'existing corrections points for streams connected with this node
        'will not be existing after node remove !

        'end point processing
        'teploty v noduK - nemaji vliv na nic
        'zmena pomeru pros na uzlu
        If IsReacNode(NodePos, NodeInNR) Then
            For jVar = 1 To BDT.UDE.n
                BDT.UDE.Body(jVar) = UpdateIndexesUDE(BDT.UDE.Body(jVar), "N", NodeInNR, 0)
            Next jVar
        End If

        'index group parameters
        For jVar = 1 To BDT.Group.n
            Call UpdateIndicesGrp(jVar, "RE", Trim(NodePos.ToString), "", NodePos)
        Next jVar

        For jVar = 1 To BDT.Yield.n
            Call UpdateIndicesYld(jVar, "N", Trim(NodePos.ToString), "", NodePos)
        Next jVar

        ' UpdateArrays and IncidStreams run after the decrement, so they work on the reduced node
        ' list.
        BDT.Node.n = BDT.Node.n - 1
        Call UpdateArrays()
        Call IncidStreams()
        Call DrawSchema(False)
        TSK.TaskChanged = True

    End Sub

    'Lines:41
    Function IsVarMissing(ByVal VarTP As String) As Boolean

        'Fill array with all unknowns and no mass balance
        GridEditOld = GridEdit
        ' GridEdit is switched off only for this check and then restored from GridEditOld.
        GridEdit = False
        IsVarMissing = IsVarUnknown(VarTP)
        GridEdit = GridEditOld

    End Function

    'Lines:105
    Function IsVarUnknown(ByVal VarTP As String) As Boolean

        'Check if specified variable is defined, after deleting of one
        ', or deleting whole class of indexes entered by hand by user
        'Display the dialog to define variable for the sub empty
        ', first time referred

        Dim intCount As Integer
        Dim strCapt As String
        Dim strText As String
        Dim parTemp As TypePAR

        VarTP = MinusChar(VarTP, "*")

        'Testing range of indexes for specified variable
        intCount = GetVarCount(VarTP)
        Select Case VarTP

            Case "C"
                If intCount = 1 Then intCount = 0

            Case "F"
                ' When no functions are defined, the IHF.n built-in functions count, so F is
                ' unknown only when IHF.n is also 0.
                If intCount = 0 Then intCount = IHF.n
        End Select

        'Test if there is no entered data for variable VarType
        IsVarUnknown = (intCount = 0)
        If intCount > 0 Then Exit Function

        ' PAR is saved before any definition dialog runs and restored at the end, so changes they
        ' make to it are discarded.
        parTemp = CloneObj(PAR)

        strCapt = GetTaskCapt(False, True)
        Select Case VarTP
            Case "C"
                strText = Msg(440, -1) & vbNewLine & Msg(929, -1)
                If AnswerIsYes(strCapt, strText, 1) Then
                    If Not DefCompounds() Then TSK.TaskChanged = True
                    If BDT.C.n >= 2 Then IsVarUnknown = False
                End If

            Case "R"
                strText = Msg(906, -1) & vbNewLine & Msg(929, -1)
                If AnswerIsYes(strCapt, strText, 1) Then
                    If DefReactions() Then TSK.TaskChanged = True
                    If BDT.Reac.n <> 0 Then IsVarUnknown = False
                End If

            Case "F"
                strText = Msg(910, -1) & vbNewLine & Msg(929, -1)
                If AnswerIsYes(strCapt, strText, 1) Then
                    If DefFunctions() Then TSK.TaskChanged = True
                    If BDT.F.n <> 0 Then IsVarUnknown = False
                End If

            Case "T"
                strText = Msg(911, -1) & vbNewLine & Msg(929, -1)
                If AnswerIsYes(strCapt, strText, 1) Then
                    If DefAuxiliaries("T") Then TSK.TaskChanged = True
                    If BDT.T.n <> 0 Then IsVarUnknown = False
                End If

            Case "P"
                strText = Msg(964, -1) & vbNewLine & Msg(929, -1)
                If AnswerIsYes(strCapt, strText, 1) Then
                    If DefAuxiliaries("P") Then TSK.TaskChanged = True
                    If BDT.P.n <> 0 Then IsVarUnknown = False
                End If

            Case "X"
                strText = Msg(965, -1) & vbNewLine & Msg(929, -1)
                If AnswerIsYes(strCapt, strText, 1) Then
                    If DefAuxiliaries("X") Then TSK.TaskChanged = True
                    If BDT.X.n <> 0 Then IsVarUnknown = False
                End If

            Case "EPS"
                strText = Msg(902, -1) & vbNewLine & Msg(929, -1)
                If AnswerIsYes(strCapt, strText, 1) Then
                    If DefAuxiliaries("EPS") Then TSK.TaskChanged = True
                    If BDT.Eps.n <> 0 Then IsVarUnknown = False
                End If

            Case "V"
                strText = Msg(1087, -1) & vbNewLine & Msg(929, -1)
                If AnswerIsYes(strCapt, strText, 1) Then
                    If DefAuxiliaries("V") Then TSK.TaskChanged = True
                    If BDT.A.n <> 0 Then IsVarUnknown = False
                End If

            Case Else
                IsVarUnknown = False
        End Select

        ' The restore runs on every path that gets past the count test, including when the user
        ' declines.
        PAR = CloneObj(parTemp)

    End Function

    'Lines:69
    Function GetStrDif(ByVal StrVal1 As String, ByVal StrVal2 As String) As String

        'NumVal2 is subtracted from NumVal1
        Dim NumVal1 As Double
        Dim NumVal2 As Double
        Dim NumDif As Double

        GetStrDif = ""

        ' Either value not parsing as a number gives an empty string rather than an error.
        If Not IsAppDbl(StrVal1, NumVal1) Then Exit Function
        If Not IsAppDbl(StrVal2, NumVal2) Then Exit Function

        NumDif = NumVal1 - NumVal2
        GetStrDif = PutDot(Format(NumDif, GetFormat(NumDif, 0.00001)))

    End Function

    'Lines:69
    Function GetStrSum(ByVal StrVal1 As String, ByVal StrVal2 As String) As String

        'NumVal1 is added to NumVal2
        Dim NumVal1 As Double
        Dim NumVal2 As Double
        Dim NumSum As Double

        GetStrSum = ""

        If Not IsAppDbl(StrVal1, NumVal1) Then Exit Function
        If Not IsAppDbl(StrVal2, NumVal2) Then Exit Function

        NumSum = NumVal1 + NumVal2
        GetStrSum = PutDot(Format(NumSum, GetFormat(NumSum, 0.00001)))

    End Function

    'Lines:45
    Function Task_New(ByVal Frm As Form) As Boolean

        'Check a previous task and if changed then ask for save
        ', initialize WRK types and define new task file name
        ', then call task_create to create a new task

        Dim strDialog As String
        Dim strQuestion As String
        Dim wrkTemp As TypeWRK

        If TSK.TaskChanged Then
            strDialog = GetTaskCapt(False, True)
            strQuestion = Msg(448, -1) & vbNewLine & Msg(932, -1)
            If AnswerIsYes(strDialog, strQuestion, 1) Then
                Call Task_Save()
                GUI_MessBar("", 4)
            End If
            ' The flag is cleared whatever the answer, as in Task_Open.
            TSK.TaskChanged = False
        End If

        ' The snapshot lets WRK be restored if Task_Create fails after the file dialog has changed
        ' it.
        wrkTemp = CloneObj(WRK)

        If IsNewFileDefinedExt(UCase(Msg(795, -1)), Msg(33, -1), "", PathTo.Task, ".BDT", "") Then
            Frm.Refresh()
        Else
            Return False
        End If

        ' An existing task with the same name is overwritten only after a Yes here, because
        ' Task_Create deletes its files.
        If FilePresent(WRK.Path & WRK.JustName & WRK.Ext) Then
            strQuestion = Msg(12, -1) & " '" & WRK.JustName & "' " & Msg(426, -1)
            strQuestion = strQuestion & vbNewLine & Msg(162, -1)
            If MsgBox(strQuestion, MsgBoxStyle.Question + MsgBoxStyle.YesNo, Msg(167, -1)) <> MsgBoxResult.Yes Then Return False
        End If

        If Not Task_Create() Then
            ' Only WRK is restored here. Task_Create restores BDT and GUI itself on failure.
            WRK = CloneObj(wrkTemp)
            GUI_MessBar("", 4)
            Return False
        End If
        Call CloseHistory(True)

        Return True

    End Function

    'Lines:80
    Function Task_Create() As Boolean

        Dim bTask_Create As Boolean
        Dim OldTSK As TypeWRK
        Dim OldBDT As TypeBDT
        Dim OldGUI As TypeGUI
        Dim bOldTSK As Boolean
        Dim pgfUnits As frmUnits
        Dim imr As DialogResult      'ModalniDialogovyVysledek
        Dim strCfgPath As String     'Cesta k datum sitovani

        ' TaskChanged, WRK, BDT and GUI are saved so that every jump to lblRestore puts the
        ' previous task back unchanged.
        bOldTSK = TSK.TaskChanged

        'Save task variables for eventual restoration when task ends as not created
        OldTSK = CloneObj(WRK)
        OldBDT = CloneObj(BDT)
        OldGUI = CloneObj(GUI)

        'I redim variables first then I set some values different than zero
        InitReconVariables() : InitSolverVariables()

        'naplnit datove polozky NOVEZ
        BDT.BalTime2 = ""
        ' The reinitialisation above resets all values, so defaults such as BalStep must be set
        ' after it.
        BDT.BalStep = 60

        Call DefaultUnits()
        If Not IsNameOK("HD", -1, "") Then GoTo lblRestore
        BDT.Desc = CRTF.NameZ

        PAR.VarTP = "N"

        pgfUnits = New frmUnits
        imr = pgfUnits.ShowDialog

        If imr <> System.Windows.Forms.DialogResult.OK Then
            GoTo lblRestore
        End If

        'Setup compounds list
        If Not DefCompounds() Then GoTo lblRestore
        If BDT.C.n < 1 Then ShowError(Msg(451, -1) & vbNewLine & Msg(438, -1), "") : GoTo lblRestore

        'read from configuration file
        strCfgPath = WRK.Path & WRK.JustName & ".CFG"
        If Not TaskCFG_From(strCfgPath) Then ErrBeep()

        'kill all history files in history directory
        If SQL.HServer <> "" Then
            CloseHistory(True)
            HDB.Accessible = True : HDB.Accessible = IsHistPresent(WRK.JustName)
            Call DeleteTaskHistory(WRK.JustName, True)  'previous history of task
        End If

        ' The old task files, report and history with this name are removed, which is why Task_New
        ' asks before reusing an existing name.
        Call Task_Kill(WRK.Path, WRK.JustName)
        Call DeleteReport(WRK.Path)

        Call RedimPresGUI(CFG.IncidMax, CFG.FractMax)
        Call DefResultFiles(WRK.Path, WRK.JustName)

        Call TaskCFG_Defaults()
        Call DefaultMoistures()

        ' Node slot 0 holds the fixed ENVIRON entry.
        BDT.Node.ID(0) = "ENVIRON"  'definice uzlu zbyte izolovane rozlosa
        bTask_Create = True
        GoTo lblEnd

lblRestore:
        ' Restore order does not matter here: each object is replaced by its snapshot taken at
        ' entry.
        TSK.TaskChanged = bOldTSK
        'PRI CHYBE PRIRAZENI... NATAVIT PODNABIDKU
        WRK = CloneObj(OldTSK)
        BDT = CloneObj(OldBDT)
        GUI = CloneObj(OldGUI)
        Call GUI_MessBar("", 4)  '"Task: ..." index
lblEnd:
        Return bTask_Create

    End Function

    'Lines:43
    Function FillListView(ByRef Lvw As ListView, ByVal Array2D As String(,), ByVal intSize() As Integer) As Boolean

        'Array is filled with records and numbers of records
        'records can consist of more fields separated by comma
        'lying in the vector DIM=intMaxElm

        Dim Jcol, Jrow As Integer
        Dim iItm, iSubItm As Integer
        Dim Wtot As Integer
        Dim ColWid As Integer
        Dim FixedWid As Integer

        On Error GoTo lblError

        Lvw.HeaderStyle = ColumnHeaderStyle.None
        Lvw.FullRowSelect = True
        Lvw.GridLines = False

        'Column filling____________________________________
        'add columns
        ReDim Preserve intSize(UBound(Array2D, 2))
        ' ReDim Preserve pads intSize with zeros up to the column count, so missing widths become
        ' 0.
        Wtot = 0
        For Jcol = 0 To UBound(Array2D, 2)
            Wtot = Wtot + intSize(Jcol)
        Next Jcol

        ' Columns are appended, not replaced, so the caller must clear Lvw before a second fill.
        For Jcol = 0 To UBound(Array2D, 2) - 1
            Lvw.Columns.Add(Jcol.ToString, intSize(Jcol))
        Next
        ' In a ListView, width -2 sizes the last column to fill the remaining space.
        Lvw.Columns.Add(UBound(Array2D, 2).ToString, -2)

        'Line filling_____________________________________
        For Jrow = 0 To UBound(Array2D, 1)
            Dim Itmx As New ListViewItem
            With Itmx
                .Text = Array2D(Jrow, 0)
                For Jcol = 1 To UBound(Array2D, 2)
                    ' Appending "" turns a Nothing cell into an empty subitem.
                    .SubItems.Add(Array2D(Jrow, Jcol) & "")
                Next
            End With
            Lvw.Items.Add(Itmx)
        Next

        FillListView = True

        Exit Function

lblError:
        ErrBeep()
        FillListView = False
    End Function

    'Lines:82
    Function FillListView(ByRef Lvw As ListView, ByVal Array2D As String(,)) As Boolean

        'Array is filled with records and number of records
        'records are filled in vector dim(1), max char.number in
        ', dim (1)    (TSK extension not included!)


        Dim Jrow, Jcol As Integer
        Dim MaxItmLen(), ColWid As Integer
        Dim Wtot As Integer
        Dim Itmx As ListViewItem
        Dim colHeader As ColumnHeader

        On Error GoTo lblError

        Lvw.HeaderStyle = ColumnHeaderStyle.None
        Lvw.FullRowSelect = True
        Lvw.GridLines = False

        'Column filling____________________________________
        'set minimum size of columns
        For Jcol = 0 To UBound(Array2D, 2) - 1
            ' Width -1 sizes to content. The real widths are set after the rows are added.
            Lvw.Columns.Add(Jcol.ToString, -1)
        Next
        ReDim MaxItmLen(UBound(Array2D, 2))
        Lvw.Columns.Add(UBound(Array2D, 2).ToString, -2)

        'Line filling_____________________________________
        For Jrow = 0 To UBound(Array2D, 1)
            Itmx = New ListViewItem
            Itmx.Text = Array2D(Jrow, 0)
            MaxItmLen(0) = Math.Max(MaxItmLen(0), Itmx.Text.Length)
            For Jcol = 1 To UBound(Array2D, 2)
                Itmx.SubItems.Add(Array2D(Jrow, Jcol) & "")
                MaxItmLen(Jcol) = Math.Max(MaxItmLen(Jcol), Itmx.SubItems(Jcol).Text.Length)
            Next
            Lvw.Items.Add(Itmx)
        Next

        Select Case UBound(Array2D, 2)
            Case 0
                Lvw.AutoResizeColumn(0, ColumnHeaderAutoResizeStyle.ColumnContent)
                ' A single column is sized to its content but never wider than 600 pixels.
                Const intMaxWidth As Integer = 600
                Wtot = intMaxWidth
                If Lvw.Columns(0).Width > Wtot Then Lvw.Columns(0).Width = Wtot

            Case Else
                Wtot = 0
                For Jcol = 0 To UBound(Array2D, 2)
                    Lvw.AutoResizeColumn(Jcol, ColumnHeaderAutoResizeStyle.ColumnContent)
                    Wtot = Wtot + Lvw.Columns(Jcol).Width
                    Const intBoxWidth As Integer = 200
                    'If totalWidth is lower than box width, expand last column
                    If Jcol = UBound(Array2D, 2) AndAlso Wtot < intBoxWidth Then
                        ' The last column is widened so the total reaches 200. Example: widths 50,
                        ' 60 and 40 total 150, so the last column becomes 90.
                        With Lvw.Columns(Jcol)
                            .Width = .Width + (intBoxWidth - Wtot)
                        End With
                    End If
                    ' With exactly three columns, the last one's width is then added to the middle
                    ' one and the last is hidden. Continuing the example, the middle column
                    ' becomes 150 and the last 0.
                    If Jcol = UBound(Array2D, 2) AndAlso UBound(Array2D, 2) = 2 Then
                        With Lvw.Columns(Jcol - 1)
                            .Width = .Width + Lvw.Columns(Jcol).Width
                        End With
                        Lvw.Columns(Jcol).Width = 0
                    End If
                Next

        End Select
        Lvw.Update()
        Return True

lblError:
        ErrBeep()
        Return False
    End Function

    'Lines:112
    Function GetBadNum_Txt(ByVal objTxt() As TextBox, ByVal vntToCheck() As Integer, _
                ByVal vntMin() As Object, ByVal vntMax() As Object, ByRef blnBad As Boolean) As String()

        '!!!!!TEXT BOXES PASSED ARE ALL VISIBLE AND NOT VISIBLE WHICH ARE NOT IN ORDER WITH ALL !!!!!
        '!!!!! ELEMENTS PRESENT ONE TEXTBOX POSITION ON FRM IN TEXTBOXES ARRAY AND ONE COORDINATE !!!!!
        '!!!!! FOR SCREEN VISIBILITY ON FRM. THEREFORE IT IS NECESSARY TO PASS ALL VISIBLE, BUT    !!!!!
        '!!!!! NOT VISIBLE TEXTBOXES IN WHICH WE ARE NOT INTERESTED AT MOMENT. ANOTHER POSIBILITY  !!!!!
        '!!!!! OF COURSE IS TO PASS EACH LINE IN SUB --> NOT WELCOMED !!!!!!!!!!!!!!!!!!!!!!!!!!!!!

        Dim intBadCelIdx As Integer  'idx in vntBadCel
        Dim intCelIdx As Integer     'index vntToCheck
        Dim jIdx As Integer          'index datovych poli

        Dim blnIsNum As Boolean
        Dim dblResult As Double
        Dim dblMin As Double
        Dim dblMax As Double
        Dim strVal As String

        Dim vntBadCel(0) As String
        Dim vntCels() As Integer

        ' When nothing fails, the result is a one-element array holding "".
        vntBadCel(0) = ""
        blnBad = False
        'above is something only to give back a defined variable to set and bAnyBad
        GetBadNum_Txt = vntBadCel

        vntCels = GetIndexArray(vntToCheck)

        'Be sure that dimensions are equal
        intCelIdx = UBound(vntCels)
        ' vntMin and vntMax are resized to one entry per checked index. vntToCheck holds positions
        ' in objTxt, not a count.
        ReDim Preserve vntMin(intCelIdx)
        ReDim Preserve vntMax(intCelIdx)

        'Check if no passed arrays
        If objTxt Is Nothing Then Exit Function  'aby neshodil pri prvni navrace

        intBadCelIdx = -1
        For jIdx = 0 To intCelIdx
            strVal = Trim(objTxt(vntCels(jIdx)).Text)
            ' Empty boxes are not range-checked here; GetMissing_Txt reports them.
            If strVal = "" Then Continue For

            'is item numeric ?
            blnIsNum = IsAppDbl(strVal, dblResult)
            If blnIsNum Then

                'numeric
                'is min. defined ?
                If Trim(vntMin(jIdx).ToString & "") <> "" Then
                    ' A bound that is blank or does not parse is ignored, so that side of the
                    ' range is open.
                    If IsAppDbl(vntMin(jIdx).ToString, dblMin) Then
                        If dblResult < dblMin Then blnBad = True
                    End If
                End If

                'is max. defined ?
                If Trim(vntMax(jIdx).ToString & "") <> "" Then
                    If IsAppDbl(vntMax(jIdx).ToString, dblMax) Then
                        If dblResult > dblMax Then blnBad = True
                    End If
                End If

            Else

                'is item date
                strVal = GetWinDate(strVal, blnIsNum).ToString

                'is min. defined ?

                If blnIsNum Then
                    ' Text that is not a number is compared as a date. Under Resume Next, a bound
                    ' that cannot be converted to a date is skipped.
                    On Error Resume Next
                    If Trim(vntMin(jIdx).ToString & "") <> "" Then
                        If CDate(strVal) < CDate(vntMin(jIdx)) Then blnBad = True
                    End If

                    'is max. defined ?
                    If Trim(vntMax(jIdx).ToString & "") <> "" Then
                        If CDate(strVal) > CDate(vntMax(jIdx)) Then blnBad = True
                    End If
                    On Error GoTo 0
                End If
            End If

            ' The result lists the objTxt indices, as strings, of boxes outside their range.
            If blnBad Then
                'bad number
                intBadCelIdx = intBadCelIdx + 1
                ReDim Preserve vntBadCel(intBadCelIdx)
                vntBadCel(intBadCelIdx) = Trim(vntCels(jIdx).ToString)
            End If
            ' The flag is reset for each box, and the overall result is set after the loop.
            blnBad = False
        Next jIdx

        blnBad = intBadCelIdx >= 0
        GetBadNum_Txt = vntBadCel

    End Function

    'Lines:25
    Function GetMissing_Txt(ByVal objTxt() As TextBox, ByVal vntToCheck() As Integer, ByRef blnIncomplete As Boolean) As String()

        '!!!!!TEXT BOXES PASSED ARE ALL VISIBLE AND NOT VISIBLE WHICH ARE NOT IN ORDER WITH ALL !!!!!
        '!!!!! ELEMENTS PRESENT ONE TEXTBOX POSITION ON FRM IN TEXTBOXES ARRAY AND ONE COORDINATE !!!!!
        '!!!!! FOR SCREEN VISIBILITY ON FRM. THEREFORE IT IS NECESSARY TO PASS ALL VISIBLE, BUT    !!!!!
        '!!!!! NOT VISIBLE TEXTBOXES IN WHICH WE ARE NOT INTERESTED AT MOMENT. ANOTHER POSIBILITY  !!!!!
        '!!!!! OF COURSE IS TO PASS EACH LINE IN SUB --> NOT WELCOMED

        Dim intMissID As Integer  'idx in vntMiss
        Dim intInsID As Integer   'index vntToCheck
        Dim jIdx As Integer       'index datovych poli
        Dim vntMiss(0) As String
        Dim vntCels() As Integer

        ' When no box is empty, the result is a one-element array holding "".
        vntMiss(0) = ""
        blnIncomplete = False  'ze vyse vraci bShould plnou hodnotu
        GetMissing_Txt = vntMiss
        If objTxt Is Nothing Then Exit Function  'dorazit na forme

        vntCels = GetIndexArray(vntToCheck)

        'testovat do sloupce celin
        intInsID = UBound(vntCels)
        intMissID = -1
        For jIdx = 0 To intInsID
            ' Text made only of spaces counts as missing.
            If Trim(objTxt(vntCels(jIdx)).Text) = "" Then
                intMissID = intMissID + 1
                ReDim Preserve vntMiss(intMissID)
                vntMiss(intMissID) = Trim(vntCels(jIdx).ToString)
                blnIncomplete = True
            End If
        Next jIdx

        GetMissing_Txt = vntMiss

    End Function

    'Lines:38
    Sub Text_FillAll(ByVal objRst As DataSet, ByVal objTxt() As TextBox, ByVal intFirst As Integer, Optional ByVal intLast As Integer = -1)

        'objRst may be Nothing

        Dim jTxt As Integer  'index vektoru TextBox
        Dim intSour As Integer  'index smycky sort for tables
        Dim intTxt As Integer  'index of filled TextBox
        Dim vntDummy As String = ""  'Something empty

        'Calculate upper bound for clearing TextBoxes
        intSour = intLast
        ' A negative intLast means up to the last text box.
        If intSour < 0 Then intSour = objTxt.GetUpperBound(0)

        'Delete all TextBoxes Text attribute
        For jTxt = intFirst To intSour
            objTxt(jTxt).Text = ""
        Next jTxt

        'Calculate upper bounds for text filling
        intSour = intSour - intFirst
        intTxt = intFirst - 1

        'Check if no passed arrays and objRst for error dealing
        If objRst Is Nothing Then Exit Sub

        ' The boxes are refilled only when objRst is not Nothing, and each receives an empty
        ' string.
        For jTxt = 0 To intSour
            intTxt = intTxt + 1
            objTxt(intTxt).Text = vntDummy
        Next jTxt

    End Sub

    'Lines:54
    Function GetFullString_Txt(ByVal objTxt() As TextBox, ByVal intInitIdx As Integer, ByVal intLastIdx As Integer, ByRef vntVectTxt() As String, ByRef blnIncomplete As Boolean) As String

        'Return full string with separators and vector of string items

        Dim intIdx As Integer  'Index of string fields separated by "/"
        Dim intVectIdx As Integer  'index of vntVects
        Dim strCel As String
        Dim strConcat As String

        blnIncomplete = False

        GetFullString_Txt = ""
        If objTxt Is Nothing Then Exit Function

        'Correct end points
        If intInitIdx < 0 Then intInitIdx = objTxt.GetLowerBound(0)
        If intLastIdx < 0 Then intLastIdx = objTxt.GetUpperBound(0)
        If intLastIdx < objTxt.GetLowerBound(0) Then intLastIdx = objTxt.GetLowerBound(0)
        If intLastIdx > objTxt.GetUpperBound(0) Then intLastIdx = objTxt.GetUpperBound(0)

        'save only first field
        strCel = Trim(objTxt(intInitIdx).Text)
        ' The first field is taken trimmed but not passed through PutDot, unlike the others.
        strConcat = strCel
        If strCel = "" Then blnIncomplete = True

        ReDim vntVectTxt(0)
        vntVectTxt(0) = strCel
        intVectIdx = 0

        'Read restant textboxes
        For intIdx = intInitIdx + 1 To intLastIdx
            ' Example: boxes "A", "B" and "" give "A/B/", vntVectTxt = {"A", "B", ""} and
            ' blnIncomplete = True.
            strCel = PutDot(Trim(objTxt(intIdx).Text))
            strConcat = strConcat & "/" & strCel

            'dimension class array to length equal to reading text boxes
            intVectIdx = intVectIdx + 1
            ReDim Preserve vntVectTxt(intVectIdx)
            vntVectTxt(intVectIdx) = strCel
            If strCel = "" Then blnIncomplete = True

        Next intIdx

        'put string with separators values
        GetFullString_Txt = strConcat


    End Function

    'Lines:54
    Function GetFullString_Rst(ByVal Grd As DataGridView, ByVal RowIdx As Integer, ByVal intInitIdx As Integer, _
                                    ByVal intLastIdx As Integer, ByRef vntVectRst() As String, ByRef blnIncomplete As Boolean) As String

        'Return full string with separators and vector of string items

        Dim intIdx As Integer  'Index of string fields separated by "/"
        Dim intVectIdx As Integer  'index of vntVect array
        'redimension array to length equal to reading fields + 1
        Dim strCel As String
        Dim strVal As String
        Dim strConcat As String

        blnIncomplete = False

        ' Without a grid or rows the function returns Nothing and vntVectRst is left untouched.
        If Grd Is Nothing Then Exit Function
        'vraci Nothing, pokud nenajdu Input/Outputgrd v passovanem formu ?

        If Grd.Rows.Count = 0 Then Exit Function

        'Correct end points
        If intInitIdx < 0 Then intInitIdx = 0  'aby maxim vyplhnul z intervalu
        ' A negative intLastIdx starts from the row count and is then capped at the last column
        ' index.
        If intLastIdx < 0 Then intLastIdx = Grd.Rows.Count - 1
        If intLastIdx > Grd.Columns.Count - 1 Then intLastIdx = Grd.Columns.Count - 1

        ' Element 0 is a placeholder; the cells start at element 1.
        ReDim vntVectRst(0)
        vntVectRst(0) = strCel
        intVectIdx = 0
        For intIdx = intInitIdx + 0 To intLastIdx

            strCel = Trim(Grd.Rows(RowIdx).Cells(intIdx).Value.ToString & "")

            'Correct to application data format
            If Grd.Rows(RowIdx).Cells(intIdx).ValueType Is GetType(String) Then
            ElseIf Grd.Rows(RowIdx).Cells(intIdx).ValueType Is GetType(Date) Then
                ' Date cells are rewritten in the application date format, String cells are kept
                ' as they are, and all other cells go through PutDot.
                If strCel <> "" Then strCel = GetAppDate(CDate(strCel))
            Else
                strCel = PutDot(strCel)
            End If

            'dimension class array to length equal to reading text boxes
            intVectIdx = intVectIdx + 1
            ReDim Preserve vntVectRst(intVectIdx)
            vntVectRst(intVectIdx) = strCel
            If strCel = "" Then blnIncomplete = True

            If intIdx = intInitIdx Then
                strVal = strCel
            Else
                strVal = strVal & "/" & strCel
            End If

        Next intIdx

        'put string with separators values
        GetFullString_Rst = strVal

    End Function

    'Lines:42
    Function GetFullString_Arr(ByVal Arr2D As String(,), ByVal RowIdx As Integer, ByVal intInitIdx As Integer, _
                                ByVal intLastIdx As Integer, ByRef vntVectRst() As String, ByRef blnIncomplete As Boolean) As String

        'Next lines string with separators
        Dim intIdx, intVectIdx As Integer
        Dim strCel As String = ""
        Dim strVal As String = ""    'string vector of array values

        blnIncomplete = False
        ' With no usable array, or an empty first cell, the function returns Nothing and
        ' vntVectRst is left untouched.
        If Not IsArrayOK(Arr2D) Then Exit Function

        If Trim(Arr2D(0, 0)) = "" Then Exit Function

        'do some range testing
        If intInitIdx < 0 Then intInitIdx = 0
        If intInitIdx > Arr2D.GetUpperBound(1) Then intInitIdx = Arr2D.GetUpperBound(1)
        If intLastIdx < 0 Then intLastIdx = intInitIdx
        If intLastIdx > Arr2D.GetUpperBound(1) Then intLastIdx = Arr2D.GetUpperBound(1)

        'textbox may be null, reading output report only
        ReDim vntVectRst(0)
        ' Element 0 holds ""; the fields start at element 1. Example: a row "A", "", "3" over
        ' columns 0-2 gives "A//3" before PutDot, with blnIncomplete = True.
        vntVectRst(0) = strCel
        intVectIdx = 0

        For intIdx = intInitIdx + 0 To intLastIdx
            strCel = Trim(Arr2D(RowIdx, intIdx))
            'Correct to application data format
            If strCel = "" Then
                blnIncomplete = True
            ElseIf IsDate(strCel) Then
                strCel = GetAppDate(CDate(strCel))
            Else
                strCel = PutDot(strCel)
            End If
            'dimension class array to length equal to reading text boxes
            intVectIdx = intVectIdx + 1
            ReDim Preserve vntVectRst(intVectIdx)
            vntVectRst(intVectIdx) = strCel
            If intIdx = intInitIdx Then
                strVal = strCel
            Else
                strVal = strVal & "/" & strCel
            End If
        Next intIdx

        'all textboxes flled up - return asked value
        GetFullString_Arr = strVal

    End Function

    'Lines:32
    Function GetIndexArray(ByVal vntToCheck() As Integer) As Integer()

        'POSILA VEKTOR N ZADANYCH INDEXU

        Return vntToCheck

    End Function

    'Lines:66
    Function WhatIfStarted() As Boolean

        Dim CmdLine As String
        Dim strMsg As String
        Dim strTitle As String

        strTitle = GetAppTitle()
        ' What-if mode starts only when the application title is "WIQ". Otherwise normal startup
        ' continues.
        If strTitle <> "WIQ" Then Return False

        Dim strLicense As String = ""
        If Not IsAppLicenseOK(strLicense) Then
            ErrBeep()
            MsgBox(strLicense & " !" & vbNewLine & "Cannot continue!", MsgBoxStyle.Critical, strTitle & ":")
            App_End()
        End If

        'Try to recognize user with current windows identity
        TryRecognizeUser()

        'if User not recognized, login as 1. Web page only now
        If USR.ID = "" Then USR.ID = WhoAmI("") : USR.Rank = "1"
        ' A user who is not recognised enters as their Windows name with rank "1". Language 0 is
        ' forced for the what-if dialog.
        USR.Lang = 0

        Dim pgfWIQ As New frmWIQ
        Dim imr As DialogResult 'ModalniDialogovyVysledek
        imr = pgfWIQ.ShowDialog()

        ' Returns True whatever the dialog result, so the caller treats what-if mode as having
        ' run.
        Return True

    End Function

    'Lines:91
    Function ErrManStarted(ByVal CmdLine As String) As Boolean

        Dim strTitle As String
        Dim strMsg As String
        Dim tmpUSR As TypeUsr
        Dim Usr_ID As String
        Dim Usr_Pass As String
        Dim blnPassed As Boolean

        strTitle = GetAppTitle()

        ' Error-manager mode starts only when the application title is "ERRMAN".
        If strTitle <> "ERRMAN" Then Return False

        Dim strLicense As String = ""
        If Not IsAppLicenseOK(strLicense) Then
            ErrBeep()
            MsgBox(strLicense & " !" & vbNewLine & "Cannot continue!", MsgBoxStyle.Critical, strTitle & ":")
            App_End()
        End If

        'Try to recognize user with current windows identity
        TryRecognizeUser()

        If USR.ID = "" Then
            ErrBeep()
            MsgBox("User not recognized!" & vbNewLine & "Cannot continue!", MsgBoxStyle.Critical, strTitle & ":")
            App_End()
        End If

        ' Val gives 0 for a rank that is not numeric, so such a user is refused.
        If Val(USR.Rank) < 7 Then
            ErrBeep()
            MsgBox("User " & USR.ID & " - Not enough rights (< 7)!" & vbNewLine & "Cannot continue!", MsgBoxStyle.Critical, strTitle & ":")
            App_End()
        End If

        'Allow to run Errman without Help button
        tmpUSR = CloneObj(USR)
        USR.Lang = 0

        'If error file given at command line, escape test User information
        If CmdLine <> "" Then  'contains other option in command line
            ' The command line is passed with WRK and USR, so user details on the command line can
            ' replace the recognised user.
            If Not IsCalculationRequired(CmdLine, ParAC, WRK, USR) Then strMsg = CmdLine
        End If

        If CmdLine <> "" AndAlso USR.ID <> "" AndAlso USR.Pass <> "" Then
            'If one of user informations (Name or Password) is invalid,
            'escape the application
            Usr_ID = USR.ID
            Usr_Pass = USR.Pass

            Call ConfirmUser(USR.ID, Usr_Pass, "", "", blnPassed)
            If Not blnPassed Then
                ' If the command-line credentials do not pass ConfirmUser, the user recognised
                ' before the command line was read is restored.
                USR = CloneObj(tmpUSR)
            End If
        End If

        'Modal dialog invocation
        Call RunErrMan(CmdLine)
        ' The error manager always ends the application here. Return False is reached only if
        ' App_End returns.
        Call App_Stop()

        Call App_End()

        Return False

    End Function

End Module
End Namespace
