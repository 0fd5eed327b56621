' Sets the Enabled, Checked and Visible state of the main form's menu and context-menu items from
' shared program state: the user in USR, the task and version in TSK, the work file in WRK, the
' model counts in BDT, the history flags in HDB and the current WorkMode. Each SetMenu routine
' recomputes one menu group, so calling it again after state changes refreshes that group. Some
' routines read items set by others. SetMenuTaskImport and SetMenuTaskHistory read mnuTask8 and
' mnuTask11, and SetContextMenu reads the top-level menus' Enabled flags, so those must be set
' first. The popup routines show right-click menus at the mouse position and keep that position in
' RMouse.
Namespace Torlafen.Net
Partial Public Class frmGUI
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Admin items need an ID of exactly "ADMIN". Items 15 and 16 depend on rank "7" alone, so
    ''' ADMIN with another rank does not get them, while mnuProgram3 accepts either. An empty ID
    ''' disables mnuProgram2.
    ''' </summary>
    Public Sub SetMenuProgram()
        lblUser.Text = Msg(1302, -1) + ": " + USR.ID + " (" + USR.Rank + ")"
        ' mnuProgram0 needs a positive AppVersion; zero or a negative value disables it.
        mnuProgram0.Enabled = TSK.AppVersion > 0
        mnuProgram2.Enabled = USR.ID <> ""
        mnuProgram3.Enabled = USR.ID = "ADMIN" Or USR.Rank = "7"
        mnuProgramAdmin0.Enabled = USR.ID = "ADMIN"
        mnuProgramAdmin1.Enabled = USR.ID = "ADMIN"
        mnuProgramAdmin2.Enabled = USR.ID = "ADMIN"
        mnuProgramAdmin4.Enabled = USR.ID = "ADMIN"
        mnuProgramAdmin5.Enabled = USR.ID = "ADMIN"
        mnuProgramAdmin6.Enabled = USR.ID = "ADMIN"
        mnuProgramAdmin8.Enabled = USR.ID = "ADMIN"
        mnuProgramAdmin9.Enabled = USR.ID = "ADMIN"
        mnuProgramAdmin10.Enabled = USR.ID = "ADMIN"
        mnuProgramAdmin11.Enabled = USR.ID = "ADMIN"
        mnuProgramAdmin13.Enabled = USR.ID = "ADMIN"
        mnuProgramAdmin15.Enabled = USR.Rank = "7"
        mnuProgramAdmin16.Enabled = USR.Rank = "7"
    End Sub

    Public Sub SetMenuTask()
        ' The work mode is normalized through GetWMode first, because SchmMode below reads wMode.
        WorkMode.wMode = GetWMode(WorkMode.wMode)

        Dim Usr1, Wrk1, Vers0, Vers1, Vers2, SchmMode As Boolean
        Usr1 = (USR.ID <> "")
        Wrk1 = (WRK.JustName <> "")
        Vers0 = (TSK.AppVersion = 0)
        Vers1 = (TSK.AppVersion >= 3)
        ' Vers2 is fixed at True, so every item gated only by it is always enabled.
        Vers2 = True
        SchmMode = WorkMode.wMode = 6
        ' HDB.Present is refreshed here so that items 13 to 16 see the current history state;
        ' SetMenuTaskHistory refreshes it again.
        HDB.Present = IsHistPresent("")

        mnuTask0.Enabled = Not SchmMode
        mnuTask1.Enabled = Vers2
        mnuTask3.Enabled = Not SchmMode And Wrk1
        mnuTask4.Enabled = Not SchmMode And Wrk1
        mnuTask6.Enabled = Not SchmMode

        ' mnuTask8 must be set before SetMenuTaskImport runs, because every import item copies or
        ' ANDs its Enabled value. Likewise, mnuTask11 is set before SetMenuTaskHistory, which
        ' reads it.
        mnuTask8.Enabled = Vers1 And Not SchmMode And Wrk1 And Usr1
        SetMenuTaskImport()
        mnuTask9.Enabled = Vers1 And Not SchmMode And Wrk1 And Usr1
        mnuTask11.Enabled = Vers1 And Not SchmMode And Wrk1 And Usr1
        SetMenuTaskHistory()
        Dim blnCond As Boolean = Vers1 AndAlso Not SchmMode AndAlso Wrk1 AndAlso Usr1
        ' Item 12 also needs G_EPPlus or a G_Bits value of 32. With AndAlso, these are not
        ' consulted when blnCond is False.
        mnuTask12.Enabled = blnCond AndAlso (G_EPPlus OrElse G_Bits = 32)

        mnuTask13.Enabled = blnCond AndAlso HDB.Present
        mnuTask14.Enabled = blnCond AndAlso HDB.Present
        mnuTask15.Enabled = blnCond AndAlso HDB.Present
        mnuTask16.Enabled = blnCond AndAlso HDB.Present
        mnuTask18.Enabled = Vers2
        mnuTask19.Enabled = Vers2
        mnuTask20.Enabled = Vers2
        mnuTask21.Enabled = Vers2
        mnuTask22.Enabled = Vers2
        ' Items 23 and 24 are hidden outright rather than disabled.
        mnuTask23.Visible = False
        mnuTask24.Visible = False
    End Sub

    Public Sub SetMenuSystem(NoInterrupt As Boolean)
        ' NoInterrupt gates every System item. Items 3, 4, 5, 16 and 18 are also off while wMode
        ' is 7.
        mnuSystem0.Enabled = NoInterrupt
        mnuSystem2.Enabled = NoInterrupt
        mnuSystem3.Enabled = NoInterrupt And Not WorkMode.wMode = 7
        mnuSystem4.Enabled = NoInterrupt And Not WorkMode.wMode = 7
        mnuSystem5.Enabled = NoInterrupt And Not WorkMode.wMode = 7
        mnuSystem7.Enabled = NoInterrupt
        mnuSystem8.Enabled = NoInterrupt
        ' mnuSystem16 is built in three steps, each ANDing in one more condition: streams and C
        ' entries present with pctDesc1 hidden, then wMode not 7, then BDT.Solved. Any one False
        ' leaves it disabled.
        mnuSystem16.Enabled = NoInterrupt And BDT.Strm.n > 0 And BDT.C.n > 0 And Not pctDesc1.Visible
        mnuSystem16.Enabled = mnuSystem16.Enabled And Not WorkMode.wMode = 7
        mnuSystem16.Enabled = mnuSystem16.Enabled And BDT.Solved
        mnuSystem18.Enabled = NoInterrupt And Not WorkMode.wMode = 7
    End Sub

    Public Sub SetMenuNodes(ByVal blnFullMode As Boolean, blnProfVers As Boolean)
        ' The add item stays enabled only below the capacity Max.NN. For example, with BDT.Node.n
        ' equal to Max.NN, adding is off while the edit items still follow n > 0. Items not ANDed
        ' with blnFullMode stay usable outside full mode as long as one node exists, and
        ' blnProfVers also gates items 10 to 12.
        mnuNodes0.Enabled = blnFullMode And (BDT.Node.n < Max.NN)
        mnuNodes1.Enabled = blnFullMode And BDT.Node.n > 0
        mnuNodes2.Enabled = blnFullMode And BDT.Node.n > 0
        mnuNodes3.Enabled = blnFullMode And BDT.Node.n > 0
        mnuNodes4.Enabled = BDT.Node.n > 0
        mnuNodes6.Enabled = blnFullMode And (BDT.Node.n > 0)
        mnuNodes7.Enabled = blnFullMode And (BDT.Node.n > 0)
        mnuNodes9.Enabled = BDT.Node.n > 0
        mnuNodes10.Enabled = blnFullMode And BDT.Node.n > 0 And blnProfVers
        mnuNodes11.Enabled = blnFullMode And BDT.Node.n > 0 And blnProfVers
        mnuNodes12.Enabled = BDT.Node.n > 0 And blnProfVers
        mnuNodes14.Enabled = BDT.Node.n > 0
        mnuNodes15.Enabled = BDT.Node.n > 0
        mnuNodes16.Enabled = BDT.Node.n > 0
    End Sub

    Public Sub SetMenuStreams(ByVal blnFullMode As Boolean, blnProfVers As Boolean)
        ' Same pattern as the Nodes menu, checked against Max.NS. With no streams, only the add
        ' item can be enabled, and only in full mode.
        mnuStreams0.Enabled = blnFullMode And (BDT.Strm.n < Max.NS)
        mnuStreams1.Enabled = blnFullMode And (BDT.Strm.n > 0)
        mnuStreams2.Enabled = blnFullMode And (BDT.Strm.n > 0)
        mnuStreams3.Enabled = blnFullMode And (BDT.Strm.n > 0)
        mnuStreams4.Enabled = blnFullMode And (BDT.Strm.n > 0)
        mnuStreams5.Enabled = blnFullMode And (BDT.Strm.n > 0)
        mnuStreams6.Enabled = BDT.Strm.n > 0
        mnuStreams8.Enabled = blnFullMode And (BDT.Strm.n > 0) And blnProfVers
        mnuStreams9.Enabled = blnFullMode And (BDT.Strm.n > 0) And blnProfVers
        mnuStreams10.Enabled = blnProfVers And (BDT.Strm.n > 0)
        mnuStreams12.Enabled = BDT.Strm.n > 0
        mnuStreams13.Enabled = BDT.Strm.n > 0
        mnuStreams14.Enabled = BDT.Strm.n > 0
    End Sub

    Public Sub SetMenuExchangers(ByVal blnFullMode As Boolean, blnProfVers As Boolean)
        ' Same pattern again, with Max.NE as the capacity for the add item.
        mnuExchangers0.Enabled = blnFullMode And (BDT.Exch.n < Max.NE)
        mnuExchangers1.Enabled = blnFullMode And (BDT.Exch.n > 0)
        mnuExchangers2.Enabled = blnFullMode And (BDT.Exch.n > 0)
        mnuExchangers3.Enabled = blnFullMode And (BDT.Exch.n > 0)
        mnuExchangers4.Enabled = BDT.Exch.n > 0
        mnuExchangers6.Enabled = BDT.Exch.n > 0
        mnuExchangers7.Enabled = blnFullMode And (BDT.Exch.n > 0) And blnProfVers
        mnuExchangers8.Enabled = blnFullMode And (BDT.Exch.n > 0) And blnProfVers
        mnuExchangers9.Enabled = blnProfVers And (BDT.Exch.n > 0)
        mnuExchangers11.Enabled = BDT.Exch.n > 0
        mnuExchangers12.Enabled = BDT.Exch.n > 0
        mnuExchangers13.Enabled = BDT.Exch.n > 0
    End Sub

    Public Sub SetMenuDesc()
        ' All Desc items are off in G_VariMode; items 1 to 3 also need at least one BDT.Com entry.
        mnuDesc0.Enabled = Not G_VariMode
        mnuDesc1.Enabled = Not G_VariMode And BDT.Com.n > 0
        mnuDesc2.Enabled = Not G_VariMode And BDT.Com.n > 0
        mnuDesc3.Enabled = Not G_VariMode And BDT.Com.n > 0
    End Sub

    Public Sub SetMenuAccessories(ByVal blnFullMode As Boolean)
        mnuAccessories0.Enabled = blnFullMode
        mnuAccessories1.Enabled = blnFullMode
        mnuAccessories2.Enabled = blnFullMode
        ' Items 3 to 7 and 9 use Or, so outside full mode they stay enabled only while data of
        ' their kind exists. For example, with blnFullMode False and BDT.T.n = 2, item 3 is on and
        ' item 0 is off.
        mnuAccessories3.Enabled = blnFullMode Or (BDT.T.n > 0)
        mnuAccessories4.Enabled = blnFullMode Or (BDT.P.n > 0)
        mnuAccessories5.Enabled = blnFullMode Or (BDT.X.n > 0)
        mnuAccessories6.Enabled = blnFullMode Or (BDT.Eps.n > 0)
        mnuAccessories7.Enabled = blnFullMode Or (BDT.A.n > 0)
        mnuAccessories9.Enabled = blnFullMode Or BDT.UDE.n > 0
    End Sub

    Public Sub SetMenuOptions(ByVal blnFullMode As Boolean)
        mnuOptions0.Enabled = True
        mnuOptions1.Enabled = blnFullMode
        mnuOptions2.Enabled = blnFullMode
        mnuOptions3.Enabled = blnFullMode
        mnuOptions4.Enabled = blnFullMode
        mnuOptions6.Enabled = True
        mnuOptions7.Enabled = True
        mnuOptions8.Enabled = True
        ' The check marks mirror ZM flags, and G_PermanentBubbles is copied from item 8's check,
        ' so it equals ZM.StrmValues after this call.
        mnuOptions6.Checked = ZM.Scrollbars
        mnuOptions7.Checked = ZM.GridLines
        mnuOptions8.Checked = ZM.StrmValues
        mnuOptions10.Enabled = blnFullMode
        G_PermanentBubbles = mnuOptions8.Checked
    End Sub

    Public Sub SetMenuSolver()
        ' Any run-time error jumps to L0 and ends the method, so items after the failing line keep
        ' whatever state they had.
        On Error GoTo L0
        Dim SchmMode, Vers1, Vers2, Test1 As Boolean
        SchmMode = WorkMode.wMode = 6
        Vers1 = TSK.AppVersion >= 3

        HDB.Present = IsHistPresent("")
        Dim v(,) As String = New String(,) {}
        mnuSolver0.Enabled = WRK.JustName <> ""
        mnuSolver2.Enabled = FilePresent(RF.Res)
        mnuSolver3.Enabled = BDT.Solved
        ' Report items are updated only when the model is solved; otherwise they keep their
        ' previous Enabled state. Items 2 and 3 need the work file's ~TMPT.XLSX copy in WRK.Path,
        ' and item 5 needs the plain .XLSX file.
        If BDT.Solved Then
            mnuSolverReport2.Enabled = FilePresent(WRK.Path & WRK.JustName & "~TMPT.XLSX")
            mnuSolverReport3.Enabled = FilePresent(WRK.Path & WRK.JustName & "~TMPT.XLSX")
            mnuSolverReport4.Enabled = mnuSolverReport3.Enabled
            mnuSolverReport5.Enabled = FilePresent(WRK.Path & WRK.JustName & ".XLSX")
        End If
        ' Items 4 and 5 need a solved model, wMode other than 6 and an AppVersion of 3 or more.
        ' Item 4 also needs HDB.Accessible, and item 5 needs a non-empty ExpTarget.
        mnuSolver4.Enabled = BDT.Solved And Not SchmMode : mnuSolver4.Enabled = mnuSolver4.Enabled And Vers1
        mnuSolver4.Enabled = mnuSolver4.Enabled AndAlso HDB.Accessible
        ' With SLV.BilSlo at 0 and more than one C entry, item 4 is forced off whatever the
        ' conditions above; item 5 gets the same override below.
        If SLV.BilSlo = 0 And BDT.C.n > 1 Then mnuSolver4.Enabled = False
        mnuSolver5.Enabled = BDT.Solved And Not SchmMode : mnuSolver5.Enabled = mnuSolver5.Enabled And Vers1
        mnuSolver5.Enabled = mnuSolver5.Enabled And BDT.ExpTarget <> ""
        If SLV.BilSlo = 0 And BDT.C.n > 1 Then mnuSolver5.Enabled = False
        mnuSolver6.Enabled = FilePresent(RF.Wrn)
        ' Vers2 is reused here with a new meaning: the model is solved and BDT_Vari.Vari.ID equals
        ' 0.
        Vers2 = BDT.Solved AndAlso BDT_Vari.Vari.ID = 0
        mnuSolver8.Enabled = Vers2
        mnuSolver9.Enabled = Vers2
        mnuSolver10.Enabled = Vers2
        mnuSolver11.Enabled = Vers2
        mnuSolver12.Enabled = Vers2
        mnuSolver13.Enabled = Vers2
        mnuSolver15.Enabled = Vers2
        mnuSolver16.Enabled = Vers2
        mnuSolver17.Enabled = Vers2
        mnuSolver19.Enabled = Vers2 And Vers1 And Not SchmMode
        mnuSolver20.Enabled = Vers2 And Vers1 And Not SchmMode

        ' UCase makes the InStr search case-insensitive. Items 21 and 22 become visible only when
        ' TSK.LicensedTo contains this text and the user is ADMIN or has rank 7.
        Test1 = InStr(UCase(TSK.LicensedTo), "FABRIKAM") > 0
        mnuSolver21.Visible = Vers1 And Not SchmMode And (USR.ID = "ADMIN" Or USR.Rank = "7") And Test1
        mnuSolver22.Visible = Vers1 And Not SchmMode And (USR.ID = "ADMIN" Or USR.Rank = "7") And Test1

L0:
    End Sub

    Public Sub SetMenuVariants()
        Try
            Dim blnAny As Boolean = False
            ' The count is the highest variant ID from GetMaxVariantID. Items 3, 4 and 6 need it
            ' above 0, while items 1 and 2 depend on the current BDT.Vari.ID. Any exception is
            ' swallowed, leaving unfinished items as they were.
            Dim intVariCount As Integer = GetMaxVariantID(blnAny)
            mnuVariants1.Enabled = BDT.Vari.ID > 0
            mnuVariants2.Enabled = BDT.Vari.ID > 0
            mnuVariants3.Enabled = intVariCount > 0
            mnuVariants4.Enabled = intVariCount > 0
            mnuVariants6.Enabled = intVariCount > 0 And BDT.ExpTarget <> ""
        Catch ex As Exception
        End Try
    End Sub

    Public Sub SetMenuVariSolver(ByRef intVariCount As Integer, MenuIdx As Integer)
        Dim intInputDataID As Integer
        Dim blnAnyVari As Boolean
        Dim blnCond1 As Boolean

        ' A negative intVariCount means the count is not yet known. It is computed here and, being
        ' ByRef, written back, so the caller can pass it to the next call without another lookup.
        If intVariCount < 0 Then intVariCount = GetMaxVariantID(False)
        blnAnyVari = intVariCount > 0

        ' MenuIdx selects which submenu to refresh; values other than 3 and 4 change nothing.
        Select Case MenuIdx
            Case 3
                ' The first item's Tag holds the input data ID. Val yields 0 for a non-numeric
                ' Tag, so blnCond1 is False unless the Tag reads 3.
                intInputDataID = CInt(Val(mnuVariSolver0.Tag))
                blnCond1 = blnAnyVari And BDT_Vari.Vari.ID > 0 And BDT.Vari.ID > 0 And BDT_Solv.Solved And intInputDataID = 3
                ' The submenu head needs only some variant to exist. The other items also need
                ' both current variant IDs above 0, BDT_Solv.Solved and the matching input ID.
                mnuVariSolver0.Enabled = blnAnyVari
                mnuVariSolver2.Enabled = blnCond1
                mnuVariSolver6.Enabled = blnCond1
                mnuVariSolver8.Enabled = blnCond1
                mnuVariSolver9.Enabled = blnCond1
                mnuVariSolver10.Enabled = blnCond1
                mnuVariSolver11.Enabled = blnCond1
                mnuVariSolver12.Enabled = blnCond1
                mnuVariSolver13.Enabled = blnCond1
            Case 4
                ' Same logic as case 3 for the second submenu, whose first item's Tag must read 4.
                intInputDataID = CInt(Val(mnuVariSolver20.Tag))
                Dim blnCond2 As Boolean = blnAnyVari And BDT_Vari.Vari.ID > 0 And BDT.Vari.ID > 0 And BDT_Solv.Solved And intInputDataID = 4
                mnuVariSolver20.Enabled = blnAnyVari
                mnuVariSolver22.Enabled = blnCond2
                mnuVariSolver26.Enabled = blnCond2
                mnuVariSolver28.Enabled = blnCond2
                mnuVariSolver29.Enabled = blnCond2
                mnuVariSolver210.Enabled = blnCond2
                mnuVariSolver211.Enabled = blnCond2
                mnuVariSolver212.Enabled = blnCond2
                mnuVariSolver213.Enabled = blnCond2
        End Select
    End Sub

    Public Sub ScratchEditation(ByRef StrmPos As Integer)
        ' Abandons the stream in progress and resets the caller's position to 0, then maps OMode
        ' back. With CFG.FractMax = 5, OMode 100 to 104 becomes 100, and 400 to 404 becomes 0 with
        ' wMode 1. Other OMode values are left unchanged.
        InterruptStream() : StrmPos = 0
        With WorkMode
            If .OMode >= 100 AndAlso .OMode <= 99 + CFG.FractMax Then
                .OMode = 100
            ElseIf .OMode >= 400 AndAlso .OMode <= 399 + CFG.FractMax Then
                .OMode = 0 : .wMode = 1
            End If
            ' The mode message is refreshed in every case, even when OMode did not change.
            GUI_ModeMess()
        End With
    End Sub

    Public Sub InterruptStream()
        DrawSchema(False)
        ' ReDim without Preserve keeps SF's upper bound but resets every element to its default,
        ' clearing its contents.
        ReDim SF(UBound(SF))
        ' Menus are refreshed after the clear, so they reflect the interrupted state.
        SetMenuBar()
        CursorDefault2Current()
    End Sub

    Public Sub SetMenuTaskImport()
        ' Ns counts streams and all measured items. Items 4, 6, 7 and 9 need at least one.
        Dim Ns As Integer = BDT.Strm.n + BDT.T.n + BDT.P.n + BDT.X.n + BDT.nEnS + BDT.A.n
        ' Every import item mirrors mnuTask8, so this must run after mnuTask8 is set.
        mnuTaskImport0.Enabled = mnuTask8.Enabled
        mnuTaskImport1.Enabled = mnuTask8.Enabled
        mnuTaskImport3.Enabled = mnuTask8.Enabled
        mnuTaskImport4.Enabled = mnuTask8.Enabled And Ns > 0
        mnuTaskImport9.Enabled = mnuTask8.Enabled And Ns > 0
        mnuTaskImport6.Enabled = mnuTask8.Enabled And Ns > 0
        mnuTaskImport7.Enabled = mnuTask8.Enabled And Ns > 0
    End Sub

    Public Sub SetMenuTaskHistory()
        HDB.Present = IsHistPresent("")
        ' Items 0 to 4 start disabled and are enabled only when mnuTask11 is on, so this must run
        ' after mnuTask11 is set. Item 6 depends only on a non-empty user ID.
        mnuTaskHistory0.Enabled = False
        mnuTaskHistory1.Enabled = False
        mnuTaskHistory2.Enabled = False
        mnuTaskHistory3.Enabled = False
        mnuTaskHistory4.Enabled = False
        mnuTaskHistory6.Enabled = USR.ID <> ""
        If mnuTask11.Enabled Then
            ' Item 0 is offered only when no history exists, a work file is open and SQL.HServer
            ' is empty. Items 2 to 4 need existing history, and item 4 also needs an empty
            ' HServer.
            mnuTaskHistory0.Enabled = Not HDB.Present And WRK.JustName <> "" And SQL.HServer = ""
            mnuTaskHistory1.Enabled = HDB.Accessible AndAlso BDT.Solved
            mnuTaskHistory2.Enabled = HDB.Present
            mnuTaskHistory3.Enabled = HDB.Present
            mnuTaskHistory4.Enabled = HDB.Present And SQL.HServer = ""
        End If
    End Sub

    Public Sub SetMenuSystemZoom()
        ' For ZM.MenuPres values 0 to 4, exactly one zoom item is checked; any other value leaves
        ' all unchecked. The context items mnuRM18 to mnuRM22 copy these checks.
        mnuSystemZoom0.Checked = (ZM.MenuPres = 0)
        mnuSystemZoom1.Checked = (1 = ZM.MenuPres)
        mnuSystemZoom2.Checked = (2 = ZM.MenuPres)
        mnuSystemZoom3.Checked = (3 = ZM.MenuPres)
        mnuSystemZoom4.Checked = (4 = ZM.MenuPres)
        mnuRM18.Checked = mnuSystemZoom0.Checked
        mnuRM19.Checked = mnuSystemZoom1.Checked
        mnuRM20.Checked = mnuSystemZoom2.Checked
        mnuRM21.Checked = mnuSystemZoom3.Checked
        mnuRM22.Checked = mnuSystemZoom4.Checked
        ' The item for value 2 is hidden in both menus while it is the current setting.
        mnuSystemZoom2.Visible = Not (ZM.MenuPres = 2)
        mnuRM20.Visible = Not (ZM.MenuPres = 2)
    End Sub

    Public Sub SetMenuSystemImage()
        ' Image items need wMode other than 6 and 7 and a GUI.ID that is not blank after trimming;
        ' item 3 copies item 2.
        mnuSystemImage2.Enabled = Not WorkMode.wMode = 6 And Not WorkMode.wMode = 7
        mnuSystemImage2.Enabled = mnuSystemImage2.Enabled And Trim(GUI.ID) <> ""
        mnuSystemImage3.Enabled = mnuSystemImage2.Enabled
    End Sub

    Public Sub SetMenuSystemLayout()
        mnuSystemLayout0.Enabled = Not WorkMode.wMode = 6 And Not WorkMode.wMode = 7
        ' Layout items also need positive ZM.LimX2 and ZM.LimY2.
        mnuSystemLayout0.Enabled = mnuSystemLayout0.Enabled And ZM.LimX2 > 0 And ZM.LimY2 > 0
        mnuSystemLayout1.Enabled = mnuSystemLayout0.Enabled
    End Sub

    Public Sub SetContextMenu(ByVal blnFullMode As Boolean)
        Dim blnWrk As Boolean = WRK.JustName <> ""
        ' Context items are ANDed with their top-level menu's Enabled flag, so the top-level menus
        ' must be set before this runs. The add items repeat the capacity checks of the Nodes,
        ' Streams and Exchangers menus.
        mnuRM0.Enabled = blnFullMode And (BDT.Node.n < Max.NN) And mnuNodes.Enabled
        mnuRM1.Enabled = blnFullMode And (BDT.Strm.n < Max.NS) And mnuStreams.Enabled
        mnuRM2.Enabled = blnFullMode And (BDT.Exch.n < Max.NE) And mnuExchangers.Enabled
        mnuRM3.Enabled = blnFullMode And mnuDesc.Enabled
        ' As in the Accessories menu, Or lets items stay on outside full mode when data of their
        ' kind exists; for example, item 5 stays on when BDT.C.n exceeds 1.
        mnuRM5.Enabled = (blnFullMode Or BDT.C.n > 1) And mnuAccessories.Enabled
        mnuRM6.Enabled = (blnFullMode Or BDT.Reac.n > 0) And mnuAccessories.Enabled
        mnuRM7.Enabled = (blnFullMode Or BDT.F.n > 0) And mnuAccessories.Enabled
        mnuRM8.Enabled = (blnFullMode Or BDT.T.n > 0) And mnuAccessories.Enabled
        mnuRM9.Enabled = (blnFullMode Or BDT.P.n > 0) And mnuAccessories.Enabled
        mnuRM10.Enabled = (blnFullMode Or BDT.X.n > 0) And mnuAccessories.Enabled
        mnuRM11.Enabled = (blnFullMode Or BDT.Eps.n > 0) And mnuAccessories.Enabled
        mnuRM12.Enabled = (blnFullMode Or BDT.A.n > 0) And mnuAccessories.Enabled
        mnuRM14.Enabled = blnFullMode And mnuAccessories.Enabled
        mnuRM15.Enabled = blnFullMode And mnuAccessories.Enabled
        mnuRM16.Enabled = blnFullMode And mnuAccessories.Enabled
        ' Zoom items 18 to 22 need only an open work file.
        mnuRM18.Enabled = blnWrk
        mnuRM19.Enabled = blnWrk
        mnuRM20.Enabled = blnWrk
        mnuRM21.Enabled = blnWrk
        mnuRM22.Enabled = blnWrk
    End Sub

    Public Sub PopupGUI(Control As Form, e As MouseEventArgs)
        ' Only the right button opens the menu. It beeps and stops when no work file is open or
        ' while mnuInterrupt is visible. Otherwise the click position is kept in RMouse after the
        ' menu is shown.
        If e.Button = MouseButtons.Right Then
            If WRK.JustName = "" Then
                ErrBeep() : Exit Sub
            ElseIf mnuInterrupt.Visible Then
                ErrBeep() : Exit Sub
            Else
                Control.ContextMenuStrip = ContextMenuStrip1
                Control.ContextMenuStrip.Show(Control, New Point(e.X, e.Y))
                RMouse.X = e.X : RMouse.Y = e.Y
            End If
        End If
    End Sub


    ' The strip built for the last right-click menu; the next right-click menu disposes it.
    Private L_PopupLast As ContextMenuStrip

    Public Sub PopupDesc(Control As Form, e As MouseEventArgs)
        If e.Button <> MouseButtons.Right Then Exit Sub
        ' A disabled Desc menu beeps instead of opening. Otherwise wMode becomes 5 and the Desc
        ' items are refreshed, so the copies below take their current states.
        If Not mnuDesc.Enabled Then ErrBeep() : Exit Sub
        WorkMode.wMode = 5
        SetMenuDesc()
        Dim con1 As ContextMenuStrip = New ContextMenuStrip
        Dim ItemNo As Integer = -1
        ' Builds a new strip that mirrors mnuDesc's drop-down items. ItemNo counts every entry,
        ' separators included, so the cases match positions in DropDownItems. The exact type test
        ' skips subclasses and other item kinds.
        For Each item As Object In mnuDesc.DropDownItems
            Dim type As Type = item.[GetType]
            ItemNo = ItemNo + 1
            If type Is GetType(ToolStripMenuItem) Then
                Dim mnuItem As ToolStripMenuItem = New ToolStripMenuItem
                mnuItem.Name = DirectCast(item, ToolStripMenuItem).Name
                mnuItem.Text = DirectCast(item, ToolStripMenuItem).Text
                con1.Items.Add(mnuItem)
                Select Case ItemNo
                    Case 0
                        mnuItem.Enabled = mnuDesc0.Enabled
                        AddHandler mnuItem.Click, AddressOf Me.mnuDesc0_Click
                    Case 1
                        mnuItem.Enabled = mnuDesc1.Enabled
                        AddHandler mnuItem.Click, AddressOf Me.mnuDesc1_Click
                    Case 2
                        mnuItem.Enabled = mnuDesc2.Enabled
                        AddHandler mnuItem.Click, AddressOf Me.mnuDesc2_Click
                    Case 3
                        mnuItem.Enabled = mnuDesc3.Enabled
                        AddHandler mnuItem.Click, AddressOf Me.mnuDesc3_Click
                End Select
            ElseIf type Is GetType(ToolStripSeparator) Then
                Dim mnuItem As ToolStripSeparator = New ToolStripSeparator
                mnuItem.Name = DirectCast(item, ToolStripSeparator).Name
                mnuItem.Text = DirectCast(item, ToolStripSeparator).Text
                con1.Items.Add(mnuItem)
            End If
        Next
        Control.ContextMenuStrip = con1
        ' The previous popup strip is disposed only after the new one is attached, so at most one
        ' built strip stays alive.
        If L_PopupLast IsNot Nothing Then L_PopupLast.Dispose()
        L_PopupLast = con1
        Control.ContextMenuStrip.Show(Control, New Point(e.X, e.Y))
        RMouse.X = e.X : RMouse.Y = e.Y
        ' Show returns without waiting for a choice, so in G_VariMode wMode switches to 7 while
        ' the menu is still open.
        If G_VariMode Then WorkMode.wMode = 7
    End Sub

End Class
End Namespace
