Imports System.Drawing

''' <summary>
''' The start, the command line and the main window's schema: drawing, hit tests and the rules
''' that enable the menus.
''' </summary>
Public Class ShellTests

    Public Sub New()
        TestApp.Start()
    End Sub

    ''' <summary>
    ''' Nodes N1 and N2, stream S1 from N1 to N2, exchanger E1 and note NOTE, at zoom 1.
    ''' </summary>
    Private Shared Sub MakeSchema()
        InitReconVariables()
        WRK.Path = TestApp.AppDir & "TASK\" : WRK.JustName = "SHELLTEST" : WRK.Ext = ".BDT"
        BDT.Node.n = 2 : BDT.Strm.n = 1 : BDT.Exch.n = 1 : BDT.Com.n = 1
        UpdateArrays()
        RedimPresGUI(CFG.IncidMax, CFG.FractMax)
        BDT.Node.ID(1) = "N1" : GUI.X1N(1) = 100 : GUI.Y1N(1) = 100 : GUI.X2N(1) = 180 : GUI.Y2N(1) = 140
        BDT.Node.ID(2) = "N2" : GUI.X1N(2) = 300 : GUI.Y1N(2) = 100 : GUI.X2N(2) = 380 : GUI.Y2N(2) = 140
        BDT.Node.BaN(1) = 1 : BDT.Node.BaN(2) = 1
        BDT.Strm.ID(1) = "S1" : BDT.SN1(1) = 1 : BDT.SN2(1) = 2 : BDT.MS(1) = 1
        GUI.PPL(1) = 1 : GUI.SDir(1) = 1
        GUI.X1F(1, 1) = 180 : GUI.Y1F(1, 1) = 120 : GUI.X2F(1, 1) = 300 : GUI.Y2F(1, 1) = 120
        GUI.X1S(1) = 240 : GUI.Y1S(1) = 160
        BDT.Exch.ID(1) = "E1" : GUI.xCTR(1) = 240 : GUI.yCTR(1) = 250 : GUI.rCirc(1) = 20
        BDT.Com.Txt(1) = "NOTE" : GUI.X1D(1) = 240 : GUI.Y1D(1) = 40
        IncidStreams()
        SetColor_Strm(1)
        BDT.Solved = False
        ZM.X1 = 0 : ZM.Y1 = 0 : ZM.FactX = 1 : ZM.FactY = 1 : ZM.GridLines = False : ZM.StrmValues = False
        WorkMode.wMode = 0 : WorkMode.OMode = 0
        DrawSchema(False)
    End Sub

    <Fact>
    Public Sub StartReadsTextsAndSetsLiteLimits()
        Assert.Equal(0, TSK.AppVersion)
        Assert.Equal(20, Max.NN)
        Assert.Equal(50, Max.NS)
        Assert.DoesNotContain("missing text database", Msg(648))
        Assert.NotEqual("", Msg(648))
    End Sub

    <Fact>
    Public Sub DescFormGivesTheMenusTheirCaptions()
        Dim F As frmGUI = TestApp.MainWindow()
        F.DescForm()
        Assert.Equal(Msg(648), F.mnuTask.Text)
        Assert.Equal(Msg(741), F.mnuNodes0.Text)
        Assert.Equal(F.mnuAccessoriesUE1.Text, F.mnuRM15.Text)
        ' The tree InitializeComponent builds: a Nodes item's place in its menu is its number.
        Assert.Same(F.mnuNodes14, F.mnuNodes.DropDownItems(14))
        Assert.Same(F.mnuSystemZoom6, F.mnuSystem2.DropDownItems(6))
    End Sub

    <Fact>
    Public Sub SchemaIsDrawnIntoTheWindowBitmap()
        MakeSchema()
        Dim Bmp As Bitmap = CType(TestApp.MainWindow().BackgroundImage, Bitmap)
        Dim Back As Integer = ColorTranslator.FromOle(CFG.BColor).ToArgb
        ' The stream line between the nodes, and the node's frame.
        Assert.NotEqual(Back, Bmp.GetPixel(200, 120 + G_MenuH).ToArgb)
        Assert.NotEqual(Back, Bmp.GetPixel(100, 120 + G_MenuH).ToArgb)
        Assert.Equal(Back, Bmp.GetPixel(240, 330 + G_MenuH).ToArgb)
        Assert.True(ZM.LimX2 >= 380 AndAlso ZM.LimX1 <= 100)
    End Sub

    <Fact>
    Public Sub HitTestsFindTheObjectUnderThePointer()
        MakeSchema()
        Dim Pos As Integer, Strip As Boolean, FX, FY As Single
        Dim M As Integer = G_MenuH
        Assert.True(IsNodeHit(150, 120 + M, Pos, Strip, FX, FY))
        Assert.Equal(1, Pos) : Assert.False(Strip)
        ' On the edge strip the stream's attach point is the node's edge.
        Assert.True(IsNodeHit(382, 120 + M, Pos, Strip, FX, FY) = False)
        Assert.True(IsNodeHit(378, 120 + M, Pos, Strip, FX, FY))
        Assert.Equal(2, Pos) : Assert.True(Strip) : Assert.Equal(380.0F, FX)
        Assert.True(IsStrmHit(240, 122 + M, Pos)) : Assert.Equal(1, Pos)
        Assert.False(IsStrmHit(240, 200 + M, Pos))
        Assert.True(IsExchHit(250, 260 + M, Pos)) : Assert.Equal(1, Pos)
        Assert.False(IsExchHit(262, 270 + M, Pos))
        Assert.True(IsDescHit(240, 40 + M, Pos)) : Assert.Equal(1, Pos)
        Assert.False(IsDescHit(240, 300 + M, Pos))
        ' Zoomed in twice, the same node lies twice as far from the origin.
        ZM.FactX = 2 : ZM.FactY = 2
        Assert.True(IsNodeHit(300, 240 + M, Pos, Strip, FX, FY)) : Assert.Equal(1, Pos)
    End Sub

    ''' <summary>
    ''' The print preview's page: the displayed screen scaled into the page margins, blank
    ''' outside its frame, one page, and the window's zoom left as it was.
    ''' </summary>
    <Fact>
    Public Sub PrintPageDrawsTheSchemaInsideItsFrame()
        MakeSchema()
        G_PrintWholeSchema = False
        Using Bmp As New Bitmap(1100, 850), G As Graphics = Graphics.FromImage(Bmp), Dlg As New ClsSchemaPreviewDialog
            G.Clear(Color.White)
            Dim Args As New Printing.PrintPageEventArgs(G, New Rectangle(50, 50, 1000, 750), New Rectangle(0, 0, 1100, 850), Nothing)
            Dlg.OnMyPrintPage(Nothing, Args)
            Assert.False(Args.HasMorePages)
            Dim Inked As Integer = 0
            For X As Integer = 60 To 1040 Step 4
                For Y As Integer = 60 To 790 Step 4
                    If Bmp.GetPixel(X, Y).ToArgb <> Color.White.ToArgb Then Inked += 1
                Next
            Next
            Assert.True(Inked > 1000)
            Assert.Equal(Color.White.ToArgb, Bmp.GetPixel(1080, 820).ToArgb)
        End Using
        Assert.Equal(1.0, ZM.FactX)
    End Sub

    <Fact>
    Public Sub MenusFollowTheEditionAndTheTask()
        MakeSchema()
        Dim F As frmGUI = TestApp.MainWindow()
        F.SetMenuNodes(True, TSK.AppVersion >= 3)
        Assert.True(F.mnuNodes0.Enabled)
        Assert.False(F.mnuNodes10.Enabled)
        BDT.Node.n = Max.NN
        F.SetMenuNodes(True, False)
        Assert.False(F.mnuNodes0.Enabled)
        BDT.Node.n = 2
        F.SetMenuBar()
        Assert.True(F.mnuNodes.Enabled)
        WRK.JustName = ""
        F.SetMenuBar()
        Assert.False(F.mnuNodes.Enabled)
        F.SetMenuTask()
        Assert.False(F.mnuTask8.Enabled)
    End Sub

    <Fact>
    Public Sub CommandLineShortFormsAndModes()
        Assert.Equal("/A=AR /eD /nD=15", UpdateCommand("a15"))
        Dim Cmd As String = UpdateCommand("RECON_USER:joe RECON_PASS:pw RECON_LANG:9")
        Dim User As String = "", Pass As String = "", Lang As String = ""
        Assert.True(IsRunningUnderRM(Cmd, User, Pass, Lang))
        Assert.Equal("JOE", User) : Assert.Equal("PW", Pass) : Assert.Equal("4", Lang)

        ParAC.Ac = "AC"
        Dim MyWRK As New TypeWRK, MyUSR As New TypeUsr
        Cmd = "/A=AC /tN=C:\APP\TASK\PLANT.BDT /dS=60 /nE"
        Assert.Equal("AC", GetProcessRequired(Cmd))
        ' Without a date or /nI there is nothing to calculate.
        Assert.False(IsCalculationRequired(Cmd, ParAC, MyWRK, MyUSR))
        Assert.Equal("PLANT", MyWRK.JustName) : Assert.Equal("C:\APP\TASK\", MyWRK.Path)
        Assert.Equal(60, ParAC.StepMinutes) : Assert.True(ParAC.NoExport) : Assert.False(ParAC.NoImport)
        Assert.True(IsCalculationRequired(Cmd & " /d1=01.01.2024", ParAC, MyWRK, MyUSR))
        ParAC.Ac = "GEE"
        Assert.False(IsCalculationRequired(Cmd & " /nI", ParAC, MyWRK, MyUSR))

        Dim P As String = "", N As String = "", E As String = "", Sim As String = ""
        Assert.True(IsSimulationRequired("/A=AS /tN=C:\APP\TASK\X.BDT /sN=3", P, N, E, Sim))
        Assert.Equal("X", N) : Assert.Equal("3", Sim)
        Assert.False(IsSimulationRequired("/A=AC /tN=C:\APP\TASK\X.BDT", P, N, E, Sim))

        Dim Proc As String = "", D1 As String = "", D2 As String = "", Src As String = "", Trg As String = "", Fil As String = ""
        Dim Stp, Per As Integer, Avg, Rec As Boolean
        Assert.True(IsDataPumpingRequired("/A=PUMP /d1=01.01.2024 /tS=2000 /sN=SRC /tN=TRG /fN=MAP.TXT", Proc, D1, D2, Stp, Src, Trg, Fil, Per, Avg, Rec))
        Assert.Equal(1440, Stp)
        Assert.False(IsDataPumpingRequired("/A=PUMP /sN=SRC /tN=SRC /fN=MAP.TXT", Proc, D1, D2, Stp, Src, Trg, Fil, Per, Avg, Rec))
    End Sub

    ''' <summary>
    ''' The program started in an automatic mode without a licence refuses, says why in the log
    ''' and ends. The task is named as a UNC-style path, which BasePath reads and Mono maps to /.
    ''' </summary>
    <Fact>
    Public Sub AutomaticModeWithoutLicenceIsRefusedInTheLog()
        Dim ExeDir As String = AppDomain.CurrentDomain.BaseDirectory
        Dim TaskFile As String = IO.Path.Combine(ExeDir, "TASK", "AUTOTEST.BDT")
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(TaskFile))
        IO.File.WriteAllText(TaskFile, "")
        Dim LogFile As String = IO.Path.Combine(ExeDir, "LOGBOOK", Date.Today.ToString("yyyyMMdd") & "_AUTOTEST.LOG")
        If IO.File.Exists(LogFile) Then IO.File.Delete(LogFile)
        ' Mono reads a backslash in quotes as an escape, so each is doubled.
        Dim TaskArg As String = ("\\" & TaskFile.TrimStart("/"c).Replace("/", "\")).Replace("\", "\\")
        Dim Info As New ProcessStartInfo("mono", """" & IO.Path.Combine(ExeDir, "Torlafen.Net.exe") & """ /A=AC ""/tN=" & TaskArg & """")
        Info.UseShellExecute = False
        Info.EnvironmentVariables("MONO_IOMAP") = "all"
        Using Proc As Process = Process.Start(Info)
            Assert.True(Proc.WaitForExit(60000))
        End Using
        Assert.Contains("Professional version required for an automatic mode", IO.File.ReadAllText(LogFile))
    End Sub

    ''' <summary>
    ''' Task > Import > From PI (item 9) behind the edition check, as a user runs it: the task's references name a PI
    ''' source, the balance time is confirmed in the picker, and the hour's values come in from the PI server.
    ''' </summary>
    <Fact>
    Public Sub TaskImportItem9ImportsThePIValues()
        ImportData.Start()
        Try
            MakeHistorian("PISRV")
            Dim Boxes As New Dictionary(Of Integer, String) From {{10, "PI"}, {11, "TAG"}, {12, "TIME"}, {13, "VALUE"}}
            DefineSource("PIS", "PI1", "", Srv:="PISRV", Boxes:=Boxes).Close()
            MakeTask("PI1")
            BDT.BalTime2 = GetAppDateTimeShort(BalEnd)
            TSK.AutoMode = False
            Dim G As frmGUI = TestApp.MainWindow()
            USR.ID = "TESTER"
            G.SetAllMenus()
            Assert.True(G.mnuTaskImport9.Enabled)
            Using Answers As New DialogAnswerer With {.OnForm = Sub(Frm) If TypeOf Frm Is frmDate Then DirectCast(Frm, frmDate).cmdOK.PerformClick()}
                G.mnuTaskImport9.PerformClick()
            End Using
            AssertImported()
        Finally
            ImportData.Finish()
        End Try
    End Sub

End Class
