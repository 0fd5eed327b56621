Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' Schema editing with the mouse as the main window's own handlers take it: the menu item picks
''' the mode, presses, moves and releases go to the window, and the dialogs the program opens are
''' answered. Runs on the example task.
''' </summary>
Public Class SchemaEditingTests

    Public Sub New()
        EditorTask.LoadExample()
    End Sub

    Private Shared Sub Mouse(ByVal F As frmGUI, ByVal Handler As String, ByVal X As Integer, ByVal Y As Integer)
        Dim Flags As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic
        GetType(Control).GetMethod(Handler, Flags).Invoke(F, {New MouseEventArgs(MouseButtons.Left, 1, X, Y + G_MenuH, 0)})
    End Sub

    Private Shared Sub Drag(ByVal F As frmGUI, ByVal X1 As Integer, ByVal Y1 As Integer, ByVal X2 As Integer, ByVal Y2 As Integer)
        Mouse(F, "OnMouseDown", X1, Y1)
        Mouse(F, "OnMouseMove", (X1 + X2) \ 2, (Y1 + Y2) \ 2)
        Mouse(F, "OnMouseMove", X2, Y2)
        Mouse(F, "OnMouseUp", X2, Y2)
    End Sub

    ''' <summary>
    ''' Clicks at the task's points where the schema shows them at the current zoom.
    ''' </summary>
    Private Shared Sub ClickAt(ByVal F As frmGUI, ByVal ParamArray Points() As Point)
        For Each P As Point In Points
            Dim X As Integer = CInt((P.X - ZM.X1) * ZM.FactX), Y As Integer = CInt((P.Y - ZM.Y1) * ZM.FactY)
            Drag(F, X, Y, X, Y)
        Next
    End Sub

    ''' <summary>
    ''' Streams > Add stream, its name and editor accepted, and a click on N3's lower edge, a bend and N2's right edge.
    ''' </summary>
    Private Shared Sub DrawStream(ByVal F As frmGUI)
        F.DescForm()
        F.SetAllMenus()
        F.mnuStreams0.PerformClick()
        OnDialog(Of frmName)(Sub(D) D.cmdOK.PerformClick())
        OnDialog(Of frmStrm)(Sub(D) D.cmdOK.PerformClick())
        ClickAt(F, New Point(470, 79), New Point(470, 130), New Point(359, 130))
        Assert.Equal(7, BDT.Strm.n)
    End Sub

    ''' <summary>
    ''' A stream from N3's lower edge, bent once, to N2's right edge: named and accepted in its
    ''' editor, it joins the task with its segments and is saved.
    ''' </summary>
    <Fact>
    Public Sub StreamDrawnBetweenTwoNodes()
        Dim F As frmGUI = TestApp.MainWindow()
        DrawStream(F)
        Assert.Equal("S7", BDT.Strm.ID(7))
        Assert.Equal("N3", BDT.Node.ID(BDT.SN1(7)))
        Assert.Equal("N2", BDT.Node.ID(BDT.SN2(7)))
        Assert.Equal(2, GUI.PPL(7))
        Assert.Equal(130.0, GUI.Y2F(7, 1), 0)
        Task_Save()
        Assert.Contains("""S7"",1,", IO.File.ReadAllText(WRK.Path.Replace("\", "/") & "EXAMPLE.BDT"))
    End Sub

    ''' <summary>
    ''' In the Professional edition (raised in memory: the test begins behind the edition check), for a user of rank 7
    ''' or 3 logged in, who opens the example in the own folder (Task > Open), Streams > Add stream keeps its mode over
    ''' the clicks of a stream, and Streams > Reroute over those that lay it anew (the stream, a lower bend, N2 again).
    ''' </summary>
    <Theory>
    <InlineData(7)>
    <InlineData(3)>
    Public Sub StreamDrawnAndReroutedInTheOwnFolder(ByVal Rank As Integer)
        TSK.AppVersion = 3 : USR.ID = "PLANNER" : USR.Rank = CStr(Rank)
        Dim Answer As New Timer With {.Interval = 300}
        Try
            AcceptRegistration() : DefSubdirsForUserDir()
            Dim Task As String = PathTo.UserDir.Replace("\", "/") & "EXAMPLE.BDT"
            IO.File.Copy(TestApp.AppDir.Replace("\", "/") & "TASK/EXAMPLE.BDT", Task, True)
            AddHandler Answer.Tick, Sub()
                                        For Each D As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                            TaskFileTests.AnswerFileDialog(D, Task)
                                            ' A click that lost the stream's mode opens a new node.
                                            If TypeOf D Is frmNode AndAlso D.Visible Then CType(D, frmNode).cmdCancel.PerformClick()
                                        Next
                                    End Sub
            Answer.Start()
            Dim F As frmGUI = TestApp.MainWindow()
            F.mnuTask1.PerformClick()
            Assert.Equal(Task, WRK.Path.Replace("\", "/") & WRK.JustName & ".BDT")
            DrawStream(F)
            Assert.Equal("N2", BDT.Node.ID(BDT.SN2(7)))
            F.mnuStreams3.PerformClick()
            ClickAt(F, New Point(470, 105), New Point(470, 160), New Point(359, 130))
            Assert.Equal(160.0, GUI.Y2F(7, 1), 0)
        Finally
            Answer.Stop()
            TSK.AppVersion = 0 : WorkMode.wMode = 0
        End Try
    End Sub

    ''' <summary>
    ''' At zoom 2, an exchanger drawn from its centre out by 50 pixels gets the radius 25, and a
    ''' note dragged by (60, 40) pixels moves by (30, 20) in the task.
    ''' </summary>
    <Fact>
    Public Sub ExchangerAndNoteTakeThePointersSize()
        Dim F As frmGUI = TestApp.MainWindow()
        BDT.T.n = 2 : UpdateArrays()
        BDT.T.ID(1) = "T1" : BDT.T.Tp(1) = ValTP.f : BDT.T.ID(2) = "T2" : BDT.T.Tp(2) = ValTP.f
        ZM.FactX = 2 : ZM.FactY = 2
        F.SetAllMenus()
        F.mnuExchangers0.PerformClick()
        OnDialog(Of frmName)(Sub(D) D.cmdOK.PerformClick())
        OnDialog(Of frmExch)(Sub(D)
                                 D.txtArea.Text = "10"
                                 PickInSelec("S2", "S5", "IG(T)", "T1", "IG(T)", "T2", "IG(T)", "T2", "IG(T)", "T1")
                                 D.cmdHotStrm.PerformClick() : D.cmdColdStrm.PerformClick()
                                 For Row As Integer = 0 To 1
                                     ClickCell(D.grdExcH, Row, 1) : ClickCell(D.grdExcH, Row, 2)
                                 Next
                                 For Row As Integer = 0 To 1
                                     ClickCell(D.grdExcC, Row, 1) : ClickCell(D.grdExcC, Row, 2)
                                 Next
                                 D.cmdOK.PerformClick()
                             End Sub)
        Drag(F, 600, 300, 630, 340)
        Assert.Equal(2, BDT.Exch.n)
        Assert.Equal(25.0, GUI.rCirc(2), 1)
        Assert.Equal(300.0, GUI.xCTR(2), 1)

        F.mnuDesc1.PerformClick()
        Dim X As Double = GUI.X1D(1), Y As Double = GUI.Y1D(1)
        Drag(F, CInt(X * 2), CInt(Y * 2), CInt(X * 2) + 60, CInt(Y * 2) + 40)
        Assert.Equal(X + 30, GUI.X1D(1), 0)
        Assert.Equal(Y + 20, GUI.Y1D(1), 0)
    End Sub

    ''' <summary>
    ''' The horizontal scroll bar moves the view by the step of its thumb, also in a window that is
    ''' not maximized (under Mono's Xvfb the main window never is).
    ''' </summary>
    <Fact>
    Public Sub ScrollBarMovesTheView()
        Dim F As frmGUI = TestApp.MainWindow()
        F.WindowState = FormWindowState.Normal
        ZM.NScreens = 5 : ZM.MenuPres = 1
        F.GUI_SetScrolls()
        F.hsbGui.Value = 200
        Assert.Equal(200.0, ZM.X1, 0)
    End Sub

    ''' <summary>
    ''' System > Zoom > Whole working area ticks itself, and Move area can then be chosen. After
    ''' System > Layout > Whole schema (a press, then a press where the box ends) the whole area
    ''' is still shown and ticked, and Normal size brings the normal scale back.
    ''' </summary>
    <Fact>
    Public Sub ZoomTicksTheViewShown()
        Dim F As frmGUI = TestApp.MainWindow()
        F.GUI_Form_Resize()
        F.SetAllMenus()
        F.mnuSystemZoom4.PerformClick()
        Assert.True(F.mnuSystemZoom4.Checked)
        F.mnuSystemZoom3.PerformClick()
        Assert.True(F.mnuSystemZoom3.Checked)
        F.GUI_Click(13)

        F.mnuSystemZoom1.PerformClick()
        F.mnuSystemLayout0.PerformClick()
        Drag(F, 100, 100, 100, 100)
        Drag(F, 200, 150, 200, 150)
        Assert.True(F.mnuSystemZoom4.Checked)
        Dim Whole As Double = ZM.FactX
        F.mnuSystemZoom1.PerformClick()
        Assert.True(F.mnuSystemZoom1.Checked)
        Assert.NotEqual(Whole, ZM.FactX)
    End Sub

    ''' <summary>
    ''' User equations > Component: Mol(dry) on a task whose water is the database's Water: the
    ''' builder's stream list holds the streams with some water and not only water (in the example, every stream: each holds water with its guess).
    ''' </summary>
    <Fact>
    Public Sub DryBasisBuilderListsTheWaterStreams()
        Dim TaskFile As String = WRK.Path.Replace("\", "/") & "EXAMPLE.BDT"
        IO.File.WriteAllText(TaskFile, IO.File.ReadAllText(TaskFile).Replace("""H2O"",""Water"","""",", """H2O"",""Water"",""Water"","))
        Assert.True(Task_Load())
        Assert.Equal(1, GetWaterPos())
        Dim Listed As New List(Of String), Picked As String = ""
        Using Boxes As New DialogAnswerer
            OnDialog(Of frmUDE)(Sub(U)
                                    OnDialog(Of frmConc)(Sub(C)
                                                             OnDialog(Of frmSelec)(Sub(S)
                                                                                       For Each Item As ListViewItem In S.lvwTag0.Items
                                                                                           Listed.Add(Trim(Item.Text))
                                                                                       Next
                                                                                       S.lvwTag0.Items(0).Selected = True
                                                                                       S.TakeItem()
                                                                                   End Sub)
                                                             C.cmdStrm.PerformClick()
                                                             Picked = C.txtStrm.Text
                                                             C.cmdCancel.PerformClick()
                                                         End Sub)
                                    U.cmdDry.PerformClick()
                                    U.cmdCancel.PerformClick()
                                End Sub)
            MainWindow().AccessoriesUE_Click(1)
            Assert.Empty(Boxes.Texts)
        End Using
        Assert.Equal({"S1", "S2", "S3", "S4", "S5", "S6"}, Listed)
        Assert.Equal("S1", Picked)
    End Sub

    ''' <summary>
    ''' A tank table limited to level 0-10 and volume 0-100 (User equations > Strapping table):
    ''' the pair 12 / 120 is refused with the editor's message and not stored; 1 / 10 is stored.
    ''' </summary>
    <Fact>
    Public Sub StrappingPairOutsideTheTableRangeRefused()
        Dim PutBack As Action = KeepDataFile("STRAPS.ACCDB")
        Try
            Dim Rows(1) As Integer
            Using Boxes As New DialogAnswerer
                OnDialog(Of frmUDE)(Sub(U)
                                        OnDialog(Of frmStrap)(Sub(S)
                                                                  S.Text10.Text = "TKR" : S.Text11.Text = "Limited tank"
                                                                  S.Text12.Text = "M" : S.Text13.Text = "M^3"
                                                                  S.Text15.Text = "0" : S.Text16.Text = "10"
                                                                  S.Text17.Text = "0" : S.Text18.Text = "100"
                                                                  S.cmdNew.PerformClick()
                                                                  S.Text19.Focus()
                                                                  S.Text19.Text = "1" : S.Text110.Text = "10" : S.cmdNew.PerformClick()
                                                                  Rows(0) = S.Grid2.Rows.Count
                                                                  S.Text19.Text = "12" : S.Text110.Text = "120" : S.cmdNew.PerformClick()
                                                                  Rows(1) = S.Grid2.Rows.Count
                                                                  S.cmdClose.PerformClick()
                                                              End Sub)
                                        OnDialog(Of frmSelec)(Sub(S) S.Close())
                                        U.cmdStrp.PerformClick()
                                        U.cmdCancel.PerformClick()
                                    End Sub)
                MainWindow().AccessoriesUE_Click(1)
                Assert.Equal(1, Boxes.Texts.Count)
                Assert.Contains(Msg(3, -1), Boxes.Texts(0))
            End Using
            Assert.Equal({1, 1}, Rows)
        Finally
            PutBack()
        End Try
    End Sub

End Class
