' Dispatches the flowsheet window's menu commands by item index: view toggles, zoom, image and
' layout modes, printing, data export, and the node, stream, exchanger and text menus. Each
' handler is a Select Case over the menu index that changes shared form state: the zoom settings
' in ZM, the task data in BDT, WorkMode's wMode and OMode codes, and menu check marks. It then
' redraws through DrawSchema or GUIRefresh. Context-menu actions for nodes, streams, exchangers
' and text pass the last right-click point held in RMouse to NodeUp, StrmUp, ExchUp or DescUp,
' then zero it. Several handlers call SetAllMenus first and end by copying ZM's flags back into
' the option check marks so the menus match the new state.
Imports System.Drawing.Image
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.Form
Imports System.Drawing.Printing

Imports System.IO

Namespace Torlafen.Net
Partial Public Class frmGUI
    Inherits System.Windows.Forms.Form

#Region " System Menu Click "
    ''' <summary>
    ''' Handles the System menu by index. Indices 10 to 14 map onto MenusStrm positions 0 to 4 by
    ''' subtracting 10, and index 16 uses position 6. Position 5 holds Nothing, and no branch reads
    ''' it, because every loop stops at position 4.
    ''' </summary>
    Public Sub System_Click(ByVal Index As Integer)
        ' Runs before the dispatch, so every branch, including the empty ones, starts after
        ' SetAllMenus.
        SetAllMenus()

        Dim FileSize As Long
        Dim Capt As String
        Dim Mess As String
        Dim MenusStrm() As ToolStripMenuItem = New ToolStripMenuItem() _
            {mnuSystem10, mnuSystem11, mnuSystem12, mnuSystem13, mnuSystem14, Nothing, mnuSystem16}

        Select Case Index
            Case 0 'STRUCTURE
                DrawSchema(False)
            Case 1 'TASK
            Case 2 'SOURCES
            Case 3 'ERRORS
                ' The error log path is pointed at RF.Err before StartError and the checks below,
                ' so their output is gathered in that one file.
                RF.LOG = RF.Err
                StartError(RF.LOG, True, Msg(712, -1))
                ' The length is taken after StartError, so only text added by the checks below can
                ' change it. An unchanged length afterwards means nothing was reported.
                FileSize = My.Computer.FileSystem.GetFileInfo(RF.LOG).Length
                If Not IsTaskOK(RF.LOG, "", Me) Then ErrBeep()
                ReadSources("", "")
                If Not AreTaskSourcesOK("") Then ErrBeep()
                ' Equal sizes lead to a plain information box. Any growth gets a closing line
                ' appended and the log opened for reading. For example, 120 bytes before and 180
                ' after takes the Else branch.
                If FileSize = My.Computer.FileSystem.GetFileInfo(RF.LOG).Length Then
                    Capt = GetTaskCapt(False, True)
                    Mess = Msg(774, -1)
                    ShowInfo(Mess, Capt)
                Else
                    AppendToFile(RF.LOG, "", Msg(1924, -1))
                    BrowseText(RF.LOG)
                End If
            Case 4 'DATA
                ' The Data item is usable only when the task has at least one node or exchanger.
                ' With 0 nodes and 0 exchangers the sum is 0 and the item is disabled.
                mnuSystemData1.Enabled = (BDT.Node.n + BDT.Exch.n > 0)
            Case 5 'ZOOM
            Case 9 'EXCHANGERS
            Case 10 To 13 'Show stream values, Flows, ...
                ' The toggled state is read before the loop clears every check; otherwise the
                ' chosen item would always end checked. Clicking index 12 while mnuSystem12 is
                ' checked gives Checked = False, so all four end unchecked.
                Dim Checked As Boolean = Not MenusStrm(Index - 10).Checked

                For i = 10 To 13
                    MenusStrm(i - 10).Checked = False
                    ' G_PermanentBubbles is overwritten on each pass. The value kept is the one
                    ' set for the chosen Index after the loop.
                    G_PermanentBubbles = PermanentBubblesWanted(i)
                Next

                'Set checked only the selected menu item. Leave View All unchecked
                MenusStrm(Index - 10).Checked = Checked
                ' Choosing a single value view turns View All (position 4, mnuSystem14) off, so
                ' the two are not left checked together.
                MenusStrm(4).Checked = False

                ' The description picture is hidden while a value view is active; index 16 makes
                ' it visible again.
                pctDesc1.Visible = False

                ZM.StrmValues = MenusStrm(Index - 10).Checked
                ZM.ViewAll = MenusStrm(4).Checked
                ' TrackComp is reset to 0 here, as it is in the View All and index 16 branches.
                ZM.TrackComp = 0

                G_PermanentBubbles = PermanentBubblesWanted(Index)
                DrawSchema(False)
            Case 14 'View all
                For i = 10 To 13
                    MenusStrm(i - 10).Checked = False
                    G_PermanentBubbles = PermanentBubblesWanted(i)
                Next

                ' View All is a toggle. With Index 14, Index - 10 is 4, so the three assignments
                ' below copy the new View All check into StrmValues, ViewAll and the bubble flag.
                MenusStrm(4).Checked = Not MenusStrm(4).Checked
                ZM.StrmValues = MenusStrm(Index - 10).Checked
                ZM.ViewAll = MenusStrm(Index - 10).Checked
                ZM.TrackComp = 0
                G_PermanentBubbles = MenusStrm(Index - 10).Checked

                DrawSchema(False)
            Case 15 'EXPRESSION
            Case 16
                ' Clears positions 0 to 4 (mnuSystem10 to mnuSystem14) and resets every ZM view
                ' flag, so the drawing returns to the plain schema.
                For i = 10 To 14
                    MenusStrm(i - 10).Checked = False
                Next

                ZM.StrmValues = False
                ZM.ViewFlow = False
                ZM.ViewTemp = False
                ZM.ViewPres = False
                ZM.ViewWetn = False
                ZM.ViewAll = False
                ZM.TrackComp = 0
                G_PermanentBubbles = False

                ' The component window is updated after TrackComp has been reset to 0 and before
                ' the redraw.
                UpdateCompWindow()
                DrawSchema(False)
                G_PermanentBubbles = False

                pctDesc1.Visible = True
                ' Position 6 is mnuSystem16 itself, so this reset item is disabled once it has
                ' run.
                MenusStrm(6).Enabled = False
            Case 17
            Case 18
                ' Compares the current task with the BDT_Prev and GUI_Prev snapshots. With no
                ' change there is nothing to revert, and no question is asked.
                TSK.TaskChanged = IsTaskChanged(BDT_Prev, GUI_Prev)
                If Not TSK.TaskChanged Then Exit Sub

                Mess = Msg(448, -1) & vbCrLf & Msg(162, -1)

                ' Any answer but Yes leaves the current task untouched.
                If MsgBox(Mess, MsgBoxStyle.Question + MsgBoxStyle.YesNo, GetTaskCapt(False, True)) <> MsgBoxResult.Yes Then Exit Sub

                ' WRK, BDT and GUI are all replaced from their _Prev snapshots through CloneObj.
                ' The reverted data is then flagged unsolved and unchanged.
                WRK = CloneObj(WRK_Prev)
                BDT = CloneObj(BDT_Prev)
                GUI = CloneObj(GUI_Prev)
                BDT.Solved = False
                TSK.TaskChanged = False
                ' ReDim without Preserve leaves DelRec with a single default element at index 0,
                ' discarding its earlier records.
                ReDim BDT.DelRec(0)
                DrawSchema(False)
        End Select
    End Sub
#End Region

#Region " Zoom System Menu Click "
    ''' <summary>
    ''' Handles the zoom submenu. Apart from index 6, a successful change ends by syncing option
    ''' checks, the zoom menu and the scrollbars. Any zoom routine that returns False ends the
    ''' handler before that.
    ''' </summary>
    Private Sub SystemZoom_Click(ByVal Index As Integer)
        ' An empty WRK.JustName means no task is open, so nothing is measured or drawn.
        If WRK.JustName = "" Then Exit Sub 'No task loaded ! (12.9.0.22)

        'EXIT when submenu clicked twice
        If Index = 0 Or Index = 1 Or Index = 2 Or Index = 3 Then
            ' For the first four views, choosing the view already stored in ZM.MenuPres does
            ' nothing.
            If ZM.MenuPres = Index Then Exit Sub
        End If

        ' MenuPrev keeps the view being left. The OneScreen, NormalScreen and WorkScreen branches
        ' then replace it with their own index.
        ZM.MenuPrev = ZM.MenuPres ' Save for Work screen

        MeasureSchema()

        'SHOW NEW ZOOM
        Select Case Index
            Case 0
                ' OneScreen, NormalScreen(0, 0), ZoomedScreen, MoveArea and WorkScreen each return
                ' False to abandon the change, which skips the rest of the handler.
                If Not OneScreen() Then Exit Sub
                ZM.MenuPrev = Index
            Case 1
                If Not NormalScreen(0, 0) Then Exit Sub 'Show entire schema, no size change 
                ZM.MenuPrev = Index ' Always do it for Menu Normal Screen
            Case 2
                If Not ZoomedScreen() Then Exit Sub
                DrawSchema(False)
            Case 3
                ' The current WorkMode is saved in PrevWorkMode before MoveArea runs.
                PrevWorkMode = WorkMode
                If Not MoveArea() Then Exit Sub
                DrawSchema(False)
            Case 4
                If Not WorkScreen() Then Exit Sub
                ZM.MenuPrev = Index
            Case 5
            Case 6
                ' Exit Sub after the redraw skips the interrupt, menu and scrollbar handling
                ' below, since this branch leaves ZM as it was.
                Dim vsbGuiVisib As Boolean = vsbGui.Visible
                Dim hsbGuiVisib As Boolean = hsbGui.Visible
                vsbGui.Visible = False
                hsbGui.Visible = False
                ' The form is drawn to a bitmap, which is placed on the clipboard as an image of
                ' the window. The scrollbars are hidden first and then restored to
                ' their earlier visibility.
                Using bmp As New System.Drawing.Bitmap(Me.Width, Me.Height)
                    Me.DrawToBitmap(bmp, New System.Drawing.Rectangle(0, 0, Me.Width, Me.Height))
                    System.Windows.Forms.Clipboard.SetImage(bmp) 'Print Screen
                End Using
                vsbGui.Visible = vsbGuiVisib
                hsbGui.Visible = hsbGuiVisib

                DrawSchema(False)
                Exit Sub
        End Select

        ' While mnuInterrupt is visible, a completed change through OneScreen, NormalScreen,
        ' ZoomedScreen or WorkScreen also calls GUI_Click(13). MoveArea (index 3) and index 5 do
        ' not.
        If mnuInterrupt.Visible Then
            Select Case Index
                Case 0, 1, 2, 4
                    GUI_Click(13)
            End Select
        End If

        ' Check marks are copied from ZM after the zoom routine, so they show whatever it changed.
        ' The bubble flag follows the values check.
        mnuOptions6.Checked = ZM.Scrollbars
        mnuOptions8.Checked = ZM.StrmValues
        G_PermanentBubbles = mnuOptions8.Checked 'Show values (12.8.0.4)

        SetMenuSystemZoom()

        GUI_SetScrolls()

        If Index = 0 Then 'One screen option
            If hsbGui.Value > 15 Then 'Hide vs bar
            End If
        End If
    End Sub

#End Region

#Region " System Image Click "
    ''' <summary>
    ''' Enters image mode. L_ToLayout = 1 and MenuPres = 3 are set before SetAllMenus runs.
    ''' </summary>
    Private Sub SystemImage_Click(ByVal Index As Integer)
        L_ToLayout = 1 'Image
        ZM.MenuPres = 3
        SetAllMenus()

        Select Case Index
            Case 0 'Screen background
                ScreenBackground()
            Case 1
            ' Both schema branches turn grid lines on and set MenuPres to 1 before zooming. This
            ' branch runs WorkScreen and draws before clicking mnuSystemZoom4. The marked-only
            ' branch clicks first, draws afterwards and skips WorkScreen.
            Case 2 'All schema
                ZM.GridLines = True
                mnuOptions7.Checked = ZM.GridLines
                ZM.MenuPres = 1 'Menu Normal zoom
                If Not WorkScreen() Then Exit Sub
                DrawSchema(False)
                ' PerformClick raises mnuSystemZoom4's Click event synchronously, so its handler
                ' has run before ZoomedScreen2 is called.
                mnuSystemZoom4.PerformClick()
                If Not ZoomedScreen2() Then Exit Sub 'Do for grid
                ' The two schema branches leave different OMode codes, 1660 for all schema and
                ' 1650 for marked only. A False from any routine above returns before OMode is set
                ' and before the menus are synced.
                WorkMode.OMode = 1660
            Case 3 'Marked only
                ZM.GridLines = True
                mnuOptions7.Checked = ZM.GridLines
                ZM.MenuPres = 1 'Menu Normal zoom
                mnuSystemZoom4.PerformClick()
                DrawSchema(False)
                If Not ZoomedScreen2() Then Exit Sub 'Do for grid
                WorkMode.OMode = 1650
        End Select

        mnuOptions6.Checked = ZM.Scrollbars
        mnuOptions8.Checked = ZM.StrmValues
        G_PermanentBubbles = mnuOptions8.Checked 'Show values(12.8.0.4)
        SetMenuSystemImage()
    End Sub
#End Region

#Region " System Layout Click "
    ''' <summary>
    ''' Enters layout mode with L_ToLayout = 2, following the same steps as the image schema
    ''' branches. Here both branches call WorkScreen and draw only after ZoomedScreen2 succeeds.
    ''' </summary>
    Private Sub SystemLayout_Click(ByVal Index As Integer)
        L_ToLayout = 2 'Layout
        ZM.MenuPres = 3 'Do Not show proportion between x and y as 1 to 1 in ZoomedScreen
        SetAllMenus()

        Select Case Index
            Case 0 'All schema
                ZM.GridLines = True
                mnuOptions7.Checked = ZM.GridLines
                ZM.MenuPres = 1 'Menu Normal zoom
                If Not WorkScreen() Then Exit Sub
                mnuSystemZoom4.PerformClick()
                If Not ZoomedScreen2() Then Exit Sub
                DrawSchema(False)
                WorkMode.OMode = 1660
            Case 1 'Marked only
                ZM.GridLines = True
                mnuOptions7.Checked = ZM.GridLines
                ZM.MenuPres = 1 'Menu Normal zoom
                If Not WorkScreen() Then Exit Sub
                mnuSystemZoom4.PerformClick()
                If Not ZoomedScreen2() Then Exit Sub
                DrawSchema(False)
                WorkMode.OMode = 1650
        End Select

        mnuOptions6.Checked = ZM.Scrollbars
        mnuOptions8.Checked = ZM.StrmValues
        G_PermanentBubbles = mnuOptions8.Checked 'Show values(12.8.0.4)
        SetMenuSystemLayout()
    End Sub

#End Region

#Region " System Print Click "
    ''' <summary>
    ''' ZM is copied into ZM_Old on entry and restored from it after the preview, so the displayed
    ''' zoom is brought back after printing. ZM_Old is then reset to ZM_Init.
    ''' </summary>
    Private Sub SystemPrint_Click(ByVal Index As Integer)
        SetAllMenus()

        ZM_Old = CloneObj(ZM)

        Select Case Index
            Case 0 'Displayd screen
                G_PrintWholeSchema = False
                ZM.X1 = ZM_Old.X1
                ZM.Y1 = ZM_Old.Y1

            Case 1 'Whole schema
                G_PrintWholeSchema = True
                'See if displayed screen needs to be rezoomed
                Dim ScrPixX As Double
                Dim ScrPixY As Double
                OneScreenParams(ScrPixX, ScrPixY)

                ' When IsGTZero accepts FactX - FactNormX (for FactX 2.0 and FactNormX 1.0 that is
                ' 1.0), ZM is reset from the copy taken on entry before printing.
                If IsGTZero(ZM.FactX - ZM.FactNormX) Then
                    'Restore zoom for displayed screen
                    ZM = CloneObj(ZM_Old)
                End If
        End Select

        PrintMyPreview()

        'Always
        ZM = CloneObj(ZM_Old)
        ZM_Old = CloneObj(ZM_Init)
    End Sub

#End Region

#Region " System Data Click "
    ''' <summary>
    ''' Handles the Data menu. Every branch, including the empty import items, ends with GUIRefresh.
    ''' </summary>
    Private Sub SystemData_Click(ByVal Index As Integer)
        SetAllMenus()

        Select Case Index
            Case 0 'Save 
                ' The file name is WRK.Path joined directly to the task name plus .DTA, so
                ' WRK.Path must already end in a separator. For C:\Work\ and Mill the file is
                ' C:\Work\Mill.DTA. It is opened only when DTA_Save returns True.
                If DTA_Save(WRK.Path & WRK.JustName & ".DTA") Then
                    BrowseText(WRK.Path & WRK.JustName & ".DTA")
                End If
            Case 1 'Export to Excel
                BrowseExcel(Me, 2)
            Case 2 'Import from Excel
            Case 3 'Export to Excel
                BrowseExcel(Me, 3)
            Case 4 'Excel standards
                StandardsToExcel(Me)
            Case 5 'Preprocessing
                PreprocToExcel(Me)
            Case 6 'Import from Excel
            Case 7 'Balance
                CursorWait2Current()
                PAR.TabIdx = 2 'Table index for preselecting category(12.8.0.8)
                PAR.VarIdx = 0 'Default variable to work with (12.8.0.8)
                Dim f As New frmBal()
                Dim Res As DialogResult = f.ShowDialog()
                ' The dialog is disposed explicitly because a form shown with ShowDialog is not
                ' disposed when it closes. The wait cursor is restored only after that.
                f.Dispose()
                CursorDefault2Current()
            Case 8 'Imbalances
                ImbalsToExcel(Me)
            Case 9 'Phases
                PhasesToExcel(Me)

        End Select

        GUIRefresh()
    End Sub

#End Region

#Region " Nodes Click "
    ''' <summary>
    ''' Handles the Nodes menu in three passes: a count check, a guard that ignores editing items
    ''' while wMode is 6 or 7, and then the action itself.
    ''' </summary>
    Public Sub Nodes_Click(ByVal Index As Integer)
        SetAllMenus()

        Select Case Index
            Case 0
                ' Add is refused once the node count reaches Max.NN, and the message shows the
                ' limit. Every other item needs at least one node.
                If BDT.Node.n >= Max.NN Then
                    Dim Mess As String = Msg(319, -1) & " (" & Max.NN & ")"
                    ShowError(Mess, GetTaskCapt(False, True))
                    Exit Sub
                End If
            Case Else
                If BDT.Node.n < 1 Then
                    ShowError(Msg(452, -1), GetTaskCapt(False, True))
                    Exit Sub
                End If
        End Select

        Select Case Index
            ' Indices 4, 9 and 12 to 16 are not blocked here, so they still run in modes 6 and 7.
            Case 0 To 3, 5 To 8, 10, 11 'Add, Copy, Paste,
                If WorkMode.wMode = 6 Then Exit Sub
                If WorkMode.wMode = 7 Then Exit Sub
        End Select

        ' Modes 6 and 7 are kept; any other mode becomes 2. Streams_Click sets 3, Exchangers_Click
        ' sets 4 and Desc_Click sets 5 in the same way.
        Select Case WorkMode.wMode
            Case 6, 7
            Case Else
                WorkMode.wMode = 2
        End Select
        Select Case Index
            Case 0 'Add
                WorkMode.OMode = 100
                GUI_ModeMess()
                CursorCross2Current()
            Case 1 'Copy 
                WorkMode.OMode = 700
                GUI_ModeMess()
            Case 2 'Paste
                WorkMode.OMode = 900
                GUI_ModeMess()
                CursorDefault2Current()
                ' Context-menu actions apply at once at the stored right-click point. RMouse is
                ' then zeroed so a later menu choice does not reuse that position.
                NodeUp(RMouse.X, RMouse.Y)
                RMouse.X = 0
                RMouse.Y = 0
            Case 3 'Mirror
                WorkMode.OMode = 1000
                GUI_ModeMess()
                CursorDefault2Current()
                NodeUp(RMouse.X, RMouse.Y)
                RMouse.X = 0
                RMouse.Y = 0
            Case 4 'Rotate
                WorkMode.OMode = 1100
                GUI_ModeMess()
                CursorDefault2Current()
                NodeUp(RMouse.X, RMouse.Y)
                RMouse.X = 0
                RMouse.Y = 0
            Case 5 'Shift
            Case 6
                ' The colon puts ShowError and Exit Sub on the same single-line If, so both run
                ' only when there are no streams.
                If BDT.Strm.n < 1 Then ShowError(Msg(453, -1), GetTaskCapt(False, True)) : Exit Sub
                Dim f As New frmNodeH()
                Dim Res As DialogResult = f.ShowDialog(Me)
                DrawSchema(False)
                WorkMode.OMode = 0
                GUI_ModeMess()
            Case 7 'Relocate ( calculated by sequence)
                ' Exits without opening the dialog when IsVarUnknown("C") returns True.
                If IsVarUnknown("C") Then Exit Sub
                Dim f As New frmNodeR()
                Dim Res As DialogResult = f.ShowDialog(Me)
                DrawSchema(False)
                WorkMode.OMode = 0
                GUI_ModeMess()

            Case 8 'Del
            Case 9
                WorkMode.OMode = 1200
                GUI_ModeMess()
                CursorDefault2Current()
                NodeUp(RMouse.X, RMouse.Y)
                RMouse.X = 0
                RMouse.Y = 0
            Case 10
                WorkMode.OMode = 1300
                GUI_ModeMess()
                CursorDefault2Current()
                NodeUp(RMouse.X, RMouse.Y)
                RMouse.X = 0
                RMouse.Y = 0
            Case 11
                WorkMode.OMode = 1400
                GUI_ModeMess()
                CursorDefault2Current()
                NodeUp(RMouse.X, RMouse.Y)
                RMouse.X = 0
                RMouse.Y = 0
            Case 12
                WorkMode.OMode = 1500
                GUI_ModeMess()
                CursorDefault2Current()
                NodeUp(RMouse.X, RMouse.Y)
                RMouse.X = 0
                RMouse.Y = 0
            Case 13 'Edit data 
            Case 14
                WorkMode.OMode = 1100
                EditListOf("N")
            Case 15
                FindAndMark("N")
                GUIRefresh()
            Case 16 'Show Node Properties
                PAR.VarTP = "N"
                ' frmEdit is shown through its default form instance after PAR.VarTP is set to N.
                ' The schema is redrawn only on OK.
                Dim f As DialogResult = frmEdit.ShowDialog(Me)
                If f = DialogResult.OK Then DrawSchema(False)
        End Select

        GUIRefresh()
    End Sub
#End Region

#Region " Stream Click "  ' stream menu clicked
    ''' <summary>
    ''' Streams menu handler. Unlike the node handler it calls no SetAllMenus and makes no up-front
    ''' count check, so each branch checks what it needs.
    ''' </summary>
    Private Sub Streams_Click(ByVal Index As Integer)

        Select Case Index
            ' Indices 6, 7 and 10 to 14 are not blocked, so they still run in modes 6 and 7.
            Case 0 To 5, 8, 9
                If WorkMode.wMode = 6 Then Exit Sub
                If WorkMode.wMode = 7 Then Exit Sub
        End Select

        Select Case WorkMode.wMode
            Case 6, 7
            Case Else
                WorkMode.wMode = 3
        End Select
        ' L_Reroute is cleared on every call and set only by Reroute, so it cannot carry over from
        ' an earlier click.
        L_Reroute = False
        Select Case Index
            Case 0 'Add
                WorkMode.OMode = 100
                GUI_ModeMess()
                ' The limit is checked after OMode and the message are set, so a refused Add
                ' leaves OMode at 100 and wMode at 3.
                If BDT.Strm.n >= Max.NS Then
                    Dim Mess As String = Msg(318, -1) & " (" & Max.NS & ")"
                    ShowError(Mess, GetTaskCapt(False, True))
                    Exit Sub
                End If
                CursorCross2Current()
            Case 1 'Copy
                WorkMode.OMode = 700
                GUI_ModeMess()
            Case 2 'Paste
                WorkMode.OMode = 600
                GUI_ModeMess()
                CursorArrow2Current()
                StrmUp(MouseButtons.Right, 0, RMouse.X, RMouse.Y)
                RMouse.X = 0
                RMouse.Y = 0
            Case 3 'Reroute
                L_Reroute = True
                WorkMode.OMode = 300
                GUI_ModeMess()
                CursorCross2Current()
                StrmUp(MouseButtons.Right, 0, RMouse.X, RMouse.Y)
                RMouse.X = 0
                RMouse.Y = 0
            Case 4 'Mirror
                WorkMode.OMode = 900
                GUI_ModeMess()
                CursorArrow2Current()
                StrmUp(MouseButtons.Right, 0, RMouse.X, RMouse.Y)
                RMouse.X = 0
                RMouse.Y = 0
            Case 5 'Rotate
                WorkMode.OMode = 1000
                GUI_ModeMess()
                CursorArrow2Current()
                StrmUp(MouseButtons.Right, 0, RMouse.X, RMouse.Y)
                RMouse.X = 0
                RMouse.Y = 0
            Case 6 'Position
                WorkMode.OMode = 1100
                GUI_ModeMess()
                CursorArrow2Current()
                StrmUp(MouseButtons.Right, 0, RMouse.X, RMouse.Y)
                RMouse.X = 0
                RMouse.Y = 0
            Case 7
            Case 8 'Delete
                ' Delete and index 9 go straight to StrmUp without calling GUI_ModeMess, unlike
                ' the other context actions.
                WorkMode.OMode = 1300
                CursorDefault2Current()
                StrmUp(MouseButtons.Right, 0, RMouse.X, RMouse.Y)
                RMouse.X = 0
                RMouse.Y = 0
            Case 9
                WorkMode.OMode = 1400
                CursorDefault2Current()
                StrmUp(MouseButtons.Right, 0, RMouse.X, RMouse.Y)
                RMouse.X = 0
                RMouse.Y = 0
            Case 10
                WorkMode.OMode = 1500
                GUI_ModeMess()
                CursorDefault2Current()
                StrmUp(MouseButtons.Right, 0, RMouse.X, RMouse.Y)
                RMouse.X = 0
                RMouse.Y = 0
            Case 11
            Case 12
                WorkMode.OMode = 1100
                ' Listing and marking need at least one stream. With BDT.Strm.n = 0 the error is
                ' shown and no list opens.
                If BDT.Strm.n = 0 Then
                    ShowError(Msg(453, -1), GetTaskCapt(False, True))
                    Exit Sub
                End If
                EditListOf("S")
            Case 13 'Mark
                If BDT.Strm.n = 0 Then
                    ShowError(Msg(453, -1), GetTaskCapt(False, True))
                    Exit Sub
                End If
                FindAndMark("S")
                GUIRefresh()
            Case 14 'Set expression
                PAR.VarTP = "S"
                Dim f As New frmList()
                Dim e As DialogResult = f.ShowDialog()
                If e = DialogResult.OK Then DrawSchema(False)
        End Select

        GUIRefresh()
    End Sub
#End Region

#Region " Exchanger Click "
    ''' <summary>
    ''' Exchangers menu handler. Add needs the exchanger count to be below Max.NE; every other item
    ''' needs at least one exchanger.
    ''' </summary>
    Private Sub Exchangers_Click(ByVal Index As Integer)

        Select Case Index
            Case 0
                If BDT.Exch.n >= Max.NE Then
                    ShowError(Msg(324, -1), GetTaskCapt(False, True))
                    Exit Sub
                End If
            Case Else
                If BDT.Exch.n < 1 Then
                    ShowError(Msg(908, -1), GetTaskCapt(False, True))
                    Exit Sub
                End If
        End Select

        ' Every item also needs at least two streams once BDT.nEnS is taken off the count. With 5
        ' streams and nEnS = 4 the difference is 1, so the menu is refused.
        If BDT.Strm.n - BDT.nEnS < 2 Then
            ShowError(Msg(909, -1), GetTaskCapt(False, True))
            Exit Sub
        End If

        Select Case Index
            ' Indices 4, 5, 6 and 9 to 13 are not blocked, so they still run in modes 6 and 7.
            Case 0 To 3, 7, 8 'Add, Copy, Paste, Shift, expression
                If WorkMode.wMode = 6 Then Exit Sub
                If WorkMode.wMode = 7 Then Exit Sub
        End Select

        Select Case WorkMode.wMode
            Case 6, 7
            Case Else
                WorkMode.wMode = 4
        End Select
        Select Case Index
            Case 0 'Add exchanger
                WorkMode.OMode = 100
                GUI_ModeMess()
                CursorCross2Current()
            Case 1 'Copy exchanger
                WorkMode.OMode = 700
                GUI_ModeMess()
            Case 2 'Paste exchanger
                WorkMode.OMode = 900
                GUI_ModeMess()
                CursorDefault2Current()
                ExchUp(RMouse.X, RMouse.Y)
                RMouse.X = 0
                RMouse.Y = 0
            Case 3 'Mirror
                WorkMode.OMode = 1000
                GUI_ModeMess()
                CursorDefault2Current()
                ExchUp(RMouse.X, RMouse.Y)
                RMouse.X = 0
                RMouse.Y = 0
            Case 4 'Rotate
                WorkMode.OMode = 1100
                GUI_ModeMess()
                CursorDefault2Current()
                ExchUp(RMouse.X, RMouse.Y)
                RMouse.X = 0
                RMouse.Y = 0
            Case 5 'Shift
            Case 6 'Delete
                WorkMode.OMode = 1200
                GUI_ModeMess()
                CursorDefault2Current()
                ExchUp(RMouse.X, RMouse.Y)
                RMouse.X = 0
                RMouse.Y = 0
            Case 7
                WorkMode.OMode = 1300
                GUI_ModeMess()
                CursorDefault2Current()
                ExchUp(RMouse.X, RMouse.Y)
                RMouse.X = 0
                RMouse.Y = 0
            Case 8
                WorkMode.OMode = 1400
                GUI_ModeMess()
                CursorDefault2Current()
                ExchUp(RMouse.X, RMouse.Y)
                RMouse.X = 0
                RMouse.Y = 0
            Case 9
                WorkMode.OMode = 1500
                GUI_ModeMess()
                CursorDefault2Current()
                ExchUp(RMouse.X, RMouse.Y)
                RMouse.X = 0
                RMouse.Y = 0
            Case 10
            Case 11
                WorkMode.OMode = 1100
                EditListOf("E")
            Case 12
                FindAndMark("E")
                GUIRefresh()
            Case 13
                PAR.VarTP = "E"
                Dim f As DialogResult = frmEdit.ShowDialog(Me)
                ' A redraw follows either an OK result or FrmCanceled being False.
                If f = DialogResult.OK Then DrawSchema(False)
                If Not FrmCanceled Then DrawSchema(False)
        End Select

        GUIRefresh()
    End Sub
#End Region

#Region " Art Click "
    ''' <summary>
    ''' Text item handler. It always sets wMode 5, with no guard for modes 6 and 7.
    ''' </summary>
    Private Sub Desc_Click(ByVal Index As Integer)
        WorkMode.wMode = 5
        Select Case Index
            Case 0
                WorkMode.OMode = 100
                CursorCross2Current()
            Case 1 'Add text
                WorkMode.OMode = 700
                GUI_ModeMess()
                DescUp(RMouse.X, RMouse.Y)
                RMouse.X = 0
                RMouse.Y = 0
            Case 2 'Delete text
                WorkMode.OMode = 1000
                CursorArrow2Current()
                DescUp(RMouse.X, RMouse.Y)
                RMouse.X = 0
                RMouse.Y = 0
            Case 3 'Edit text
                WorkMode.OMode = 1100
                CursorArrow2Current()
                DescUp(RMouse.X, RMouse.Y)
                RMouse.X = 0
                RMouse.Y = 0
        End Select

        ' Runs after every branch, so index 0 and the delete and edit items also get the mode
        ' message.
        GUI_ModeMess()
    End Sub
#End Region

End Class
End Namespace
