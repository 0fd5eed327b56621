' Menu handlers on the main form for solver reports, variant runs, general GUI commands, saving
' and deleting the task, user registration and two menu captions. Most handlers pick a branch by
' Index, work on the shared task state BDT and its sibling copies (BDT_Hist, BDT_Vari, BDT_Start),
' and end by rebuilding menus. Task files are located by concatenating WRK.Path, WRK.JustName and
' a fixed suffix, such as ~TMPT.XLSX, .XLSX, @V*, @W and @MC*. Excel workbooks are opened through
' ShowWorkbook and, once open, reached through the shared G_Wkb. Variant fields ID, Desc and Param
' are copied back and forth between BDT.Vari and BDT_Vari around each dialog or save.
Imports System.Windows.Forms.DataVisualization.Charting
Imports Microsoft.Office.Interop

Namespace Torlafen.Net
Partial Public Class frmGUI
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Swaps a clone of BDT_Hist into BDT for the length of the call, so report code reads the
    ''' history copy. The label Ex restores the saved BDT and refreshes the solver menu, and every
    ''' early exit jumps there.
    ''' </summary>
    Sub SolverReport_Click(ByVal Index As Integer)
        Dim BDT_Save As TypeBDT
        Dim NoExcel As Boolean
        Dim widCurr As Integer

        ' ******************************************************************************
        ' SOLVER report click
        ' ******************************************************************************
        ' -> 0 - RESULTS to EXCEL & to HTML
        ' -> 1 - STOP RECON
        ' -> 2 - SHOW Tabular (front) output [ ..XLS]
        ' -> 3 - DETAILS
        ' -> 4 - AUTO REPORTS
        ' -> 5 - SHOW REPORT [.XLS]
        ' ******************************************************************************

        BDT_Save = CloneObj(BDT)
        ' Everything below, including the Solved test for index 0 and BalTime1 for auto reports,
        ' reads this history clone, not the live task.
        BDT = CloneObj(BDT_Hist)

        If Index = 0 Then
            If BDT.Solved Then
                Try
                    ' The HTML export runs only when ResultsToExcel comes back with NoExcel set to
                    ' True, that is when no Excel export was possible.
                    ResultsToExcel(Me, NoExcel)
                    If NoExcel Then
                        ResultsToHTML(Me)
                    End If
                Catch ex As Exception
                    ' Export errors are shown as a warning instead of propagating, so control
                    ' still reaches Ex and BDT is restored.
                    MsgBox(ex.Message, vbExclamation)
                Finally
                End Try
            End If

        ElseIf Index = 1 Then

        ElseIf (Index = 2 Or Index = 3) Then ' detail level

            ' -> *~TMPT.XLS
            BookFullNameAct = WRK.Path & WRK.JustName & "~TMPT.XLSX"
            ' Indexes 2 and 3 both target the REPORT sheet of the task's ~TMPT.XLSX workbook.
            SheetNameAct = "REPORT"

            ' A missing workbook only beeps and jumps to Ex.
            If Not FilePresent(BookFullNameAct) Then
                ErrBeep()
                GoTo Ex
            End If

            Dim RealXls As Boolean = IsRealXls(BookFullNameAct)
            Dim Opend As Boolean = IsFileOpen(BookFullNameAct)

            ' Three cases: a workbook that is not open is opened with a progress message; if it is
            ' open and G_Wkb is that workbook, its Excel window is brought up; if it is open but
            ' G_Wkb is Nothing, only a beep follows.
            If Not Opend Then
                MessBar(Me, Msg(1951, -1) & " " & WRK.JustName & "~TMPT.XLSX " & "...", 4)
                ShowWorkbook(BookFullNameAct, SheetNameAct)
                MessBar(Me, "", 4)
            ElseIf Not IsNothing(G_Wkb) Then
                ' Exact string equality, so a FullName that differs only in letter case does not
                ' match.
                If G_Wkb.FullName = WRK.Path & WRK.JustName & "~TMPT.XLSX" Then
                    ' Minimizing and then maximizing makes the Excel window come back up maximized
                    ' even when it was already maximized.
                    G_Wkb.Application.WindowState = Excel.XlWindowState.xlMinimized
                    G_Wkb.Application.WindowState = Excel.XlWindowState.xlMaximized
                    G_Wkb.Application.Visible = True
                    G_Wkb.Application.ScreenUpdating = True
                End If
            Else
                ErrBeep()
            End If

            ' Only index 2 goes on to minimize the workbook after a one-second pause, run
            ' AccessoriesUE_Click(3), then close the workbook and quit Excel; index 3 leaves the
            ' workbook open for viewing.
            If Index = 2 Then ' detail level

                Threading.Thread.Sleep(1000)
                If Not IsNothing(G_Wkb) Then
                    G_Wkb.Application.WindowState = Excel.XlWindowState.xlMinimized
                End If
            End If

            If Index = 2 Then
                AccessoriesUE_Click(3)

                If Not IsNothing(G_Wkb) Then
                    Try
                        If Not G_Wkb.Saved Then
                            G_Wkb.Application.WindowState = Excel.XlWindowState.xlMinimized
                            G_Wkb.Application.WindowState = Excel.XlWindowState.xlMaximized
                        End If

                        ' Alerts are on only while the workbook has unsaved changes, so Excel asks
                        ' about saving only then; a saved workbook closes silently.
                        G_Wkb.Application.DisplayAlerts = Not G_Wkb.Saved ' 20201210
                        ' Errors on closing are swallowed so that QuitExcel still runs.
                        G_Wkb.Close()
                    Catch ex As Exception
                    Finally

                    End Try
                    QuitExcel()
                End If
            End If

        ElseIf Index = 4 Then ' auto report

            ' ReDim to upper bound 1 gives two slots; only slot 1 receives the task name.
            ReDim G_GroupName(1)
            G_GroupName(1) = WRK.JustName

            G_AutoPathToXltAct = WRK.Path
            G_AutoPathToXlsAct = WRK.Path

            ' These shared settings describe a single-day auto-report run for this one task, with
            ' no date code appended and its period ending at BalTime1 of the history copy.
            TSK.AutoRep = True
            G_MultiRep = True
            G_AppendDateCode = False

            G_AutoPeriodEnd = GetWinDate(BDT.BalTime1, False)
            G_AutoRepDays = 1

            G_CurForm = Me

            ' Beeps and stops when G_Bits is not 32 and EPPlus is not available; when G_EPPlus is
            ' True, the EPPlus routine is used whatever G_Bits is.
            If G_Bits <> 32 AndAlso Not G_EPPlus Then
                ErrBeep()
                GoTo Ex
            End If

            BookFullNameAct = WRK.Path & WRK.JustName & "~TMPT.XLSX"
            SheetNameAct = "REPORT"

            If G_EPPlus Then
                AutoReportsEPPlus()
            Else
                AutoReports()
            End If

            ' The auto-report output is looked for as the task's .XLSX.
            Dim RepFile As String = WRK.Path & WRK.JustName & ".XLSX"

            ' A serious error shows the log instead of the workbook; otherwise a missing workbook
            ' only beeps.
            If G_SeriousErr Then
                BrowseText(RF.LOG)
            ElseIf FilePresent(RepFile) Then
                ShowWorkbook(RepFile, "REPORT")
            Else
                ErrBeep()
            End If

            G_CurForm = Nothing

        ElseIf (Index = 5) Then

            ' Index 5 opens the finished .XLSX report, with no temporary workbook involved.
            BookFullNameAct = WRK.Path & WRK.JustName & ".XLSX"
            SheetNameAct = "REPORT"

            If Not FilePresent((BookFullNameAct)) Then
                ErrBeep()
                GoTo Ex
            End If

            MessBar(Me, Msg(1951, -1) & " " & WRK.JustName & ".XLSX " & "...", 4)
            ShowWorkbook(BookFullNameAct, SheetNameAct)
            MessBar(Me, "", 4)

        End If

Ex:
        ' Every path reaches this point, so the live task state replaces the history clone again.
        BDT = CloneObj(BDT_Save)
        SetMenuSolver()
    End Sub


    ''' <summary>
    ''' Runs variant menu commands. BDT_Save is a snapshot taken on entry, used only to undo a
    ''' cancelled edit outside variant mode. Indexes 3, 4, 5 and 7 only refresh the menus.
    ''' </summary>
    Private Sub Variants_Click(ByVal Index As Integer)
        Dim BDT_Save As TypeBDT = CloneObj(BDT)
        Dim MaxVariantID As Integer
        '******************************************************************************
        ' VARIANTS
        '******************************************************************************
        ' -> 0 - EDIT VARIANT
        ' -> 1 - RUN VARIANT
        ' -> 2 - SAVE VARIANT AS
        ' -> 3 - SHORT LIST
        ' -> 4 - LIST ALL
        ' -> 5 - START SOURCE VARIANTS IMPORT PREPARATION ( obsoleta )
        ' -> 6 - EXPORT VARIANT TO XLS
        ' -> 7 - IMPORT VARIANTS XLS
        ' -> 8 - FINISH VARIANTS
        '******************************************************************************

        Dim Finished As Boolean

        ' Cases 1 and 2 pass -1 instead of this value to SetMenuVariSolver.
        MaxVariantID = GetMaxVariantID(False)

        Select Case Index

            Case 0 ''VARI EDIT
                ' In variant mode the current variant's changes are saved before the dialog loads
                ' variant data into BDT.Vari.
                If G_VariMode Then
                    SaveCurrVariant(Me, BDT.Vari.ID) ' izmenenijata v tekushtija variant ( vnosvame novi )
                End If

                BDT.Vari.ID = BDT_Vari.Vari.ID
                BDT.Vari.Desc = BDT_Vari.Vari.Desc
                BDT.Vari.Param = BDT_Vari.Vari.Param

                Dim frmV As New frmVari

                Dim Result As DialogResult = frmV.ShowDialog
                frmV.Dispose()
                ' On OK the values left in BDT.Vari by the dialog become the current variant in
                ' BDT_Vari.
                If Result = DialogResult.OK Then
                    BDT_Vari.Vari.ID = BDT.Vari.ID
                    BDT_Vari.Vari.Desc = BDT.Vari.Desc
                    BDT_Vari.Vari.Param = BDT.Vari.Param
                    ' Right after the copy the two IDs are equal, so every OK clears BDT.Solved.
                    If BDT.Vari.ID = BDT_Vari.Vari.ID Then BDT.Solved = False
                    Text = GetTaskCapt(True, True)
                    DrawSchema(False)
                    Me.GUIRefresh()
                Else
                    ' A cancel outside variant mode restores the entry snapshot and leaves before
                    ' the menu refresh; in variant mode it falls through and menus are rebuilt.
                    If Not G_VariMode Then
                        BDT = CloneObj(BDT_Save)
                        Exit Sub
                    End If
                End If


            Case 1
                BDT.Vari.ID = BDT_Vari.Vari.ID
                BDT.Vari.Desc = BDT_Vari.Vari.Desc
                BDT.Vari.Param = BDT_Vari.Vari.Param

                ' primerno saxranjavane na tekushtija variant
                SaveCurrVariant(Me, BDT.Vari.ID)

                MaxVariantID = -1
                SetMenuVariSolver(MaxVariantID, 3)
                SetMenuVariSolver(MaxVariantID, 4)

            Case 2 ''VARI SAVE
                BDT.Vari.ID = BDT_Vari.Vari.ID
                BDT.Vari.Desc = BDT_Vari.Vari.Desc
                BDT.Vari.Param = BDT_Vari.Vari.Param

                ' primerno saxranjavane na tekushtija variant
                SaveCurrVariantAs(Me, BDT.Vari.ID)

                MaxVariantID = -1
                SetMenuVariSolver(MaxVariantID, 3)
                SetMenuVariSolver(MaxVariantID, 4)

                ' After Save As only ID and Desc are copied back into BDT_Vari, so the newly saved
                ' variant becomes the current one; Param stays as it was.
                BDT_Vari.Vari.ID = BDT.Vari.ID
                BDT_Vari.Vari.Desc = BDT.Vari.Desc

                Text = GetTaskCapt(True, True)

            ' Cases 3, 4, 5 and 7 have no action of their own beyond the common menu refresh.
            Case 3, 4 ''SHORT LIST  ''LIST ALL

            Case 5 ''START VARIANT IMPACTS PREPARATION  ''START IMPORT VARIANTS

            Case 6 ''EXPORT EXCEL
                ExportFromVariant(BDT.Vari.ID)

            Case 7 ''IMPORT EXCEL

            Case 8 ''FINISH VARIANTS
                ' Finishing saves the current variant first, then leaves variant mode: work modes
                ' are reset, the task is restored, BDT_Vari goes back to a clone of BDT_Init, menu
                ' tags are cleared and the variant fields are zeroed.
                SaveCurrVariant(Me, BDT.Vari.ID)

                WorkMode.wMode = 0
                WorkMode.OMode = 0
                G_VariMode = False

                RestoreTask()

                BDT_Vari = CloneObj(BDT_Init)

                mnuVariants.Tag = ""
                ' Resets the tags that VariSolver_Click sets to "3" or "4" after a solved variant
                ' run.
                mnuVariSolver0.Tag = "0"
                mnuVariSolver20.Tag = "0"

                BDT.Vari.ID = 0
                BDT.Vari.Desc = ""
                BDT.Vari.Param = 0

                ClearVariants()
                CloseVariants()
                Text = GetTaskCapt(True, True)
                DrawSchema(False)
        End Select

        ' Reached by every case except a cancelled edit outside variant mode.
        SetAllMenus()
        SetMenuVariants()
        Call CursorDefault2Current()
    End Sub


    ''' <summary>
    ''' Works only in variant mode. Index 0 solves the current variant once, with CalcIdx 3 or 4
    ''' choosing the mode. Other indexes open the variant result or warning files, or call a Run
    ''' helper.
    ''' </summary>
    Private Sub VariSolver_Click(ByVal Index As Integer, ByVal CalcIdx As Integer)
        Dim BDT_Save As TypeBDT            ' for temp save
        Dim BDT_StartSave As TypeBDT            ' for temp save
        Dim RF_Save As TypeRF
        Dim WMode As Integer
        Dim MaxVariantID As Integer
        Dim Size As Integer, BDT_ID As Integer
        Dim ImportFinished As Boolean
        Dim SaveTaskChanged As Boolean
        Dim MessBar As String = ""

        ' Leaves at once unless variant mode is active.
        If Not G_VariMode Then Exit Sub
        G_VariMode = True

        ' -> 0 - RUN VARIANT
        ' -> 1 - CONTINUE VARIANT SOLVER
        ' -> 2 - VIEW VARIANT RESULTS
        ' -> 3 - VIEW VARIANT ERRORS
        ' -> 4 - VIEW VARIANT WARNINGS
        ' -> 7 - START VARIANT SOLVER GERR
        ' -> 8 - CONTINUE VARIANTS CLASSIFY
        ' -> 9 - CONTINUE VARIANTS SOLVER GERR
        '10 - CONTINUE VARIANTS SOLVER
        '11 - CONTINUE VARIANTS PROPOSE
        '12 - CONTINUE VARIANTS SENSITIVITY

        BDT_Save = CloneObj(BDT)

        MaxVariantID = GetMaxVariantID(False)
        ' Menus are set before any check; with no variants (MaxVariantID = 0) the handler only
        ' beeps.
        SetMenuVariSolver(MaxVariantID, CalcIdx)

        If MaxVariantID = 0 Then
            ErrBeep()
            GoTo Ex
        End If

        Select Case Index
            Case 0 'NEW VARIANT solve

                ' The variant selected in BDT_Vari is the one saved before the run.
                BDT.Vari.ID = BDT_Vari.Vari.ID ' 20250823
                SaveCurrVariant(Me, BDT.Vari.ID)

                ' A run needs IsSolverStarted to be True and CalcIdx to be 3 or 4; any other
                ' CalcIdx beeps.
                If Not IsSolverStarted() Then  ' imam opasnost ot zabiv4vane
                    GoTo Ex
                ElseIf Not (CalcIdx >= 3 And CalcIdx <= 4) Then
                    ErrBeep()
                    GoTo Ex
                End If

                DrawSchema(False)

                Text = GetTaskCapt(True, True)
                GUIRefresh()

                ' Result files are defined, the old report is deleted and sources are read before
                ' the run.
                DefResultFiles(WRK.Path, WRK.JustName)
                Call DeleteReport(WRK.Path)
                Call ReadSources("", "")

                ' The current info text is kept so the message bar can be restored after the run.
                MessBar = lblInfo.Text
                GUIMessBar(Me, Msg(1013, -1), 4)

                G_CurForm = Me

                ' The log is pointed at the error file and started before RF is swapped for the
                ' variant file set RF_Vari.
                RF.LOG = RF.Err
                StartError(RF.LOG, True, "")

                RF_Save = CloneObj(RF)
                RF = CloneObj(RF_Vari)
                WMode = WorkMode.wMode
                ' Work mode 6 holds only for the duration of the run; the previous mode is
                ' restored afterwards.
                WorkMode.wMode = 6

                ' For CalcIdx 4 the variant is first imported into the base task. BDT_Start, the
                ' variant ID and TSK.TaskChanged are saved so a failed import can undo everything,
                ' including RF and the message bar, and leave without the menu refresh.
                If CalcIdx = 4 Then
                    ' First Variant
                    BDT_StartSave = CloneObj(BDT_Start)
                    BDT_ID = BDT.Vari.ID
                    SaveTaskChanged = TSK.TaskChanged
                    ImportToBaseTask(ImportFinished)

                    If Not ImportFinished Then

                        TSK.TaskChanged = SaveTaskChanged
                        BDT = CloneObj(BDT_Save)
                        BDT_Start = CloneObj(BDT_StartSave)
                        WorkMode.wMode = WMode
                        RF = CloneObj(RF_Save)
                        GUIMessBar(Me, MessBar, 4)
                        G_CurForm = Nothing
                        Exit Sub
                    Else
                        TSK.TaskChanged = SaveTaskChanged
                        BDT.Vari.ID = BDT_ID
                        BDT_Start = BDT
                    End If

                End If

                ' New variant
                SingleRun(Size)

                ' After a CalcIdx 4 run, BDT_Start returns to its saved state.
                If CalcIdx = 4 Then
                    BDT_Start = CloneObj(BDT_StartSave)
                End If

                WorkMode.wMode = WMode

                DefResultFiles(WRK.Path, WRK.JustName)

                ' After the run BDT is reset from BDT_Vari, so the form shows the variant and not
                ' the solver's working state.
                BDT = CloneObj(BDT_Vari)
                DrawSchema(False)

                GUIMessBar(Me, MessBar, 4)

                ' The log is opened only when its length exceeds the Size returned by SingleRun;
                ' for example Size 2048 with a 2300-byte log opens it.
                If FilePresent(RF.LOG) Then
                    If Size < FileLen(RF.LOG) Then BrowseText(RF.LOG)
                End If

                ' Both tags are cleared, then one is set only if the run solved: Str$(3) is " 3"
                ' with a leading space, and Trim$ makes it "3".
                mnuVariSolver0.Tag = "0"
                mnuVariSolver20.Tag = "0"

                If BDT_Solv.Solved Then
                    If CalcIdx = 3 Then mnuVariSolver0.Tag = Trim$(Str$(CalcIdx))
                    If CalcIdx = 4 Then mnuVariSolver20.Tag = Trim$(Str$(CalcIdx))
                End If

                SetMenuVariSolver(MaxVariantID, CalcIdx)
                SetMenuBar()

            ' Indexes 2 and 6 open the variant results and warnings files; index 4 does nothing.
            Case 2 'RESULTS
                BrowseText(RF_Vari.Res)

            Case 6 'WARNINGS
                BrowseText(RF_Vari.Wrn)

            Case 4 'ERROR

            Case 8 'CLASSIFY
                ' A zero from a Run helper jumps to Ex, which is the end of the Sub.
                If RunClas() = 0 Then
                    GoTo Ex
                End If

            Case 9 'GENERAL CHECKING
                If RunGErr(True) = 0 Then
                    GoTo Ex
                End If

            Case 10  'SOLVING
                If RunSolv() = 0 Then
                    GoTo Ex
                End If

            Case 11 'PROPOSAL CHECKING
                If RunGErr(False) = 0 Then
                    GoTo Ex
                End If

            Case 12 'PROPOSING
                If RunProp() = 0 Then
                    GoTo Ex
                End If

            Case 13 'SENSITIVITY
                If RunSen() = 0 Then
                    GoTo Ex
                End If

        End Select
Ex:
    End Sub

    ''' <summary>
    ''' Indexes 1 to 7, 9 and 11 have no action of their own; every index ends with a menu rebuild
    ''' and a repaint.
    ''' </summary>
    Sub GUI_Click(ByVal Index As Integer)

        Dim Size As Integer
        Dim Found As Boolean

        '******************************************************************************
        ' -> 0 - TASK FORM
        ' -> 1 - DEMO OPTIONS
        ' -> 2 - ADVANCED OPTIONS
        ' -> 3 - INTERFACE OPTION
        ' -> 4 - VARIANTS
        ' -> 5 - ACCOUNTS
        ' -> 6 - FILES
        ' -> 7 - SYSTEM ERRORS
        ' -> 8 - GUI SOLVER
        ' -> 9 - STOP SOLVER
        ' ->10 - NORMAL / STOP SCRATCH
        ' ->11 - IMPALA INFORMATION
        ' ->12 - CLOSE SOLVER FOR CURRENT VARIANT [ starovremenski tekst ]
        ' ->13 - SMALL / FULL TOOLBAR
        '******************************************************************************

        Select Case Index

            Case 0
                SetMenuTask()

            Case 1 To 7

            Case 8
                SetMenuSolver()

            Case 9

            Case 10
                ScratchEditation(L_ActStrm)

            Case 11

            Case 12
                ' Index 12 only raises the shared stop flag G_Stop, beeps and repaints the form.
                G_Stop = True
                ErrBeep()
                Refresh()

            Case 13
                ' Index 13 restores the previous menu presentation and work mode, then redraws the
                ' schema.
                ZM.MenuPres = ZM.MenuPrev
                SetMenuBar()
                SetMenuSystemZoom()
                WorkMode = PrevWorkMode
                DrawSchema(False)
                CursorDefault2Current()

        End Select

        SetAllMenus()
        Me.GUIRefresh()

    End Sub

    ''' <summary>
    ''' Saves the task under a name from a dialog. The new name is upper-cased and names with "@"
    ''' are refused. An existing file of the same task needs confirmation; a different existing task
    ''' is deleted first. Variants and history are carried over only if the user agrees, companion
    ''' files are copied when the name changes, and then Task_Save writes the task.
    ''' </summary>
    Sub Task_SaveAs()
        Dim TaskCapt As String
        Dim Res As Boolean
        Dim HasVariHist As Boolean, HasVariTask As Boolean, HasHist As Boolean, Found As Boolean
        Dim JustName As String
        Dim PathName As String
        Dim NewName As String
        Dim FileOpen As String
        Dim FilterExt As String
        Dim Path As String
        Dim JustTaskName As String
        Dim JustHistName As String
        Dim TaskInfo As String
        Dim TaskFile As String
        Dim NewJustName As String
        Dim NewJustVariName As String
        Dim MessBox As String
        Dim TaskNamesEqual As Boolean
        Dim NewJustHistName As String
        Dim Answer As Boolean

        TaskCapt = GetTaskCapt(False, True)

        Res = False
        ' History and variant presence are checked while WRK still names the old task.
        HasHist = IsHistPresent("")
        HasVariTask = IsVariPresent()

        ' Filespec for open/save dialog
        PathName = WRK.Path
        ' The old path and name are kept both to restore WRK on cancel and as the source of every
        ' copy below.
        JustName = WRK.JustName
        FilterExt = "*.bdt"

        Path = WRK.Path
        ' With no task path yet, the dialog starts in the default task folder.
        If Path = "" Then Path = PathTo.Task

        TaskInfo = GetTaskInfo()
        FileOpen = ""
        ' On cancel WRK keeps the old path and name and PressedOK is cleared.
        If Not IsFileSavedAsExt(Msg(389, -1), Msg(33, -1), WRK.JustName, Path, FilterExt, TaskInfo, FileOpen) Then
            WRK.Path = PathName
            WRK.JustName = JustName
            WRK.PressedOK = False
            GoTo Ex
        End If

        '20220706
        ' Only the task name is upper-cased: the folder keeps its spelling (case-sensitive file systems).
        FileOpen = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(FileOpen), System.IO.Path.GetFileName(FileOpen).ToUpper)
        ' A choice of ...\Work\plan.bdt becomes ...\Work\PLAN.BDT, so NewJustName is "PLAN".
        NewJustName = System.IO.Path.GetFileNameWithoutExtension(FileOpen)

        ' Companion files are named as the task name followed by "@" and a suffix, as the copies
        ' below show, so a task name containing "@" is refused.
        If InStr(NewJustName, "@") > 0 Then
            MsgBox(Chr(34) & NewJustName & ".BDT" & Chr(34) & ":" & vbCrLf &
                   Msg(1272, -1) & " -> " & Msg(1507, -1), vbExclamation)
            GoTo Ex
        End If
        '<-
        WRK.Path = System.IO.Path.GetDirectoryName(FileOpen)
        ' Paths are later built by plain concatenation with the name, so the folder must end in a
        ' backslash.
        If Not WRK.Path.EndsWith("\") Then
            WRK.Path += "\"
        End If

        WRK.JustName = NewJustName
        WRK.Ext = System.IO.Path.GetExtension(FileOpen)

        Res = True
        MessBox = ""
        Found = FilePresent(WRK.Path & WRK.JustName & WRK.Ext)
        If Not Found Then
            Res = True
        Else
            ' Set only when the target file exists; otherwise it keeps its default of False. Both
            ' compared paths end in a backslash, and letter case is ignored.
            TaskNamesEqual = String.Equals(PathName, WRK.Path, StringComparison.OrdinalIgnoreCase) And String.Equals(JustName, WRK.JustName, StringComparison.OrdinalIgnoreCase)
            If TaskNamesEqual Then
                MessBox = Msg(950, -1) & vbCrLf & Msg(162, -1)
                ' Overwriting the same task needs a Yes; No leaves the Sub at once.
                If Not AnswerIsYes(TaskCapt, MessBox, 1) Then Exit Sub
                Res = True
            Else
                Res = True
                ' A different existing task at the target is removed along with its report and,
                ' when a history server is set, its server history.
                Call Task_Kill(WRK.Path, WRK.JustName)
                Call DeleteReport(WRK.Path)

                If SQL.HServer <> "" Then
                    DeleteTaskHistory(WRK.JustName, False)
                End If
            End If
        End If

        If Not Res Then GoTo Ex
        '<-

        If HasVariTask Then

            ' Variants are closed before the question; Yes copies the @V* files and the @W
            ' database from the old location, while No on the same task deletes them.
            CloseVariants()
            MessBox = Msg(2342, -1)
            HasVariTask = AnswerIsYes(TaskCapt, MessBox, 1)

            If HasVariTask Then
                CopyMoreTaskFiles(PathName, JustName & "@V*.*")
                CopyTaskFile(PathName, JustName & "@W", ".ACCDB", "@W")
            ElseIf TaskNamesEqual Then
                KillMoreTaskFiles(PathName, JustName & "@V*.*")
                KillMoreTaskFiles(PathName, JustName & "@W*.ACCDB")
            End If
        End If

        'With History Warning:
        If HasHist Then

            ' Yes copies the history from the old task; No on the same task deletes the local
            ' .ACCDB or the server history, depending on SQL.HServer.
            CloseHistory(True)
            MessBox = Msg(2124, -1)
            HasHist = AnswerIsYes(TaskCapt, MessBox, 1)

            If HasHist Then
                CopyTaskHistory(PathName, JustName)
            ElseIf TaskNamesEqual Then
                If SQL.HServer = "" Then
                    KillFile(WRK.Path & WRK.JustName & ".ACCDB")
                Else
                    DeleteTaskHistory(WRK.JustName, False)
                End If
            End If
        End If

        ' Open workbooks are closed and Excel quit before files are copied, so Excel holds none of
        ' them open.
        Call CloseWBooks(G_Excel)
        Call QuitExcel()
        ' Templates, workbooks, text, configuration and matrix result files are copied only under
        ' a new name; the same task already has them.
        If Not TaskNamesEqual Then

            CopyTaskFile(PathName, JustName, ".XLT", "")
            CopyMoreTaskFiles(PathName, JustName & ".XLS*")

            CopyTaskFile(PathName, JustName, ".TXT", "")
            CopyTaskFile(PathName, JustName, ".CFG", "")

            ' Copy the results of loaded matrices
            CopyMoreTaskFiles(PathName, JustName & "@MC*.*")
            CopyMoreTaskFiles(PathName, JustName & "@S*.*")
        End If

        If WRK.Checked Then
            ' A .BAK copy is made only when WRK.Checked is set and ORI_Pack returns True.
            If ORI_Pack() Then FileBackUp(WRK.Path & WRK.JustName & ".BDT", ".BAK")
        End If

        Call Task_Save()

        GUIMessBar(Me, "", 4)

        ' The previous-state copies now match the saved task, and it is marked unchanged and
        ' unsolved.
        BDT_Prev = CloneObj(BDT)
        GUI_Prev = CloneObj(GUI)
        WRK_Prev = CloneObj(WRK)

        HDB.Present = False
        TSK.TaskChanged = False

        If WRK.Checked Then
            MsgBox(Msg(1639, -1), vbExclamation, TaskCapt)
            WRK.Checked = False
        End If
        BDT.Solved = False
        Call SetMenuTask()
        Call SetMenuSolver()
        Text = GetTaskCapt(True, True)

Ex:
    End Sub
    ''' <summary>
    ''' Lets the user pick a .BDT file and passes its folder and file name to DeleteAll with mode 2.
    ''' When the deleted file is the current task, menus are reset and the form surface is cleared.
    ''' </summary>
    Sub Task_Delete()
        Dim JustName As String
        Dim InfTxt As String
        Dim JustTaskName As String
        Dim InfCapt As String
        Dim FilterExt As String
        Dim Path As String
        Dim PathTDir As String
        Dim FileToDelete As String
        Dim TaskFile As String
        Dim PathName As String
        Dim Deleted As Boolean
        Dim Done As Boolean

        JustTaskName = WRK.JustName
        FilterExt = "*.BDT"

        Path = WRK.Path
        If WRK.Path = "" Then Path = PathTo.Task

        InfCapt = Msg(374, -1)
        InfTxt = Msg(33, -1)
        FileToDelete = ""

        Deleted = IsFileDeletedExt(InfCapt, InfTxt, JustTaskName, Path, FilterExt, FileToDelete)

        If Deleted = True Then
            ' Appending "" turns a Nothing result into an empty string before Trim.
            PathName = (System.IO.Path.GetDirectoryName(FileToDelete) & "").Trim
            JustName = (System.IO.Path.GetFileName(FileToDelete) & "").Trim
            Done = False
            DeleteAll(2, PathName, JustName, Done)
            If Done Then
                ' Case is ignored by upper-casing both sides; the current task path uses the same
                ' default-folder fallback as the dialog.
                If FileToDelete.ToUpper = (Path & JustTaskName & WRK.Ext).ToUpper Then
                    Call SetAllMenus()
                    ' The graphics object is created on first use before the form is cleared.
                    If gr Is Nothing Then gr = GetGraphicsObject(Me)

                    gr.Clear(BackColor)
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Returns True only after the user's RUSER.CFG has been read; a failed read or any runtime
    ''' error shows a message and returns the default False.
    ''' </summary>
    Function User_Registered() As Boolean
        On Error GoTo ErrH

        Call CursorWait2Current()

        DefSubdirsForUserDir()

        MessBar(Me, Msg(1302, -1) & ": " & USR.ID & " (" & USR.Rank & ")", 2)

        USR.CFG = PathTo.UserDir & "RUSER.CFG"

        ' A failed configuration conversion only beeps; reading the file goes on.
        If Not IsUserConfigConverted(PathTo.UserDir, USR.ID) Then ErrBeep()
        If Not UserCFG_From(USR.CFG) Then
            MsgBox(Msg(406, -1) & ": '" & USR.ID & ".CFG' !" & vbCrLf & Msg(1425, -1), vbCritical, "RECON")
            Exit Function
        End If

        MessBar(Me, "", 4)
        Call CursorDefault2Current()

        User_Registered = True

        GoTo Ex
ErrH:
        MsgBox(Msg(1992, -1) & " '" & USR.ID & "' !" & vbCrLf & Msg(1425, -1), vbCritical, "RECON")
Ex:
    End Function

    Private Sub DescMenuTask9()
        mnuTask9.Text = Msg(2137, -1)

        If BDT.ExpTarget = "" OrElse (BDT.ExpTarget Like "<*>") Then
            mnuTask9.Text = mnuTask9.Text & " [" & Msg(2138, -1) & "]"
        Else
            mnuTask9.Text = mnuTask9.Text & " [" & BDT.ExpTarget & "]"
        End If

    End Sub

    ''' <summary>
    ''' The history server name is added to the caption only when one is set.
    ''' </summary>
    Private Sub DescMenuTask11()
        If SQL.HServer = "" Then
            mnuTask11.Text = Msg(652, -1)
        Else
            mnuTask11.Text = Msg(652, -1) & " [" & SQL.HServer & "]"
        End If
    End Sub

    ''' <summary>
    ''' Shows the Monte Carlo form modally and disposes it once it closes.
    ''' </summary>
    Sub RunMonteCarlo()
        Dim Monte As frmMonte = New frmMonte
        Dim Result As DialogResult = Monte.ShowDialog
        Monte.Dispose()

    End Sub

End Class
End Namespace
