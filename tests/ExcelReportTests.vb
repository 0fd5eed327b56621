Imports System.IO
Imports System.Windows.Forms
Imports OfficeOpenXml

''' <summary>
''' Results, reports, review sheets and yields written to Excel workbooks (EPPlus), read back with
''' EPPlus, for the example task solved by the program.
''' </summary>
<Collection("Program state")>
Public Class ExcelReportTests

    ' A folder of its own for each test's task, history and user folders (other runs of
    ' these tests may go on at the same time), removed by Reset.
    Private Shared TaskDir As String

    ''' <summary>
    ''' The example task in a folder of its own, loaded by Task_Load and solved by RunBase; BDT then
    ''' holds the solved task as Solver > reports takes it (BDT_Hist). Messages go to the log.
    ''' </summary>
    Private Shared Sub SolveExample(Optional ByVal BalTime1 As String = "", Optional ByVal Prepare As Action = Nothing)
        TestApp.Start()
        TaskDir = Path.Combine(Path.GetTempPath(), "exceltask" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(TaskDir)
        File.Copy(Path.Combine(TestApp.AppDir.TrimEnd("\"c), "TASK", "EXAMPLE.BDT"), Path.Combine(TaskDir, "EXAMPLE.BDT"))
        WRK.Path = TaskDir & "\" : WRK.JustName = "EXAMPLE" : WRK.Ext = ".BDT"
        Assert.True(Task_Load())
        TSK.AutoMode = True
        If BalTime1 <> "" Then
            BDT.BalStep = 1440 : BDT.BalTime1 = BalTime1 : BDT.BalTime2 = GetBalTime2(BalTime1)
        End If
        If Prepare IsNot Nothing Then Prepare()
        BDT_Init = CloneObj(BDT)
        Assert.Equal(0, RunBase(0))
        BDT = CloneObj(BDT_Hist)
    End Sub

    ''' <summary>
    ''' A user folder of the tests (PRINT, REPORT, YIELD below it), as the login makes it.
    ''' </summary>
    Private Shared Sub UserFolders()
        USR.ID = "TESTER" : PathTo.User = Path.Combine(TaskDir, "USERS") & "\"
        DefSubdirsForUserDir()
    End Sub

    Private Shared Sub Reset()
        CloseHistory(True)
        Try
            Directory.Delete(TaskDir, True)
        Catch ex As IOException
        End Try
        TSK.AutoMode = False : TSK.AppVersion = 0
        USR.ID = "" : PathTo.User = TestApp.AppDir & "USER\" : PathTo.UserDir = "" : PathTo.UserPrint = "" : PathTo.UserReport = "" : PathTo.UserYield = ""
    End Sub

    ''' <summary>
    ''' The row of the sheet whose column 1 holds Id, below the title block.
    ''' </summary>
    Private Shared Function RowOf(ByVal Ws As ExcelWorksheet, ByVal Id As String, Optional ByVal Col As Integer = 1) As Integer
        For R As Integer = 1 To Ws.Dimension.End.Row
            If Ws.Cells(R, Col).Text = Id Then Return R
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Accepts each modal dialog that opens (an InputBox keeps its proposed text) until Finished.
    ''' A dialog is accepted a tick after it was first seen, once its texts are in place (an
    ''' InputBox accepted at once can give an empty answer). Answers are typed, in turn, into the
    ''' dialogs that have a text box.
    ''' </summary>
    Private Shared Sub AcceptDialogs(ByVal Finished As Func(Of Boolean), ByVal ParamArray Answers() As String)
        Dim T As New Timer() With {.Interval = 200}
        Dim Seen As New HashSet(Of Form)
        Dim Typed As New Queue(Of String)(Answers)
        AddHandler T.Tick, Sub()
                               For Each Frm As Form In Application.OpenForms.Cast(Of Form).ToList()
                                   If Not Frm.Modal OrElse Frm.AcceptButton Is Nothing Then Continue For
                                   If Not Seen.Contains(Frm) Then Seen.Add(Frm) : Continue For
                                   Dim Box As TextBox = Frm.Controls.OfType(Of TextBox).FirstOrDefault()
                                   If Box IsNot Nothing AndAlso Typed.Count > 0 Then Box.Text = Typed.Dequeue()
                                   Frm.AcceptButton.PerformClick()
                               Next
                               If Finished() Then T.Stop()
                           End Sub
        T.Start()
    End Sub

    ' The workbook the last export wrote.
    Private Shared Function Written() As FileInfo
        Return New FileInfo(Path.Combine(G_Exc.PathXLS, G_Exc.JustNameXLS & ".XLSX"))
    End Function

    <Fact>
    Public Sub ResultsToExcel_WritesTheReconciledFlows()
        SolveExample()
        Try
            Dim NoExcel As Boolean
            ResultsToExcel(Nothing, NoExcel)
            Assert.False(NoExcel)
            Using P As New ExcelPackage(Written())
                Dim Ws As ExcelWorksheet = P.Workbook.Worksheets("MF")
                For S As Integer = 1 To BDT.Strm.n
                    Dim R As Integer = RowOf(Ws, BDT.Strm.ID(S))
                    Assert.True(R > 7, BDT.Strm.ID(S))
                    Assert.Equal(BDT.Strm.InV(S), CDbl(Ws.Cells(R, 4).Value), 9)
                    Assert.Equal(BDT.Strm.OutV(S), CDbl(Ws.Cells(R, 6).Value), 9)
                    ' Numbers are numbers; the stream ID stays text.
                    Assert.IsType(Of Double)(Ws.Cells(R, 6).Value)
                    Assert.IsType(Of String)(Ws.Cells(R, 1).Value)
                Next
                ' The flows were reconciled: the feed S1 moved off its measurement.
                Assert.NotEqual(BDT.Strm.InV(1), BDT.Strm.OutV(1))
            End Using
        Finally
            Reset()
        End Try
    End Sub

    ''' <summary>
    ''' The reaction sheet's export tag of reaction R1 at node N2 (the second node, the only
    ''' reaction node) names R1 at N2, as the export to target TRG1 does.
    ''' </summary>
    <Fact>
    Public Sub ReactionRow_HasTheExportTagOfItsNodeAndReaction()
        SolverTask.Build(True)
        BDT.RNode.n = 1 : BDT.Reac.n = 1 : RedimPresRNodes(1, 1) : RedimPresReactions(1, 1)
        BDT.Reac.ID(1) = "R1" : BDT.RNode.Node(1) = 2 : BDT.RNode.NR(1) = 1 : BDT.RNode.Reac(1, 1) = 1
        TRG.n = 1 : TRG.ID = {"", "TRG1"} : TRG.Re = {"", "RE"} : TRG.Delim = {"", "."} : TRG.PREF = {0, 0}
        TRG.CALC = {"", "R"} : TRG.DELIM2 = {"", "_"} : TRG.PREF2 = {0, 0}
        BDT.ExpTarget = "TRG1"
        Dim Ex As New TypeEX With {.Nm = {"", "N2"}}
        ResultsToExcel3(VarTP.Re, 1, Ex)
        Assert.Contains("R_RE.R1<N2>", Ex.ArrM(0, 9))
    End Sub

    ''' <summary>A report equation R1 (Used 3) on S3's flow, which gives the task its report template.</summary>
    Private Shared Sub AddReportEquation()
        BDT.UDE.n = 1 : BDT.UDE.ID = {"", "R1"} : BDT.UDE.Desc = {"", ""}
        BDT.UDE.Body = {"", "[MF<S3>]"} : BDT.UDE.Used = {0, 3}
    End Sub

    ''' <summary>
    ''' A task with a report equation (Used 3) gets its template when it is solved; the automatic
    ''' report of Solver > reports fills it for the balance day.
    ''' </summary>
    <Fact>
    Public Sub AutomaticReport_FillsTheTaskTemplate()
        SolveExample("14.12.2026", AddressOf AddReportEquation)
        Try
            Dim Tmpt As String = WRK.Path & WRK.JustName & "~TMPT.XLSX"
            Assert.True(File.Exists(Tmpt))
            Using P As New ExcelPackage(New FileInfo(Tmpt))
                P.Workbook.Worksheets("REPORT").Cells("A5").Value = "#D:DPC#"
                P.Workbook.Worksheets("REPORT").Cells("A6").Value = "#U:[MF<S3>]#"
                P.Workbook.Worksheets("REPORT").Cells("A7").Value = "#D:DPL#"
                P.Save()
            End Using
            TestApp.MainWindow().SolverReport_Click(4)
            Using P As New ExcelPackage(New FileInfo(WRK.Path & WRK.JustName & ".XLSX"))
                Dim Ws As ExcelWorksheet = P.Workbook.Worksheets("REPORT")
                Assert.Equal(GetAppCapt(True), Ws.Cells("A1").Text)
                ' The template's balance type reference in B3 gets the balance interval.
                Assert.Equal(GetBalInterval2(BDT.BalTime2), Ws.Cells("B3").Text)
                Assert.Equal(GetAppDate(CDate("2026-12-14")), Ws.Cells("A5").Text)
                Assert.Equal(BDT.Strm.OutV(3), CDbl(Ws.Cells("A6").Value), 4)
                ' The period's length in days is written as a number.
                Assert.Equal(1.0, Ws.Cells("A7").Value)
            End Using
        Finally
            Reset()
        End Try
    End Sub

    ''' <summary>
    ''' Results to Excel and HTML, then the automatic report, shown without an Excel viewer: the
    ''' report's HTML and PDF are written beside its workbook, and PRINT.HTML keeps the results.
    ''' </summary>
    <Fact>
    Public Sub ShownReport_IsConvertedBesideItsWorkbook()
        SolveExample("14.12.2026", AddressOf AddReportEquation)
        Try
            UserFolders()
            TestApp.MainWindow().SolverReport_Click(0)
            Dim PrintHtml As String = Path.Combine(G_Exc.PathXLS, G_Exc.JustNameXLS & ".HTML")
            Dim Results As String = File.ReadAllText(PrintHtml)
            TestApp.MainWindow().SolverReport_Click(4)
            Assert.Equal(Results, File.ReadAllText(PrintHtml))
            Assert.Contains("REPORT", File.ReadAllText(WRK.Path & WRK.JustName & ".HTML"))
            Assert.True(File.Exists(WRK.Path & WRK.JustName & ".PDF"))
        Finally
            Reset()
        End Try
    End Sub

    ''' <summary>
    ''' Solver > Reports > Report template: the task's template, which nothing holds open, is
    ''' shown as any workbook is without an Excel viewer, as HTML beside it.
    ''' </summary>
    <Fact>
    Public Sub ReportTemplate_IsShown()
        SolveExample("14.12.2026", AddressOf AddReportEquation)
        Try
            TestApp.MainWindow().SolverReport_Click(3)
            Assert.Contains("REPORT", File.ReadAllText(WRK.Path & WRK.JustName & "~TMPT.HTML"))
        Finally
            Reset()
        End Try
    End Sub

    ''' <summary>
    ''' Property estimation and sensitivity of the computed S3, to Excel (RunProp and RunSen offer
    ''' it after the report): each sheet's title names the variable.
    ''' </summary>
    <Fact>
    Public Sub AnalysisSheets_NameTheirVariable()
        Assert.Equal(0, SolverTask.Solve(True))
        BDT = CloneObj(BDT_Anal)
        TSK.DLLMode = True
        Try
            For Each Run In {Tuple.Create(1043, "PRP"), Tuple.Create(1064, "SEN")}
                If Run.Item2 = "PRP" Then AnalProp(RF.PRP, 1, "S3") : PropExcel() Else AnalSen(RF.SEN, 1, "S3") : SenExcel()
                Using P As New ExcelPackage(Written())
                    Dim Cells = P.Workbook.Worksheets(Run.Item2).Cells.Select(Function(c) c.Text)
                    Assert.Contains(UCase(Msg(Run.Item1, -1)) & ": S3", Cells)
                End Using
            Next
        Finally
            TSK.DLLMode = False
        End Try
    End Sub

    ''' <summary>
    ''' Behind the edition check, as the administrator: Program > Administration > Data sources, a
    ''' path typed key by key into the file box of the Excel and Text tabs.
    ''' </summary>
    <Fact>
    Public Sub SourceFileBox_TakesATypedPath()
        ImportData.Start()
        Dim Typed As New List(Of String)
        Dim T As New Timer() With {.Interval = 200}
        AddHandler T.Tick, Sub()
                               Dim F As frmSrc = Application.OpenForms.OfType(Of frmSrc).FirstOrDefault()
                               If F Is Nothing Then Exit Sub
                               T.Stop()
                               Try
                                   For Each Tab As String In {"XLS", "TXT"}
                                       F.tabSource.SelectedTab = F.tabSource.TabPages(Tab)
                                       Dim Text As String = ""
                                       For Each Key As Char In "C:\DATA\PLANT.XLSX"
                                           Dim E As New KeyPressEventArgs(Key)
                                           GetType(Control).GetMethod("OnKeyPress", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(F.txtGrid1, {E})
                                           Text &= E.KeyChar
                                       Next
                                       Typed.Add(Text)
                                   Next
                               Finally
                                   F.Close()
                               End Try
                           End Sub
        Dim G As frmGUI = TestApp.MainWindow()
        Try
            USR.ID = "ADMIN"
            G.SetAllMenus()
            Assert.True(G.mnuProgramAdmin8.Enabled)
            T.Start()
            G.mnuProgramAdmin8.PerformClick()
            Assert.Equal({"C:\DATA\PLANT.XLSX", "C:\DATA\PLANT.XLSX"}, Typed)
        Finally
            T.Stop()
            USR.ID = ""
            G.SetAllMenus()
            ImportData.Finish()
        End Try
    End Sub

    ''' <summary>
    ''' Behind the edition check: Task > Import > Import settings. The source and the tag picked in
    ''' the selector for a stream without an import reference are kept, with the task's unit, when
    ''' its unit cell is left blank: after OK the stream imports the average of its tag. Another
    ''' stream's unit cell, after the flow basis choice ("&lt;...&gt;", mass), lists the task's mass
    ''' flow units.
    ''' </summary>
    <Fact>
    Public Sub ImportSettings_KeepAPickedSourceAndTag()
        ImportData.Start()
        Try
            Dim Db As String = Path.Combine(ImportData.WorkDir, "PLANT.ACCDB")
            MakeNarrowDb(Db)
            DefineSource("MDB", "ACC1", Db, Boxes:=NarrowBoxes()).Close()
            MakeTask("ACC1")
            BDT.Strm.ImpRef(3) = "" : BDT.Strm.Desc = {"", "", "", ""}
            PAR.TabIdx = 0 : PAR.VarTP = "S" : PAR.VarIdx = 0
            Dim F As New frmImp
            F.Show()
            Application.DoEvents()
            ' What each selector that opens is given: the item picked, or "" to read it and close.
            Dim Picks As New Queue(Of String)({"ACC1", Tags(2), "<...>", Nothing, ""})
            Dim Listed As New List(Of String)
            Dim T As New Timer() With {.Interval = 100}
            AddHandler T.Tick, Sub()
                                   Dim Sel As frmSelec = Application.OpenForms.OfType(Of frmSelec).FirstOrDefault()
                                   If Sel Is Nothing OrElse Not Sel.Visible Then Exit Sub
                                   Dim Pick As String = Picks.Dequeue()
                                   Listed.Clear()
                                   For Each It As ListViewItem In Sel.lvwTag0.Items
                                       Listed.Add(It.Text)
                                       If Pick IsNot Nothing Then It.Selected = (It.Text = Pick)
                                   Next
                                   If Pick = "" AndAlso Pick IsNot Nothing Then Sel.Close() Else Sel.TakeItem()
                               End Sub
            T.Start()
            For Each Cell In {(4, 2), (5, 2), (6, 1)}
                GetType(DataGridView).GetMethod("OnCellClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(F.grdImp, {New DataGridViewCellEventArgs(Cell.Item1, Cell.Item2)})
            Next
            T.Stop()
            Assert.Contains(BDT.U.Flow, Listed)
            F.cmdOK.PerformClick()
            F.Close()
            Dim SrcID As String = "", Tag As String = "", Unit As String = ""
            IMP_Unpack(BDT.Strm.ImpRef(3), "", SrcID, Tag, Unit, "", "", "")
            Assert.Equal(("ACC1", Tags(2), BDT.U.Flow), (SrcID, Tag, Unit))
            Assert.True(ImportTask(""))
            Assert.Equal(Average(2), BDT.Strm.InV(3), 6)
        Finally
            ImportData.Finish()
        End Try
    End Sub

    <Fact>
    Public Sub ReviewSheets_ShowTheTaskNumbers()
        SolveExample()
        Try
            ' Flowsheet review: one row per node and stream.
            BrowseExcel(Nothing, 2)
            Using P As New ExcelPackage(Written())
                Dim Ws As ExcelWorksheet = P.Workbook.Worksheets(Msg(100, 0))
                Dim R As Integer = RowOf(Ws, "S1", 8)
                Assert.Equal("N1", Ws.Cells(R, 1).Text)
                Assert.Equal(BDT.Strm.InV(1), CDbl(Ws.Cells(R, 13).Value), 9)
                Assert.Equal(BDT.Strm.OutV(1), CDbl(Ws.Cells(R, 14).Value), 9)
            End Using
            ' Standards: the measured values of every stream.
            StandardsToExcel(Nothing)
            Using P As New ExcelPackage(Written())
                Dim Ws As ExcelWorksheet = P.Workbook.Worksheets(Msg(877, 0))
                Assert.Equal(BDT.Strm.InV(6), CDbl(Ws.Cells(RowOf(Ws, "S6"), 4).Value), 9)
            End Using
            ' Compare with another task (chosen in the file dialog: the task itself): the IDs of
            ' both tasks side by side.
            Dim Done As Boolean
            AcceptDialogs(Function() Done)
            BrowseExcel(TestApp.MainWindow(), 3)
            Done = True
            Using P As New ExcelPackage(Written())
                Dim Ws As ExcelWorksheet = P.Workbook.Worksheets(Msg(746, 0).Replace("&", ""))
                Assert.Equal("S5", Ws.Cells(RowOf(Ws, "S5"), 3).Text)
            End Using
            ' Node imbalances of the measured flows: N1 takes S1 and S2 and gives S3.
            ImbalsToExcel(Nothing)
            Using P As New ExcelPackage(Written())
                Dim Ws As ExcelWorksheet = P.Workbook.Worksheets(1)
                Dim Imb As Double = BDT.Strm.InV(3) - BDT.Strm.InV(1) - BDT.Strm.InV(2)
                Assert.Equal(Imb, CDbl(Ws.Cells(RowOf(Ws, "N1"), 2).Value), 9)
            End Using
            ' Preprocessing (confirmed): S2 given by an equation, its value before and after; the
            ' headers of number columns stay text.
            Dim In2 As Double = BDT.Strm.InV(2)
            BDT.UDE.n = 1 : BDT.UDE.ID = {"", "P1"} : BDT.UDE.Desc = {"", ""} : BDT.UDE.Body = {"", "7.5"} : BDT.UDE.Used = {0, 0}
            BDT.PrepS(2).UDE = 1
            Done = False
            AcceptDialogs(Function() Done)
            PreprocToExcel(Nothing)
            Done = True
            Using P As New ExcelPackage(Written())
                Dim Ws As ExcelWorksheet = P.Workbook.Worksheets(1)
                Dim R As Integer = RowOf(Ws, "S2", 2)
                Assert.Equal(In2, CDbl(Ws.Cells(R, 5).Value), 9)
                Assert.Equal(7.5, CDbl(Ws.Cells(R, 9).Value), 9)
                Assert.StartsWith("PRE-", Ws.Cells(R - 1, 9).Text)
            End Using
        Finally
            Reset()
        End Try
    End Sub

    <Fact>
    Public Sub BalanceDialog_ShowsTheNodeBalance()
        SolveExample()
        Dim F As New frmBal()
        Try
            PAR.TabIdx = 2 : PAR.VarIdx = 1 : BAL.Solved = True
            F.Show()
            Application.DoEvents()
            Assert.Equal("N1", F.lblName1.Text)
            Assert.Equal("S1", F.grdIn.Rows(0).Cells(0).FormattedValue)
            Assert.Equal("S2", F.grdIn.Rows(1).Cells(0).FormattedValue)
            Assert.Equal("S3", F.grdOut.Rows(0).Cells(0).FormattedValue)
            Assert.Equal(BDT.Strm.OutV(1), CDbl(F.grdIn.Rows(0).Cells(1).Value), 1)
            Assert.Equal(BDT.Strm.OutV(3), CDbl(F.grdOut.Rows(0).Cells(1).Value), 1)
        Finally
            F.Close()
            Reset()
        End Try
    End Sub

    ' System > Data > Balance, reconciled values, on the reconciled example: the plant's inlets
    ' and outlets are the same 15.06 kg/s; the totals are the flows' sums, not the sums of the
    ' rounded rows (7.40 + 7.67, 10.0 + 5.02), and the error is zero.
    <Fact>
    Public Sub EnvironmentBalance_OfTheReconciledExampleIsZero()
        SolveExample()
        Dim Rows As New List(Of String)
        ' Read when the dialog waits for the user, as EnvironmentTotals does.
        Dim Read As EventHandler = Nothing
        Read = Sub()
                   Dim F As frmBal = Application.OpenForms.OfType(Of frmBal).FirstOrDefault()
                   If F Is Nothing Then Exit Sub
                   RemoveHandler Application.Idle, Read
                   F.optData1.Checked = True
                   For Each G As DataGridView In {F.grdIn, F.grdOut, F.grdSum}
                       Rows.Add(String.Join(" ", G.Rows.Cast(Of DataGridViewRow).Select(Function(R) R.Cells(1).FormattedValue)))
                   Next
                   F.Close()
               End Sub
        Try
            AddHandler Application.Idle, Read
            TestApp.MainWindow().mnuSystemData7.PerformClick()
            Assert.Equal({"7.40 7.67 15.1", "10.0 5.02 15.1", "0"}, Rows)
        Finally
            RemoveHandler Application.Idle, Read
            Reset()
        End Try
    End Sub

    ''' <summary>
    ''' System > Data > Balance of the solved example, reconciled values, components or elements
    ''' (Choose picks the option): the totals rows of the inlets and the outlets and the error
    ''' row, each as its cells' texts.
    ''' </summary>
    Private Shared Function EnvironmentTotals(ByVal Choose As Func(Of frmBal, RadioButton)) As List(Of String)
        Dim Rows As New List(Of String)
        ' Read when the dialog waits for the user (Idle): a timer could tick inside its Load,
        ' which pumps messages (EnviBal's DoEvents) before it has laid out the grids.
        Dim Read As EventHandler = Nothing
        Read = Sub()
                   Dim F As frmBal = Application.OpenForms.OfType(Of frmBal).FirstOrDefault()
                   If F Is Nothing Then Exit Sub
                   RemoveHandler Application.Idle, Read
                   Try
                       F.optData1.Checked = True
                       Choose(F).Checked = True
                       For Each G As DataGridView In {F.grdIn, F.grdOut, F.grdSum}
                           Dim R As DataGridViewRow = G.Rows(If(G Is F.grdSum, 0, G.Rows.Count - 1))
                           Rows.Add(String.Join(" ", R.Cells.Cast(Of DataGridViewCell).Skip(1).Select(Function(C) C.FormattedValue)))
                       Next
                   Finally
                       F.Close()
                   End Try
               End Sub
        Try
            AddHandler Application.Idle, Read
            TestApp.MainWindow().mnuSystemData7.PerformClick()
            Return Rows
        Finally
            RemoveHandler Application.Idle, Read
            Reset()
        End Try
    End Function

    ' The same per component, the example solved with component balancing (the solver's
    ' default for two components) and without heat balance: the plant takes in as much water
    ' and ethanol as it gives out (8.25 and 6.81 kg/s), and the error row is zero.
    <Fact>
    Public Sub EnvironmentComponentBalance_OfTheReconciledExampleIsZero()
        SolveExample(Prepare:=Sub()
                                  SLV.BilSlo = 1 : SLV.BilTep = 0
                              End Sub)
        Assert.Equal({"15.1 8.25 6.81", "15.1 8.25 6.81", "0 0 0"}, EnvironmentTotals(Function(F) F.optBalance1))
    End Sub

    ' The same per element (H, C, O), the example's components linked to the chemical database
    ' (water, ethanol) in its task file.
    <Fact>
    Public Sub EnvironmentElementBalance_OfTheReconciledExampleIsZero()
        SolveExample(Prepare:=Sub()
                                  Dim Task As String = Path.Combine(TaskDir, "EXAMPLE.BDT")
                                  File.WriteAllText(Task, File.ReadAllText(Task).Replace("""Water"","""",", """Water"",""Water"",").Replace("""Ethanol"","""",", """Ethanol"",""Ethanol"","))
                                  Assert.True(Task_Load())
                                  SLV.BilSlo = 1 : SLV.BilTep = 0
                              End Sub)
        Assert.Equal({"15.1 1.82 3.55 9.69", "15.1 1.82 3.55 9.69", "0 0 0 0"}, EnvironmentTotals(Function(F) F.optBalance2))
    End Sub

    ''' <summary>
    ''' Behind the edition check: a template group made on tab 2 (its name and its sheet's typed),
    ''' its references written into the sheet, then the group produced on tab 0 for a day: the
    ''' report goes to the report folder under the group's name with the closing date's code.
    ''' Deleted on tab 2, the group's template file is removed.
    ''' </summary>
    <Fact>
    Public Sub ReportManager_MakesAndProducesAGroup()
        SolveExample()
        Dim F As frmRep2 = Nothing
        Try
            TSK.AppVersion = 3
            UserFolders()
            G_PathToXltAct = PathTo.UserDir
            PAR.TabIdx = 2 : PAR.wMode = 0
            F = New frmRep2()
            F.Show()
            Application.DoEvents()
            Dim Done As Boolean
            AcceptDialogs(Function() Done, "Daily", "FLOWS")
            F.cmdNew.PerformClick()
            Done = True
            Assert.Equal("DAILY~TMPT", F.lstBooks2.Items(0).ToString)
            Assert.Equal("FLOWS", F.lstSheets2.Items(0).ToString)
            F.Close()
            Dim Tmpt As String = PathTo.UserDir & "DAILY~TMPT.XLSX"
            Using P As New ExcelPackage(New FileInfo(Tmpt))
                P.Workbook.Worksheets("FLOWS").Cells("A1").Value = "#D:DPC#"
                P.Workbook.Worksheets("FLOWS").Cells("A2").Value = "#U:[MF<S1>]#"
                P.Save()
            End Using
            PAR.TabIdx = 0 : PAR.wMode = 0
            F = New frmRep2()
            F.Show()
            Application.DoEvents()
            Assert.Equal("DAILY~TMPT", F.lstBooks0.Items(0).ToString)
            F.lstBooks0.SetSelected(0, True)
            F.ListSheets(0)
            Assert.Equal("FLOWS", F.lstSheets0.Items(0).ToString)
            F.lblOpening20.Text = "14.12.2026 00:00"
            F.lblClosing20.Text = "14.12.2026 23:00"
            F.CreateReports()
            Using P As New ExcelPackage(New FileInfo(PathTo.UserReport & "DAILY261214.XLSX"))
                Dim Ws As ExcelWorksheet = P.Workbook.Worksheets("FLOWS")
                Assert.Equal(GetAppDate(CDate("2026-12-14")), Ws.Cells("A1").Text)
                Assert.Equal(BDT_Hist.Strm.OutV(1), CDbl(Ws.Cells("A2").Value), 4)
            End Using
            ' Back on tab 2 the group is clicked and deleted (OK to the question): its template goes.
            F.Close()
            PAR.TabIdx = 2
            F = New frmRep2()
            F.Show()
            Application.DoEvents()
            F.lstBooks2.SetSelected(0, True)
            GetType(Control).GetMethod("OnMouseUp", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(F.lstBooks2, {New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)})
            Using Boxes As New DialogAnswerer() With {.Answer = "OK"}
                F.cmdDelete.PerformClick()
            End Using
            Assert.False(File.Exists(Tmpt))
            Assert.Equal(0, F.lstBooks2.Items.Count)
        Finally
            If F IsNot Nothing Then F.Close()
            Reset()
        End Try
    End Sub

    ''' <summary>
    ''' The export-tag editor on node N1: a tag typed for S2 is kept by OK (a unit left blank becomes
    ''' the task's unit) and shown on the editor's sheet. The editor refuses an unmeasured
    ''' composition without an estimate, so S3's composition gets one.
    ''' </summary>
    <Fact>
    Public Sub ExportTagEditor_KeepsATag()
        SolveExample()
        Dim F As frmExp = Nothing
        Try
            UserFolders()
            TSK.AppVersion = 3
            For C As Integer = 1 To BDT.C.n : BDT.C.InV(3, C) = 50 : Next
            PAR.TabIdx = 2 : PAR.VarIdx = 1 : PAR.VarTP = "S"
            F = New frmExp()
            F.Show()
            Application.DoEvents()
            Dim Row As DataGridViewRow = F.grdImp.Rows.Cast(Of DataGridViewRow).First(Function(R) CStr(R.Cells(0).Value) = "S2")
            Row.Cells(5).Value = "FI102"
            F.cmdExcel.PerformClick()
            Using P As New ExcelPackage(Written())
                Dim Ws As ExcelWorksheet = P.Workbook.Worksheets("S")
                Dim R As Integer = RowOf(Ws, "S2")
                Assert.Equal("FI102", Ws.Cells(R, 12).Text)
                Assert.Equal(BDT.U.Flow, Ws.Cells(R, 13).Text)
            End Using
            F.cmdOK.PerformClick()
            Assert.Equal(DialogResult.OK, F.DialogResult)
            Assert.Equal("FI102[" & BDT.U.Flow & "]", BDT.Strm.ExpTag(2))
        Finally
            If F IsNot Nothing Then F.Close()
            Reset()
        End Try
    End Sub

    ''' <summary>
    ''' Behind the edition check: results stored in the history for a day, a yield of node N1, and
    ''' the yield report of that day made in the yields window (its file name proposed in the
    ''' InputBox).
    ''' </summary>
    <Fact>
    Public Sub YieldReport_IsMadeFromHistory()
        SolveExample("14.12.2026")
        Dim F As frmYld = Nothing
        Try
            TSK.AppVersion = 3
            Assert.True(IsHistRecSaved(Nothing, False))
            BDT.Yield.n = 1 : UpdateArrays()
            BDT.Yield.ID(1) = "Y1"
            Dim MembPos As Integer
            AddYieldMember(1, "N", "1", "", MembPos)
            UserFolders()
            PAR.TabIdx = 0
            F = New frmYld()
            F.Show()
            Application.DoEvents()
            F.lstBooks0.SetSelected(0, True)
            F.ListSheets(0)
            Assert.Equal("N1", F.lstSheets0.Items(0).ToString)
            F.lblOpening20.Text = "14.12.2026 00:00"
            F.lblClosing20.Text = "14.12.2026 23:00"
            Dim Done As Boolean
            AcceptDialogs(Function() Done)
            F.CreateReports()
            Done = True
            Using P As New ExcelPackage(New FileInfo(PathTo.UserYield & "YIELDS1261214.XLSX"))
                Dim Ws As ExcelWorksheet = P.Workbook.Worksheets("Y1")
                ' The daily flow of the feed S1 from the history (KG/DAY).
                Assert.Equal(BDT_Hist.Strm.OutV(1) * 86400, CDbl(Ws.Cells(RowOf(Ws, "S1", 2), 3).Value), 0)
            End Using
        Finally
            If F IsNot Nothing Then F.Close()
            Reset()
        End Try
    End Sub

    ''' <summary>
    ''' Behind the edition check: the production info of node N1 stored in the history for the
    ''' balance time, read back by the dialog and written to a sheet.
    ''' </summary>
    <Fact>
    Public Sub NodeInfo_IsKeptInHistory()
        SolveExample("14.12.2026")
        Dim F As frmProd = Nothing
        Try
            TSK.AppVersion = 3
            Assert.True(IsHistRecSaved(Nothing, False))
            PAR.VarIdx = 1
            F = New frmProd()
            F.Show() : Application.DoEvents()
            F.Option11.Checked = True
            F.Text110.Text = "12.5" : F.Text115.Text = "note"
            F.cmdOK.PerformClick()
            F.Close()
            F = New frmProd()
            F.Show() : Application.DoEvents()
            Assert.True(F.Option11.Checked)
            Assert.Equal("12.5", F.Text110.Text)
            Assert.Equal("note", F.Text115.Text)
            UserFolders()
            F.cmdExcel.PerformClick()
            Using P As New ExcelPackage(Written())
                Dim Ws As ExcelWorksheet = P.Workbook.Worksheets("NODE")
                Assert.Equal("12.5", Ws.Cells(RowOf(Ws, F.Label110.Text), 2).Text)
            End Using
        Finally
            If F IsNot Nothing Then F.Close()
            Reset()
        End Try
    End Sub

End Class
