Imports System.Data
Imports System.IO
Imports OfficeOpenXml

''' <summary>
''' The automatic modes of the command line, run by the start's own work (RunCommandLine), and
''' the library calls. Each test begins behind the licence check: it sets the Professional
''' edition in memory, as CheckLicense leaves it for a valid licence file. The files a test makes
''' in the program's folders go again at its end.
''' </summary>
Public Class ModesTests
    Implements IDisposable

    Private ReadOnly AppDir As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c)
    Private ReadOnly Before As New HashSet(Of String)
    Private SavedList As String

    Public Sub New()
        TestApp.Start()
        For Each F In AllFiles().Concat(Directory.GetDirectories(Path.Combine(AppDir, "USER")))
            Before.Add(F)
        Next
        TSK.AppVersion = 3 : TSK.LicensedTo = "Test"
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseHistory(True) : CloseSources() : CloseTargets()
        If SavedList IsNot Nothing Then File.Copy(SavedList, Path.Combine(AppDir, "CONF", "DSOURCES.ACCDB"), True)
        For Each F In AllFiles().Where(Function(x) Not Before.Contains(x))
            File.Delete(F)
        Next
        For Each D In Directory.GetDirectories(Path.Combine(AppDir, "USER")).Where(Function(x) Not Before.Contains(x))
            Directory.Delete(D, True)
        Next
    End Sub

    Private Function AllFiles() As IEnumerable(Of String)
        Return From D In {"TASK", "LOGBOOK", "SHARED"}
               Where Directory.Exists(Path.Combine(AppDir, D))
               From F In Directory.GetFiles(Path.Combine(AppDir, D), "*", SearchOption.AllDirectories)
               Select F
    End Function

    ''' <summary>
    ''' A copy of the example task in the program's TASK folder, where a task named alone on the
    ''' command line is looked for.
    ''' </summary>
    Private Function TaskCopy(ByVal Name As String) As String
        Dim TaskFile As String = Path.Combine(AppDir, "TASK", Name & ".BDT")
        File.Copy(Path.Combine(AppDir, "TASK", "EXAMPLE.BDT"), TaskFile, True)
        WRK.Path = Path.GetDirectoryName(TaskFile) & "\" : WRK.JustName = Name : WRK.Ext = ".BDT"
        Return TaskFile
    End Function

    ''' <summary>
    ''' A path as the command line takes it: with backslashes (a slash after a blank starts a
    ''' switch), which Mono maps back.
    ''' </summary>
    Private Shared Function Arg(ByVal TheFile As String) As String
        Return "\\" & TheFile.TrimStart("/"c).Replace("/", "\")
    End Function

    ''' <summary>
    ''' The program's own source list (the modes read it) holds the Access source ACC1 of the
    ''' import tests' readings and the Access target TRG1, whose database is returned; the list
    ''' is put back at the end of the test.
    ''' </summary>
    Private Function UseSourceAndTarget() As String
        SavedList = Path.Combine(WorkDir, "DSOURCES.MODES")
        File.Copy(Path.Combine(AppDir, "CONF", "DSOURCES.ACCDB"), SavedList, True)
        PathTo.Conf = TestApp.AppDir & "CONF\"
        Dim Cnn = GetOleDbConnection("MDB", PathTo.Conf & "DSOURCES.ACCDB", "", "", "")
        ExecuteDML(Cnn, "DELETE FROM SOURCES", False) : ExecuteDML(Cnn, "DELETE FROM TARGETS", False) : Cnn.Close()
        Dim Db As String = Path.Combine(WorkDir, "PLANT.ACCDB"), Res As String = Path.Combine(WorkDir, "RESULTS.ACCDB")
        MakeNarrowDb(Db)
        MakeNarrowDb(Res, {"RESULTS", "D", "TAG", "V", "TAGS", "TAG", "UNIT"})
        DefineSource("MDB", "ACC1", Db, Boxes:=NarrowBoxes()).Close()
        DefineSource("MDB", "TRG1", Res, Boxes:=New Dictionary(Of Integer, String) From {{10, "RESULTS"}, {11, "TAG"}, {12, "D"}, {13, "V"}}).Close()
        DefineTarget("TRG1", "RESULTS", "R")
        CloseSources() : CloseTargets()
        Return Res
    End Function

    ''' <summary>
    ''' The start's work for the command line given (My.MyApplication.RunCommandLine); True when
    ''' the main window is to open.
    ''' </summary>
    Private Shared Function Run(ByVal CmdLine As String) As Boolean
        G_CommandLineOrig = CmdLine
        G_CommandLine = UpdateCommand(CmdLine)
        Dim Flags As Reflection.BindingFlags = Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public
        Return CBool(GetType(frmGUI).Assembly.GetType("My.MyApplication").GetMethod("RunCommandLine", Flags).Invoke(Nothing, Nothing))
    End Function

    Private Function LogOf(ByVal Name As String) As String
        Return File.ReadAllText(Path.Combine(AppDir, "LOGBOOK", Date.Today.ToString("yyyyMMdd") & "_" & Name & ".LOG"))
    End Function

    ''' <summary>
    ''' /A=AC for one hour: the task's measured values are imported from its source, reconciled,
    ''' stored in its history and exported to its target.
    ''' </summary>
    <Fact>
    Public Sub AutomaticCalculation_ImportsReconcilesStoresAndExports()
        ImportData.Start()
        Dim Res As String = UseSourceAndTarget()
        MakeTask("ACC1")
        For s As Integer = 1 To 3
            BDT.Strm.ExpTag(s) = Tags(s - 1) & "[" & GetVarUnit("S", s) & "]"
        Next s
        BDT.ExpTarget = "TRG1"
        WRK.Path = Path.Combine(AppDir, "TASK") & "\" : WRK.JustName = "MODESAC"
        Assert.True(BDT_Save(WRK.Path & "MODESAC.BDT"))
        Assert.True(IsHistCreated())
        CloseHistory(True)
        TSK.AppVersion = 3
        Assert.False(Run("/A=AC /tN=" & Arg(WRK.Path & "MODESAC.BDT") & " /d1=" & GetAppDateTimeShort(BalEnd.AddHours(-1))))
        Dim Cnn = GetOleDbConnection("MDB", Path.Combine(AppDir, "TASK", "MODESAC.ACCDB"))
        Dim Rows = GetDataset(Cnn, "SELECT H.QNM,H2.DTM,H2.MVAL,H2.RVAL FROM HIST2 H2, HIST H WHERE H2.IDX=H.COUNT AND H.QTP='MF'").Tables(0).Rows.Cast(Of DataRow)()
        Cnn.Close()
        Assert.All(Rows, Sub(R) Assert.Equal(BalEnd.AddHours(-1), CDate(R("DTM"))))
        Dim Rec = Rows.ToDictionary(Function(R) CStr(R("QNM")), Function(R) CDbl(R("RVAL")))
        Assert.Equal(Average(0), CDbl(Rows.First(Function(R) CStr(R("QNM")) = "S1")("MVAL")), 6)
        Assert.Equal(Rec("S1"), Rec("S2") + Rec("S3"), 6)
        Assert.NotEqual(Average(0), Rec("S1"))
        Assert.Equal(Rec("S1"), TargetValue(Res, "R_" & Tags(0), BalEnd), 4)
    End Sub

    ''' <summary>
    ''' /A=AS: simulation 1 of the task (S1 set to 10 and 12, S1 to S3 read) is solved scenario by
    ''' scenario as an automatic calculation solves the task; its table goes to &lt;task&gt;@S1.XLSX.
    ''' </summary>
    <Fact>
    Public Sub AutomaticSimulation_SolvesEachScenario()
        Dim TaskFile As String = TaskCopy("MODESAS")
        SIM_Save(1, "INPUT", "S<S1>") : SIM_Save(1, "OUTPUT", "S<S1>,S<S2>,S<S3>")
        File.WriteAllLines(WRK.Path & "MODESAS@S1.DAT", {"10", "12"})
        Assert.False(Run("/A=AS /tN=" & Arg(TaskFile) & " /sN=1"))
        Using P As New ExcelPackage(New FileInfo(Path.Combine(AppDir, "TASK", "MODESAS@S1.XLSX")))
            Dim Ws As ExcelWorksheet = P.Workbook.Worksheets(1)
            Dim Scenario = Function(N As String) Enumerable.Range(1, Ws.Dimension.End.Row).First(Function(R) Ws.Cells(R, 1).Text = N)
            Dim Out = Function(R As Integer, C As Integer) CDbl(Ws.Cells(R, C).Value)
            For Each R In {Scenario("1"), Scenario("2")}
                Assert.Equal(Out(R, 3) + Out(R, 4), Out(R, 5), 3)
            Next
            Assert.True(Out(Scenario("2"), 3) > Out(Scenario("1"), 3))
        End Using
    End Sub

    ''' <summary>
    ''' /A=AR /eD /t=&lt;group&gt; /pA=&lt;program folder&gt;: the report group of the shared
    ''' templates is made for the period that ends yesterday, into SHARED\REPORT.
    ''' </summary>
    <Fact>
    Public Sub AutomaticReport_MakesTheGroupForYesterday()
        Using P As New ExcelPackage(New FileInfo(Path.Combine(AppDir, "SHARED", "MODESAR~TMPT.XLSX")))
            P.Workbook.Worksheets.Add("FLOWS").Cells("A1").Value = "#D:DPC#"
            P.Save()
        End Using
        Assert.False(Run("/A=AR /eD /t=MODESAR~TMPT /pA=" & Arg(AppDir)))
        Using P As New ExcelPackage(New FileInfo(Path.Combine(AppDir, "SHARED", "REPORT", "MODESAR.XLSX")))
            Assert.Equal(GetAppDate(Date.Today.AddDays(-1)), P.Workbook.Worksheets("FLOWS").Cells("A1").Text)
        End Using
    End Sub

    ''' <summary>
    ''' /A=PUMP: the hour from /d1 of each tag the mapping file names goes from the source to the
    ''' target (averages, /aV); the mapping file is found whatever the case the command line gives
    ''' its name in.
    ''' </summary>
    <Fact>
    Public Sub DataPump_SendsTheMappedTagsToTheTarget()
        ImportData.Start()
        Dim Res As String = UseSourceAndTarget()
        Dim Map As String = Path.Combine(WorkDir, "modes.map")
        File.WriteAllLines(Map, {Tags(0) & ";P-" & Tags(0)})
        TSK.AppVersion = 3
        Assert.False(Run("/A=PUMP /d1=" & GetAppDateTimeShort(BalEnd.AddHours(-1)) & " /tS=60 /sN=acc1 /tN=trg1 /fN=" & Arg(Map) & " /aV"))
        Assert.Contains("Exported values:  1", File.ReadAllText(Path.Combine(WorkDir, "modes.ERR")))
        Assert.Equal(Average(0), TargetValue(Res, "P-" & Tags(0), BalEnd), 6)
    End Sub

    ''' <summary>
    ''' The remote login RECON_USER:/RECON_PASS: (/A=RM) opens the main window with the user
    ''' logged in; a wrong password opens it without a user.
    ''' </summary>
    <Fact>
    Public Sub RemoteLogin_LogsTheUserIn()
        Assert.True(Run("RECON_USER:admin RECON_PASS:admin RECON_LANG:0"))
        Assert.Equal("ADMIN", USR.ID)
        Assert.True(RGT.Admin)
        TestApp.Start()
        TSK.AppVersion = 3
        Assert.True(Run("RECON_USER:admin RECON_PASS:wrong"))
        Assert.True(String.IsNullOrEmpty(USR.ID))
    End Sub

    ''' <summary>
    ''' /A=PDIS: the host names the user and his rank; the main window opens with him registered
    ''' and his own folders made.
    ''' </summary>
    <Fact>
    Public Sub HostStart_RegistersTheHostsUser()
        Assert.True(Run("/A=PDIS /uN=OPER /uR=5 /uL=0"))
        Assert.Equal("OPER", USR.ID)
        Assert.Equal(5, RGT.UserRank)
        Assert.True(Directory.Exists(PathTo.UserPrint))
    End Sub

    ''' <summary>
    ''' A library caller (TSK.DLLMode) opens the task, then solves it by CalculateModel and by
    ''' RunModel.
    ''' </summary>
    <Fact>
    Public Sub Library_OpenTaskAndCalculateModel()
        Dim TaskFile As String = TaskCopy("MODESLIB")
        TSK.DLLMode = True
        Assert.Equal(0, OpenTask(TaskFile))
        Assert.Equal(6, BDT.Strm.n)
        Dim ErrNum As Integer = -1, Solved As Boolean, Status As Double, Iterations As Integer
        Assert.Equal(0, CalculateModel(Nothing, Nothing, 0, ErrNum, Solved, Status, Iterations))
        Assert.True(Solved) : Assert.InRange(Status, 0.0, 1.0) : Assert.True(Iterations > 0)
        Assert.Equal(BDT.Strm.OutV(1) + BDT.Strm.OutV(2), BDT.Strm.OutV(3), 6)
        Assert.NotEqual(BDT.Strm.InV(1), BDT.Strm.OutV(1))
        BDT.Solved = False
        Assert.Equal(0, RunModel())
        Assert.True(BDT.Solved)
    End Sub

    ''' <summary>
    ''' CyclicRun called by a library: each hour of the period is solved and logged, and the caller
    ''' gets the last hour's result.
    ''' </summary>
    <Fact>
    Public Sub Library_CyclicRunSolvesEachStep()
        Dim TaskFile As String = TaskCopy("MODESCYC")
        TSK.DLLMode = True
        Dim ErrNum As Integer = -1, Solved As Boolean, Status As Double
        CyclicRun(0, TaskFile, "01.01.2024 00:00", "01.01.2024 01:00", 60, ErrNum, Solved, Status)
        Assert.Equal(0, ErrNum)
        Assert.True(Solved)
        Assert.InRange(Status, 0.0, 1.0)
        Dim Log As String = LogOf("MODESCYC")
        Assert.Contains("[01.01.2024 00:00; 01.01.2024 01:00)", Log)
        Assert.Contains("[01.01.2024 01:00; 01.01.2024 02:00)", Log)
    End Sub

    ''' <summary>
    ''' The codes a library caller gets: 1 no such task, 2 a task outside a TASK or USER folder,
    ''' 4 a period in the future.
    ''' </summary>
    <Fact>
    Public Sub Library_CallsReturnTheirErrorCodes()
        TSK.DLLMode = True
        Dim TaskFile As String = TaskCopy("MODESERR")
        Assert.Equal(1, OpenTask(Path.Combine(AppDir, "TASK", "NOSUCH.BDT")))
        Dim Outside As String = Path.Combine(WorkDir, "MODESERR.BDT")
        File.Copy(TaskFile, Outside, True)
        Try
            Assert.Equal(2, OpenTask(Outside))
        Finally
            File.Delete(Outside)
        End Try
        Dim ErrNum As Integer, Solved As Boolean, Status As Double
        CyclicRun(0, TaskFile, GetAppDateTimeShort(Now.AddDays(1), True), "", 60, ErrNum, Solved, Status)
        Assert.Equal(4, ErrNum)
    End Sub

    ''' <summary>
    ''' The short form "task@V1 date -NOE" runs the task with its variant 1 (made as Solver >
    ''' Variants makes it, S1 measured 12 instead of 10): the history holds the variant's values.
    ''' </summary>
    <Fact>
    Public Sub AutomaticCalculation_RunsTheNamedVariant()
        TaskCopy("MODESV")
        Assert.True(Task_Load())
        TSK.AutoMode = True
        Assert.Equal(0, RunBase(0))
        TSK.AutoMode = False
        BDT_Curr = CloneObj(BDT) : BDT_Curr2 = CloneObj(BDT)
        RememberTask()
        WorkMode.wMode = 7 : WorkMode.OMode = 1800
        Dim Sames(-1, -1) As String
        VariantsAsBase(Nothing, Sames)
        Using Vari As New frmVari
            Vari.Show()
            Vari.txtHeader.Text = "More feed" : Vari.cboParam.SelectedIndex = 0
            Vari.cmdNew.PerformClick()
            Vari.List1.SelectedIndex = 0
            Vari.cmdOpen.PerformClick()
        End Using
        BDT.Strm.InV(1) = 12
        SaveVariant()
        CloseVariants()
        WorkMode.wMode = 0 : G_VariMode = False
        Assert.True(IsHistCreated())
        CloseHistory(True)
        Assert.Equal("/A=AC /tN=" & App_StartupPath() & "\TASK\MODESV@V1.BDT /d1=01.01.2024 /nE", UpdateCommand("modesv@v1 01.01.2024 -noe"))
        Assert.False(Run("modesv@v1 01.01.2024 -noe"))
        Dim Cnn = GetOleDbConnection("MDB", Path.Combine(AppDir, "TASK", "MODESV.ACCDB"))
        Dim S1 As DataRow = GetDataset(Cnn, "SELECT H2.DTM,H2.MVAL FROM HIST2 H2, HIST H WHERE H2.IDX=H.COUNT AND H.QTP='MF' AND H.QNM='S1'").Tables(0).Rows(0)
        Cnn.Close()
        Assert.Equal(#1/1/2024#, CDate(S1("DTM")))
        Assert.Equal(12.0, CDbl(S1("MVAL")))
    End Sub

End Class
