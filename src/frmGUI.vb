Imports System.Math
Imports System.ComponentModel
Imports System.IO
Imports System.Threading

Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmGUI
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer

    Friend WithEvents mnuSolver20 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSolver22 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblMeasure As System.Windows.Forms.Label
    Friend WithEvents mnuRM21 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSystemZoom3 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Separator; same cast rule as mnuProgram5.
    ''' </summary>
    Friend WithEvents mnuSystemData6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuSystemData7 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSystemData8 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSystemData5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSystemData9 As System.Windows.Forms.ToolStripMenuItem

    Dim L_Shift As Integer          'quantity of items, that are not visible in SldProject(x)-frame
    Dim L_ToLayout As Integer       'is greather than 0, if scrollbars are used for scrolling
    Dim L_Activated As Boolean      'frmGUI is active form
    Dim L_SchemaDrawn As Boolean    'First save of System-schema must check, if picture box is empty. L_schemadrawn is TRUE then
    Dim L_DontScroll As Boolean     'update scroll bars (tasks, streams)
    Dim L_ActStrm As Integer        'active stream number
    Dim L_ActNode As Integer        'active node number
    Dim L_ActExch As Integer        'active exchanger number
    Dim L_ActDesc As Integer        'active description number
    ''' <summary>
    ''' These form-level fields keep their values between separate mouse events. Each starts at 0
    ''' until assigned.
    ''' </summary>
    Dim L_SrcNode As Integer
    Dim L_TrgNode As Integer
    Dim L_Dragged As Integer
    Dim L_X1old As Integer
    Dim L_Y1old As Integer
    Dim L_Reroute As Boolean
    Dim L_PrevNWorkMode As M02_Declar.TypeWorkMode
    ''' <summary>
    ''' Declared without bounds, so it is Nothing until ReDim or an assignment gives it elements;
    ''' indexing it before then throws NullReferenceException. Unlike optComp0 it is not WithEvents,
    ''' so events of the buttons it holds need AddHandler rather than a Handles clause.
    ''' </summary>
    Private optComp() As RadioButton


    ''' <summary>
    ''' Form-level, so the values survive from one mouse event to the next. The Integer fields start
    ''' at 0 and mdown, valx and valy start False until assigned.
    ''' </summary>
    Dim startx As Integer
    Dim starty As Integer
    Dim endy As Integer
    Dim endx As Integer
    Dim finalx As Integer
    Dim finaly As Integer
    Dim mdown As Boolean
    Dim valx As Boolean
    Dim valy As Boolean
    Dim difx As Integer
    Dim dify As Integer
    ''' <summary>
    ''' System.Threading.Timer runs its callback on a thread-pool thread, not the UI thread, so any
    ''' control touched from the callback has to be reached through Invoke or BeginInvoke. Keeping
    ''' the timer in this field keeps it reachable; a timer with no live reference can be collected
    ''' and stop firing. It keeps firing until Dispose or Change stops it.
    ''' </summary>
    Private MyTimer As System.Threading.Timer

    ''' <summary>
    ''' Work mode and object codes that ToDragSchema compares with WorkMode.
    ''' </summary>
    Public Enum euWorkMode
        mdsMap = 6
    End Enum

    Public Enum eeObjToDraw
        odUnknown = 0
        odEnvironm = 1
        odMultiple = 2000
    End Enum

#Region " Form events "

    Private Sub frmGUI_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        DescForm()
        GUI_Form_Load()
    End Sub

    Private Sub frmGUI_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        GUI_Form_Activate()
    End Sub

    Private Sub frmGUI_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' InitializeComponent sizes the window before the default instance exists.
        If Not Me.IsHandleCreated OrElse Me.WindowState = FormWindowState.Minimized Then Exit Sub
        ' The title shown while no task is open stays in the middle of the window.
        Panel1.Left = Math.Max(0, (ClientSize.Width - Panel1.Width) \ 2)
        Panel1.Top = Math.Max(0, (ClientSize.Height - Panel1.Height) \ 2)
        GUI_Form_Resize()
    End Sub

    ''' <summary>
    ''' The cached screen capture belongs to the old window position.
    ''' </summary>
    Private Sub frmGUI_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Move
        bmScreen = Nothing
    End Sub

    ''' <summary>
    ''' A changed task is offered for saving; Cancel keeps the window open.
    ''' </summary>
    Private Sub frmGUI_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        If WRK.JustName <> "" AndAlso Not G_VariMode Then TSK.TaskChanged = IsTaskChanged(BDT_Prev, GUI_Prev)
        If TSK.TaskChanged AndAlso WRK.JustName <> "" Then
            Select Case MsgBox(Msg(448, -1) & vbNewLine & Msg(932, -1), MsgBoxStyle.YesNoCancel + MsgBoxStyle.Question, GetTaskCapt(False, True))
                Case MsgBoxResult.Yes : Task_Save()
                Case MsgBoxResult.Cancel : e.Cancel = True : Exit Sub
            End Select
        End If
        App_Stop()
    End Sub

    ''' <summary>
    ''' F1 shows the help of the main window.
    ''' </summary>
    Private Sub frmGUI_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.F1
                ShowHelpByID(Me, G_HelpKeyWord)
        End Select
    End Sub

    ''' <summary>
    ''' Escape interrupts a run, else ends the current drawing or editing mode.
    ''' </summary>
    Private Sub frmGUI_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles Me.KeyPress
        Dim KeyAscii As Integer

        KeyAscii = Asc(e.KeyChar)
        If KeyAscii = 27 Then
            If mnuInterrupt.Visible Then mnuInterrupt.PerformClick() : Exit Sub
            ScratchEditation(L_ActStrm)
            If WorkMode.wMode <> 6 AndAlso WorkMode.wMode <> 7 Then WorkMode.wMode = 0
            WorkMode.OMode = 0
            GUI_ModeMess()
            DrawSchema(False)
        End If
    End Sub

    ''' <summary>
    ''' Ctrl changes what a click does (StoreCoordinates), so the cursor follows it.
    ''' </summary>
    Private Sub frmGUI_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyUp
        Dim P As Point = Me.PointToClient(Cursor.Position)
        SetMousePointer(P.X, P.Y)
    End Sub

    Private Sub frmGUI_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseDown
        Dim X As Single = e.X, Y As Single = e.Y
        MouseNow.X = X : MouseNow.Y = Y
        If e.Button = MouseButtons.Right Then
            ShowPopup(e)
            Exit Sub
        End If
        If e.Button <> MouseButtons.Left Then Exit Sub
        If L_InMouseWork Then Exit Sub
        mdown = True
        FindActiveItem(X, Y)
        L_InMouseWork = True
        Try
            Select Case WorkMode.wMode
                Case 2 : NodeDown(e.Button, GetShift(), X, Y)
                Case 3 : StrmDown(e.Button, GetShift(), X, Y)
                Case 4 : ExchDown(e.Button, GetShift(), X, Y)
                Case 5 : DescDown(e.Button, GetShift(), X, Y)
            End Select
        Finally
            L_InMouseWork = False
        End Try
    End Sub

    ''' <summary>
    ''' True while a press or release worker runs: a click that arrives while its dialog is open
    ''' (Mono hands queued clicks to the window under the dialog) is not worked a second time.
    ''' </summary>
    Private L_InMouseWork As Boolean

    ''' <summary>
    ''' Previews what a drag or a stream being drawn would give; the workers of MouseUp commit it.
    ''' </summary>
    Private Sub frmGUI_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseMove
        Dim X As Single = e.X, Y As Single = e.Y
        MouseNow.X = X : MouseNow.Y = Y
        Dim Dragging As Boolean = mdown AndAlso (e.Button = MouseButtons.Left)
        If Not Dragging Then FindActiveItem(X, Y)
        Select Case WorkMode.wMode
            Case 2
                Select Case WorkMode.OMode
                    Case 101, 1601, 2001, 1651, 1661
                        If Dragging OrElse WorkMode.OMode > 1650 Then
                            NewBox.Width = X - NewBox.X1 : NewBox.Height = Y - G_MenuH - NewBox.Y1
                            DrawBoxShape(NewBox.X1, NewBox.Y1, X, Y - G_MenuH, True)
                        End If
                    Case 701, 800
                        If Dragging Then NodeMove(WorkMode.OMode, L_ActNode, 0, 0, 0, 0)
                    Case 2002
                        If Dragging Then AreaMove()
                    Case Else
                        SetMousePointer(X, Y)
                End Select
            Case 3
                If (100 < WorkMode.OMode AndAlso WorkMode.OMode < 100 + CFG.FractMax) OrElse
                   (400 < WorkMode.OMode AndAlso WorkMode.OMode < 400 + CFG.FractMax) Then
                    DrawLineShape(NewLine.X1, NewLine.Y1, X, Y - G_MenuH)
                    DrawFixedSegments(WorkMode.OMode Mod 100 - 1)
                ElseIf WorkMode.OMode = 701 AndAlso Dragging Then
                    ' The press (StrmDown) keeps the stream under the pointer in L_ActStrm; the
                    ' move marks it as dragged.
                    StrmMove(701, L_ActStrm, X, Y, L_X1old, L_Y1old)
                Else
                    SetMousePointer(X, Y)
                End If
            Case 4
                If WorkMode.OMode = 101 Then
                    Dim R As Single = CSng(Math.Sqrt((X - NewBox.X1) ^ 2 + (Y - G_MenuH - NewBox.Y1) ^ 2))
                    DrawCircShape(NewBox.X1 - R, NewBox.Y1 - R, NewBox.X1 + R, NewBox.Y1 + R, True)
                ElseIf (WorkMode.OMode = 701 OrElse WorkMode.OMode = 800) AndAlso Dragging Then
                    ExchMove(WorkMode.OMode, L_ActExch)
                Else
                    SetMousePointer(X, Y)
                End If
            Case 5
                If WorkMode.OMode = 701 AndAlso Dragging Then
                    DescMove(701, L_ActDesc, X, Y, L_X1old, L_Y1old)
                Else
                    SetMousePointer(X, Y)
                End If
        End Select
    End Sub

    Private Sub frmGUI_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseUp
        If e.Button <> MouseButtons.Left Then Exit Sub
        mdown = False
        If L_InMouseWork Then Exit Sub
        MouseNow.X = e.X : MouseNow.Y = e.Y
        L_InMouseWork = True
        Try
            Select Case WorkMode.wMode
                Case 2 : NodeUp(e.X, e.Y)
                Case 3 : StrmUp(e.Button, GetShift(), e.X, e.Y)
                Case 4 : ExchUp(e.X, e.Y)
                Case 5 : DescUp(e.X, e.Y)
            End Select
        Finally
            L_InMouseWork = False
        End Try
        SetAllMenus()
    End Sub

    ''' <summary>
    ''' The segments already clicked of a stream being drawn (SF, world units), drawn again over
    ''' the window after the refresh that wipes the rubber band.
    ''' </summary>
    Private Sub DrawFixedSegments(ByVal Count As Integer)
        If Count < 1 OrElse SF Is Nothing Then Exit Sub
        Using Pn As New Pen(ColorTranslator.FromOle(RGB(255, 255, 255) - CFG.BColor), 1), G As Graphics = CreateGraphics()
            For i As Integer = 1 To Math.Min(Count, UBound(SF))
                G.DrawLine(Pn, CSng((SF(i).X1 - ZM.X1) * ZM.FactX), CSng((SF(i).Y1 - ZM.Y1) * ZM.FactY + G_MenuH),
                           CSng((SF(i).X2 - ZM.X1) * ZM.FactX), CSng((SF(i).Y2 - ZM.Y1) * ZM.FactY + G_MenuH))
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Shift in the VB6 sense: 1 Shift, 2 Ctrl, 4 Alt.
    ''' </summary>
    Private Function GetShift() As Integer
        Dim K As Keys = Control.ModifierKeys
        Return If((K And Keys.Shift) = Keys.Shift, 1, 0) + If((K And Keys.Control) = Keys.Control, 2, 0) + If((K And Keys.Alt) = Keys.Alt, 4, 0)
    End Function

    ''' <summary>
    ''' Keeps the node, stream, exchanger and note under the pointer as the active ones that the
    ''' editing workers act on.
    ''' </summary>
    Private Sub FindActiveItem(ByVal X As Single, ByVal Y As Single)
        Dim Pos As Integer, Inside As Boolean, FX, FY As Single
        L_ActNode = If(IsNodeHit(X, Y, Pos, Inside, FX, FY), Pos, 0)
        L_ActStrm = If(IsStrmHit(X, Y, Pos), Pos, 0)
        L_ActExch = If(IsExchHit(X, Y, Pos), Pos, 0)
        L_ActDesc = If(IsDescHit(X, Y, Pos), Pos, 0)
    End Sub

    ''' <summary>
    ''' The right-click menu of the object under the pointer, else the schema's own menu.
    ''' </summary>
    Private Sub ShowPopup(ByVal e As MouseEventArgs)
        FindActiveItem(e.X, e.Y)
        If WRK.JustName = "" OrElse mnuInterrupt.Visible Then
            PopupGUI(Me, e)
        ElseIf L_ActExch > 0 Then
            PopupExch(Me, e)
        ElseIf L_ActStrm > 0 Then
            PopupStrm(Me, e)
        ElseIf L_ActNode > 0 Then
            PopupNode(Me, e)
        ElseIf L_ActDesc > 0 Then
            PopupDesc(Me, e)
        Else
            PopupGUI(Me, e)
        End If
        ' The strip was shown by hand; kept on the form it would open a second time.
        Me.ContextMenuStrip = Nothing
    End Sub

    Private Sub cmdCloseDesc1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCloseDesc1.Click
        pctDesc1.Visible = False
        ZM.TrackComp = 0
        DrawSchema(False)
        SetMenuSystem(Not mnuInterrupt.Visible)
    End Sub

    Private Sub optComp_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim opt As RadioButton = CType(sender, RadioButton)
        If Not opt.Checked Then Exit Sub
        ZM.TrackComp = CInt(opt.Tag)
        ZM.StrmValues = True
        DrawSchema(False)
    End Sub

#End Region

#Region " Members other modules call "

    ''' <summary>
    ''' Repaints the window from the schema bitmap, wiping the temporary shapes drawn over it.
    ''' </summary>
    Public Sub GUIRefresh(Optional ByVal Frm As Form = Nothing)
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Status bar panels by the index MessBar passes: 0 help line, 2 user, 4 mode and info,
    ''' 6 application, 8 spare.
    ''' </summary>
    Public Sub GUIMessBar(ByVal Frm As Form, ByVal Mess As String, Optional ByVal vntIndex As Integer = 6)
        Select Case vntIndex
            Case 0 : lblHelp.Text = Mess
            Case 2 : lblUser.Text = Mess
            Case 4 : lblInfo.Text = Mess
            Case 6 : lblRecon.Text = Mess
            Case 8 : ToolStripStatusLabel1.Text = Mess
        End Select
        sbrHelp.Refresh()
    End Sub

    Public Sub GUIHelpLine(ByVal Mess As String)
        GUIMessBar(Me, Mess, 0)
    End Sub

    Public Sub GUIInfoLabel(ByVal Frm As Form, ByVal Mess As String)
        GUIMessBar(Frm, Mess, 4)
    End Sub

    ''' <summary>
    ''' The percentage bar of the status strip.
    ''' </summary>
    Public ReadOnly Property GUIperc As ClsLabelWithBar2
        Get
            Return lblProgress
        End Get
    End Property

    ''' <summary>
    ''' The value items of the System menu show the views that ZM holds.
    ''' </summary>
    Public Sub CheckFlowsheetParams()
        mnuSystem10.Checked = ZM.ViewFlow
        mnuSystem11.Checked = ZM.ViewTemp
        mnuSystem12.Checked = ZM.ViewPres
        mnuSystem13.Checked = ZM.ViewWetn
        mnuSystem14.Checked = ZM.ViewAll
        mnuOptions8.Checked = ZM.StrmValues
    End Sub

    Public Sub UncheckFlowsheetParams()
        ZM.ViewFlow = False : ZM.ViewTemp = False : ZM.ViewPres = False : ZM.ViewWetn = False : ZM.ViewAll = False
        CheckFlowsheetParams()
    End Sub

    Public Sub EnableFlowsheetParams()
        Dim OK As Boolean = BDT.Strm.n > 0
        mnuSystem10.Enabled = OK : mnuSystem11.Enabled = OK : mnuSystem12.Enabled = OK
        mnuSystem13.Enabled = OK : mnuSystem14.Enabled = OK
        SetMenuSystem(Not mnuInterrupt.Visible)
    End Sub

    ''' <summary>
    ''' The view of item Index (10 flow, 11 T, 12 P, 13 X) follows its check mark; True while any
    ''' single view is on.
    ''' </summary>
    Public Function PermanentBubblesWanted(ByVal Index As Integer) As Boolean
        Select Case Index
            Case 10 : ZM.ViewFlow = mnuSystem10.Checked
            Case 11 : ZM.ViewTemp = mnuSystem11.Checked
            Case 12 : ZM.ViewPres = mnuSystem12.Checked
            Case 13 : ZM.ViewWetn = mnuSystem13.Checked
        End Select
        Return ZM.ViewFlow OrElse ZM.ViewTemp OrElse ZM.ViewPres OrElse ZM.ViewWetn
    End Function

    ''' <summary>
    ''' One option button per component in pctDesc1; the chosen one is tracked through the schema.
    ''' </summary>
    Public Sub UpdateCompWindow()
        If optComp IsNot Nothing Then
            For i As Integer = 1 To UBound(optComp)
                pctDesc1.Controls.Remove(optComp(i))
                optComp(i).Dispose()
            Next
        End If
        ReDim optComp(BDT.C.n)
        optComp(0) = optComp0
        For i As Integer = 1 To BDT.C.n
            optComp(i) = New RadioButton With {.AutoSize = True, .Tag = i, .Text = BDT.C.ID(i),
                .Location = New Point(optComp0.Left, optComp0.Top + (i - 1) * 22)}
            AddHandler optComp(i).CheckedChanged, AddressOf optComp_CheckedChanged
            pctDesc1.Controls.Add(optComp(i))
        Next
    End Sub

    ''' <summary>
    ''' Print preview of the schema (ClsSchemaPreviewDialog): the displayed screen, or the whole
    ''' schema when G_PrintWholeSchema is set, on one page or on four.
    ''' </summary>
    Public Sub PrintMyPreview()
        Using Dlg As New ClsSchemaPreviewDialog
            Dlg.ShowDialog(Me)
        End Using
        DrawSchema(False)
    End Sub

    ''' <summary>
    ''' The task's comment file &lt;task&gt;.TXT, made empty when missing, edited in Notepad; where
    ''' Notepad can't start, it is shown in the text viewer.
    ''' </summary>
    Public Sub OpenCommentFile()
        If WRK.JustName = "" Then ErrBeep() : Exit Sub
        Dim TheFile As String = WRK.Path & WRK.JustName & ".TXT"
        If Not FilePresent(TheFile) Then System.IO.File.WriteAllText(TheFile, "")
        Try
            OpenAndCheckNotepad(TheFile)
        Catch
            BrowseText(TheFile)
        End Try
    End Sub

    ''' <summary>
    ''' The variant's values (VARIANTS2 rows) written into the base task, before the variant solver
    ''' of the second group runs on it.
    ''' </summary>
    Private Sub ImportToBaseTask(ByRef ImportFinished As Boolean)
        ApplyVariant(BDT.Vari.ID, ImportFinished)
    End Sub

    ''' <summary>
    ''' Callback of MyTimer, which runs on a pool thread.
    ''' </summary>
    Private Sub Tick(ByVal state As Object)
        If Me.IsHandleCreated Then Me.BeginInvoke(New MethodInvoker(AddressOf GUIRefreshForLib))
    End Sub

#End Region

#Region " Menu joins "

    Private Sub mnuNodes0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNodes0.Click
        Nodes_Click(0)
    End Sub

    Private Sub mnuNodes1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNodes1.Click
        Nodes_Click(1)
    End Sub

    Private Sub mnuNodes2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNodes2.Click
        Nodes_Click(2)
    End Sub

    Private Sub mnuNodes3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNodes3.Click
        Nodes_Click(3)
    End Sub

    Private Sub mnuNodes4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNodes4.Click
        Nodes_Click(4)
    End Sub

    Private Sub mnuNodes6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNodes6.Click
        Nodes_Click(6)
    End Sub

    Private Sub mnuNodes7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNodes7.Click
        Nodes_Click(7)
    End Sub

    Private Sub mnuNodes9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNodes9.Click
        Nodes_Click(9)
    End Sub

    Private Sub mnuNodes10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNodes10.Click
        Nodes_Click(10)
    End Sub

    Private Sub mnuNodes11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNodes11.Click
        Nodes_Click(11)
    End Sub

    Private Sub mnuNodes12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNodes12.Click
        Nodes_Click(12)
    End Sub

    Private Sub mnuNodes14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNodes14.Click
        Nodes_Click(14)
    End Sub

    Private Sub mnuNodes15_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNodes15.Click
        Nodes_Click(15)
    End Sub

    Private Sub mnuNodes16_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNodes16.Click
        Nodes_Click(16)
    End Sub

    Private Sub mnuStreams0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuStreams0.Click
        Streams_Click(0)
    End Sub

    Private Sub mnuSystem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSystem0.Click, mnuSystem7.Click, mnuSystem8.Click,
            mnuSystem10.Click, mnuSystem11.Click, mnuSystem12.Click, mnuSystem13.Click, mnuSystem14.Click, mnuSystem16.Click, mnuSystem18.Click
        ' mnuSystem7 is the task check (case 3) and mnuSystem8 the data submenu (case 4).
        Select Case CType(sender, ToolStripItem).Name
            Case "mnuSystem7" : System_Click(3)
            Case "mnuSystem8" : System_Click(4)
            Case Else : System_Click(ItemIndex(sender, "mnuSystem"))
        End Select
    End Sub

    Private Sub mnuSystemZoom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSystemZoom0.Click, mnuSystemZoom1.Click,
            mnuSystemZoom2.Click, mnuSystemZoom3.Click, mnuSystemZoom4.Click, mnuSystemZoom6.Click
        SystemZoom_Click(ItemIndex(sender, "mnuSystemZoom"))
    End Sub

    Private Sub mnuSystemImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSystemImage0.Click, mnuSystemImage2.Click, mnuSystemImage3.Click
        SystemImage_Click(ItemIndex(sender, "mnuSystemImage"))
    End Sub

    Private Sub mnuSystemLayout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSystemLayout0.Click, mnuSystemLayout1.Click
        SystemLayout_Click(ItemIndex(sender, "mnuSystemLayout"))
    End Sub

    Private Sub mnuSystemPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSystemPrint0.Click, mnuSystemPrint1.Click
        SystemPrint_Click(ItemIndex(sender, "mnuSystemPrint"))
    End Sub

    Private Sub mnuSystemData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSystemData0.Click, mnuSystemData1.Click,
            mnuSystemData3.Click, mnuSystemData4.Click, mnuSystemData5.Click, mnuSystemData7.Click, mnuSystemData8.Click, mnuSystemData9.Click
        SystemData_Click(ItemIndex(sender, "mnuSystemData"))
    End Sub

    ''' <summary>
    ''' The number at the end of an item's name, e.g. 12 for mnuSystem12.
    ''' </summary>
    Private Function ItemIndex(ByVal sender As Object, ByVal Prefix As String) As Integer
        Return CInt(Mid(CType(sender, ToolStripItem).Name, Len(Prefix) + 1))
    End Function

    ''' <summary>
    ''' Program menu: 0 new task, 1 open, 2 change of password, 6 exit.
    ''' </summary>
    Private Sub mnuProgram_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuProgram0.Click, mnuProgram1.Click, mnuProgram2.Click, mnuProgram6.Click
        Select Case ItemIndex(sender, "mnuProgram")
            Case 0 : If Task_New(Me) Then ShowLoadedTask()
            Case 1 : If Task_Open(Me) Then ShowLoadedTask()
            Case 2 : If New frmLogin2().ShowDialog(Me) = DialogResult.OK Then SetAllMenus()
            Case 6 : Me.Close()
        End Select
    End Sub

    ''' <summary>
    ''' Administration: users and passwords, the chemical database editors, sources and targets,
    ''' backup and restore of the settings, strapping tables and colours.
    ''' </summary>
    Private Sub mnuProgramAdmin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuProgramAdmin0.Click, mnuProgramAdmin1.Click,
            mnuProgramAdmin2.Click, mnuProgramAdmin4.Click, mnuProgramAdmin5.Click, mnuProgramAdmin6.Click, mnuProgramAdmin8.Click, mnuProgramAdmin9.Click,
            mnuProgramAdmin10.Click, mnuProgramAdmin11.Click, mnuProgramAdmin13.Click, mnuProgramAdmin15.Click, mnuProgramAdmin16.Click
        Dim Res As DialogResult
        Select Case ItemIndex(sender, "mnuProgramAdmin")
            Case 0
                Res = New frmLogin2 With {.SwitchUser = True}.ShowDialog(Me)
                If Res = DialogResult.OK AndAlso User_Registered() Then DescForm()
            Case 1 : Res = New frmLogin2().ShowDialog(Me)
            Case 2 : Res = New frmUsers().ShowDialog(Me)
            Case 4 : Res = New frmFchE().ShowDialog(Me)
            Case 5 : Res = New frmFchC().ShowDialog(Me)
            Case 6 : Res = New frmFchM().ShowDialog(Me)
            Case 8 : Admin_Sources(Me)
            Case 9, 10 : SettingsBackup(ItemIndex(sender, "mnuProgramAdmin") = 9)
            Case 11 : Res = New frmStrap().ShowDialog(Me)
            Case 13 : Admin_Targets(Me)
            Case 15 : Res = New frmColors().ShowDialog(Me)
            Case 16 : Res = New frmDocs().ShowDialog(Me)
        End Select
        SetAllMenus()
        DrawSchema(False)
    End Sub

    ''' <summary>
    ''' Backup copies the configuration, the recent-task list and the user list each to its own
    ''' .BAK file (RECON.CFG.BAK ...); restore puts each back.
    ''' </summary>
    Private Sub SettingsBackup(ByVal ToBackup As Boolean)
        For Each TheFile As String In {PathTo.Conf & "RECON.CFG", PathTo.Conf & "RECON.TSK", PathTo.User & "RUSERS.XML"}
            Dim BakFile As String = TheFile & ".BAK"
            If ToBackup Then
                If FilePresent(TheFile) Then FileBackUp(TheFile, System.IO.Path.GetExtension(TheFile) & ".BAK")
            ElseIf FilePresent(BakFile) Then
                System.IO.File.Copy(BakFile, TheFile, True)
            End If
        Next
        If Not ToBackup Then ReadMainConfig() : PrevRuns_Fill(PathTo.Conf & "RECON.TSK")
        ShowInfo(If(ToBackup, mnuProgramAdmin9, mnuProgramAdmin10).Text.Replace("&", ""), GetAppCapt(False))
    End Sub

    Private Sub mnuProgramHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuProgramHelp0.Click, mnuProgramHelp1.Click, mnuProgramHelp2.Click
        Select Case ItemIndex(sender, "mnuProgramHelp")
            Case 0 : ShowHelpByID(Me, "12")
            Case 1 : Dim Res As DialogResult = New frmDocs().ShowDialog(Me)
            Case 2 : ShowInfo(GetAppCapt(True) & vbNewLine & TSK.LicensedTo, mnuProgramHelp2.Text.Replace("&", ""))
        End Select
    End Sub

    ''' <summary>
    ''' Task menu: 0 new, 1 open, 3 save, 4 save as, 6 delete, 9 export target, 14 history to
    ''' Excel, 15 trends, 16 task data, 18-22 recent tasks.
    ''' </summary>
    Private Sub mnuTask_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuTask0.Click, mnuTask1.Click, mnuTask3.Click, mnuTask4.Click,
            mnuTask6.Click, mnuTask9.Click, mnuTask14.Click, mnuTask15.Click, mnuTask16.Click, mnuTask18.Click, mnuTask19.Click, mnuTask20.Click,
            mnuTask21.Click, mnuTask22.Click, mnuTask24.Click
        Dim Index As Integer = ItemIndex(sender, "mnuTask")
        Select Case Index
            Case 0 : If Task_New(Me) Then ShowLoadedTask()
            Case 1 : If Task_Open(Me) Then ShowLoadedTask()
            Case 3
                Task_Save()
                BDT_Prev = CloneObj(BDT) : GUI_Prev = CloneObj(GUI)
                TSK.TaskChanged = False
            Case 4, 24 : Task_SaveAs()
            Case 6 : Task_Delete()
            Case 9
                SEL.DstTP = "ET*"
                SEL.SelID = BDT.ExpTarget
                If New frmSelec().ShowDialog(Me) = DialogResult.OK Then
                    BDT.ExpTarget = If(SEL.SelID Like "<*>", "", SEL.SelID)
                    ' The export and the reports take the solved copy; the target chosen is theirs too.
                    BDT_Hist.ExpTarget = BDT.ExpTarget
                    TSK.TaskChanged = True
                    DescMenuTask9()
                End If
            Case 14 : HistOpenOK(2)
            Case 15 : HistOpenOK(3)
            Case 16 : If DTA_Save(WRK.Path & WRK.JustName & ".DTA") Then BrowseText(WRK.Path & WRK.JustName & ".DTA")
            Case 18 To 22 : If OpenRecentTask(Index - 18) Then ShowLoadedTask()
        End Select
        SetAllMenus()
    End Sub

    ''' <summary>
    ''' Opening the Task menu refreshes its items.
    ''' </summary>
    Private Sub mnuTaskMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuTask.Click
        GUI_Click(0)
    End Sub

    ''' <summary>
    ''' History: 0 create, 1 store results, 2 choose a time stamp, 3 delete time stamps, 4 delete
    ''' the local history, 6 type history.
    ''' </summary>
    Private Sub mnuTaskHistory_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuTaskHistory0.Click, mnuTaskHistory1.Click,
            mnuTaskHistory2.Click, mnuTaskHistory3.Click, mnuTaskHistory4.Click, mnuTaskHistory6.Click
        Select Case ItemIndex(sender, "mnuTaskHistory")
            Case 0 : If Not IsHistCreated() Then ErrBeep()
            Case 1
                Dim BDT0 As TypeBDT = CloneObj(BDT)
                BDT = CloneObj(BDT_Hist)
                ResultsToHistory(Me)
                BDT = CloneObj(BDT0)
            Case 2 : HistOpenOK(0)
            Case 3 : HistOpenOK(1)
            Case 4
                If AnswerIsYes(GetTaskCapt(False, True), mnuTaskHistory4.Text.Replace("&", "") & " ?", 2) Then
                    CloseHistory(True)
                    KillHistoryFile(WRK.Path, WRK.JustName)
                End If
            Case 6
                ' The type history lists its models on its own history server (SQL.HServer, HDB); the task
                ' open before it, unless another was opened there, gets its own history settings back.
                Dim Task0 As String = WRK.Path & WRK.JustName, HServer0 As String = SQL.HServer, HDB0 As TypeHDB = HDB
                Dim Res As DialogResult = New frmHistTp().ShowDialog(Me)
                If WRK.Path & WRK.JustName = Task0 Then SQL.HServer = HServer0 : HDB = HDB0
        End Select
        SetAllMenus()
    End Sub

    ''' <summary>
    ''' Import: 0 the import settings of the whole task (frmImp), 1 sources and tags renamed en
    ''' bloc (frmImpST), 3 an import unit changed (frmImpMU), 4 and 9 the measured values imported for a
    ''' balance time, 6 the import report, 7 the check of the task's sources.
    ''' </summary>
    Private Sub mnuTaskImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuTaskImport0.Click, mnuTaskImport1.Click,
            mnuTaskImport3.Click, mnuTaskImport4.Click, mnuTaskImport6.Click, mnuTaskImport7.Click, mnuTaskImport9.Click
        Dim Res As DialogResult
        Select Case ItemIndex(sender, "mnuTaskImport")
            Case 0
                PAR.TabIdx = 0 : PAR.VarTP = "S" : PAR.VarIdx = 0
                Res = New frmImp().ShowDialog(Me)
            Case 1 : Res = New frmImpST().ShowDialog(Me)
            Case 3 : Res = New frmImpMU().ShowDialog(Me)
            Case 4, 9
                ' An import not entered (No to the question, Cancel in the entry window, a failure) leaves the
                ' task and the import report as they were. IsImportOK makes these grids anew only when it
                ' reads, so an import stopped before that asks nothing.
                Dim Mess As String = "", Entered As Boolean, WasChanged As Boolean = TSK.TaskChanged
                Dim Before As TypeBDT = CType(CloneObj(BDT), TypeBDT), Grids As String(,) = G_Miss2D
                Dim Zeros As String(,) = G_Zero2D, Report As String(,) = G_Import2D
                Dim Imported As Boolean = IsImportOK(Me, 0, 0, False, Mess)
                If G_Miss2D IsNot Grids Then VerifyImpValues(Imported, 0, Entered, Mess)
                If Mess <> "" Then ShowInfo(Mess, GetTaskCapt(False, True))
                If Entered Then
                    BDT.Solved = False : DrawSchema(False) : Text = GetTaskCapt(True, True)
                Else
                    BDT = Before : TSK.TaskChanged = WasChanged
                    G_Miss2D = Grids : G_Zero2D = Zeros : G_Import2D = Report
                End If
            Case 6 : ViewImports()
            Case 7
                ' The log and all the defined sources, as a solve takes them, also before the first solve.
                RF.LOG = RF.Err : ReadSources("", "")
                StartError(RF.LOG, True, Msg(712, -1))
                If AreTaskSourcesOK("") Then ShowInfo(Msg(774, -1), GetTaskCapt(False, True)) Else BrowseText(RF.LOG)
        End Select
        SetAllMenus()
    End Sub

    ''' <summary>
    ''' Output and yields open on the tab of the item: matrix, list or layout. The report manager
    ''' works through EPPlus, the older one through Excel.
    ''' </summary>
    Private Sub mnuTaskReports_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuTaskReports0.Click, mnuTaskReports1.Click,
            mnuTaskReports3.Click, mnuTaskYields0.Click, mnuTaskYields1.Click, mnuTaskYields3.Click
        Dim Name As String = CType(sender, ToolStripItem).Name
        PAR.TabIdx = Math.Min(CInt(Val(Strings.Right(Name, 1))), 2)
        Dim Res As DialogResult
        If Name.StartsWith("mnuTaskYields") Then
            Res = New frmYld().ShowDialog(Me)
        ElseIf G_EPPlus Then
            Res = New frmRep2().ShowDialog(Me)
        Else
            Res = New frmRep().ShowDialog(Me)
        End If
    End Sub

    ''' <summary>
    ''' Recent task Index (0-based) of CONF\RECON.TSK, loaded as Task_Open loads a chosen file.
    ''' </summary>
    Private Function OpenRecentTask(ByVal Index As Integer) As Boolean
        If Index >= PrevTasks.Pocet Then Return False
        Dim TheFile As String = System.IO.Path.Combine(PrevTasks.Cesta(Index), PrevTasks.Jmeno(Index))
        If Not FilePresent(TheFile) Then ErrBeep() : Return False
        If TSK.TaskChanged AndAlso AnswerIsYes(GetTaskCapt(False, True), Msg(448, -1) & vbNewLine & Msg(932, -1), 1) Then Task_Save()
        WRK.Path = SlashAddition(System.IO.Path.GetDirectoryName(TheFile))
        WRK.JustName = System.IO.Path.GetFileNameWithoutExtension(TheFile)
        WRK.Ext = ".BDT"
        Dim Loaded As Boolean = Task_Load()
        ZM.MenuPres = 1 : ZM.Scrollbars = True : ZM.GridLines = False : ZM.TrackComp = 0 : ZM.StrmValues = False
        G_PermanentBubbles = False
        UncheckFlowsheetParams()
        TSK.TaskChanged = False
        Return Loaded
    End Function

    ''' <summary>
    ''' After a task is loaded or made: captions and title, menus, and the schema fitted to the
    ''' window.
    ''' </summary>
    Public Sub ShowLoadedTask()
        ' The task as loaded or made is the last saved state that System > Revert goes back to.
        BDT_Prev = CloneObj(BDT) : GUI_Prev = CloneObj(GUI) : WRK_Prev = CloneObj(WRK)
        DescForm()
        ' As after the window's load: work mode, drawing sizes the task left at zero, menus. The
        ' steps of the window's first activation follow here, so the next activation (as a dialog
        ' goes) does not measure the schema again over a blank picture.
        GUI_Form_Load() : L_Activated = True
        Panel1.Visible = False
        MeasureSchema()
        ZM.MenuPres = 1
        SystemZoom_Click(0)
        SetAllMenus()
        GUI_SetScrolls()
        DrawSchema(False)
    End Sub

#End Region
End Class
End Namespace
