Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' The task history (Task > history), behind the edition check: the Lite edition keeps these menus disabled, so the
''' tests raise TSK.AppVersion to 3, log in and then use the main window's menus and the dialogs they open.
''' The one-node task of SolverTask is solved for two balance times; its history is an .ACCDB beside the task.
''' </summary>
Public Class HistoryTests
    Implements IDisposable

    Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "dbhist" & Guid.NewGuid.ToString("N")) & "/"
    Private ReadOnly Dialogs As New Answerer
    Private ReadOnly OldPrint As String
    Private SqlSource As Boolean

    Public Sub New()
        SolverTask.Build()
        Directory.CreateDirectory(Dir)
        WRK.Path = Dir : WRK.JustName = "HTASK"
        File.WriteAllText(Dir & "HTASK.BDT", "")
        CloseHistory(True)
        OldPrint = PathTo.UserPrint
        PathTo.UserPrint = Dir
        TSK.AppVersion = 3 : USR.ID = "TEST"
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dialogs.Dispose()
        If SqlSource Then ImportData.Finish()
        CloseHistory(True)
        TSK.AppVersion = 0 : USR.ID = "" : PathTo.UserPrint = OldPrint
        WRK.Path = "" : WRK.JustName = ""
        Try
            Directory.Delete(Dir, True)
        Catch
        End Try
    End Sub

    ''' <summary>Solves the task with S1 measured at Flow for the hour that ends at BalTime2.</summary>
    Private Shared Sub SolveAt(ByVal BalTime2 As String, ByVal Flow As Double)
        BDT.Strm.InV(1) = Flow
        BDT.BalTime2 = BalTime2 : BDT.BalTime1 = GetBalTime1(BalTime2)
        TSK.AutoMode = True
        Try
            Assert.Equal(0, RunBase(0))
        Finally
            TSK.AutoMode = False
        End Try
        Assert.True(BDT.Solved)
    End Sub

    ''' <summary>Rows of S1 in the history: DTM, MVAL, RVAL by time.</summary>
    Private Function StoredS1() As DataTable
        Dim cnn = GetOleDbConnection("MDB", Dir & "HTASK.ACCDB")
        Return GetDataset(cnn, "SELECT H2.DTM,H2.MVAL,H2.RVAL FROM HIST2 H2, HIST H WHERE H2.IDX=H.COUNT AND H.QTP='MF' AND H.QNM='S1' ORDER BY H2.DTM").Tables(0)
    End Function

    <Fact>
    Public Sub HistoryCreatedStoredThinnedExportedAndTrendedFromTheMenus()
        Dim F As frmGUI = TestApp.MainWindow()
        F.SetAllMenus()
        Assert.True(F.mnuTaskHistory0.Enabled)
        F.mnuTaskHistory0.PerformClick()
        Assert.True(File.Exists(Dir & "HTASK.ACCDB"))

        ' the solved results of two balance times: the first by Task > history > store results, the second by choose
        ' a time stamp, whose dialog offers the balance time
        Dim Reconciled As New List(Of Double)
        Dialogs.OnForm = Sub(Frm As Form)
                             If TypeOf Frm Is frmHist Then DirectCast(Frm, frmHist).cmdOK.PerformClick()
                         End Sub
        For k As Integer = 0 To 1
            SolveAt("05.03.2024 1" & (4 + k) & ":00", 100 + 10 * k)
            Reconciled.Add(BDT.Strm.OutV(1))
            F.SetAllMenus()
            If k = 0 Then F.mnuTaskHistory1.PerformClick() Else F.mnuTaskHistory2.PerformClick()
        Next
        Dim t = StoredS1()
        Assert.Equal(2, t.Rows.Count)
        Assert.Equal(#3/5/2024 1:00:00 PM#, t.Rows(0)("DTM"))
        Assert.Equal(110.0, CDbl(t.Rows(1)("MVAL")), 6)
        Assert.Equal(Reconciled(1), CDbl(t.Rows(1)("RVAL")), 6)
        Assert.NotEqual(CDbl(t.Rows(0)("RVAL")), CDbl(t.Rows(1)("RVAL")))

        ' Task > history > delete time stamps: the first one
        Dialogs.OnForm = Sub(Frm As Form)
                             Dim H = TryCast(Frm, frmHist2)
                             If H Is Nothing Then Exit Sub
                             If H.grdDates.Rows.Count = 2 Then
                                 H.grdDates.ClearSelection()
                                 H.grdDates.CurrentCell = H.grdDates.Rows(0).Cells(0)
                                 H.grdDates.Rows(0).Selected = True
                                 H.cmdOK.PerformClick()
                             Else
                                 H.cmdCancel.PerformClick()
                             End If
                         End Sub
        F.SetAllMenus()
        F.mnuTaskHistory3.PerformClick()
        t = StoredS1()
        Assert.Equal(1, t.Rows.Count)
        Assert.Equal(#3/5/2024 2:00:00 PM#, t.Rows(0)("DTM"))

        ' Task > history to Excel: the workbook holds the stored value
        Dim Started As Boolean
        Dialogs.OnForm = Sub(Frm As Form)
                             Dim H = TryCast(Frm, frmHist3)
                             If H Is Nothing Then Exit Sub
                             If Started Then H.Close() Else Started = True : H.cmdOK.PerformClick()
                         End Sub
        F.SetAllMenus()
        F.mnuTask14.PerformClick()
        Dim Book As String = Directory.GetFiles(Dir, "*.XLSX").Single
        Dim Cells = CellValues(Book).Select(Function(v) If(v, "").ToString).ToList
        Assert.Contains("2024-03-05 14:00", Cells)
        Assert.DoesNotContain("2024-03-05 13:00", Cells)
        Assert.Contains("110", Cells)
        Assert.Contains(Cells, Function(v) v <> "" AndAlso Math.Abs(Val(v) - Reconciled(1)) < 0.001)

        ' Task > trends: S1 drawn from the history, its reconciled value at the remaining time stamp
        Dim Curves As New List(Of Object)
        Dialogs.OnForm = Sub(Frm As Form)
                             If TypeOf Frm Is frmChart Then
                                 Dim Graph As Object = GetType(frmChart).GetProperty("zgcTrend", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(Frm)
                                 For Each C As Object In Graph.GraphPane.CurveList
                                     Curves.Add(C)
                                 Next
                                 Frm.Close()
                             ElseIf TypeOf Frm Is frmHist4 Then
                                 Dim H = DirectCast(Frm, frmHist4)
                                 If Curves.Count > 0 Then H.Close() : Exit Sub
                                 H.optType0.Checked = True
                                 H.lstQty3.SelectedIndex = 0
                                 H.cmdOK.PerformClick()
                                 If Curves.Count = 0 Then H.Close()
                             End If
                         End Sub
        F.SetAllMenus()
        F.mnuTask15.PerformClick()
        Dim S1R = Curves.Single(Function(C) C.Label.Text = "S1 - " & Msg(567, 0))
        Assert.Equal(1, CInt(S1R.Points.Count))
        Assert.Equal(Reconciled(1), CDbl(S1R.Points(0).Y), 6)
        Assert.DoesNotContain(Dialogs.Texts, Function(x) x.StartsWith("EXCEPTION"))
    End Sub

    <Fact>
    Public Sub StoringATimeStampAgainReplacesItsValues()
        ' HIST2 has no primary key: the rows of one time stamp are found through its unique index (IDX,DTM,CD)
        Assert.True(IsHistCreated())
        SolveAt("05.03.2024 14:00", 100)
        Assert.True(IsHistRecSaved(Nothing, False))
        SolveAt("05.03.2024 14:00", 104)
        Assert.True(IsHistRecSaved(Nothing, False))
        Dim t = StoredS1()
        Assert.Equal(1, t.Rows.Count)
        Assert.Equal(104.0, CDbl(t.Rows(0)("MVAL")), 6)
        Assert.Equal(BDT.Strm.OutV(1), CDbl(t.Rows(0)("RVAL")), 6)
    End Sub

    <Fact>
    Public Sub ChoosingAStoredTimeStampWithoutASolvedBalanceKeepsItsValues()
        ' Task > history > choose a time stamp, the balance no longer solved: the save stores
        ' nothing (SaveHistRec), so overwriting the stored time stamp leaves its rows.
        Assert.True(IsHistCreated())
        SolveAt("05.03.2024 14:00", 100)
        Assert.True(IsHistRecSaved(Nothing, False))
        BDT.Solved = False
        Dialogs.OnForm = Sub(Frm As Form)
                             If TypeOf Frm Is frmHist Then DirectCast(Frm, frmHist).cmdOK.PerformClick()
                         End Sub
        Dim F As frmGUI = TestApp.MainWindow()
        F.SetAllMenus()
        F.mnuTaskHistory2.PerformClick()
        Dim t = StoredS1()
        Assert.Equal(1, t.Rows.Count)
        Assert.Equal(100.0, CDbl(t.Rows(0)("MVAL")), 6)
    End Sub

    <Fact>
    Public Sub AnOldMdbHistoryIsConvertedWhenTheTaskLooksForItsHistory()
        ' <task>.MDB of an older version: IsHistPresent (task open, menus) makes <task>.ACCDB from it, rows and all
        File.Copy(PathTo.Conf & "TEMP_HST.ACCDB", Dir & "HTASK.MDB")
        Dim cnn = GetOleDbConnection("MDB", Dir & "HTASK.MDB")
        Assert.True(IsNonQueryExecuted(cnn, New List(Of String) From {
            "INSERT INTO HIST (QTP,QID,QNM,CID,CNM) VALUES('MF',1,'S1',0,'')",
            "INSERT INTO HIST2 (IDX,DTM,CD,QUT,MTP,MTAG,MVAL,RVAL,MERR) VALUES(1,#3/5/24 14:00:00#,60,'kg/s','M','FI01',100,102.5,.5)"}))
        cnn.Close()
        Assert.True(IsHistPresent())
        Dim t = StoredS1()
        Assert.Equal(1, t.Rows.Count)
        Assert.Equal(102.5, CDbl(t.Rows(0)("RVAL")))
    End Sub

    ''' <summary>
    ''' Task > history > type history with the task's own (Access) history, no SQL Server history chosen: the screen
    ''' says that it needs one (its history database) and closes, with no error from its loading.
    ''' </summary>
    <Fact>
    Public Sub TypeHistoryWithoutAnSqlServerHistorySaysSo()
        ' A user of full rights (rank 7): the screen asks the others to log in first.
        USR.Rank = "7"
        ' Each dialog is activated as a window manager does when it comes up (Xvfb has none).
        Dialogs.OnForm = Sub(Frm As Form) GetType(Form).GetMethod("OnActivated", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Frm, {EventArgs.Empty})
        Dim F As frmGUI = TestApp.MainWindow()
        F.SetAllMenus()
        F.mnuTaskHistory6.PerformClick()
        Assert.Contains(Dialogs.Texts, Function(x) x.EndsWith(Msg(1174, -1)))
        Assert.Contains(Dialogs.Texts, Function(x) x.EndsWith("Database (SQL Server) not selected !"))
        Assert.DoesNotContain(Dialogs.Texts, Function(x) x.Contains("frmHistTp_Load"))
    End Sub

    ''' <summary>
    ''' The SQL Server source SQLHIST entered in the source screen as a user enters it (ImportData: a source list of its
    ''' own), its server HISTSRV serving the readings and History (the DDL and rows of its history tables, if any); the
    ''' user has full rights (rank 7), and messages are shown.
    ''' </summary>
    Private Sub DefineSqlSource(ByVal History As String)
        ImportData.Start() : SqlSource = True
        ' the program's folder is ImportData's, so that its CONF (the source list) stays when the screen derives the paths
        PathTo.App = WorkDir & "\" : DerivePaths()
        Dim Db As String = Path.Combine(StandIns.ServerStandIn.DataFolder, "HISTSRV.DB")
        MakeNarrowDb(Db)
        If History <> "" Then
            Using c As New Microsoft.Data.Sqlite.SqliteConnection("Data Source=" & Db & ";Pooling=False")
                c.Open()
                Using cmd = c.CreateCommand()
                    cmd.CommandText = History
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        End If
        DefineSource("SQL", "SQLHIST", "PLANT", "sa", "HISTSRV", "pw", Boxes:=NarrowBoxes()).Close()
        TSK.AutoMode = False : USR.ID = "TEST" : USR.Rank = "7"
    End Sub

    ''' <summary>The history tables of an SQL Server history, its task list RECONHIST1 empty.</summary>
    Private Const SqlHistory As String =
        "CREATE TABLE RECONHIST ([COUNT] integer PRIMARY KEY AUTOINCREMENT, QTP text, QID integer, QNM text, CID integer, CNM text, TID integer);" &
        "CREATE TABLE RECONHIST1 ([COUNT] integer PRIMARY KEY AUTOINCREMENT, TASKNM text, TASKDSC text, TASKPRFX text, USR text, DTM datetime, BDT text);" &
        "CREATE TABLE RECONHIST5 (IDX integer, NUM integer, DTM datetime, USR text, QUT text, MTP text, MVAL double, MERR double, COMM text, DTM2 datetime, USR2 text);"

    ''' <summary>
    ''' Opens the type history by Open (the menu, or ErrMan's start), choosing SQLHIST when it asks for its history
    ''' database; gives the rows of its list of models, read once the screen is shown, and then quits it.
    ''' </summary>
    Private Function TypeHistoryModels(ByVal Open As Action) As List(Of String)
        Dim Models As List(Of String) = Nothing
        Dialogs.OnForm = Sub(Frm As Form)
                             If TypeOf Frm Is frmSelec Then
                                 DirectCast(Frm, frmSelec).lvwTag0.Items.Cast(Of ListViewItem).First(Function(x) x.Text = "SQLHIST").Selected = True
                                 DirectCast(Frm, frmSelec).TakeItem()
                             ElseIf TypeOf Frm Is frmHistTp AndAlso CBool(GetType(Form).GetField("shown_raised", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Frm)) Then
                                 Dim H = DirectCast(Frm, frmHistTp)
                                 Models = H.cboTask.Items.Cast(Of Object).Select(Function(x) H.cboTask.GetItemText(x).Trim()).ToList
                                 H.cmdClose.PerformClick()
                             End If
                         End Sub
        Open()
        Return Models
    End Function

    ''' <summary>
    ''' Task > history > type history, choosing an SQL Server source that holds no history (no RECONHIST): the screen
    ''' opens with no model listed, as for a history without the type-history table, not in the 'frmHistTp_Load' box.
    ''' </summary>
    <Fact>
    Public Sub TypeHistoryOfAnSqlSourceWithoutHistoryOpens()
        DefineSqlSource("")
        WRK.Path = Dir : WRK.JustName = "HTASK"
        Dim F As frmGUI = TestApp.MainWindow()
        F.SetAllMenus()
        Dim Models = TypeHistoryModels(Sub() F.mnuTaskHistory6.PerformClick())
        Assert.DoesNotContain(Dialogs.Texts, Function(x) x.Contains("frmHistTp_Load"))
        Assert.Equal({"<Insert model ?>"}, Models)
    End Sub

    ''' <summary>
    ''' Task > history > type history by a user of limited rights: the screen asks for the login once; the login
    ''' cancelled, the screen stays open without asking again.
    ''' </summary>
    <Fact>
    Public Sub TypeHistoryAsksALimitedUserToLogInOnce()
        DefineSqlSource("")
        WRK.Path = Dir : WRK.JustName = "HTASK"
        USR.Rank = "1"
        Dim Logins, Waited As Integer
        Dialogs.OnForm = Sub(Frm As Form)
                             If TypeOf Frm Is frmSelec Then
                                 DirectCast(Frm, frmSelec).lvwTag0.Items.Cast(Of ListViewItem).First(Function(x) x.Text = "SQLHIST").Selected = True
                                 DirectCast(Frm, frmSelec).TakeItem()
                             ElseIf TypeOf Frm Is frmLogin2 Then
                                 Logins += 1
                                 ' Asked again and again, the type history is closed after the third.
                                 If Logins >= 3 Then Application.OpenForms.OfType(Of frmHistTp).Single.DialogResult = DialogResult.Cancel
                                 DirectCast(Frm, frmLogin2).cmdCancel.PerformClick()
                             ElseIf TypeOf Frm Is frmHistTp AndAlso Logins > 0 Then
                                 Waited += 1
                                 If Waited > 5 Then DirectCast(Frm, frmHistTp).cmdClose.PerformClick()
                             End If
                         End Sub
        Dim F As frmGUI = TestApp.MainWindow()
        F.SetAllMenus()
        F.mnuTaskHistory6.PerformClick()
        Assert.Equal(1, Logins)
    End Sub

    ''' <summary>
    ''' ErrMan started without a task (RunErrMan as ErrManStarted calls it, past its checks), choosing an SQL Server
    ''' history that holds no task yet: the type history opens to insert one, not in the 'frmHistTp_Load' box.
    ''' </summary>
    <Fact>
    Public Sub ErrManWithoutATaskOpensTheTypeHistoryOfAnEmptySqlHistory()
        DefineSqlSource(SqlHistory)
        Dim Models = TypeHistoryModels(Sub() RunErrMan(""))
        Assert.DoesNotContain(Dialogs.Texts, Function(x) x.Contains("frmHistTp_Load"))
        Assert.Equal({"<Insert model ?>"}, Models)
    End Sub

    ''' <summary>The rows that list the model PLANT ("Plant model", its file missing from Dir) with its original type.</summary>
    Private Function PlantHistory() As String
        Return "INSERT INTO RECONHIST1 (TASKNM,TASKDSC,TASKPRFX,USR,DTM,BDT) VALUES('PLANT','Plant model','','TEST','2024-05-04 10:00:00','" & Dir.TrimEnd("/"c) & "');" &
               "INSERT INTO RECONHIST (QTP,QID,QNM,CID,CNM,TID) VALUES('MF',1,'S1',0,'',1);" &
               "INSERT INTO RECONHIST5 (IDX,NUM,DTM,USR,QUT,MTP,MVAL,MERR,COMM) VALUES(1,0,'2024-05-04 10:00:00','TEST','kg/s','M',100,2,'');"
    End Function

    ''' <summary>
    ''' The SQL Server history SQLHIST listing the model PLANT (its original type kept in RECONHIST5), and the task
    ''' HTASK open in the main window.
    ''' </summary>
    Private Function HTaskBesidePlantHistory() As frmGUI
        DefineSqlSource(SqlHistory & PlantHistory())
        WRK.Path = Dir : WRK.JustName = "HTASK"
        Dim F As frmGUI = TestApp.MainWindow()
        F.SetAllMenus()
        Return F
    End Function

    ''' <summary>
    ''' Task > history > type history of an SQL Server history that lists the model PLANT (its original type kept in
    ''' RECONHIST5): after Quit the open task HTASK is still the main window's, with its menus.
    ''' </summary>
    <Fact>
    Public Sub TypeHistoryListingModelsKeepsTheOpenTask()
        Dim F As frmGUI = HTaskBesidePlantHistory()
        Dim Models = TypeHistoryModels(Sub() F.mnuTaskHistory6.PerformClick())
        Assert.StartsWith("PLANT ", Models.Last)
        Assert.Equal("HTASK", WRK.JustName)
        Assert.True(F.mnuSystem.Available)
    End Sub

    ''' <summary>
    ''' Task > history > type history of the SQL Server history that lists PLANT, the open task HTASK having its own
    ''' (Access) history: after Quit the task's history is still that one, with the Task > history menu it had.
    ''' </summary>
    <Fact>
    Public Sub TypeHistoryLeavesTheOpenTasksHistorySettings()
        Dim F As frmGUI = HTaskBesidePlantHistory()
        F.mnuTaskHistory0.PerformClick()
        F.SetAllMenus()
        Dim Items = {F.mnuTaskHistory0, F.mnuTaskHistory1, F.mnuTaskHistory2, F.mnuTaskHistory3, F.mnuTaskHistory4}
        Dim Before = (M02_Declar.SQL.HServer, HDB.TaskIdx, String.Join(",", Items.Select(Function(x) x.Enabled)))
        Assert.StartsWith("PLANT ", TypeHistoryModels(Sub() F.mnuTaskHistory6.PerformClick()).Last)
        Assert.Equal(Before, (M02_Declar.SQL.HServer, HDB.TaskIdx, String.Join(",", Items.Select(Function(x) x.Enabled))))
    End Sub

    ''' <summary>
    ''' The exchanger's balance window (right-click on E1 > balance, reconciled values) after the example is reconciled
    ''' with its heat balance (E1 between S2 and S5; water, H2OL(T,P), at 300 kPa; T1-T4 measured at its ends): the heat
    ''' transfer coefficient stands in the label's unit as the task's .RES prints it.
    ''' </summary>
    <Fact>
    Public Sub ExchangerBalanceShowsTheCoefficientOfTheResults()
        SolveExampleWithItsExchanger()
        Dim Line As String = File.ReadAllLines(RF.Res.Replace("\", "/")).Last(Function(l) l.TrimStart().StartsWith("E1 "))
        Dim Printed As Double = Val(Line.Split({" "c}, StringSplitOptions.RemoveEmptyEntries).Last())
        Assert.True(Printed > 100, Line)
        Dim Shown As String = Nothing
        Dialogs.OnForm = Sub(Frm As Form)
                             Dim B = TryCast(Frm, frmBal)
                             If B Is Nothing Then Exit Sub
                             B.optData1.PerformClick()
                             Shown = B.lblHTC.Text
                             B.Close()
                         End Sub
        ImportTests.RightClickItem(TestApp.MainWindow(), 440, 200, "mnuExchangers6")
        Assert.StartsWith(Msg(1290, -1) & GetShortUnitJ(GetTaskUnit("HTC", True)), Shown)
        Assert.Equal(Printed, Val(Shown.Substring(Shown.LastIndexOf(":") + 1)), 0)
    End Sub

    ''' <summary>The example reconciled with E1's heat balance, as the test above describes it; E1 with Passes shell passes.</summary>
    Friend Shared Sub SolveExampleWithItsExchanger(Optional ByVal Passes As Integer = 1)
        EditorTask.LoadExample()
        BDT.T.n = 4 : BDT.P.n = 1 : UpdateArrays()
        Dim Measured() As Double = {0, 80, 45, 20, 44}
        For k As Integer = 1 To 4
            BDT.T.ID(k) = "T" & k : BDT.T.Tp(k) = ValTP.M : BDT.T.InV(k) = Measured(k) : BDT.T.MErr(k) = 1
        Next k
        BDT.P.ID(1) = "P1" : BDT.P.Tp(1) = ValTP.f : BDT.P.InV(1) = 300
        BDT.Exch.HI(1, 0) = -4 : BDT.Exch.HO(1, 0) = -4 : BDT.Exch.CI(1, 0) = -4 : BDT.Exch.CO(1, 0) = -4
        BDT.Exch.HI(1, 1) = 1 : BDT.Exch.HO(1, 1) = 2 : BDT.Exch.CI(1, 1) = 3 : BDT.Exch.CO(1, 1) = 4
        BDT.Exch.HI(1, 2) = 1 : BDT.Exch.HO(1, 2) = 1 : BDT.Exch.CI(1, 2) = 1 : BDT.Exch.CO(1, 2) = 1
        BDT.Exch.BAL(1) = 1 : BDT.Exch.Pass(1) = Passes
        BDT_Init = CloneObj(BDT)
        SLV.BilTep = 1
        TSK.AutoMode = True
        Try
            Assert.Equal(0, RunBase(0))
        Finally
            TSK.AutoMode = False
        End Try
        Assert.True(BDT.Solved)
    End Sub

    ''' <summary>Every cell value of a workbook, read with the program's EPPlus.</summary>
    Private Shared Function CellValues(ByVal Book As String) As List(Of Object)
        Dim Values As New List(Of Object)
        Dim PackageType As Type = Type.GetType("OfficeOpenXml.ExcelPackage, EPPlus")
        Using Package As IDisposable = CType(Activator.CreateInstance(PackageType, New FileInfo(Book)), IDisposable)
            Dim P As Object = Package
            For Each Sheet As Object In P.Workbook.Worksheets
                If Sheet.Dimension Is Nothing Then Continue For
                For r As Integer = 1 To CInt(Sheet.Dimension.End.Row)
                    For c As Integer = 1 To CInt(Sheet.Dimension.End.Column)
                        Values.Add(Sheet.Cells(r, c).Value)
                    Next
                Next
            Next
        End Using
        Return Values
    End Function

    ''' <summary>
    ''' The SQL Server history SQLHIST listing PLANT (described, its file gone), with RECONHIST2, where the model's values
    ''' go; ImportData's task, its flows 1 = 1 + 1 measured within 0.5 (a gross error), saved and open. "&lt;Another
    ''' model ?&gt;" opens it, moves its storage to SQLHIST, solves it and opens the gross-error elimination; after Close
    ''' the model is listed and selected, and the history tables hold it. PLANT then chosen and Calc asks under its own
    ''' description.
    ''' </summary>
    <Fact>
    Public Sub InsertedModelIsListedAndStoredInTheSqlHistory()
        DefineSqlSource(SqlHistory &
            "CREATE TABLE RECONHIST2 (IDX integer, DTM datetime, CD integer, QUT text, MTP text, MTAG text, MVAL double, RVAL double, MERR double);" & PlantHistory())
        My.Computer.FileSystem.CopyDirectory(TestApp.AppDir & "DATA", WorkDir & "\DATA", True)
        MakeTask("SQLHIST")
        For s As Integer = 1 To 3 : BDT.Strm.MErr(s) = 0.5 : Next
        BDT.BalTime2 = GetAppDateTimeShort(BalEnd)
        Task_Save()
        Dim Models As List(Of String) = Nothing, Selected As String = Nothing
        Dialogs.OnForm = New Action(Of Form)(
            Sub(Frm As Form)
                If TypeOf Frm Is frmSelec Then
                    DirectCast(Frm, frmSelec).lvwTag0.Items.Cast(Of ListViewItem).First(Function(x) x.Text = "SQLHIST").Selected = True
                    DirectCast(Frm, frmSelec).TakeItem()
                ElseIf TypeOf Frm Is frmHistTp Then
                    If Not CBool(GetType(Form).GetField("shown_raised", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Frm)) Then Exit Sub
                    Dim T = DirectCast(Frm, frmHistTp)
                    T.cboTask.SelectedIndex = 1 : T.cboTask.SelectedIndex = 0 ' PLANT, then "<Another model ?>"
                    Models = T.cboTask.Items.Cast(Of Object).Select(Function(x) T.cboTask.GetItemText(x).Trim()).ToList
                    Selected = T.cboTask.Text
                    T.cboTask.SelectedIndex = T.cboTask.FindString("PLANT")
                    GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(T.imgCalc, {EventArgs.Empty})
                    T.cmdClose.PerformClick()
                ElseIf TypeOf Frm Is frmElim Then
                    DirectCast(Frm, frmElim).cmdClose.PerformClick()
                ElseIf Frm.AcceptButton IsNot Nothing Then
                    CType(Frm.AcceptButton, Button).PerformClick() ' the file dialog, its file named
                Else
                    Frm.Close() ' the results
                End If
            End Sub)
        Dim F As frmGUI = TestApp.MainWindow()
        F.SetAllMenus()
        F.mnuTaskHistory6.PerformClick()
        Assert.DoesNotContain(Dialogs.Texts, Function(x) x.StartsWith("EXCEPTION"))
        Assert.Contains(Models, Function(x) x.StartsWith("IMPTASK "))
        Assert.StartsWith("IMPTASK ", Selected)
        Assert.Contains(Dialogs.Texts, Function(x) x.StartsWith("Model ""PLANT"" (Plant model):"))
        Using c As New Microsoft.Data.Sqlite.SqliteConnection("Data Source=" & IO.Path.Combine(StandIns.ServerStandIn.DataFolder, "HISTSRV.DB") & ";Pooling=False")
            c.Open()
            For Each Table In {"RECONHIST1", "RECONHIST", "RECONHIST5"}
                Using cmd = c.CreateCommand()
                    cmd.CommandText = "SELECT COUNT(*) FROM " & Table
                    Assert.True(CLng(cmd.ExecuteScalar()) > 0, Table)
                End Using
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Answers the program's dialogs: a message box gets the Yes button (else its first one); the topmost other modal
    ''' form is handed to OnForm through the message loop, so that the dialogs it opens in turn are answered too.
    ''' </summary>
    Private Class Answerer
        Implements IDisposable
        Private ReadOnly Tick As New Timer With {.Interval = 100}
        Private ReadOnly Handling As New HashSet(Of Form)
        Public ReadOnly Texts As New List(Of String)
        Public OnForm As Action(Of Form)

        Public Sub New()
            AddHandler Tick.Tick, AddressOf OnTick
            Tick.Start()
        End Sub

        Private Sub OnTick(sender As Object, e As EventArgs)
            Dim Open = Application.OpenForms.Cast(Of Form).Where(Function(f) f.Visible).ToList
            Dim Box = Open.FirstOrDefault(Function(f) f.GetType.Name.Contains("MessageBox"))
            If Box IsNot Nothing Then
                Texts.Add(Box.Text & ": " & CStr(Box.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)?.GetValue(Box)))
                Dim Buttons = Controls(Box).OfType(Of Button).ToList
                Dim B = If(Buttons.FirstOrDefault(Function(x) x.Text.Replace("&", "") = "Yes"), Buttons.FirstOrDefault())
                If B IsNot Nothing Then B.PerformClick() Else Box.Close()
            ElseIf OnForm IsNot Nothing Then
                Dim Top = Open.LastOrDefault(Function(f) f.Modal)
                If Top Is Nothing OrElse Handling.Contains(Top) Then Exit Sub
                Handling.Add(Top)
                Top.BeginInvoke(New Action(Sub()
                                               Try
                                                   OnForm(Top)
                                               Catch ex As Exception
                                                   Texts.Add("EXCEPTION " & ex.ToString)
                                                   Top.Close()
                                               Finally
                                                   Handling.Remove(Top)
                                               End Try
                                           End Sub))
            End If
        End Sub

        Private Shared Iterator Function Controls(c As Control) As IEnumerable(Of Control)
            For Each x As Control In c.Controls
                Yield x
                For Each y In Controls(x) : Yield y : Next
            Next
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Tick.Stop() : Tick.Dispose()
        End Sub
    End Class
End Class
