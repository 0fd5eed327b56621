Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' The what-if tool and ErrMan, behind the licence checks: each test starts as ImportData does (Professional edition,
''' a source list of its own in ImportData.WorkDir) and drives the program's dialogs through DialogAnswerer.
''' </summary>
Public Class WiqTests
    Implements IDisposable

    Private ReadOnly Dialogs As New DialogAnswerer

    ''' <summary>A click on a control that has no PerformClick (a picture used as a button).</summary>
    Private Shared Sub Click(ByVal C As Control)
        GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(C, {EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' ImportData.WorkDir as the program's folder of the task: its CONF (the sources, the empty database templates) and
    ''' DATA beside TASK; the task folder starts empty.
    ''' </summary>
    Private Shared Sub MakeAppFolder()
        My.Computer.FileSystem.CopyDirectory(TestApp.AppDir & "DATA", WorkDir & "\DATA", True)
        For Each Template In {"Empty.ACCDB", "TEMP_HST.ACCDB"}
            File.Copy(TestApp.AppDir & "CONF\" & Template, WorkDir & "\CONF\" & Template, True)
        Next
        If Directory.Exists(WorkDir & "\TASK") Then Directory.Delete(WorkDir & "\TASK", True)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dialogs.Dispose()
        ImportData.Finish()
        Directory.SetCurrentDirectory(TestApp.AppDir)
    End Sub

    ''' <summary>
    ''' ErrMan as its task chooser (frmHistTp) starts it for a task: the task is opened, its data imported and
    ''' reconciled (RunGEE); the gross error found is eliminated in frmElim with a comment, and the TP table editor
    ''' then fixes another stream's type. The task is saved with both types, and the history holds both changes.
    ''' </summary>
    <Fact>
    Public Sub ErrMan_ImportsEliminatesAndEditsTheTypes()
        ImportData.Start()
        MakeAppFolder()
        Dim Acc As String = Path.Combine(WorkDir, "ERRMAN.ACCDB")
        MakeNarrowDb(Acc)
        Using c As New Microsoft.Data.Sqlite.SqliteConnection("Data Source=" & Acc & ";Pooling=False")
            c.Open()
            Using cmd = c.CreateCommand()
                ' a gross error: FI-S3 reads 15 too low
                cmd.CommandText = "UPDATE VTAB SET V = V - 15 WHERE TAG = @tag"
                cmd.Parameters.AddWithValue("@tag", "FI-S3")
                cmd.ExecuteNonQuery()
            End Using
        End Using
        DefineSource("MDB", "ACC1", Acc, Boxes:=NarrowBoxes()).Close()
        MakeTask("ACC1")
        WRK.Path = WorkDir & "\TASK\" : WRK.JustName = "ERRTASK"
        Directory.CreateDirectory(WRK.Path)
        BDT.BalTime2 = GetAppDateTimeShort(BalEnd)
        Dim TaskFile As String = WRK.Path & "ERRTASK.BDT"
        Assert.True(BDT_Save(TaskFile))
        Assert.True(IsHistCreated())
        CloseHistory(True)
        TSK.AutoMode = False
        Dialogs.OnForm = Sub(F As Form)
                             Select Case True
                                 Case TypeOf F Is frmElim
                                     Dim E = DirectCast(F, frmElim)
                                     E.cmdAddAll.PerformClick()
                                     E.cmdStart.PerformClick()
                                     For i As Integer = 0 To E.lstResults.Items.Count - 1
                                         If E.lstResults.Items(i).ToString.Contains("S3 ") Then E.lstResults.SelectedIndex = i
                                     Next
                                     E.cmdAccept.PerformClick()
                                 Case TypeOf F Is frmName
                                     DirectCast(F, frmName).txtName.Text = "FI-S3 fouled"
                                     DirectCast(F, frmName).cmdOK.PerformClick()
                                 Case TypeOf F Is frmEditTp
                                     For Each R As DataGridViewRow In DirectCast(F, frmEditTp).grdTp.Rows
                                         If CStr(R.Cells(1).Value) = "S2" Then R.Cells(3).Value = ValTP.f
                                     Next
                                     DirectCast(F, frmEditTp).cmdOK.PerformClick()
                                 Case Else
                                     F.Close()
                             End Select
                         End Sub
        ' as frmHistTp.ProcessOldModel starts it
        ParAC.NoImport = False
        RunErrMan(TaskFile)

        ' the imported value of FI-S3 is the suspect of the gross-error report
        Dim Ger As String = File.ReadAllText(RF_Auto.GER)
        Assert.True(Text.RegularExpressions.Regex.IsMatch(Ger, "MF\s+S3\s.*FI-S3\s+20\.000"), Ger & File.ReadAllText(RF.LOG))
        Assert.DoesNotContain(Dialogs.Texts, Function(t) t.Contains("Error number"))
        WRK.Path = WorkDir & "\TASK\" : WRK.JustName = "ERRTASK"
        Assert.True(Task_Load())
        Assert.Equal(ValTP.n, GetValType("MF", 3, 0))
        Assert.Equal(ValTP.f, GetValType("MF", 2, 0))
        Dim Changes(,) As String = Nothing
        Assert.True(HasTaskTypeChanges(Changes))
        Assert.Equal({"S2|F|FI-S3 fouled", "S3|N|FI-S3 fouled"}, Enumerable.Range(0, Changes.GetLength(0)).Select(Function(r) Changes(r, 1) & "|" & Changes(r, 5) & "|" & Changes(r, 4)).OrderBy(Function(x) x))
        CloseHistory(True)
    End Sub

    ''' <summary>
    ''' ErrMan started on a task named on its command line (as ErrManStarted reads it: no task open, so no import): the
    ''' task opens in the TP table editor, and the log tells of no failure to open it.
    ''' </summary>
    <Fact>
    Public Sub ErrMan_TaskOnTheCommandLineOpensWithoutAFailureLogged()
        ImportData.Start()
        MakeAppFolder()
        MakeTask("ACC1")
        WRK.Path = WorkDir & "\TASK\" : WRK.JustName = "ERRTASK"
        Directory.CreateDirectory(WRK.Path)
        Dim TaskFile As String = WRK.Path & "ERRTASK.BDT"
        Assert.True(BDT_Save(TaskFile))
        TSK.AutoMode = False
        Dim Shown As New List(Of String)
        Dialogs.OnForm = Sub(F As Form)
                             Shown.Add(F.GetType.Name)
                             F.Close()
                         End Sub
        Assert.False(IsCalculationRequired(TaskFile, ParAC, WRK, USR))
        RunErrMan(TaskFile)

        Assert.Equal({"frmEditTp"}, Shown)
        Assert.Equal("ERRTASK", WRK.JustName)
        Assert.DoesNotContain("failed", File.ReadAllText(RF.LOG))
    End Sub

    ''' <summary>
    ''' The task of the what-if tests, open in the main window: S1 - S2 - S3 = 0 with its data base an SQL Server source
    ''' (the hour's readings of MakeNarrowDb) and variant 1, S2 unmeasured; the licensee that shows Solver > what-if.
    ''' </summary>
    Private Function MakeWhatIfTask() As frmGUI
        ImportData.Start()
        MakeAppFolder()
        PathTo.App = WorkDir & "\" : DerivePaths()
        MakeNarrowDb(Path.Combine(StandIns.ServerStandIn.DataFolder, "WIQSRV.DB"))
        Dim SrcForm = DefineSource("SQL", "WIQDB", "PLANT", "sa", "WIQSRV", "pw", NarrowBoxes())
        SrcForm.cmdCheck.PerformClick()
        SrcForm.Close()
        MakeTask("WIQDB")
        WRK.Path = WorkDir & "\TASK\" : WRK.JustName = "WIQTASK"
        Directory.CreateDirectory(WRK.Path)
        BDT.BalTime2 = GetAppDateTimeShort(BalEnd)
        TSK.AutoMode = False
        TSK.LicensedTo = "FABRIKAM" : USR.ID = "PLANNER" : USR.Rank = "7" : RGT.UserRank = 7
        Dim G As frmGUI = TestApp.MainWindow()
        PrevRuns_Load(PathTo.Conf & "RECON.TSK")
        G.SetAllMenus()
        Assert.True(G.mnuTask3.Enabled)
        G.mnuTask3.PerformClick()
        ' variant 1: S2 unmeasured
        Assert.True(AreVariantsCreated(Nothing))
        Assert.True(IsVariOpen())
        SaveTabVariant(1, "S2 computed", 0)
        SaveVari2Row(1, "S", 2, "S2", 0, "", GetVarUnit("S", 2), ValTP.n, "", "", "")
        CloseVariants()
        G.SetAllMenus()
        Assert.True(G.mnuSolver21.Available)
        Return G
    End Function

    ''' <summary>
    ''' Solver > what-if as a user runs it: the data base and variant 1 are chosen, S1 made an input (MaxDif 5) and S2
    ''' an output; S1's new value is its old one plus Raise, Start solves, and Solved sees the what-if screen then.
    ''' Gives the labels of the chosen data base and variant.
    ''' </summary>
    Private Function RunWhatIf(ByVal G As frmGUI, ByVal Raise As Double, ByVal Solved As Action(Of frmWIQ3)) As String
        Dim Pick As String = "", Labels As String = ""
        Dialogs.OnForm = Sub(F As Form)
                             Select Case True
                                 Case TypeOf F Is frmWIQ
                                     Dim W = DirectCast(F, frmWIQ)
                                     Pick = "WIQDB" : W.cmdData.PerformClick()
                                     Pick = "1" : W.cmdVari.PerformClick()
                                     Labels = W.lblData.Text & "|" & W.lblVari.Text
                                     W.cmdInputs.PerformClick()
                                     W.cmdOutputs.PerformClick()
                                     Click(W.imgCalc)
                                     W.Close()
                                 Case TypeOf F Is frmSelec
                                     Dim L = DirectCast(F, frmSelec).lvwTag0
                                     L.Items.Cast(Of ListViewItem).First(Function(x) x.Text = Pick).Selected = True
                                     DirectCast(F, frmSelec).TakeItem()
                                 Case TypeOf F Is frmWIQ1
                                     Dim W1 = DirectCast(F, frmWIQ1)
                                     For i As Integer = 0 To W1.lstCheck.Items.Count - 1
                                         W1.lstCheck.SetItemChecked(i, W1.lstCheck.Items(i).ToString.Contains("S1 "))
                                     Next
                                     W1.cmdAddAll.PerformClick()
                                     W1.grdEdit1.CurrentCell = W1.grdEdit1.Rows(0).Cells(5)
                                     W1.grdEdit1.Rows(0).Cells(5).Value = "5"
                                     W1.cmdOK.PerformClick()
                                 Case TypeOf F Is frmWIQ2
                                     Dim W2 = DirectCast(F, frmWIQ2)
                                     For i As Integer = 0 To W2.lstCheck.Items.Count - 1
                                         W2.lstCheck.SetItemChecked(i, True)
                                     Next
                                     W2.cmdAddAll.PerformClick()
                                     W2.cmdOK.PerformClick()
                                 Case TypeOf F Is frmWIQ3
                                     Dim W3 = DirectCast(F, frmWIQ3)
                                     W3.grdEdit1.CurrentCell = W3.grdEdit1.Rows(0).Cells(6)
                                     W3.grdEdit1.Rows(0).Cells(6).Value = (Val(W3.grdEdit1.Rows(0).Cells(3).Value) + Raise).ToString
                                     W3.cmdStart.PerformClick()
                                     Solved(W3)
                                     F.Close()
                                 Case Else
                                     F.Close()
                             End Select
                         End Sub
        G.mnuSolver21.PerformClick()
        Return Labels
    End Function

    ''' <summary>
    ''' Solver > what-if, as a rank-7 user of a licence that shows it: the open task's data base (an SQL Server source) and
    ''' variant are chosen, S1 made an input (MaxDif 5) and S2 an output; the tool reads the hour's values from the
    ''' source, solves the base case and the variant (S2 computed there), solves the what-if case with S1 raised (within
    ''' its MaxDif) and writes the comparison report.
    ''' </summary>
    <Fact>
    Public Sub WhatIf_SolvesBaseVariantAndWhatIfAndReports()
        Dim G As frmGUI = MakeWhatIfTask()
        Dim Grid1 As New List(Of String), Grid2 As New List(Of String)
        Dim Rows = Function(D As DataGridView) D.Rows.Cast(Of DataGridViewRow).Select(Function(R) CStr(R.Cells(1).Value) & "|" & CStr(R.Cells(3).Value) & "|" & CStr(R.Cells(6).Value))
        Dim Labels As String = RunWhatIf(G, 10, Sub(W3)
                                                    Grid1.AddRange(Rows(W3.grdEdit1)) : Grid2.AddRange(Rows(W3.grdEdit2))
                                                    W3.cmdExcel.PerformClick()
                                                End Sub)

        Assert.True(Not Dialogs.Texts.Any(Function(t) t.StartsWith("EXCEPTION") OrElse t.Contains("Error number")), String.Join(vbLf, Dialogs.Texts))
        Assert.True(Labels = "WIQDB  [WIQSRV]|1  [S2 computed]", Labels & "|" & String.Join(vbLf, Dialogs.Texts))
        ' base case from the hour's averages 100, 60, 35; the what-if case with the variant: S2 = S1 - S3
        ' S1 is raised by 10, but its MaxDif of 5 holds it to 103.33
        Assert.Contains(Dialogs.Texts, Function(t) t.Contains("Adjusted value:  103.33"))
        Assert.Equal({"S1|98.333|103.33"}, Grid1)
        Assert.Single(Grid2)
        Dim S2 As String() = Grid2(0).Split("|"c)
        Assert.Equal({"S2", "61.667"}, S2.Take(2))
        Assert.InRange(Val(S2(2)), 103.33 - 35 - 0.1, 103.33 - 35 + 0.1)
        Using P As New OfficeOpenXml.ExcelPackage(New FileInfo(Path.Combine(WorkDir, "USER", "PRINT.XLSX")))
            Dim Cells = P.Workbook.Worksheets("WIQ").Cells.Select(Function(c) CStr(c.Value)).ToList
            Assert.Contains("EDITED", Cells) : Assert.Contains("CHANGED", Cells)
            Assert.Contains("103.33", Cells) : Assert.Contains(S2(2), Cells)
        End Using
        Assert.Contains("[WIQ]" & vbLf & "DTB=WIQDB" & vbLf & "VARI=1", File.ReadAllText(WRK.Path & "WIQTASK.CFG").Replace(vbCr, ""))
    End Sub

    ''' <summary>
    ''' The what-if output is the variant's solve: with S2 unmeasured the variant gives S2 = S1 - S3 exactly, so S1 raised
    ''' by 2 (98.333 to 100.333, S3 measured 35) shows S2 65.333, the value solved, to five digits.
    ''' </summary>
    <Fact>
    Public Sub WhatIf_OutputIsTheVariantSolve()
        Dim G As frmGUI = MakeWhatIfTask()
        Dim Shown As String = "", Solved As Double
        RunWhatIf(G, 2, Sub(W3)
                            Shown = CStr(W3.grdEdit2.Rows(0).Cells(6).Value)
                            Solved = BDT.Strm.OutV(2)
                        End Sub)
        Assert.Equal(100 - 5 / 3 + 2 - 35, Solved, 9)
        Assert.Equal("65.333", Shown)
    End Sub
End Class

''' <summary>The time rules the what-if tool reads its base period by.</summary>
Public Class WiqRuleTests

    <Fact>
    Public Sub BasePeriodStartsAtTheBalanceStepBeforeTheTime()
        TestApp.Start()
        BDT.BalStep = 15
        Assert.Equal(#5/4/2024 11:15:00 AM#, RoundBegDate(#5/4/2024 11:28:40 AM#))
        BDT.BalStep = 1440
        Assert.Equal(#5/4/2024#, RoundBegDate(#5/4/2024 11:28:40 AM#))
        TestApp.Start()
    End Sub
End Class

''' <summary>
''' Answers the program's dialogs while a test drives it: a message box gets its Yes (else its first) button and its
''' text is kept; the topmost other modal form is handed once to OnForm through the message loop.
''' </summary>
Public Class DialogAnswerer
    Implements IDisposable
    Private ReadOnly Tick As New Timer With {.Interval = 100}
    Private ReadOnly Handled As New HashSet(Of Form)
    Public ReadOnly Texts As New List(Of String)
    Public OnForm As Action(Of Form)
    ''' <summary>The button a message box is answered with; the first one where it has none.</summary>
    Public Answer As String = "Yes"

    Public Sub New()
        AddHandler Tick.Tick, AddressOf OnTick
        Tick.Start()
    End Sub

    Private Sub OnTick(sender As Object, e As EventArgs)
        Dim Open = Application.OpenForms.Cast(Of Form).Where(Function(f) f.Visible).ToList
        Handled.RemoveWhere(Function(f) Not Open.Contains(f))
        Dim Box = Open.FirstOrDefault(Function(f) f.GetType.Name.Contains("MessageBox"))
        If Box IsNot Nothing Then
            Dim Field = Box.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            Texts.Add(Box.Text & ": " & If(Field Is Nothing, "", CStr(Field.GetValue(Box))))
            Dim Buttons = AllControls(Box).OfType(Of Button).ToList
            Dim B = If(Buttons.FirstOrDefault(Function(x) x.Text.Replace("&", "") = Answer), Buttons.FirstOrDefault())
            If B IsNot Nothing Then B.PerformClick() Else Box.Close()
        ElseIf OnForm IsNot Nothing Then
            Dim Top = Open.LastOrDefault(Function(f) f.Modal)
            If Top Is Nothing OrElse Handled.Contains(Top) Then Exit Sub
            ' a form is handed on only once shown: its Load may still be running (and pumping messages)
            If Not CBool(GetType(Form).GetField("shown_raised", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Top)) Then Exit Sub
            Handled.Add(Top)
            Top.BeginInvoke(New Action(Sub()
                                           Try
                                               OnForm(Top)
                                           Catch ex As Exception
                                               Texts.Add("EXCEPTION " & ex.ToString)
                                               Top.Close()
                                           End Try
                                       End Sub))
        End If
    End Sub

    Private Shared Iterator Function AllControls(c As Control) As IEnumerable(Of Control)
        For Each x As Control In c.Controls
            Yield x
            For Each y In AllControls(x) : Yield y : Next
        Next
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Tick.Stop() : Tick.Dispose()
    End Sub
End Class
