' Switches the form between its screen modes, picks a background image, and launches the solver
' and the analyses, then sets the menus to match. The screen routines share ZM.MenuPres (1 normal,
' 3 zoom/move, 4 full work area), and L_PrevNWorkMode holds the WorkMode to return to after a zoom
' or move. Each analysis runner saves BDT, BDT_Solv and SLV. It then puts BDT_Anal into BDT, runs
' one analysis that writes a result file, shows that file unless in auto or DLL mode, and puts the
' saved values back. SetAllMenus resets every menu group from the current WorkMode, variant mode
' and login state.
Namespace Torlafen.Net
Partial Public Class frmGUI
    Inherits System.Windows.Forms.Form

#Region "GUI - MenÅ¯"
    ''' <summary>
    ''' Returns False and changes nothing when already in mode 1. Otherwise it lays out the normal
    ''' screen, stores the X1/Y1 position in ZM, and returns to the work mode saved by ZoomedScreen,
    ''' ZoomedScreen2 or MoveArea. It then redraws with scrollbars on.
    ''' </summary>
    Public Function NormalScreen(ByVal X1 As Double, ByVal Y1 As Double) As Boolean
        Dim ScrPixX, ScrPixY As Double

        If ZM.MenuPres = 1 Then Return False
        Call NormScreenParams(ScrPixX, ScrPixY)
        ZM.X1 = X1
        ZM.Y1 = Y1
        WorkMode = CloneObj(L_PrevNWorkMode)
        ZM.MenuPres = 1
        GUIHelpLine(Msg(349))
        Call DrawSchema(False)
        ZM.Scrollbars = True
        Call CursorDefault2Current()
        Return True
    End Function

    ''' <summary>
    ''' Refuses with a beep only when MenuPres is 2. It saves the current WorkMode for a later
    ''' NormalScreen/WorkScreen and switches to mode 2 with OMode 1600 and a cross cursor. MenuPres
    ''' itself is left unchanged here.
    ''' </summary>
    Public Function ZoomedScreen() As Boolean

        If ZM.MenuPres = 2 Then
            ErrBeep() : Return False
        Else
            GUIHelpLine(Msg(337))
            L_PrevNWorkMode = CloneObj(WorkMode)
            WorkMode.wMode = 2
            WorkMode.OMode = 1600
            Call CursorCross2Current() : Return True
        End If

    End Function

    ''' <summary>
    ''' Runs without a guard, sets MenuPres to 3, and switches to mode 2 like ZoomedScreen, but
    ''' leaves OMode as it was.
    ''' </summary>
    Public Function ZoomedScreen2() As Boolean
        ZM.MenuPres = 3
        GUIHelpLine(Msg(1722))
        L_PrevNWorkMode = CloneObj(WorkMode)
        WorkMode.wMode = 2
        Call CursorCross2Current()
        Return True
    End Function

    ''' <summary>
    ''' Refuses when already in mode 3.
    ''' </summary>
    Public Function MoveArea() As Boolean

        If ZM.MenuPres = 3 Then Return False
        GUIHelpLine(Msg(2350))
        ' Putting the saved mode back before the zoom menu is rebuilt, and saving it again
        ' afterwards, keeps the mode that was saved before the move. The move mode itself is never
        ' saved.
        WorkMode = L_PrevNWorkMode
        ZM.MenuPres = 3
        Call SetMenuSystemZoom()
        L_PrevNWorkMode = WorkMode
        WorkMode.wMode = 2
        WorkMode.OMode = 2000
        Call CursorCross2Current()
        Return True

    End Function

    ''' <summary>
    ''' Same sequence as NormalScreen, but it lays out the full area, turns scrollbars off and sets
    ''' MenuPres 4.
    ''' </summary>
    Public Function WorkScreen() As Boolean
        Dim ScrPixX, ScrPixY As Double

        If ZM.MenuPres = 4 Then Return False
        Call FullAreaParams(ScrPixX, ScrPixY)
        WorkMode = CloneObj(L_PrevNWorkMode)
        ZM.MenuPres = 4
        GUIHelpLine(Msg(1722))
        Call DrawSchema(False)
        ZM.Scrollbars = False
        Call CursorDefault2Current()
        Return True

    End Function

    ''' <summary>
    ''' Opens the image picker with PAR.TabTag preset to the current image ID. An empty TabTag
    ''' afterwards means cancel and exits without redrawing. A value of the form "&lt;...&gt;"
    ''' clears the background. Any other value becomes the new image: its size is read, the image
    ''' offset is reset to 0,0, and the work-area layout is forced.
    ''' </summary>
    Public Sub ScreenBackground()
        Dim PicWPX, PicHPX As Integer
        Dim PicBytes() As Byte = {}
        Dim i As DialogResult

        PAR.TabIdx = 1
        PAR.TabTag = GUI.ID
        Dim F As New frmImag
        i = F.ShowDialog()
        If PAR.TabTag = "" Then Exit Sub
        If PAR.TabTag Like "<*>" Then
            GUI.ID = ""
        Else
            GUI.ID = PAR.TabTag

            Call ReadPicture(GUI.ID, "", PicWPX, PicHPX, PicBytes)
            ' A picture of one byte or less is only logged; the layout still continues with the
            ' sizes that ReadPicture returned.
            If PicBytes.Length <= 1 Then Call SaveDebug("ScreenBackground: Invalid picture " & GUI.ID)

            GUI.X1I = 0 : GUI.Y1I = 0
            CalcImageSize(PicWPX, PicHPX, 800, 600)


            ' WorkScreen returns False when MenuPres is already 4. Setting 1 here makes it always
            ' recompute the full-area layout for the new image.
            ZM.MenuPres = 1
            If Not WorkScreen() Then ErrBeep()
        End If

        ' Runs in both the cleared and the new-image branches. In the new-image branch WorkScreen
        ' has already drawn once.
        Call DrawSchema(False)
    End Sub
#End Region

#Region " Solver, Variants"

    ''' <summary>
    ''' PAR is saved before the dialog and put back afterwards, so changes the solver dialog makes
    ''' to PAR, including the task name placed in TabTag, are undone. The result depends only on
    ''' FrmCanceled, which is set outside this method.
    ''' </summary>
    Public Function IsSolverStarted() As Boolean

        '--- LastTab  saving from Project header
        With PAR
            Dim tmpPAR As TypePAR : tmpPAR = CloneObj(PAR)

            PAR.TabTag = WRK.JustName
            frmSolver.ShowDialog(Me)

            PAR = CloneObj(tmpPAR)
        End With

        Return (Not FrmCanceled)
    End Function

    ''' <summary>
    ''' FileBytes is an output. It receives the log file's length before the run, so the caller can
    ''' find where this run's log lines begin. A Vari.ID of 0 runs the base task and a positive ID
    ''' runs that variant. A negative ID runs nothing but still updates the caption and message bar.
    ''' </summary>
    Public Sub SingleRun(ByRef FileBytes As Integer)
        Dim slvMode As Integer
        Dim InfoCapt As String = ""

        Dim dummyBdt As New TypeBDT : dummyBdt = CloneObj(BDT_Prev)

        Call SaveDebug("SingleRun - in")

        ' The previous change flag is kept before TaskChanged is worked out again against the
        ' BDT_Prev/GUI_Prev baseline.
        TaskChangedOld = TSK.TaskChanged
        TSK.TaskChanged = IsTaskChanged(BDT_Prev, GUI_Prev)

        Dim L_BasicVari As Integer = BDT.Vari.ID

        Text = GetTaskCapt(True)

        Call GUIRefresh()
        If src.n = 0 Then
            Call ReadSources("", "")
        End If

        InfoCapt = lblInfo.Text
        Call GUIMessBar(Me, Msg(1013), 4)

        ' The length is taken before any solver output is written.
        FileBytes = FileLen(RF.LOG)

        Select Case BDT.Vari.ID

            Case 0
                slvMode = RunBase(0, Nothing, Nothing, Nothing, 0)
                With WorkMode
                    .OMode = 0
                    If .wMode <> 6 Then .wMode = 0
                End With
                ' On success (slvMode 0), the solved state is first copied into the baseline, so a
                ' change in Solved or BasicSI alone does not make IsBDTChanged report a change.
                If slvMode = 0 Then
                    BDT_Prev.Solved = BDT.Solved
                    BDT_Prev.BasicSI = BDT.BasicSI ' Osetreni zmen EOS pri zruseni zmenovych vstupu
                    ' Vari.ID is read again after RunBase. The task is saved, and the baseline
                    ' renewed, only when other data still differ.
                    If BDT.Vari.ID = 0 Then
                        If IsBDTChanged(BDT_Prev, "", Nothing) Then
                            Call Task_Save()
                            BDT_Prev = CloneObj(BDT)
                        End If
                    End If
                End If


            ' Only a positive variant ID reaches here; a negative one matches neither case.
            Case Is > 0
                Call GUIMessBar(Me, Msg(2058) & ": " & Msg(1013), 4)
                Dim flgChg As Boolean
                Call RunVariant(BDT.Vari.ID, Me, flgChg)
                ' The variant is exported only when RunVariant reports a change through flgChg.
                If flgChg Then Call ExportVariant(Me)

        End Select

        Call SaveDebug("SingleRun - out")
    End Sub

#End Region

#Region "Analyzy & an.rozhrani"
    ''' <summary>
    ''' Runs the classification on the analysis copy of BDT and returns AnalClas's result. The
    ''' caller's BDT is always put back, whether or not the report is shown.
    ''' </summary>
    Public Function RunClas() As Integer
        Dim tmpBDT, tmpBDT_Anal As New TypeBDT : tmpBDT = CloneObj(BDT)
        Dim SpecifMatrix(,) As String = Nothing

        tmpBDT_Anal = CloneObj(BDT_Anal) : BDT = tmpBDT_Anal


        Dim intTestOK As Integer = AnalClas(RF.CLS, SpecifMatrix)

        If Not TSK.AutoMode AndAlso Not TSK.DLLMode Then Call BrowseText(RF.CLS)


        BDT = CloneObj(tmpBDT)
        Return intTestOK
    End Function

    ''' <summary>
    ''' In interactive mode, blnGErrOnly stops early unless IsGTZero(QMIN - ChiKrit) holds. The user
    ''' is then asked for a ratio through frmSelec. Cancel, or input that does not parse, returns 0
    ''' before any state changes. Auto and DLL modes use G_SRatioDef without asking.
    ''' </summary>
    Public Function RunGErr(Optional ByVal blnGErrOnly As Boolean = True) As Integer
        Dim tAnswer As String
        Dim pTest As Integer
        Dim tmpBDT, tmpBDT_Solv As New TypeBDT
        Dim tmpSLV As New TypeSLV
        Dim dblDeltaGErr As Boolean
        Dim ff As frmSelec
        Dim rReturn As DialogResult

        If Not TSK.AutoMode AndAlso Not TSK.DLLMode Then

            dblDeltaGErr = M82_Libra.IsGTZero(SLV.QMIN - SLV.ChiKrit)
            If blnGErrOnly Then
                If Not dblDeltaGErr Then
                    Call M05_Common.ShowInfo(Msg(1037), GetTaskCapt())
                    Return 0
                End If
            End If


            If IsNothing(frmSelec) Then Return 0
            SEL.DstTP = "GE"
            ' The prompt shows G_SRatioDef when SRatio is 0. Otherwise it shows SRatio as text
            ' passed through ReplaceCode with "," and ".".
            SEL.SelID = IIf(SLV.SRatio = 0, G_SRatioDef, ReplaceCode(SLV.SRatio, ",", "."))
            ff = New frmSelec
            rReturn = ff.ShowDialog()
            If rReturn <> DialogResult.OK Then Return 0
            If IsAppDbl(SEL.SelID, SLV.SRatio) = False Then ErrBeep() : Return 0
        Else
            SLV.SRatio = Val(G_SRatioDef)
        End If

        ' GridEdit is forced False for the analysis and restored at the end. A True value
        ' afterwards means the elimination step edited the data.
        GridEditOld = GridEdit : GridEdit = False
        tmpBDT = CloneObj(BDT)
        tmpBDT_Solv = CloneObj(BDT_Solv)
        tmpSLV = CloneObj(SLV)

        BDT = CloneObj(BDT_Anal)
        If blnGErrOnly Then
            pTest = AnalGErr(RF.GER, Grid2D)
        Else
            pTest = AnalNormAdjust(RF.GER, Grid2D)
        End If


        If Not TSK.AutoMode AndAlso Not TSK.DLLMode Then
            ' Result 0 shows the report and, for the plain error check, offers elimination. Result
            ' 1 and result 2 show messages. Any other result shows the report.
            Select Case pTest
                Case 0
                    Call BrowseText(RF.GER)
                    If blnGErrOnly Then
                        tAnswer = Msg(1186) & vbCrLf
                        tAnswer &= Msg(1187)

                        dblDeltaGErr = AnswerIsOK(GetTaskCapt(), tAnswer)

                        If dblDeltaGErr Then
                            ' Copying Solved into the saved BDT keeps the elimination's solved
                            ' state after the restore below.
                            frmElim.ShowDialog() : tmpBDT.Solved = BDT.Solved
                        End If
                    End If

                Case 1
                    Call M05_Common.ShowInfo(Msg(1037), GetTaskCapt())
                Case 2
                    If blnGErrOnly Then
                        Call M05_Common.ShowInfo(Msg(543) & vbNewLine & Msg(601), GetTaskCapt())
                    Else
                        Call M05_Common.ShowInfo(Msg(2018), GetTaskCapt())
                    End If
                Case Else
                    Call BrowseText(RF.GER)
            End Select
        End If

        ' When data were edited, the edited BDT is kept instead of the saved one and becomes the
        ' new baseline. BDT_Solv is reset to BDT_Init rather than to its saved value.
        If GridEdit = True Then
            tmpBDT = CloneObj(BDT)
            BDT_Prev = CloneObj(BDT)

            GUI_Prev = CloneObj(GUI)

            tmpBDT_Solv = CloneObj(BDT_Init)

            Call DrawSchema(False)

            Call SetMenuSolver()

        End If

        BDT = CloneObj(tmpBDT)
        BDT_Solv = CloneObj(tmpBDT_Solv)
        SLV = CloneObj(tmpSLV)
        ' Grid2D is left as a 1x1 array instead of the analysis grid.
        Grid2D = New String(0, 0) {}
        GridEdit = GridEditOld
        Return pTest

    End Function

    ''' <summary>
    ''' Runs the solver analysis with a progress message on G_CurForm, which is cleared after
    ''' AnalSolv returns. BDT, BDT_Solv and SLV are always put back.
    ''' </summary>
    Public Function RunSolv() As Integer
        Dim pTest As Integer
        Dim mText As String = ""
        Dim tmpBDT, tmpBDT_Solv As New TypeBDT
        Dim tmpSLV As New TypeSLV

        tmpBDT = CloneObj(BDT)
        tmpBDT_Solv = CloneObj(BDT_Solv)
        tmpSLV = CloneObj(SLV)

        BDT = CloneObj(BDT_Anal)

        mText = Msg(1054) & ": " & Msg(1013)
        GUIMessBar(G_CurForm, mText, 4)
        pTest = AnalSolv(RF.SLV)
        mText = ""
        GUIMessBar(G_CurForm, mText, 4)
        If Not TSK.AutoMode AndAlso Not TSK.DLLMode Then Call BrowseText(RF.SLV)

        BDT = CloneObj(tmpBDT)
        BDT_Solv = CloneObj(tmpBDT_Solv)
        SLV = CloneObj(tmpSLV)

        Return pTest
    End Function

    Public Function RunProp() As Integer
        Dim mText As String
        Dim pTest As Integer
        Dim tmpBDT, tmpBDT_Solv As New TypeBDT
        Dim tmpSLV As New TypeSLV

        ' Nothing is saved or swapped yet, so this early exit leaves all state as it was.
        If IsNothing(frmSelec) Then Return 0

        tmpBDT = CloneObj(BDT)
        tmpBDT_Solv = CloneObj(BDT_Solv)
        tmpSLV = CloneObj(SLV)

        BDT = CloneObj(BDT_Anal)

        ' The previous selection is kept only when the last frmSelec use was also for "EP-".
        If SEL.DstTP <> "EP-" Then SEL.SelID = ""
        SEL.DstTP = "EP-"

        Dim ff As New frmSelec
        Dim rReturn As DialogResult = ff.ShowDialog()

        If rReturn = DialogResult.OK Then
            mText = lblInfo.Text
            lblInfo.Text = Msg(184) & " " & SEL.SelID & ": " & Msg(1043) & "..."
            Call GUIRefresh()
            pTest = AnalProp(RF.PRP, SEL.SelPos, SEL.SelID)
            ' Results 0 and 111 delete the output file and beep, so a failed run never shows an
            ' old report.
            Select Case pTest
                Case 0, 111
                    Call KillFile(RF.PRP) : Call ErrBeep()
                Case Else
                    If Not TSK.AutoMode AndAlso Not TSK.DLLMode Then Call BrowseText(RF.PRP)
            End Select
            lblInfo.Text = mText
        End If

        ' The Excel export question comes after the dialog whether it was confirmed or cancelled.
        ' If cancelled, pTest stays 0.
        Dim strTitle As String = Msg(1043).ToUpper
        Dim tAnswer As String = PrunedText2(Msg(1464), "&") & " ?"

        If AnswerIsYes(strTitle, tAnswer) Then Call PropExcel()

        BDT = CloneObj(tmpBDT)
        BDT_Solv = CloneObj(tmpBDT_Solv)
        SLV = CloneObj(tmpSLV)

        Return pTest
    End Function

    Public Function RunSen() As Integer
        Dim pTest As Integer
        Dim tmpBDT, tmpBDT_Solv As New TypeBDT
        Dim tmpSLV As New TypeSLV

        If IsNothing(frmSelec) Then Return 0
        ' Stops with 0 when BalBas is above 1, before any state is saved.
        If BDT.BalBas > 1 Then Return 0


        tmpBDT = CloneObj(BDT)
        tmpBDT_Solv = CloneObj(BDT_Solv)
        tmpSLV = CloneObj(SLV)

        BDT = CloneObj(BDT_Anal)

        ' Same selection-keeping rule as RunProp, using "PS-".
        If SEL.DstTP <> "PS-" Then SEL.SelID = ""
        SEL.DstTP = "PS-"

        Dim ff As New frmSelec
        Dim rReturn As DialogResult = ff.ShowDialog()

        If rReturn = DialogResult.OK Then
            pTest = AnalSen(RF.SEN, SEL.SelPos, SEL.SelID)
            Select Case pTest
                Case 0, 111
                    Call KillFile(RF.SEN) : Call ErrBeep()
                Case Else
                    If Not TSK.AutoMode AndAlso Not TSK.DLLMode Then Call BrowseText(RF.SEN)
            End Select
        End If

        Dim tAnswer As String = PrunedText2(Msg(1464), "&") & " ?"
        If AnswerIsYes(Msg(1064), tAnswer) Then Call SenExcel()

        BDT = CloneObj(tmpBDT)
        BDT_Solv = CloneObj(tmpBDT_Solv)
        SLV = CloneObj(tmpSLV)

        Return pTest
    End Function
#End Region


    ''' <summary>
    ''' wMode is normalized through GetWMode first, because every flag below is derived from it.
    ''' Editing is allowed outside mode 6 and outside variant mode. The visibility of mnuInterrupt
    ''' chooses between the normal bar and the locked bar.
    ''' </summary>
    Public Sub SetAllMenus()
        Dim L_EditFlag As Boolean
        Dim L_MultiUpr As Boolean
        Dim L_NoInterrupt As Boolean

        WorkMode.wMode = GetWMode(WorkMode.wMode)

        L_EditFlag = (WorkMode.wMode <> 6) AndAlso (Not G_VariMode)
        L_MultiUpr = TSK.AppVersion >= 3
        L_NoInterrupt = Not mnuInterrupt.Visible

        If L_NoInterrupt Then Call SetMenuBar() Else SetMenuBar2()

        Call SetMenuProgram()
        Call SetMenuTask()
        Call SetMenuSystem(L_NoInterrupt)
        Call SetMenuSystemZoom()
        Call SetMenuSystemImage()
        Call SetMenuSystemLayout()
        Call SetMenuNodes(L_EditFlag, L_MultiUpr)

        Call SetMenuStreams(L_EditFlag, L_MultiUpr)
        Call SetMenuExchangers(L_EditFlag, L_MultiUpr)
        mnuExchangers4.Enabled = L_EditFlag AndAlso (BDT.Exch.n > 0)

        Call SetMenuDesc()
        Call SetMenuAccessories(L_EditFlag)
        Call SetMenuOptions(L_EditFlag)
        Call SetMenuSolver()
        Call SetMenuVariants()
        Call SetContextMenu(L_EditFlag)

        Call GUIMessBar(Me, "", 4)

    End Sub

    Public Sub SetMenuBar()
        Dim L_SchmMode, L_NameExist, L_LoginOK, L_AppVers As Boolean
        Dim L_Edit, L_VariMode, L_Procesbar As Boolean

        L_NameExist = WRK.JustName <> ""
        L_SchmMode = WorkMode.wMode = 6
        L_LoginOK = USR.ID <> ""
        L_AppVers = TSK.AppVersion = 0
        ' Editing needs a non-layout mode, a task name, and either a logged-in user or AppVersion
        ' 0.
        L_Edit = Not L_SchmMode And L_NameExist And (L_LoginOK Or L_AppVers)
        L_VariMode = G_VariMode
        ' And binds tighter than Or, so this is Edit And ((VariMode And ID>0) Or Not VariMode).
        ' For example, in variant mode with Vari.ID 0, Nodes is visible but disabled.
        L_Procesbar = L_Edit And (L_VariMode And BDT.Vari.ID > 0 Or (Not L_VariMode))

        mnuProgram.Visible = Not L_VariMode
        mnuTask.Visible = Not L_VariMode
        mnuSystem.Visible = L_NameExist
        mnuNodes.Visible = L_Edit
        mnuStreams.Visible = L_Edit
        mnuExchangers.Visible = L_Edit
        mnuDesc.Visible = Not L_SchmMode And Not L_VariMode And L_NameExist
        mnuAccessories.Visible = L_Edit
        mnuOptions.Visible = L_Edit
        mnuSolver.Visible = Not L_VariMode And L_NameExist
        mnuVariants.Visible = L_VariMode And L_NameExist

        mnuProgram.Enabled = Not L_VariMode
        mnuTask.Enabled = Not L_VariMode
        mnuSystem.Enabled = L_NameExist
        mnuNodes.Enabled = L_Procesbar
        mnuStreams.Enabled = L_Procesbar
        mnuExchangers.Enabled = L_Procesbar
        mnuDesc.Enabled = L_Edit
        mnuAccessories.Enabled = L_Procesbar
        mnuOptions.Enabled = L_Procesbar
        mnuSolver.Enabled = Not L_VariMode And L_NameExist
        mnuVariants.Enabled = L_VariMode And L_NameExist

        ' Hiding Interrupt makes the next SetAllMenus take the SetMenuBar path again.
        mnuInterrupt.Visible = False
    End Sub

    ''' <summary>
    ''' L_Stoped is always True, so every listed top menu is disabled and only Interrupt is enabled.
    ''' Visibility is not changed, and mnuVariants is not touched.
    ''' </summary>
    Public Sub SetMenuBar2()
        Dim L_Stoped As Boolean = True

        mnuProgram.Enabled = Not L_Stoped
        mnuTask.Enabled = Not L_Stoped
        mnuSystem.Enabled = Not L_Stoped
        mnuNodes.Enabled = Not L_Stoped
        mnuStreams.Enabled = Not L_Stoped
        mnuExchangers.Enabled = Not L_Stoped
        mnuDesc.Enabled = Not L_Stoped
        mnuAccessories.Enabled = Not L_Stoped
        mnuOptions.Enabled = Not L_Stoped
        mnuSolver.Enabled = Not L_Stoped
        mnuInterrupt.Enabled = L_Stoped

    End Sub


End Class
End Namespace
