Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' The median that [AVG(...)] takes of an even number of readings and the Help
''' button of an editor that gets no help topic; readings that are not numbers; a variant run
''' and closed through the Variants menu.
''' </summary>
Public Class MiscellaneousTests

    ''' <summary>A folder of this test process, removed by the test that makes it.</summary>
    Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "misctests-" & Process.GetCurrentProcess().Id)

    Public Sub New()
        TestApp.Start()
    End Sub

    ' Two readings (10 and 20) give their mean.
    <Fact>
    Public Sub AverageOfTwoReadingsIsTheirMedian()
        InitReconVariables()
        BDT.Strm.n = 2 : RedimPresStrms(2)
        BDT.Strm.ID(1) = "S1" : BDT.Strm.InV(1) = 10 : BDT.Strm.MErr(1) = 1
        BDT.Strm.ID(2) = "S2" : BDT.Strm.InV(2) = 20 : BDT.Strm.MErr(2) = 1
        Dim ErrNum As Integer
        Assert.Equal(15.0, Val(PutValues("[AVG([S<1>];[S<2>])]", False, False, True, ErrNum)))
    End Sub

    ' Seven readings, one without an error (so no reconciliation): none is an outlier, and the
    ' average is their median, 11.
    <Fact>
    Public Sub AverageOfSevenTestedReadingsIsTheirMedian()
        InitReconVariables()
        BDT.Strm.n = 7 : RedimPresStrms(7)
        Dim Vals() As Double = {0, 10, 11, 12, 10, 11, 12, 13}
        For s As Integer = 1 To 7
            BDT.Strm.ID(s) = "S" & s : BDT.Strm.InV(s) = Vals(s) : BDT.Strm.MErr(s) = If(s = 1, 0, 1)
        Next s
        Dim ErrNum As Integer
        Assert.Equal(11.0, Val(PutValues("[AVG([S<1>];[S<2>];[S<3>];[S<4>];[S<5>];[S<6>];[S<7>])]", False, False, True, ErrNum)))
    End Sub

    ' The stream editor sets no help topic; its Help button ends where the program's help
    ' ends without a help file, instead of failing on the missing topic.
    <Fact>
    Public Sub HelpOfTheStreamEditorWithoutTopic()
        Directory.CreateDirectory(Dir)
        Try
            File.Copy(TestApp.AppDir & "TASK/EXAMPLE.BDT", Path.Combine(Dir, "EXAMPLE.BDT"), True)
            WRK.Path = Dir & "\" : WRK.JustName = "EXAMPLE" : WRK.Ext = ".BDT"
            Assert.True(Task_Load())
            Dim Failure As Exception = Nothing
            OnDialog(Of frmStrm)(Sub(F)
                                     Try
                                         F.cmdHelp.PerformClick()
                                     Catch ex As Exception
                                         Failure = ex
                                     End Try
                                     F.cmdCancel.PerformClick()
                                 End Sub)
            SEL.SelID = "S3" : WorkMode.wMode = 3
            MainWindow().ItemParams("S", 3)
            Assert.Null(Failure)
        Finally
            WorkMode.wMode = 0
            Directory.Delete(Dir, True)
        End Try
    End Sub

    ' Text that is not a number is no value: a tag's reading "Bad" is left out of the average
    ' taken as the rows of a source are imported (GetAgrValue), not counted as 0; the header
    ' line of a simulation's scenario table (<task>@S1.DAT) is no scenario.
    <Fact>
    Public Sub TextThatIsNoNumberIsNoValue()
        Dim OK As Boolean
        Assert.Equal("15", GetAgrValue(0, "AVG", False, {"10", "Bad", "20"}, OK))
        Assert.True(OK)
        Directory.CreateDirectory(Dir)
        Try
            WRK.Path = Dir & "\" : WRK.JustName = "SIMTASK"
            File.WriteAllLines(Path.Combine(Dir, "SIMTASK@S1.DAT"), {"S<S1>", "100", "110"})
            Dim SimData(,) As String = Nothing
            SimulationsArray2("1", SimData)
            Assert.Equal({"100", "110"}, SimData.Cast(Of String)())
        Finally
            Directory.Delete(Dir, True)
        End Try
    End Sub

    ' An XML file converted to HTML gives its HTML back: each converter makes the leaf Tag a row.
    <Fact>
    Public Sub XmlFileConvertedGivesItsHtml()
        Dim Xml As String = Path.GetTempFileName()
        Try
            File.WriteAllText(Xml, "<Root><Tag>S1</Tag></Root>")
            Dim Html As String = New XmlToHtmlClass(Xml).GetHtml
            Assert.Contains("<td>Tag</td><td>S1</td>", Html)
            Html = New M99_Dummies.XmlToHtmlClass(Xml).GetHtml
            Assert.Contains("<td>Tag</td><td>S1</td>", Html)
        Finally
            File.Delete(Xml)
        End Try
    End Sub

    ' A variable list to Excel lists each use of a variable (GetUsedArray): S1, fed into N1 and
    ' taken by twelve user equations, gets all thirteen rows after the blank row that leads its
    ' block, more than the ten set aside for one variable.
    <Fact>
    Public Sub EachUseOfAMuchUsedVariableIsListed()
        SolverTask.Build()
        BDT.UDE.n = 12 : RedimPresUDE(12)
        For i As Integer = 1 To 12
            BDT.UDE.ID(i) = "E" & i : BDT.UDE.Body(i) = "[S<1>]-" & i : BDT.UDE.Used(i) = 1
        Next i
        Dim Arr(,) As String = GetUsedArray("S", New String(,) {{"S1", "Feed"}})
        Assert.Equal(14, Arr.GetLength(1))
        Assert.Equal("E12", Arr(3, 13))
    End Sub

    ' A reference of a user equation, read back (FromUDE), gives the kind and the indices it was
    ' written with (ForUDE): component 4 of stream 2, then temperature 7.
    <Fact>
    Public Sub EquationReferenceReadsBackAsWritten()
        Dim TP As String = "", Idx As Object = Nothing, Idx2 As Object = Nothing
        FromUDE(ForUDE("C", 2, 4), TP, Idx, Idx2)
        Assert.Equal({"C", "2", "4"}, {TP, CStr(Idx), CStr(Idx2)})
        FromUDE(ForUDE("T", 7), TP, Idx, Idx2)
        Assert.Equal({"T", "7", ""}, {TP, CStr(Idx), CStr(Idx2)})
    End Sub

    ' The base task solved, without the files of an earlier variant, and the Professional edition
    ' raised in memory for a planner (the tests begin behind the edition check).
    Private Shared Function SolvedForVariants() As frmGUI
        Assert.Equal(0, SolverTask.Solve())
        File.Delete(WRK.Path & WRK.JustName & "@V.ACCDB") : File.Delete(WRK.Path & WRK.JustName & "@V.WRN")
        TSK.AppVersion = 3 : TSK.AutoMode = False : WorkMode.wMode = 0
        USR.ID = "PLANNER" : RGT.UserRank = 7
        Dim G As frmGUI = MainWindow()
        BDT_Prev = CloneObj(BDT) : GUI_Prev = CloneObj(GUI)
        Return G
    End Function

    ' The variant editor makes the variant "More feed" and opens it, the solver dialog runs, and any
    ' other form is handed to Other, then closed.
    Private Shared Function VariantDialogs(Optional ByVal Other As Action(Of Form) = Nothing) As DialogAnswerer
        Dim D As New DialogAnswerer
        D.OnForm = Sub(F As Form)
                       If TypeOf F Is frmVari Then
                           Dim V = DirectCast(F, frmVari)
                           V.txtHeader.Text = "More feed" : V.cboParam.SelectedIndex = 0
                           V.cmdNew.PerformClick()
                           V.List1.SelectedIndex = 0
                           V.cmdOpen.PerformClick()
                       ElseIf TypeOf F Is frmSolver Then
                           DirectCast(F, frmSolver).cmdOK.PerformClick()
                       Else
                           If Other IsNot Nothing Then Other(F)
                           F.Close()
                       End If
                   End Sub
        Return D
    End Function

    ' Variants (Pro: the test begins behind the edition check), through the menus: Solver >
    ' Variants opens the variant editor (New, Open), S1 is raised to 104, Variants > Run > Start
    ' saves and solves the variant (S1 reconciled to 104 - 4 * 9 / 8.5), Variants > Close puts
    ' the task back.
    <Fact>
    Public Sub VariantRunFromItsMenuAndClosed()
        Dim G As frmGUI = SolvedForVariants()
        Try
            Using D As DialogAnswerer = VariantDialogs()
                G.SetAllMenus()
                G.mnuSolver19.PerformClick()
                Assert.True(G_VariMode)
                Assert.Equal(1, BDT.Vari.ID)
                BDT.Strm.InV(1) = 104
                G.SetAllMenus() : G.SetMenuVariants()
                G.mnuVariSolver0.PerformClick()
                Assert.Equal(104 - 4 * 9 / 8.5, BDT_Solv.Strm.OutV(1), 6)
                Assert.Equal("3", CStr(G.mnuVariSolver0.Tag))
                G.mnuVariants8.PerformClick()
                Assert.False(G_VariMode)
                Assert.Equal(100.0, BDT.Strm.InV(1))
                Assert.False(D.Texts.Any(Function(t) t.StartsWith("EXCEPTION") OrElse t.Contains("Error")), String.Join(vbLf, D.Texts))
            End Using
        Finally
            TSK.AppVersion = 0
            WorkMode.wMode = 0 : G_VariMode = False
        End Try
    End Sub

    ' Variants > Save as (named "Copy") on variant 1, S1 raised to 104, while variant 2 (S2 changed)
    ' is stored too: the new variant 3 gets the rows of variant 1, the current one, not those of
    ' the highest ID.
    <Fact>
    Public Sub VariantSavedAsCopiesTheCurrentVariant()
        Dim G As frmGUI = SolvedForVariants()
        Try
            Using D As DialogAnswerer = VariantDialogs(Sub(F) If TypeOf F Is frmRenam Then DirectCast(F, frmRenam).txtNew.Text = "Copy" : DirectCast(F, frmRenam).cmdOK.PerformClick())
                G.SetAllMenus()
                G.mnuSolver19.PerformClick()
                Assert.Equal(1, BDT.Vari.ID)
                BDT.Strm.InV(1) = 104
                Assert.True(IsVariOpen())
                SaveVariant()
                SaveTabVariant(2, "Less product", 0)
                SaveVari2Row(2, "MF", 2, "S2", 0, "", "KG/S", ValTP.M, "50", "1.5", "")
                Assert.Equal(2, GetMaxVariantID(False))
                G.SetAllMenus() : G.SetMenuVariants()
                G.mnuVariants2.PerformClick()
                Assert.Equal(3, BDT.Vari.ID)
                Dim Rows(-1, -1) As String
                Variant2Array(3, Rows)
                Assert.Equal("S1", Rows(0, 8)) : Assert.Equal("104", Rows(0, 10))
                Assert.False(D.Texts.Any(Function(t) t.StartsWith("EXCEPTION") OrElse t.Contains("Error")), String.Join(vbLf, D.Texts))
            End Using
        Finally
            TSK.AppVersion = 0
            WorkMode.wMode = 0 : G_VariMode = False
        End Try
    End Sub

    ' Variants > Run > Warnings shows the variant's warnings (<task>@V.WRN, beside the
    ' variant's results), not the base task's <task>.WRN; both files are there after the base
    ' solve and the variant's (S1 raised to 104, the measured flows then 9 out of balance).
    <Fact>
    Public Sub VariantWarningsAreTheVariants()
        Dim G As frmGUI = SolvedForVariants()
        Assert.True(File.Exists(WRK.Path & WRK.JustName & ".WRN"))
        Dim Shown As String = ""
        Try
            Using D As DialogAnswerer = VariantDialogs(Sub(F) If TypeOf F Is frmBrow Then Shown = G_BrowFile)
                G.SetAllMenus()
                G.mnuSolver19.PerformClick()
                BDT.Strm.InV(1) = 104
                G.SetAllMenus() : G.SetMenuVariants()
                G.mnuVariSolver0.PerformClick()
                Assert.True(G.mnuVariSolver6.Enabled)
                G.mnuVariSolver6.PerformClick()
                Assert.Equal(WRK.Path & WRK.JustName & "@V.WRN", Shown)
            End Using
        Finally
            TSK.AppVersion = 0
            WorkMode.wMode = 0 : G_VariMode = False
        End Try
    End Sub

    ' Every item of Variants > Run has a caption, the extended analysis (item 10) too: each is
    ' that of the same item of the Solver menu.
    <Fact>
    Public Sub VariantRunItemsAreCaptioned()
        Dim G As frmGUI = MainWindow()
        G.DescForm()
        Assert.Equal(G.mnuSolver10.Text, G.mnuVariSolver10.Text)
        Assert.All(G.mnuVariants3.DropDownItems.OfType(Of ToolStripMenuItem), Sub(M) Assert.NotEqual("", M.Text))
    End Sub

    ' A note edited on a solved task (right-click on it > Edit note) keeps its new text when the
    ' schema is drawn again (Move note): the schema of a solved task is drawn from its solved
    ' copy, which kept the old text.
    <Fact>
    Public Sub EditedNoteKeepsItsTextAfterARedraw()
        EditorTask.LoadExample()
        TSK.AutoMode = True : Assert.Equal(0, RunBase(0)) : TSK.AutoMode = False
        Assert.True(BDT.Solved)
        Dim G As frmGUI = MainWindow()
        G.SetAllMenus() : DrawSchema(False)
        Dim X1, Y1, X2, Y2 As Single
        DescFramePosition(1, 0, X1, Y1, X2, Y2)
        Dim Note = Function() As String
                       Dim Bmp As Bitmap = CType(G.BackgroundImage, Bitmap)
                       Dim Px As New System.Text.StringBuilder
                       For y As Integer = CInt(Y1) - 2 To CInt(Y2) + 2
                           For x As Integer = CInt(X1) - 2 To CInt(X2) + 2
                               Px.Append(Bmp.GetPixel(x, y + G_MenuH).ToArgb).Append(",")
                           Next
                       Next
                       Return Px.ToString
                   End Function
        Dim Before As String = Note()
        Dim Popup As ContextMenuStrip = Nothing
        AddHandler G.ContextMenuStripChanged, Sub() If G.ContextMenuStrip IsNot Nothing Then Popup = G.ContextMenuStrip
        Dim Press = Sub(Handler As String, B As MouseButtons)
                        GetType(Control).GetMethod(Handler, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(G, {New MouseEventArgs(B, 1, CInt((X1 + X2) / 2), CInt((Y1 + Y2) / 2) + G_MenuH, 0)})
                    End Sub
        Press("OnMouseDown", MouseButtons.Right)
        OnDialog(Of frmRenam)(Sub(D)
                                  D.txtNew.Text = "Edited note"
                                  D.cmdOK.PerformClick()
                              End Sub)
        Popup.Items.Cast(Of ToolStripItem).First(Function(M) M.Name = "mnuDesc3").PerformClick()
        Popup.Close()
        Assert.Equal("Edited note", BDT.Com.Txt(1))
        Dim Edited As String = Note()
        Assert.True(Before <> Edited, "the note is not drawn with its new text")
        ' Move note, released where it was pressed: the schema is drawn again.
        G.mnuDesc1.PerformClick()
        Press("OnMouseDown", MouseButtons.Left) : Press("OnMouseMove", MouseButtons.Left) : Press("OnMouseUp", MouseButtons.Left)
        Assert.Equal("Edited note", BDT.Com.Txt(1))
        Assert.True(Edited = Note(), "the note is drawn with its old text again")
    End Sub

End Class
