Imports System.IO

''' <summary>Data sources of each type: defined in the source screen, checked, their tags listed, values imported.</summary>
Public Class ImportTests
    Implements IDisposable

    Public Sub New()
        ImportData.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ImportData.Finish()
    End Sub

    ''' <summary>The source just defined: checked by the screen, its tags listed, and the task imported from it.</summary>
    Private Sub CheckListImport(ByVal frm As frmSrc, ByVal ID As String)
        Dim Log0 As Integer = LogText().Length
        frm.cmdCheck.PerformClick()
        frm.Close()
        Assert.Contains(Msg(1399, -1), LogText().Substring(Log0))
        ReadSources("", "")
        Dim Idx As Integer = GetSourceIdx(ID)
        Assert.True(Idx > 0, "sources " & src.n & " " & String.Join(",", If(src.ID, New String() {})) & " " & LogText())
        ReDim ImpTag(src.n)
        LoadTagList(Idx)
        Dim Listed As New List(Of String)
        For r As Integer = 0 To UBound(ImpTag(Idx).XTAG, 1)
            Listed.Add(ImpTag(Idx).XTAG(r, 0))
        Next r
        For Each t In Tags
            Assert.Contains(t, Listed)
        Next
        MakeTask(ID)
        Dim Mess As String = ""
        ' An Excel import shows the time it took in a message box.
        Using Boxes As New DialogAnswerer()
            Assert.True(ImportTask(Mess), BDT.Strm.ImpRef(1) & " " & BDT.T.ImpRef(1) & " " & Mess & LogText())
        End Using
        AssertImported()
    End Sub

    <Fact>
    Public Sub AccessSource()
        Dim f As String = Path.Combine(WorkDir, "PLANT.ACCDB")
        MakeNarrowDb(f)
        CheckListImport(DefineSource("MDB", "ACC1", f, Boxes:=NarrowBoxes()), "ACC1")
    End Sub

    <Fact>
    Public Sub ExcelSource()
        Dim f As String = Path.Combine(WorkDir, "PLANT.XLSX")
        MakeNarrowWorkbook(f)
        CheckListImport(DefineSource("XLS", "XLS1", f, Boxes:=NarrowBoxes()), "XLS1")
    End Sub
    ''' <summary>A tag cell written in two formats (one shared string of two text runs) counts as one string, its whole text.</summary>
    <Fact>
    Public Sub ExcelSourceWithFormattedTagCell()
        Dim f As String = Path.Combine(WorkDir, "PLANT.XLSX")
        MakeNarrowWorkbook(f)
        Using p As New OfficeOpenXml.ExcelPackage(New FileInfo(f))
            Dim c = p.Workbook.Worksheets("VTAB").Cells(2, 2)
            c.RichText.Clear()
            c.RichText.Add("FI-").Bold = True
            c.RichText.Add("S1")
            p.Save()
        End Using
        ' a failed check asks whether to go on: answered, so that the test ends
        Using Boxes As New DialogAnswerer()
            CheckListImport(DefineSource("XLS", "XLS1", f, Boxes:=NarrowBoxes()), "XLS1")
        End Using
    End Sub
    <Fact>
    Public Sub TextSource()
        MakeNarrowText(Path.Combine(WorkDir, "TXT", "PLANT.CSV"))
        Dim Boxes = NarrowBoxes()
        Boxes(10) = "PLANT"
        CheckListImport(DefineSource("TXT", "TXT1", WorkDir & "\TXT\", Boxes:=Boxes), "TXT1")
    End Sub
    <Fact>
    Public Sub OpcHdaSource()
        MakeHistorian("HDA.PLANT")
        CheckListImport(DefineSource("OPC", "OPC1", "localhost", Srv:="HDA.PLANT"), "OPC1")
    End Sub
    <Fact>
    Public Sub PiSource()
        MakeHistorian("PISRV")
        Dim Boxes As New Dictionary(Of Integer, String) From {{10, "PI"}, {11, "TAG"}, {12, "TIME"}, {13, "VALUE"}}
        Dim frm = DefineSource("PIS", "PI1", "", Srv:="PISRV", Boxes:=Boxes)
        ' only the second box is the server; the first is the machine, which LIMS alone uses
        Assert.Equal({"Machine", "Server"}, {frm.lblGrid1.Text, frm.lblGrid3.Text})
        CheckListImport(frm, "PI1")
    End Sub

    <Fact>
    Public Sub PhdSource()
        MakeHistorian("PHDHOST")
        CheckListImport(DefineSource("PHD", "PHD1", "", Srv:="PHDHOST"), "PHD1")
    End Sub
    <Fact>
    Public Sub SqlServerSource()
        MakeNarrowDb(Path.Combine(StandIns.ServerStandIn.DataFolder, "SQLSRV.DB"))
        Dim frm = DefineSource("SQL", "SQL1", "PLANT", "reader", "SQLSRV", "secret", NarrowBoxes())
        ' the server goes into the box headed "Server", the database into the one headed "Database"
        Assert.Equal({"Database", "Server"}, {frm.lblGrid1.Text, frm.lblGrid3.Text})
        CheckListImport(frm, "SQL1")
    End Sub
    ''' <summary>
    ''' Hours imported one after another from one source, each way round: each takes its own readings, not the other
    ''' hour's kept from before. An Excel source with the time stamp "End" (2) reads the hour that starts at
    ''' the time asked for, readings at its end included: 09:30 and 10:00, then 10:30.
    ''' </summary>
    <Theory>
    <InlineData("SQL", 0, 0, 100, 110)>
    <InlineData("XLS", 2, -1, 105, 112)>
    Public Sub SourceImportsEachHourAnew(VarTP As String, Stamp As Integer, Shift As Integer, First As Double, Second As Double)
        Dim f As String = Path.Combine(WorkDir, "PLANT2.XLSX")
        If VarTP = "SQL" Then
            MakeNarrowDb(Path.Combine(StandIns.ServerStandIn.DataFolder, "SQLSRV.DB"), Hours:=2)
            DefineSource(VarTP, "SRC1", "PLANT", "reader", "SQLSRV", "secret", NarrowBoxes(), Stamp:=Stamp).Close()
        Else
            MakeNarrowWorkbook(f, Hours:=2)
            DefineSource(VarTP, "SRC1", f, Boxes:=NarrowBoxes(), Stamp:=Stamp).Close()
        End If
        MakeTask("SRC1")
        Dim Mess As String = ""
        Using Boxes As New DialogAnswerer()
            For Each h In {0, 1, 0}
                Assert.True(ImportTask(Mess, h + Shift), Mess & LogText())
                Assert.Equal(If(h = 0, First, Second), BDT.Strm.InV(1), 6)
            Next
        End Using
    End Sub
    ''' <summary>The IN server's layout is the one the source screen proposes (MVALUES, TAGNAME, DATUM, CASKONV, MUNITS).</summary>
    <Fact>
    Public Sub InServerSource()
        MakeNarrowDb(Path.Combine(StandIns.ServerStandIn.DataFolder, "INSQL.DB"), {"MVALUES", "DATUM", "TAGNAME", "CASKONV", "MUNITS", "TAGNAME", "TPCOD"}, "STSREF")
        CheckListImport(DefineSource("INS", "INS1", "Runtime", "reader", "INSQL", "secret"), "INS1")
    End Sub
    ''' <summary>Oracle: the connection is "host/service", the server box is the owner of the tables.</summary>
    <Fact>
    Public Sub OracleSource()
        MakeNarrowDb(Path.Combine(StandIns.ServerStandIn.DataFolder, "ORAHOST.DB"))
        CheckListImport(DefineSource("ORA", "ORA1", "orahost/PLANT", "reader", "OWNER", "secret", NarrowBoxes()), "ORA1")
    End Sub
    ''' <summary>MySQL: the database named in the connection box holds the tables.</summary>
    <Fact>
    Public Sub MySqlSource()
        MakeNarrowDb(Path.Combine(StandIns.ServerStandIn.DataFolder, "PLANTDB.DB"))
        CheckListImport(DefineSource("MSQL", "MYS1", "PLANTDB", "reader", "myhost", "secret", NarrowBoxes()), "MYS1")
    End Sub
    <Fact>
    Public Sub DbaseSource()
        MakeNarrowDbf(Path.Combine(WorkDir, "DBF"))
        CheckListImport(DefineSource("DBF", "DBF1", WorkDir & "\DBF\", Boxes:=NarrowBoxes()), "DBF1")
    End Sub
    <Fact>
    Public Sub IP21Source()
        MakeHistoryDb(Path.Combine(StandIns.ServerStandIn.DataFolder, "IP21HOST.DB"))
        CheckListImport(DefineSource("IP21", "IP1", "", Srv:="IP21HOST", Psw:="secret"), "IP1")
    End Sub
    <Fact>
    Public Sub OvationSource()
        MakeHistoryDb(Path.Combine(StandIns.ServerStandIn.DataFolder, "OPHDS.DB"))
        CheckListImport(DefineSource("OPH", "OPH1", "OPHDS", "reader", "plant", "secret"), "OPH1")
    End Sub

    ''' <summary>The check of a source whose server does not answer (no data file for it) fails and says why; no tag is listed.</summary>
    <Fact>
    Public Sub SourceCheckFailsWithoutItsServer()
        Dim Log0 As Integer = LogText().Length
        Using Boxes As New DialogAnswerer()
            ' Saving asks whether to keep a source that does not answer: yes.
            Dim frm = DefineSource("SQL", "SQL9", "PLANT", "reader", "NOSRV", "secret", NarrowBoxes())
            frm.cmdCheck.PerformClick()
            frm.Close()
            Dim Said As String = String.Join(vbLf, Boxes.Texts) & LogText().Substring(Log0)
            Assert.DoesNotContain(Msg(1399, -1), Said)
            Assert.Contains("SQL9", Said)
            Assert.Contains("'NOSRV' does not exist", LogText().Substring(Log0))
        End Using
        ReadSources("", "")
        Dim Idx As Integer = GetSourceIdx("SQL9")
        ReDim ImpTag(src.n)
        LoadTagList(Idx)
        Assert.True(ImpTag(Idx).XTAG Is Nothing OrElse String.Join("", ImpTag(Idx).XTAG.Cast(Of String)) = "")
    End Sub

    ''' <summary>The reconciled streams go to an Access target: one row per stream, "R_" and its tag, at the end of the hour.</summary>
    <Fact>
    Public Sub ExportToAccessTarget()
        Dim Rec() As Double = MakeSolvedTask()
        Dim f As String = Path.Combine(WorkDir, "RESULTS.ACCDB")
        MakeNarrowDb(f, {"RESULTS", "D", "TAG", "V", "TAGS", "TAG", "UNIT"})
        DefineSource("MDB", "TRG1", f, Boxes:=New Dictionary(Of Integer, String) From {{10, "RESULTS"}, {11, "TAG"}, {12, "D"}, {13, "V"}}).Close()
        DefineTarget("TRG1", "RESULTS", "R")
        BDT.ExpTarget = "TRG1"
        ' The preview (Solver > export preview) lists the rows without writing them.
        Dim Ok As Boolean
        RunExportPreview(Nothing, Ok)
        Assert.True(Ok)
        Using p As New OfficeOpenXml.ExcelPackage(New FileInfo(G_Exc.PathXLS & G_Exc.NameXLS))
            Dim Txt As String = String.Join(";", p.Workbook.Worksheets(1).Cells.Select(Function(c) c.Text))
            For s As Integer = 1 To 3
                Assert.Contains("R_" & Tags(s - 1), Txt)
            Next s
        End Using
        RunExport(Nothing, False)
        For s As Integer = 1 To 3
            Assert.Equal(Rec(s - 1), TargetValue(f, "R_" & Tags(s - 1), BalEnd), 4)
        Next s
    End Sub

    ''' <summary>The reconciled streams go to an Excel target: rows of time, tag and value on the target sheet.</summary>
    <Fact>
    Public Sub ExportToExcelTarget()
        Dim Rec() As Double = MakeSolvedTask()
        Dim f As String = Path.Combine(WorkDir, "RESULTS.XLSX")
        MakeNarrowWorkbook(f)
        DefineSource("XLS", "TRG2", f, Boxes:=New Dictionary(Of Integer, String) From {{10, "VTAB"}, {11, "TAG"}, {12, "D"}, {13, "V"}}).Close()
        DefineTarget("TRG2", "RESULTS", "R")
        BDT.ExpTarget = "TRG2"
        RunExport(Nothing, False)
        Using p As New OfficeOpenXml.ExcelPackage(New FileInfo(f))
            Dim ws = p.Workbook.Worksheets("RESULTS")
            Assert.NotNull(ws)
            For s As Integer = 1 To 3
                Dim Found As Boolean = False
                For r As Integer = 2 To ws.Dimension.End.Row
                    If ws.Cells(r, 2).Text = "R_" & Tags(s - 1) Then
                        Found = True
                        Dim t As Object = ws.Cells(r, 1).Value
                        Assert.Equal(BalEnd, If(TypeOf t Is Double, Date.FromOADate(CDbl(t)), CDate(t)))
                        Assert.Equal(Rec(s - 1), CDbl(ws.Cells(r, 3).Value), 4)
                    End If
                Next r
                Assert.True(Found, "R_" & Tags(s - 1))
            Next s
        End Using
    End Sub

    ''' <summary>
    ''' After an export to the Access target, a new task (which clears the model) is made, imported and solved: its
    ''' export reaches the same target, emptied in between.
    ''' </summary>
    <Fact>
    Public Sub ExportToAccessTargetFromANewTask()
        MakeSolvedTask()
        Dim f As String = Path.Combine(WorkDir, "RESULTS.ACCDB"), Mess As String = ""
        Dim Names() As String = {"RESULTS", "D", "TAG", "V", "TAGS", "TAG", "UNIT"}
        MakeNarrowDb(f, Names)
        DefineSource("MDB", "TRG1", f, Boxes:=New Dictionary(Of Integer, String) From {{10, "RESULTS"}, {11, "TAG"}, {12, "D"}, {13, "V"}}).Close()
        DefineTarget("TRG1", "RESULTS", "R")
        BDT.ExpTarget = "TRG1"
        RunExport(Nothing, False)
        MakeTask("ACC1")
        Assert.True(ImportTask(Mess), Mess & LogText())
        For s As Integer = 1 To 3
            BDT.Strm.ExpTag(s) = Tags(s - 1) & "[" & GetVarUnit("S", s) & "]"
        Next s
        Assert.Equal(0, RunBase(0))
        MakeNarrowDb(f, Names)
        BDT.ExpTarget = "TRG1"
        RunExport(Nothing, False)
        For s As Integer = 1 To 3
            Assert.Equal(BDT.Strm.OutV(s), TargetValue(f, "R_" & Tags(s - 1), BalEnd), 4)
        Next s
    End Sub

    ''' <summary>
    ''' System > Data > C, a copy of the task compared with it: both export to TRG1, and the sheet of their export tags
    ''' pairs every tag of the export template, the first one too.
    ''' </summary>
    <Fact>
    Public Sub ExportTagsComparedWithAnotherModel()
        MakeSolvedTask()
        Dim f As String = Path.Combine(WorkDir, "RESULTS.ACCDB")
        MakeNarrowDb(f, {"RESULTS", "D", "TAG", "V", "TAGS", "TAG", "UNIT"})
        DefineSource("MDB", "TRG1", f, Boxes:=New Dictionary(Of Integer, String) From {{10, "RESULTS"}, {11, "TAG"}, {12, "D"}, {13, "V"}}).Close()
        DefineTarget("TRG1", "RESULTS", "R")
        BDT.ExpTarget = "TRG1"
        Task_Save()
        Dim Copy As String = Path.Combine(WorkDir, "IMPTASK2.BDT")
        File.Copy(Path.Combine(WorkDir, "IMPTASK.BDT"), Copy, True)
        Dim Answer As New Windows.Forms.Timer With {.Interval = 300}
        AddHandler Answer.Tick, Sub()
                                    For Each Frm As Windows.Forms.Form In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form).ToArray()
                                        TaskFileTests.AnswerFileDialog(Frm, Copy)
                                    Next
                                End Sub
        Try
            Answer.Start()
            Using New DialogAnswerer()
                MainWindow().mnuSystemData3.PerformClick()
            End Using
        Finally
            Answer.Stop()
        End Try
        Using p As New OfficeOpenXml.ExcelPackage(New FileInfo(G_Exc.PathXLS & G_Exc.NameXLS))
            Dim Sheet = p.Workbook.Worksheets(ReplaceCode(Msg(1643, 0), "&", ""))
            Assert.NotNull(Sheet)
            ' Every tag of the task's export template, column 0 (its first) among them.
            Dim Template(,) As String = GetExportTags(5, 0)
            Dim Expected As List(Of String) = Enumerable.Range(0, Template.GetLength(1)).Select(Function(k) Template(0, k)).OrderBy(Function(t) t).ToList
            Assert.Equal(Expected, Sheet.Cells("A:A").Select(Function(c) c.Text).Where(Function(t) Expected.Contains(t)).OrderBy(Function(t) t).ToList)
        End Using
    End Sub

    ''' <summary>
    ''' Task > Import > values in the main window, as a user runs it: the balance time is confirmed in the picker, the
    ''' hour's values come in from the Access source, the imports are listed on a sheet, and a box says they were entered.
    ''' </summary>
    <Fact>
    Public Sub ImportFromTheTaskMenu()
        Dim db As String = Path.Combine(WorkDir, "PLANT.ACCDB")
        MakeNarrowDb(db)
        DefineSource("MDB", "ACC1", db, Boxes:=NarrowBoxes()).Close()
        MakeTask("ACC1")
        BDT.BalTime2 = GetAppDateTimeShort(BalEnd)
        TSK.AutoMode = False
        Dim Boxes As New List(Of String)
        Dim Answer As New Windows.Forms.Timer With {.Interval = 100}
        AddHandler Answer.Tick, Sub()
                                    For Each Frm As Windows.Forms.Form In Windows.Forms.Application.OpenForms
                                        If TypeOf Frm Is frmDate Then
                                            DirectCast(Frm, frmDate).cmdOK.PerformClick()
                                            Exit For
                                        ElseIf Frm.Visible AndAlso Frm.GetType().Name.Contains("MessageBox") Then
                                            Boxes.Add(CStr(Frm.GetType().GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)?.GetValue(Frm)))
                                            Frm.Controls.OfType(Of Windows.Forms.Button)().First().PerformClick()
                                            Exit For
                                        End If
                                    Next
                                End Sub
        Dim G As frmGUI = TestApp.MainWindow()
        USR.ID = "TESTER"
        G.SetAllMenus()
        Assert.True(G.mnuTaskImport4.Enabled)
        Answer.Start()
        Try
            G.mnuTaskImport4.PerformClick()
        Finally
            Answer.Stop()
        End Try
        AssertImported()
        Assert.Equal(GetAppDateTimeShort(BalEnd), Left(BDT.BalTime2, 16))
        Assert.False(BDT.Solved)
        Assert.Equal(GetTaskCapt(True, True), G.Text)
        ' Asked first whether to list the imports (yes: the listing sheet), then told the values were entered.
        Assert.Equal(2, Boxes.Count)
        Assert.Contains(PrunedText(Msg(1090, -1), "&"), Boxes(0))
        Assert.Contains(Msg(1159, -1), Boxes(1))
        Using p As New OfficeOpenXml.ExcelPackage(New FileInfo(G_Exc.PathXLS & G_Exc.NameXLS))
            Dim Txt As String = String.Join(";", p.Workbook.Worksheets(Msg(1666, -1)).Cells.Select(Function(c) c.Text))
            For Each t In Tags
                Assert.Contains(t, Txt)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Task > Import > values for the next hour, where FI-S2 has no reading, answered No at "Some values are missing":
    ''' the task keeps its values, its period and its unchanged state. Then Cancel in the date window asks nothing.
    ''' </summary>
    <Fact>
    Public Sub ImportAnsweredNoLeavesTheTaskAsItWas()
        Dim db As String = Path.Combine(WorkDir, "PLANT.ACCDB")
        MakeNarrowDb(db, Hours:=2)
        Using c As New Microsoft.Data.Sqlite.SqliteConnection("Data Source=" & db & ";Pooling=False")
            c.Open()
            Using cmd = c.CreateCommand()
                cmd.CommandText = "DELETE FROM VTAB WHERE TAG = 'FI-S2' AND D >= '" & BalEnd.ToString("yyyy-MM-dd HH:mm:ss") & "'"
                cmd.ExecuteNonQuery()
            End Using
        End Using
        DefineSource("MDB", "ACC1", db, Boxes:=NarrowBoxes()).Close()
        MakeTask("ACC1")
        BDT.BalTime2 = GetAppDateTimeShort(BalEnd)
        TSK.AutoMode = False : TSK.TaskChanged = False
        Dim G As frmGUI = TestApp.MainWindow()
        USR.ID = "TESTER"
        G.SetAllMenus()
        For Each Cancel In {False, True}
            Using Answers As New DialogAnswerer With {.Answer = "No", .OnForm = Sub(Frm)
                                                                                Dim D = TryCast(Frm, frmDate)
                                                                                If D Is Nothing Then Return
                                                                                If Cancel Then D.cmdCancel.PerformClick() : Return
                                                                                D.cmdRight.PerformClick() : D.cmdOK.PerformClick()
                                                                            End Sub}
                G.mnuTaskImport4.PerformClick()
                If Cancel Then Assert.Empty(Answers.Texts) Else Assert.Contains(Answers.Texts, Function(t) t.Contains(Msg(1169, -1)))
            End Using
            Assert.Equal({1.0, 1.0, 1.0, 1.0}, {BDT.Strm.InV(1), BDT.Strm.InV(2), BDT.Strm.InV(3), BDT.T.InV(1)})
            Assert.Equal(GetAppDateTimeShort(BalEnd), Left(BDT.BalTime2, 16))
            Assert.False(TSK.TaskChanged)
        Next
        ' The hour is entered (its imports not listed), a later one answered No: Show imported values lists the rows
        ' of the hour entered, not those of the import given up.
        For Each Later In {False, True}
            Using Answers As New DialogAnswerer With {.Answer = "No", .OnForm = Sub(Frm)
                                                                                Dim D = TryCast(Frm, frmDate)
                                                                                If D Is Nothing Then Return
                                                                                If Later Then D.cmdRight.PerformClick()
                                                                                D.cmdOK.PerformClick()
                                                                            End Sub}
                G.mnuTaskImport4.PerformClick()
            End Using
        Next
        AssertImported()
        Using Answers As New DialogAnswerer
            G.mnuTaskImport6.PerformClick()
            Assert.Contains(Answers.Texts, Function(t) t.Contains(PrunedText(Msg(1090, -1), "&")))
        End Using
        Using p As New OfficeOpenXml.ExcelPackage(New FileInfo(G_Exc.PathXLS & G_Exc.NameXLS))
            Dim Txt As String = String.Join(";", p.Workbook.Worksheets(Msg(1666, -1)).Cells.Select(Function(c) c.Text))
            Assert.Contains(Tags(1), Txt)
            Assert.DoesNotContain(Msg(1611, -1), Txt)
        End Using
    End Sub

    ''' <summary>
    ''' Task > Import > Check the sources before any solve, with the Access source's file gone: the log opens with the
    ''' check's heading and the reason. With the file back, a box says that no errors were found.
    ''' </summary>
    <Fact>
    Public Sub CheckOfUnreachableSourceOpensTheLog()
        Dim db As String = Path.Combine(WorkDir, "PLANT.ACCDB")
        MakeNarrowDb(db)
        DefineSource("MDB", "ACC1", db, Boxes:=NarrowBoxes()).Close()
        MakeTask("ACC1")
        File.Delete(db)
        ' No log yet, as at the program's start before a solve.
        RF.LOG = "" : TSK.AutoMode = False
        Dim G As frmGUI = TestApp.MainWindow()
        USR.ID = "TESTER"
        G.SetAllMenus()
        Dim Shown As String = ""
        Using Answers As New DialogAnswerer With {.OnForm = Sub(Frm)
                                                            If TypeOf Frm Is frmBrow Then Shown = String.Join(vbLf, DirectCast(Frm, frmBrow).lstFile.Items.Cast(Of Object))
                                                            Frm.Close()
                                                        End Sub}
            G.mnuTaskImport7.PerformClick()
            Assert.Empty(Answers.Texts)
        End Using
        Assert.Contains(UCase(Msg(712, -1)), Shown)
        Assert.Contains(Msg(1157, -1) & " ACC1", Shown)
        MakeNarrowDb(db)
        Using Answers As New DialogAnswerer
            G.mnuTaskImport7.PerformClick()
            Assert.Equal(1, Answers.Texts.Count)
            Assert.Contains(Msg(774, -1), Answers.Texts(0))
        End Using
    End Sub

    ''' <summary>
    ''' En-bloc change of the import references (frmImpST): the task's references move to another source, and the tags
    ''' of a mapping workbook (old and new column; the file dialog gives the book) are renamed; the task file keeps them.
    ''' </summary>
    <Fact>
    Public Sub BulkChangeOfSourceAndTags()
        MakeTask("ACC1")
        Assert.True(BDT_Save(WRK.Path & WRK.JustName & ".BDT"))
        Using p As New OfficeOpenXml.ExcelPackage()
            Dim ws = p.Workbook.Worksheets.Add("MAP")
            ws.Cells("A1:B3").Value = New Object(,) {{"OLDTAG", "NEWTAG"}, {Tags(0), "FI-101"}, {Tags(3), "TI-301"}}
            p.SaveAs(New FileInfo(Path.Combine(WorkDir, "MAP.XLSX")))
        End Using
        Dim f As New frmImpST
        f.Show()
        For Each Fld In {("L_BookPath", WorkDir & "\"), ("L_JustBook", "MAP")}
            GetType(frmImpST).GetField(Fld.Item1, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(f, Fld.Item2)
        Next
        f.txtFile.Text = WorkDir & "\MAP.XLS"
        f.cboSheet.Items.Add("MAP") : f.cboSheet.SelectedIndex = 0
        Assert.True(f.cboNewColumn.Items.Contains("NEWTAG"))
        f.cboOldColumn.Text = "OLDTAG" : f.cboNewColumn.Text = "NEWTAG"
        f.txtOldSource.Text = "ACC1" : f.txtNewSource.Text = "ACC2"
        f.SetControls()
        f.cmdOK.PerformClick()
        f.Close()
        Assert.Contains(Msg(2071, -1), LogText())
        Assert.True(Task_Load())
        Dim Src As String = "", Tag As String = ""
        For Each Ref In {(BDT.Strm.ImpRef(1), "FI-101"), (BDT.Strm.ImpRef(2), Tags(1)), (BDT.T.ImpRef(1), "TI-301")}
            IMP_Unpack(Ref.Item1, "", Src, Tag, "", "", "", "")
            Assert.Equal(("ACC2", Ref.Item2), (Src, Tag))
        Next
    End Sub

    ''' <summary>En-bloc change of an import unit (frmImpMU): the streams' references change unit, the temperature's stay.</summary>
    <Fact>
    Public Sub BulkChangeOfImportUnit()
        MakeTask("ACC1")
        Dim Src As String = "", Tag As String = "", Unit As String = "", TUnit As String = ""
        IMP_Unpack(BDT.T.ImpRef(1), "", Src, Tag, TUnit, "", "", "")
        IMP_Unpack(BDT.Strm.ImpRef(1), "", Src, Tag, Unit, "", "", "")
        Assert.NotEqual("KG/H", Unit.ToUpper())
        Dim f As New frmImpMU
        f.Show()
        f.txtOldUnit.Text = Unit : f.txtNewUnit.Text = "KG/H"
        f.SetControls()
        f.cmdOK.PerformClick()
        f.Close()
        Assert.Contains(Msg(2071, -1), LogText())
        For s As Integer = 1 To 3
            IMP_Unpack(BDT.Strm.ImpRef(s), "", Src, Tag, Unit, "", "", "")
            Assert.Equal((Tags(s - 1), "KG/H"), (Tag, Unit))
        Next s
        IMP_Unpack(BDT.T.ImpRef(1), "", Src, Tag, Unit, "", "", "")
        Assert.Equal(TUnit, Unit)
    End Sub

    ''' <summary>
    ''' Task parameters from a grid (PassTaskParams), a stream's reading in kg/h: it and its error are stored in the task's
    ''' unit, and a row without a tag after it leaves the stream as that row set it.
    ''' </summary>
    <Fact>
    Public Sub TaskParamsFromAGridInTheTaskUnit()
        MakeTask("ACC1")
        Dim Grid(,) As Object = {{"", "", "", "", "", "", "", "", ""},
                                 {"S", "S1", "", "M", 5.0, "2", "", "", "[KG/H]"},
                                 {"S", "", "", "", "", "", "", "", ""}}
        Assert.Equal(0, PassTaskParams(Grid))
        Dim V As Double = RecalcToTaskUnits("S", "KG/H", 5.0, 1)
        Assert.NotEqual(5.0, V)
        Assert.Equal((V, RecalcToTaskUnits("S", "KG/H", 7.0, 1) - V), (BDT.Strm.InV(1), BDT.Strm.MErr(1)))
    End Sub

    ''' <summary>Exclusion marks of a stream grid (MarkExcluded): flows kept out of the export are marked, a stock's opening stream (&amp;PZ) after them is not.</summary>
    <Fact>
    Public Sub StreamGridMarksExcludedFlowsButNotAnOpeningStock()
        MakeTask("ACC1")
        BDT.Strm.ID(3) = "S3&PZ" : BDT.StS(3) = 1
        BDT.OutOfExp(GetVarVectorIdx(0, "MF", G_OutOfExp)) = 1
        Dim Grid(,) As String = {{"S1"}, {"S3&PZ"}}
        MarkExcluded("S", Grid)
        Assert.Equal({"x", ""}, {Grid(0, 1), Grid(1, 1)})
    End Sub

    ''' <summary>A text export with a column per time of day (ReadTXTValCpt): the hour from 13:00 reads the 13:00 column.</summary>
    <Fact>
    Public Sub TextExportByTimeOfDayReadsAnAfternoonHour()
        Directory.CreateDirectory(Path.Combine(WorkDir, "TXT2"))
        File.WriteAllLines(Path.Combine(WorkDir, "TXT2", "PLANT20240504.CSV"), {"NAME;12:00:00;13:00:00", "FI-S1;10;20"})
        ' The screen names a source anew when its format is chosen: TXT1.
        DefineSource("TXT", "", WorkDir & "\TXT2\", Boxes:=New Dictionary(Of Integer, String) From {{10, "PLANT"}}, Wide:=True).Close()
        ReadSources("", "")
        MakeTask("TXT1")
        Dim Value As String = "", Read As Boolean
        ReadTXTValCpt(GetSourceIdx("TXT1"), "FI-S1", BalEnd.AddHours(4), False, "", Value, Read)
        Assert.Equal(("20", True), (Value, Read))
    End Sub

    ''' <summary>
    ''' Check sources (import settings screen): the task's sources answer; when a reference names a source the list no
    ''' longer holds, the check fails and the log it shows says so.
    ''' </summary>
    <Fact>
    Public Sub CheckTaskSources()
        Dim db As String = Path.Combine(WorkDir, "PLANT.ACCDB")
        MakeNarrowDb(db)
        DefineSource("MDB", "ACC1", db, Boxes:=NarrowBoxes()).Close()
        MakeTask("ACC1")
        PAR.TabIdx = 0 : PAR.VarTP = "S" : PAR.VarIdx = 0
        Dim f As New frmImp
        f.Show()
        f.cmdCheck.PerformClick()
        Assert.Contains(Msg(2070, -1), LogText())
        Dim Good As String = BDT.T.ImpRef(1)
        BDT.T.ImpRef(1) = IMP_Pack("GONE", Tags(3), GetVarUnit("T", 1), "", "", "")
        Dim Shown As String = ""
        Dim Reader As New Windows.Forms.Timer With {.Interval = 100}
        AddHandler Reader.Tick, Sub()
                                    For Each Frm As Windows.Forms.Form In Windows.Forms.Application.OpenForms
                                        If TypeOf Frm Is frmBrow Then
                                            Reader.Stop()
                                            Try
                                                Shown = String.Join(vbLf, DirectCast(Frm, frmBrow).lstFile.Items.Cast(Of Object).Select(Function(o) CStr(o)))
                                            Catch ex As Exception
                                                Shown = ex.ToString()
                                            End Try
                                            Frm.Close()
                                            Exit For
                                        End If
                                    Next
                                End Sub
        Reader.Start()
        f.cmdCheck.PerformClick()
        Reader.Stop()
        BDT.T.ImpRef(1) = Good
        f.Close()
        Assert.Contains(Msg(1924, -1), Shown)
        Assert.Contains("GONE", Shown)
    End Sub

    ''' <summary>
    ''' The import settings screen for the whole task: one row per stream with its source and tag. A click on a tag cell
    ''' lists the tags of the row's source in the selector; the tag picked there becomes the stream's import reference.
    ''' </summary>
    <Fact>
    Public Sub ImportSettingsScreen()
        Dim db As String = Path.Combine(WorkDir, "PLANT.ACCDB")
        MakeNarrowDb(db)
        DefineSource("MDB", "ACC1", db, Boxes:=NarrowBoxes()).Close()
        MakeTask("ACC1")
        PAR.TabIdx = 0 : PAR.VarTP = "S" : PAR.VarIdx = 0
        Dim f As New frmImp
        f.Show()
        Windows.Forms.Application.DoEvents()
        Assert.Equal(3, f.grdImp.Rows.Count)
        Assert.Equal("S1", CStr(f.grdImp.Rows(0).Cells(0).Value))
        Assert.Equal("ACC1", CStr(f.grdImp.Rows(0).Cells(4).Value))
        Assert.Equal(Tags(0), CStr(f.grdImp.Rows(0).Cells(5).Value))
        ' The user picks TI-T1 for S2 in the selector, which shows the source's tags.
        Dim Listed As New List(Of String)
        Dim Pick As New Windows.Forms.Timer With {.Interval = 100}
        AddHandler Pick.Tick, Sub()
                                  For Each Frm As Windows.Forms.Form In Windows.Forms.Application.OpenForms
                                      If TypeOf Frm Is frmSelec Then
                                          Pick.Stop()
                                          Dim Sel = DirectCast(Frm, frmSelec)
                                          For Each It As Windows.Forms.ListViewItem In Sel.lvwTag0.Items
                                              Listed.Add(It.Text)
                                              If It.Text = Tags(3) Then It.Selected = True
                                          Next
                                          Sel.TakeItem()
                                          Exit For
                                      End If
                                  Next
                              End Sub
        Pick.Start()
        GetType(Windows.Forms.DataGridView).GetMethod("OnCellClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f.grdImp, {New Windows.Forms.DataGridViewCellEventArgs(5, 1)})
        Pick.Stop()
        Assert.Equal(Tags.OrderBy(Function(t) t).ToList(), Listed)
        ' The Excel button lists the settings of every tab on sheets.
        Dim Clicked As Date = Date.UtcNow.AddSeconds(-1)
        f.cmdExcel.PerformClick()
        Assert.True(File.GetLastWriteTimeUtc(G_Exc.PathXLS & G_Exc.NameXLS) >= Clicked)
        Using p As New OfficeOpenXml.ExcelPackage(New FileInfo(G_Exc.PathXLS & G_Exc.NameXLS))
            Dim Txt As String = String.Join(";", p.Workbook.Worksheets.SelectMany(Function(w) w.Cells.Select(Function(c) c.Text)))
            For Each t In {"S1", "S3", "ACC1", Tags(0), Tags(3)}
                Assert.Contains(t, Txt)
            Next
        End Using
        f.cmdOK.PerformClick()
        Assert.Equal(Windows.Forms.DialogResult.OK, f.DialogResult)
        f.Close()
        Dim SrcID As String = "", Tag As String = ""
        IMP_Unpack(BDT.Strm.ImpRef(2), "", SrcID, Tag, "", "", "", "")
        Assert.Equal("ACC1", SrcID)
        Assert.Equal(Tags(3), Tag)
    End Sub

    ''' <summary>
    ''' The balance time an interactive import asks for (frmDate): one hour forward from the proposed end, confirmed,
    ''' gives the next hour; without a proposed date the picker starts from today.
    ''' </summary>
    <Fact>
    Public Sub BalanceTimePicker()
        Dim Answer As New Windows.Forms.Timer With {.Interval = 100}
        Dim Steps As Integer = 0
        AddHandler Answer.Tick, Sub()
                                    For Each Frm As Windows.Forms.Form In Windows.Forms.Application.OpenForms
                                        If TypeOf Frm Is frmDate Then
                                            Answer.Stop()
                                            Dim D = DirectCast(Frm, frmDate)
                                            For k As Integer = 1 To Steps
                                                D.cmdRight.PerformClick()
                                            Next
                                            D.cmdOK.PerformClick()
                                            Exit For
                                        End If
                                    Next
                                End Sub
        BDT.BalStep = 60 : BDT.DayHour1 = "0"
        Dim T As String = GetAppDateTimeShort(BalEnd)
        Steps = 1 : Answer.Start()
        Assert.True(IsEndTimeSet(T))
        Assert.Equal(GetAppDateTimeShort(BalEnd.AddHours(1)), Left(T, 16))
        Dim D0 As String = ""
        Steps = 0 : Answer.Start()
        Assert.True(DefineDate("", False, True, D0))
        Assert.Equal(GetAppDate(Today), Left(D0, 10))
    End Sub

    ''' <summary>The example task opened in this test's folder, drawn, with the main window's menus set for a user, not unattended.</summary>
    Private Function OpenExample() As frmGUI
        File.Copy(TestApp.AppDir & "TASK/EXAMPLE.BDT", Path.Combine(WorkDir, "EXAMPLE.BDT"), True)
        WRK.Path = WorkDir & "\" : WRK.JustName = "EXAMPLE" : WRK.Ext = ".BDT"
        Assert.True(Task_Load())
        ZM.X1 = 0 : ZM.Y1 = 0 : ZM.FactX = 1 : ZM.FactY = 1
        WorkMode.wMode = 0 : WorkMode.OMode = 0
        DrawSchema(False)
        TSK.AutoMode = False : USR.ID = "TESTER"
        Dim G As frmGUI = TestApp.MainWindow()
        G.SetAllMenus()
        Return G
    End Function

    ''' <summary>A right-click on the schema at (X, Y), then the item Item of the menu it opens (shown, then taken off the window).</summary>
    Friend Shared Sub RightClickItem(ByVal G As frmGUI, ByVal X As Integer, ByVal Y As Integer, ByVal Item As String)
        Dim Menu As Windows.Forms.ContextMenuStrip = Nothing
        Dim Shown As EventHandler = Sub() If G.ContextMenuStrip IsNot Nothing Then Menu = G.ContextMenuStrip
        AddHandler G.ContextMenuStripChanged, Shown
        GetType(Windows.Forms.Control).GetMethod("OnMouseDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(G, {New Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Right, 1, X, Y + G_MenuH, 0)})
        RemoveHandler G.ContextMenuStripChanged, Shown
        Menu.Close()
        Dim It = Menu.Items.OfType(Of Windows.Forms.ToolStripMenuItem).Single(Function(m) m.Name = Item)
        Assert.True(It.Enabled, Item)
        It.PerformClick()
    End Sub

    ''' <summary>The rows (first column) of an import or export tag screen's grid.</summary>
    Private Shared Function GridNames(ByVal Grd As Windows.Forms.DataGridView) As List(Of String)
        Return Grd.Rows.Cast(Of Windows.Forms.DataGridViewRow).Select(Function(r) CStr(r.Cells(0).Value)).ToList()
    End Function

    ''' <summary>Task > Import > import settings on the example: OK passes the checks (the unmeasured concentrations have guesses).</summary>
    <Fact>
    Public Sub ExamplePassesImportSettings()
        Dim G As frmGUI = OpenExample()
        Dim Result As Windows.Forms.DialogResult
        Using Boxes As New DialogAnswerer()
            Boxes.OnForm = Sub(Frm)
                               Dim F = TryCast(Frm, frmImp)
                               If F Is Nothing Then Exit Sub
                               F.cmdOK.PerformClick()
                               Result = F.DialogResult
                               If F.Visible Then F.cmdCancel.PerformClick()
                           End Sub
            G.mnuTaskImport0.PerformClick()
            Assert.Empty(Boxes.Texts)
        End Using
        Assert.Equal(Windows.Forms.DialogResult.OK, Result)
    End Sub

    ''' <summary>
    ''' Task > Import > import settings on the example, OK pressed while S1's water is measured with no error: the check
    ''' names it; its type then keyed to N (unmeasured) reaches the task, and OK passes.
    ''' </summary>
    <Fact>
    Public Sub ImportSettingsTakeATypeKeyedAfterAFailedCheck()
        Dim G As frmGUI = OpenExample()
        BDT.C.MErr(1, 1) = 0
        Dim Result As Windows.Forms.DialogResult
        Using Boxes As New DialogAnswerer()
            Boxes.OnForm = Sub(Frm)
                               Dim F = TryCast(Frm, frmImp)
                               If F Is Nothing Then Exit Sub
                               F.cmdOK.PerformClick()
                               F.grdImpC.CurrentCell = F.grdImpC.Rows(0).Cells(1)
                               GetType(Windows.Forms.Control).GetMethod("OnKeyPress", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(F.grdImpC, {New Windows.Forms.KeyPressEventArgs("N"c)})
                               F.cmdOK.PerformClick()
                               Result = F.DialogResult
                               If F.Visible Then F.cmdCancel.PerformClick()
                           End Sub
            G.mnuTaskImport0.PerformClick()
            Assert.Single(Boxes.Texts)
        End Using
        Assert.Equal(Windows.Forms.DialogResult.OK, Result)
        Assert.Equal("N", BDT.C.Tp(1, 1))
    End Sub

    ''' <summary>
    ''' Task > Import > import settings on the example: the source and the tag picked in the selectors for S1's first
    ''' component, its unit cell left blank, are kept after OK with the task's concentration unit.
    ''' </summary>
    <Fact>
    Public Sub ImportSettingsKeepAPickedConcentrationSourceAndTag()
        Dim db As String = Path.Combine(WorkDir, "PLANT.ACCDB")
        MakeNarrowDb(db)
        DefineSource("MDB", "ACC1", db, Boxes:=NarrowBoxes()).Close()
        Dim G As frmGUI = OpenExample()
        Dim Picks As New Queue(Of String)({"ACC1", Tags(3)})
        Using Boxes As New DialogAnswerer()
            Boxes.OnForm = Sub(Frm)
                               If TypeOf Frm Is frmSelec Then
                                   Dim Pick As String = Picks.Dequeue()
                                   For Each It As Windows.Forms.ListViewItem In DirectCast(Frm, frmSelec).lvwTag0.Items
                                       It.Selected = (It.Text = Pick)
                                   Next
                                   DirectCast(Frm, frmSelec).TakeItem()
                               ElseIf TypeOf Frm Is frmImp Then
                                   Dim F = DirectCast(Frm, frmImp)
                                   For Each Col In {4, 5}
                                       GetType(Windows.Forms.DataGridView).GetMethod("OnCellClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(F.grdImpC, {New Windows.Forms.DataGridViewCellEventArgs(Col, 0)})
                                   Next
                                   F.cmdOK.PerformClick()
                               End If
                           End Sub
            G.mnuTaskImport0.PerformClick()
            Assert.Empty(Boxes.Texts)
        End Using
        Dim SrcID As String = "", Tag As String = "", Unit As String = ""
        IMP_Unpack(BDT.C.ImpRef(1, 1), "", SrcID, Tag, Unit, "", "", "")
        Assert.Equal(("ACC1", Tags(3), UCase(BDT.U.Conc)), (SrcID, Tag, Unit))
    End Sub

    ''' <summary>
    ''' Task > Import > import settings on the example: the type N picked in the selector for S1 and for its first
    ''' component is kept after OK.
    ''' </summary>
    <Fact>
    Public Sub ImportSettingsKeepAPickedType()
        Dim G As frmGUI = OpenExample()
        Using Boxes As New DialogAnswerer()
            Boxes.OnForm = Sub(Frm)
                               If TypeOf Frm Is frmSelec Then
                                   For Each It As Windows.Forms.ListViewItem In DirectCast(Frm, frmSelec).lvwTag0.Items
                                       It.Selected = (Trim(It.Text) = ValTP.n)
                                   Next
                                   DirectCast(Frm, frmSelec).TakeItem()
                               ElseIf TypeOf Frm Is frmImp Then
                                   Dim F = DirectCast(Frm, frmImp)
                                   ClickCell(F.grdImp, 0, 1)
                                   ClickCell(F.grdImpC, 0, 1)
                                   F.cmdOK.PerformClick()
                               End If
                           End Sub
            G.mnuTaskImport0.PerformClick()
            Assert.Empty(Boxes.Texts)
        End Using
        Assert.Equal((ValTP.n, ValTP.n), (BDT.Strm.Tp(1), BDT.C.Tp(1, 1)))
    End Sub

    ''' <summary>The exchanger's import tags (right-click on E1): a row for each of its streams, S2 and S5.</summary>
    <Fact>
    Public Sub ExchangerImportTagsListEachStream()
        Dim G As frmGUI = OpenExample()
        Dim Rows As List(Of String) = Nothing
        Using Boxes As New DialogAnswerer()
            Boxes.OnForm = Sub(Frm)
                               Dim F = TryCast(Frm, frmImp)
                               If F Is Nothing Then Exit Sub
                               Rows = GridNames(F.grdImp)
                               F.cmdCancel.PerformClick()
                           End Sub
            RightClickItem(G, 440, 200, "mnuExchangers7")
        End Using
        Assert.Equal({"S2", "S5"}, Rows)
    End Sub

    ''' <summary>A stream's import and export tags (right-click on S3): both screens open with the stream's row.</summary>
    <Fact>
    Public Sub StreamImportAndExportTagsListTheStream()
        Dim G As frmGUI = OpenExample()
        Dim Rows As New List(Of String)
        Using Boxes As New DialogAnswerer()
            Boxes.OnForm = Sub(Frm)
                               If TypeOf Frm Is frmImp Then
                                   Rows.AddRange(GridNames(DirectCast(Frm, frmImp).grdImp))
                                   DirectCast(Frm, frmImp).cmdCancel.PerformClick()
                               ElseIf TypeOf Frm Is frmExp Then
                                   Rows.AddRange(GridNames(DirectCast(Frm, frmExp).grdImp))
                                   DirectCast(Frm, frmExp).cmdCancel.PerformClick()
                               End If
                           End Sub
            RightClickItem(G, 250, 130, "mnuStreams8")
            RightClickItem(G, 250, 130, "mnuStreams9")
        End Using
        Assert.Equal({"S3", "S3"}, Rows)
    End Sub

    ''' <summary>
    ''' S3's export tags on the example, OK pressed while S3's water is unmeasured with no value: the check names it; a
    ''' tag then typed for S3, its error typed after it and the water's value reach the task, and OK passes.
    ''' </summary>
    <Fact>
    Public Sub ExportTagsTakeATagTypedAfterAFailedCheck()
        Dim G As frmGUI = OpenExample()
        BDT.C.InV(3, 1) = 0
        Dim Result As Windows.Forms.DialogResult
        Using Boxes As New DialogAnswerer()
            Boxes.OnForm = Sub(Frm)
                               Dim F = TryCast(Frm, frmExp)
                               If F Is Nothing Then Exit Sub
                               F.cmdOK.PerformClick()
                               ClickCell(F.grdImp, 0, 5)
                               TypeInto(F.grdImp, 0, 5, "FI-303")
                               ClickCell(F.grdImp, 0, 3)
                               TypeInto(F.grdImp, 0, 3, "0.5")
                               ClickCell(F.grdImpC, 0, 2)
                               TypeInto(F.grdImpC, 0, 2, "55")
                               F.cmdOK.PerformClick()
                               Result = F.DialogResult
                               If F.Visible Then F.cmdCancel.PerformClick()
                           End Sub
            RightClickItem(G, 250, 130, "mnuStreams9")
            Assert.Single(Boxes.Texts)
        End Using
        Assert.Equal(Windows.Forms.DialogResult.OK, Result)
        Assert.StartsWith("FI-303[", BDT.Strm.ExpTag(3))
    End Sub

    ''' <summary>
    ''' The task of MakeSolvedTask, its Access target TRG1 chosen afterwards in Task > Export target.
    ''' </summary>
    Private Function ChooseTargetAfterSolving() As frmGUI
        MakeSolvedTask()
        Dim f As String = Path.Combine(WorkDir, "RESULTS.ACCDB")
        MakeNarrowDb(f, {"RESULTS", "D", "TAG", "V", "TAGS", "TAG", "UNIT"})
        DefineSource("MDB", "TRG1", f, Boxes:=New Dictionary(Of Integer, String) From {{10, "RESULTS"}, {11, "TAG"}, {12, "D"}, {13, "V"}}).Close()
        DefineTarget("TRG1", "RESULTS", "R")
        TSK.AutoMode = False : USR.ID = "TESTER"
        Dim G As frmGUI = TestApp.MainWindow()
        G.SetAllMenus()
        PickInSelec("TRG1")
        G.mnuTask9.PerformClick()
        Assert.Equal("TRG1", BDT.ExpTarget)
        Return G
    End Function

    ''' <summary>Solver > Export > to the target, confirmed, after the target was chosen: the reconciled streams reach it.</summary>
    <Fact>
    Public Sub ExportToTheTargetChosenAfterSolving()
        Dim G As frmGUI = ChooseTargetAfterSolving()
        Assert.True(G.mnuSolverExport1.Enabled)
        Using Boxes As New DialogAnswerer()
            G.mnuSolverExport1.PerformClick()
        End Using
        For s As Integer = 1 To 3
            Assert.True(BDT.Strm.OutV(s) > 30)
            Assert.Equal(BDT.Strm.OutV(s), TargetValue(Path.Combine(WorkDir, "RESULTS.ACCDB"), "R_" & Tags(s - 1), BalEnd), 4)
        Next s
    End Sub

    ''' <summary>
    ''' An export tag typed for S3 of the example (right-click > Export tags), its unit cell left blank: the cell shows
    ''' the stream's task unit, and Solver > Export > to the target sends S3's reconciled flow under that tag.
    ''' </summary>
    <Fact>
    Public Sub ExportTagTypedWithoutAUnitSendsTheReconciledFlow()
        Dim G As frmGUI = OpenExample()
        Dim Res As String = Path.Combine(WorkDir, "RESULTS.ACCDB"), Unit As String = ""
        MakeNarrowDb(Res, {"RESULTS", "D", "TAG", "V", "TAGS", "TAG", "UNIT"})
        DefineSource("MDB", "TRG1", Res, Boxes:=New Dictionary(Of Integer, String) From {{10, "RESULTS"}, {11, "TAG"}, {12, "D"}, {13, "V"}}).Close()
        DefineTarget("TRG1", "RESULTS", "R")
        PickInSelec("TRG1")
        G.mnuTask9.PerformClick()
        Using Boxes As New DialogAnswerer()
            Boxes.OnForm = Sub(Frm)
                               Dim F = TryCast(Frm, frmExp)
                               If F Is Nothing Then Exit Sub
                               ClickCell(F.grdImp, 0, 5)
                               TypeInto(F.grdImp, 0, 5, "FI-303")
                               Unit = CStr(F.grdImp.Rows(0).Cells(6).Value)
                               F.cmdOK.PerformClick()
                           End Sub
            RightClickItem(G, 250, 130, "mnuStreams9")
            Assert.Empty(Boxes.Texts)
        End Using
        ' The balance hour, as an import's date picker sets it.
        BDT.BalTime2 = GetAppDateTimeShort(BalEnd)
        Using Boxes As New DialogAnswerer()
            Boxes.OnForm = Sub(Frm)
                               Dim F = TryCast(Frm, frmSolver)
                               If F Is Nothing Then Frm.Close() : Exit Sub
                               F.chkHeat.Checked = False
                               F.cmdOK.PerformClick()
                           End Sub
            G.mnuSolver0.PerformClick()
        End Using
        Using Boxes As New DialogAnswerer()
            ' A failed export shows its log (RECON.ERR), closed here.
            Boxes.OnForm = Sub(Frm) Frm.Close()
            G.mnuSolverExport1.PerformClick()
        End Using
        Assert.Equal(BDT.Strm.OutV(3), TargetValue(Res, "R_FI-303", BalEnd), 4)
        Assert.Equal(GetVarUnit("S", 3), Unit)
    End Sub

    ''' <summary>Solver > Export > preview: the sheet's columns are headed time stamp, tag, value, unit and description.</summary>
    <Fact>
    Public Sub ExportPreviewHeadsItsColumns()
        Dim G As frmGUI = ChooseTargetAfterSolving()
        Using Boxes As New DialogAnswerer()
            G.mnuSolverExport0.PerformClick()
        End Using
        Using p As New OfficeOpenXml.ExcelPackage(New FileInfo(G_Exc.PathXLS & G_Exc.NameXLS))
            Dim Cells As List(Of String) = p.Workbook.Worksheets(1).Cells.Select(Function(c) c.Text).ToList()
            For Each Head In {"Time stamp", "Tag", "Value", "Unit", "Description"}
                Assert.Contains(Head, Cells)
            Next
            Assert.DoesNotContain(Msg(1206, -1), Cells)
        End Using
    End Sub

    ''' <summary>
    ''' /A=PUMP from a text source without /aV, as the command line starts it: the hour's step takes the tag's last
    ''' reading of that hour (09:30), not a later one of the file (10:30). The sources are the program's own list then.
    ''' With the file's rows newest first (the later reading on top), the import takes the same averages too.
    ''' </summary>
    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub DataPumpTakesTheLastReadingOfItsStep(ByVal NewestFirst As Boolean)
        Dim List As String = TestApp.AppDir & "CONF/DSOURCES.ACCDB", Kept As String = Path.Combine(WorkDir, "DSOURCES.PUMP")
        File.Copy(List, Kept, True)
        Try
            PathTo.Conf = TestApp.AppDir & "CONF\"
            Dim Cnn = GetOleDbConnection("MDB", PathTo.Conf & "DSOURCES.ACCDB", "", "", "")
            ExecuteDML(Cnn, "DELETE FROM SOURCES", False) : ExecuteDML(Cnn, "DELETE FROM TARGETS", False) : Cnn.Close()
            Dim Txt As String = Path.Combine(WorkDir, "TXT", "PLANT.CSV")
            MakeNarrowText(Txt)
            Dim L As String() = File.ReadAllLines(Txt), Late As String = GetAppDateTime(BalEnd.AddMinutes(30), False) & ";" & Tags(0) & ";500"
            File.WriteAllLines(Txt, If(NewestFirst, {L(0), Late}.Concat(L.Skip(1).Reverse()), L.Concat({Late})))
            Dim Boxes = NarrowBoxes()
            Boxes(10) = "PLANT"
            DefineSource("TXT", "TXT1", WorkDir & "\TXT\", Boxes:=Boxes).Close()
            If NewestFirst Then
                MakeTask("TXT1")
                Assert.True(ImportTask(""), LogText())
                AssertImported()
            End If
            Dim Res As String = Path.Combine(WorkDir, "RESULTS.ACCDB")
            MakeNarrowDb(Res, {"RESULTS", "D", "TAG", "V", "TAGS", "TAG", "UNIT"})
            DefineSource("MDB", "TRG1", Res, Boxes:=New Dictionary(Of Integer, String) From {{10, "RESULTS"}, {11, "TAG"}, {12, "D"}, {13, "V"}}).Close()
            DefineTarget("TRG1", "RESULTS", "R")
            CloseSources() : CloseTargets()
            Dim Map As String = Path.Combine(WorkDir, "pump.map")
            File.WriteAllLines(Map, {Tags(0) & ";P-" & Tags(0)})
            TSK.AppVersion = 3 : TSK.LicensedTo = "Test"
            G_CommandLineOrig = "/A=PUMP /d1=" & GetAppDateTimeShort(BalEnd.AddHours(-1)) & " /tS=60 /sN=txt1 /tN=trg1 /fN=\\" & Map.TrimStart("/"c).Replace("/", "\")
            G_CommandLine = UpdateCommand(G_CommandLineOrig)
            Dim Flags As Reflection.BindingFlags = Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public
            GetType(frmGUI).Assembly.GetType("My.MyApplication").GetMethod("RunCommandLine", Flags).Invoke(Nothing, Nothing)
            Assert.Equal(Readings(0)(1), TargetValue(Res, "P-" & Tags(0), BalEnd), 6)
        Finally
            CloseSources() : CloseTargets()
            File.Copy(Kept, List, True)
        End Try
    End Sub

    ''' <summary>
    ''' Oracle TNS info in the source screen, shown when an Oracle client is installed: the entries of tnsnames.ora
    ''' (TNS_ADMIN) and the one of the alias typed.
    ''' </summary>
    <Fact>
    Public Sub OracleTnsInfo()
        Dim Dir As String = Path.Combine(WorkDir, "TNS")
        Directory.CreateDirectory(Dir)
        File.WriteAllLines(Path.Combine(Dir, "tnsnames.ora"), {"# plant databases",
            "PLANT = (DESCRIPTION = (ADDRESS = (PROTOCOL = TCP)(HOST = orahost)(PORT = 1522)) (CONNECT_DATA = (SERVICE_NAME = PLANTSVC)))",
            "LAB = (DESCRIPTION = (ADDRESS = (PROTOCOL = TCP)(HOST = labhost)(PORT = 1521)) (CONNECT_DATA = (SID = LABDB)))"})
        Dim OldTns As String = Environment.GetEnvironmentVariable("TNS_ADMIN"), OldClient As Boolean = G_OraClient
        Environment.SetEnvironmentVariable("TNS_ADMIN", Dir)
        G_OraClient = True
        Dim Shown As String = ""
        Dim Reader As New Windows.Forms.Timer With {.Interval = 100}
        AddHandler Reader.Tick, Sub()
                                    For Each Frm As Windows.Forms.Form In Windows.Forms.Application.OpenForms
                                        If TypeOf Frm Is frmBrow Then
                                            Reader.Stop()
                                            Shown = String.Join(vbLf, G_BrowLines)
                                            Frm.Close()
                                            Exit For
                                        End If
                                    Next
                                End Sub
        Try
            Dim f As New frmSrc
            f.Show()
            For i As Integer = 0 To f.tabSource.TabPages.Count - 1
                If f.tabSource.TabPages(i).Name = "ORA" Then f.tabSource.SelectedIndex = i
            Next
            f.txtGrid1.Text = "PLANT"
            Reader.Start()
            f.cmdOraInfo.PerformClick()
            f.Close()
        Finally
            Environment.SetEnvironmentVariable("TNS_ADMIN", OldTns)
            G_OraClient = OldClient
        End Try
        Assert.Contains("Alias: LAB, Host: labhost, Port: 1521, SID: LABDB, Service: LABDB", Shown)
        Assert.Contains("Alias ""PLANT""", Shown)
        Assert.Contains("Alias: PLANT, Host: orahost, Port: 1522, SID: PLANTSVC, Service: PLANTSVC", Shown)
    End Sub
End Class
