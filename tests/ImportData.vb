Imports System.IO
Imports System.Windows.Forms
Imports Microsoft.Data.Sqlite

''' <summary>
''' Data the import tests make: a small task with measured streams and a temperature, readings of its tags in each
''' kind of source for one balance hour, and the source definitions entered in the source screen (frmSrc) as a user
''' enters them. The Professional edition is set here: imports and exports lie behind the edition check.
''' </summary>
Public Module ImportData

    ''' <summary>Balance hour of the tests: 04.05.2024 09:00-10:00.</summary>
    Public ReadOnly BalEnd As New Date(2024, 5, 4, 10, 0, 0)
    Public ReadOnly Tags() As String = {"FI-S1", "FI-S2", "FI-S3", "TI-T1"}
    ''' <summary>Readings of each tag in the hour; their average is what an import must give.</summary>
    Public ReadOnly Readings()() As Double = {New Double() {98, 102}, New Double() {61, 59}, New Double() {34, 36}, New Double() {80, 84}}

    ''' <summary>Reading k of tag i: those of the test hour, then those of each later hour, 10 above those of the hour before.</summary>
    Public Function Reading(i As Integer, k As Integer) As Double
        Return Readings(i)(k Mod Readings(i).Length) + 10 * (k \ Readings(i).Length)
    End Function

    Public Function Average(i As Integer) As Double
        Return Readings(i).Average()
    End Function

    ''' <summary>
    ''' A folder of this test process alone (several runs of the suite may go on at once); folders left by ended
    ''' processes are removed the first time.
    ''' </summary>
    Public ReadOnly Property WorkDir As String
        Get
            If mWorkDir Is Nothing Then
                For Each old In Directory.GetDirectories(Path.GetTempPath(), "importtests-*")
                    Dim pid As Integer
                    If Integer.TryParse(Path.GetFileName(old).Substring(12), pid) AndAlso Not IsAlive(pid) Then
                        Try : Directory.Delete(old, True) : Catch : End Try
                    End If
                Next
                mWorkDir = Path.Combine(Path.GetTempPath(), "importtests-" & Process.GetCurrentProcess().Id)
            End If
            Directory.CreateDirectory(mWorkDir)
            Return mWorkDir
        End Get
    End Property
    Private mWorkDir As String

    Private Function IsAlive(pid As Integer) As Boolean
        Try
            Return Not Process.GetProcessById(pid).HasExited
        Catch
            Return False
        End Try
    End Function

    ''' <summary>Start behind the edition check, with messages to the log, an empty source list and a fresh server folder.</summary>
    Private Saved As (AppVersion As Integer, AutoMode As Boolean, AutoTime2 As String, Conf As String, Log As String)

    Public Sub Start()
        TestApp.Start()
        Saved = (TSK.AppVersion, TSK.AutoMode, TSK.AutoTime2, PathTo.Conf, RF.LOG)
        TSK.AppVersion = 3
        TSK.AutoMode = True
        RF.LOG = Path.Combine(WorkDir, "IMPORT.LOG")
        File.WriteAllText(RF.LOG, "")
        CloseSources()
        ' A configuration folder of its own: a copy of the program's (templates such as Empty.ACCDB), with an empty
        ' source list.
        Directory.CreateDirectory(Path.Combine(WorkDir, "CONF"))
        For Each f In Directory.GetFiles(Path.Combine(TestApp.AppDir.TrimEnd("\"c), "CONF"))
            File.Copy(f, Path.Combine(WorkDir, "CONF", Path.GetFileName(f)), True)
        Next
        PathTo.Conf = WorkDir & "\CONF\"
        Dim cnn = GetOleDbConnection("MDB", PathTo.Conf & "DSOURCES.ACCDB", "", "", "")
        ExecuteDML(cnn, "DELETE FROM SOURCES", False)
        ExecuteDML(cnn, "DELETE FROM TARGETS", False)
        cnn.Close()
        StandIns.ServerStandIn.DataFolder = Path.Combine(WorkDir, "SERVERS")
        If Directory.Exists(StandIns.ServerStandIn.DataFolder) Then Directory.Delete(StandIns.ServerStandIn.DataFolder, True)
        Directory.CreateDirectory(StandIns.ServerStandIn.DataFolder)
    End Sub

    ''' <summary>Puts back what Start changed: edition, unattended mode, paths; closes the sources and removes the saved task.</summary>
    Public Sub Finish()
        CloseSources()
        KillFile(Path.Combine(WorkDir, "IMPTASK.BDT"))
        TSK.AppVersion = Saved.AppVersion : TSK.AutoMode = Saved.AutoMode : TSK.AutoTime2 = Saved.AutoTime2
        PathTo.Conf = Saved.Conf : RF.LOG = Saved.Log
    End Sub

    ''' <summary>
    ''' Time stamps of the readings: the start and the middle of the hour ending at BalEnd, so that their plain average
    ''' is also the time-weighted one the historians compute.
    ''' </summary>
    Public Function ReadingTime(k As Integer) As Date
        Return BalEnd.AddMinutes(-60 + 30 * k)
    End Function

    ''' <summary>The data file of a historian (OPC HDA, PI, PHD) in the server folder: tag;time;value[;unit].</summary>
    Public Sub MakeHistorian(ByVal Server As String)
        Dim Lines As New List(Of String)
        For i As Integer = 0 To Tags.Length - 1
            For k As Integer = 0 To Readings(i).Length - 1
                Lines.Add(Tags(i) & ";" & ReadingTime(k).ToString("yyyy-MM-dd HH:mm:ss") & ";" &
                          Readings(i)(k).ToString(Globalization.CultureInfo.InvariantCulture) & If(k = 0, ";" & If(i = 3, "C", "T/H"), ""))
            Next k
        Next i
        File.WriteAllLines(Path.Combine(StandIns.ServerStandIn.DataFolder, Server & ".CSV"), Lines)
    End Sub

    ''' <summary>
    ''' An SQLite file with the narrow table of the readings, VTAB(D, TAG, V) unless Names gives the table and its time,
    ''' tag and value columns, then the tag table and its tag and unit columns (TAGS(TAG, UNIT) by default). With
    ''' Status, the readings table also has that status column (192) and a GOODNESS column (0) to filter it by. With
    ''' Hours, the later hours' readings too (Reading).
    ''' </summary>
    Public Sub MakeNarrowDb(ByVal FilePath As String, Optional ByVal Names() As String = Nothing, Optional ByVal Status As String = "", Optional ByVal Hours As Integer = 1)
        If Names Is Nothing Then Names = {"VTAB", "D", "TAG", "V", "TAGS", "TAG", "UNIT"}
        If File.Exists(FilePath) Then File.Delete(FilePath)
        Dim Q1 As String = If(Status = "", "", ", " & Status & ", GOODNESS"), Q2 As String = If(Status = "", "", ", 192, 0")
        Using c As New SqliteConnection("Data Source=" & FilePath & ";Pooling=False")
            c.Open()
            Using cmd = c.CreateCommand()
                cmd.CommandText = String.Format("CREATE TABLE {0} ({1} DATETIME, {2} TEXT, {3} DOUBLE{7}); CREATE TABLE {4} ({5} TEXT, {6} TEXT)",
                                                Names(0), Names(1), Names(2), Names(3), Names(4), Names(5), Names(6), Q1.Replace("GOODNESS", "GOODNESS INTEGER"))
                cmd.ExecuteNonQuery()
                For i As Integer = 0 To Tags.Length - 1
                    For k As Integer = 0 To Hours * Readings(i).Length - 1
                        cmd.CommandText = String.Format("INSERT INTO {0} ({1}, {2}, {3}{4}) VALUES (@t, @tag, @v{5})",
                                                        Names(0), Names(1), Names(2), Names(3), Q1, Q2)
                        Run(cmd, ReadingTime(k).ToString("yyyy-MM-dd HH:mm:ss"), Tags(i), Reading(i, k))
                    Next k
                    cmd.CommandText = "INSERT INTO " & Names(4) & " VALUES (@tag, @t)"
                    Run(cmd, If(i = 3, "C", "T/H"), Tags(i))
                Next i
            End Using
        End Using
    End Sub

    ''' <summary>Runs the command with the values @t, @tag and @v (those given).</summary>
    Private Sub Run(ByVal cmd As SqliteCommand, ByVal T As String, ByVal Tag As String, Optional ByVal V As Object = Nothing)
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@t", T) : cmd.Parameters.AddWithValue("@tag", Tag)
        If V IsNot Nothing Then cmd.Parameters.AddWithValue("@v", V)
        cmd.ExecuteNonQuery()
    End Sub

    ''' <summary>The value of Tag at Dtm in the table RESULTS (D, TAG, V) of an export target's database.</summary>
    Public Function TargetValue(ByVal Res As String, ByVal Tag As String, ByVal Dtm As Date) As Double
        Using C As New SqliteConnection("Data Source=" & Res & ";Pooling=False")
            C.Open()
            Dim Cmd = C.CreateCommand()
            Cmd.CommandText = "SELECT V FROM RESULTS WHERE TAG=@tag AND D=@t"
            Cmd.Parameters.AddWithValue("@tag", Tag) : Cmd.Parameters.AddWithValue("@t", Dtm.ToString("yyyy-MM-dd HH:mm:ss"))
            Return CDbl(Cmd.ExecuteScalar())
        End Using
    End Function

    ''' <summary>A workbook with the narrow sheet VTAB (D, TAG, V) of the readings (with Hours, the later hours' too) and the sheet TAGS (TAG, UNIT).</summary>
    Public Sub MakeNarrowWorkbook(ByVal FilePath As String, Optional ByVal Hours As Integer = 1)
        If File.Exists(FilePath) Then File.Delete(FilePath)
        Using p As New OfficeOpenXml.ExcelPackage(New FileInfo(FilePath))
            Dim ws = p.Workbook.Worksheets.Add("VTAB")
            ws.Cells(1, 1).Value = "D" : ws.Cells(1, 2).Value = "TAG" : ws.Cells(1, 3).Value = "V"
            Dim r As Integer = 2
            For i As Integer = 0 To Tags.Length - 1
                For k As Integer = 0 To Hours * Readings(i).Length - 1
                    ws.Cells(r, 1).Value = ReadingTime(k) : ws.Cells(r, 1).Style.Numberformat.Format = "yyyy-mm-dd hh:mm:ss"
                    ws.Cells(r, 2).Value = Tags(i) : ws.Cells(r, 3).Value = Reading(i, k)
                    r += 1
                Next k
            Next i
            Dim wt = p.Workbook.Worksheets.Add("TAGS")
            wt.Cells(1, 1).Value = "TAG" : wt.Cells(1, 2).Value = "UNIT"
            For i As Integer = 0 To Tags.Length - 1
                wt.Cells(i + 2, 1).Value = Tags(i) : wt.Cells(i + 2, 2).Value = If(i = 3, "C", "T/H")
            Next i
            p.Save()
        End Using
    End Sub

    ''' <summary>A text source file: header "D;TAG;V" and one line per reading (time as the program writes it).</summary>
    Public Sub MakeNarrowText(ByVal FilePath As String)
        Dim Lines As New List(Of String) From {"D;TAG;V"}
        For i As Integer = 0 To Tags.Length - 1
            For k As Integer = 0 To Readings(i).Length - 1
                Lines.Add(GetAppDateTime(ReadingTime(k), False) & ";" & Tags(i) & ";" & Readings(i)(k).ToString(Globalization.CultureInfo.InvariantCulture))
            Next k
        Next i
        Directory.CreateDirectory(Path.GetDirectoryName(FilePath))
        File.WriteAllLines(FilePath, Lines)
    End Sub

    ''' <summary>A dBase III table: character fields (name, length) and a numeric value field V when given.</summary>
    Public Sub WriteDbf(ByVal FilePath As String, ByVal Fields() As String, ByVal Lengths() As Integer, ByVal Rows As List(Of String()))
        Dim Enc = Text.Encoding.ASCII
        Dim RecLen As Integer = 1 + Lengths.Sum()
        Dim HdrLen As Integer = 32 + 32 * Fields.Length + 1
        Using w As New BinaryWriter(File.Create(FilePath))
            w.Write(CByte(3)) : w.Write(CByte(124)) : w.Write(CByte(5)) : w.Write(CByte(4))
            w.Write(Rows.Count) : w.Write(CShort(HdrLen)) : w.Write(CShort(RecLen)) : w.Write(New Byte(19) {})
            For i As Integer = 0 To Fields.Length - 1
                Dim Name(10) As Byte
                Enc.GetBytes(Fields(i)).CopyTo(Name, 0)
                w.Write(Name) : w.Write(CByte(Asc(If(Fields(i) = "V", "N", "C")))) : w.Write(New Byte(3) {})
                w.Write(CByte(Lengths(i))) : w.Write(CByte(If(Fields(i) = "V", 3, 0))) : w.Write(New Byte(13) {})
            Next i
            w.Write(CByte(&HD))
            For Each r In Rows
                w.Write(CByte(&H20))
                For i As Integer = 0 To Fields.Length - 1
                    Dim v As String = If(Fields(i) = "V", r(i).PadLeft(Lengths(i)), r(i).PadRight(Lengths(i)))
                    w.Write(Enc.GetBytes(v.Substring(0, Lengths(i))))
                Next i
            Next r
            w.Write(CByte(&H1A))
        End Using
    End Sub

    ''' <summary>dBase files in a folder: VTAB.DBF (D, TAG, V) of the readings and TAGS.DBF (TAG, UNIT).</summary>
    Public Sub MakeNarrowDbf(ByVal Folder As String)
        Directory.CreateDirectory(Folder)
        Dim Rows As New List(Of String()), TagRows As New List(Of String())
        For i As Integer = 0 To Tags.Length - 1
            For k As Integer = 0 To Readings(i).Length - 1
                Rows.Add({ReadingTime(k).ToString("yyyy-MM-dd HH:mm:ss"), Tags(i), Readings(i)(k).ToString("0.000", Globalization.CultureInfo.InvariantCulture)})
            Next k
            TagRows.Add({Tags(i), If(i = 3, "C", "T/H")})
        Next i
        WriteDbf(Path.Combine(Folder, "VTAB.DBF"), {"D", "TAG", "V"}, {19, 10, 12}, Rows)
        WriteDbf(Path.Combine(Folder, "TAGS.DBF"), {"TAG", "UNIT"}, {10, 8}, TagRows)
    End Sub

    ''' <summary>A historian spoken to in SQL (IP.21, Ovation): History(name, ts, value) of the readings, its tags in All_Tags(name) and cfg_pt_name(id, name), their units in pt_attrib(id, engineering_units).</summary>
    Public Sub MakeHistoryDb(ByVal FilePath As String)
        Using c As New SqliteConnection("Data Source=" & FilePath & ";Pooling=False")
            c.Open()
            Using cmd = c.CreateCommand()
                cmd.CommandText = "CREATE TABLE History (name TEXT, ts DATETIME, value DOUBLE); CREATE TABLE All_Tags (name TEXT); " &
                                  "CREATE TABLE cfg_pt_name (id INTEGER, name TEXT); CREATE TABLE pt_attrib (id INTEGER, engineering_units TEXT)"
                cmd.ExecuteNonQuery()
                For i As Integer = 0 To Tags.Length - 1
                    For k As Integer = 0 To Readings(i).Length - 1
                        cmd.CommandText = "INSERT INTO History VALUES (@tag, @t, @v)"
                        Run(cmd, ReadingTime(k).ToString("yyyy-MM-dd HH:mm:ss"), Tags(i), Readings(i)(k))
                    Next k
                    cmd.CommandText = "INSERT INTO All_Tags VALUES (@tag); INSERT INTO cfg_pt_name VALUES (@v, @tag); INSERT INTO pt_attrib VALUES (@v, @t)"
                    Run(cmd, If(i = 3, "C", "T/H"), Tags(i), i)
                Next i
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Enters a source in the source screen as a user does: the tab of its type, the ID, connection, user, server and
    ''' password boxes, the table and column boxes, the time stamp (Stamp), then New. The screen checks the columns
    ''' against the data before it saves.
    ''' </summary>
    Public Function DefineSource(VarTP As String, ID As String, Cnn As String, Optional Usr As String = "", Optional Srv As String = "",
                                 Optional Psw As String = "", Optional Boxes As Dictionary(Of Integer, String) = Nothing,
                                 Optional Wide As Boolean = False, Optional Stamp As Integer = 0) As frmSrc
        Dim f As New frmSrc
        f.Show()
        Dim tab As TabControl = f.tabSource
        For i As Integer = 0 To tab.TabPages.Count - 1
            If tab.TabPages(i).Name = VarTP Then tab.SelectedIndex = i
        Next
        Application.DoEvents()
        f.txtGrid0.Text = ID : f.txtGrid1.Text = Cnn : f.txtGrid2.Text = Usr : f.txtGrid3.Text = Srv : f.txtGrid4.Text = Psw
        If Wide Then f.optFormat1.Checked = True Else f.optFormat0.Checked = True
        CType(f.Controls.Find("optTimestamp" & Stamp, True)(0), RadioButton).Checked = True
        If Boxes IsNot Nothing Then
            For Each kv In Boxes
                CType(f.Controls.Find("txtSource" & kv.Key, True)(0), TextBox).Text = kv.Value
            Next
        End If
        f.cmdNew.PerformClick()
        Application.DoEvents()
        Return f
    End Function

    ''' <summary>
    ''' Enters an export target in the target screen as a user does: the source of the same ID, Plus, the table, the
    ''' prefix of the reconciled values typed into its box with "_" between prefix and tag, then OK.
    ''' </summary>
    Public Sub DefineTarget(ByVal ID As String, ByVal Table As String, ByVal CalcPrefix As String)
        Dim f As New frmTrg
        f.Show()
        Application.DoEvents()
        f.lstSources.SelectedIndex = f.lstSources.Items.IndexOf(ID)
        f.cmdPlus.PerformClick()
        f.txtTable4.Text = Table
        f.txtCode21.Text = CalcPrefix
        ' Typing in the prefix box: the target takes the text when the key comes up.
        GetType(Control).GetMethod("OnKeyUp", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f.txtCode21, {New KeyEventArgs(Keys.R)})
        f.cboDelim2.SelectedIndex = f.cboDelim2.Items.IndexOf("_")
        f.optPrefix2.Checked = True
        f.cmdOK.PerformClick()
        f.Close()
    End Sub

    ''' <summary>
    ''' The task of MakeTask with its values imported from an Access source, each stream exported under its tag, saved as
    ''' the program saves a task (IMPTASK.BDT, which Finish removes) and reconciled. Returns the reconciled flows of S1 to S3.
    ''' </summary>
    Public Function MakeSolvedTask() As Double()
        Dim f As String = Path.Combine(WorkDir, "PLANT.ACCDB")
        MakeNarrowDb(f)
        DefineSource("MDB", "ACC1", f, Boxes:=NarrowBoxes()).Close()
        MakeTask("ACC1")
        Dim Mess As String = ""
        Assert.True(ImportTask(Mess), Mess & LogText())
        For s As Integer = 1 To 3
            BDT.Strm.ExpTag(s) = Tags(s - 1) & "[" & GetVarUnit("S", s) & "]"
        Next s
        Task_Save()
        Assert.Equal(0, RunBase(0))
        Assert.True(BDT.Solved And SLV.TaskSolved)
        ' Reconciled: the node balances (the readings, 100 = 60 + 35 + 5, do not) and S1 moves down from its reading.
        Assert.Equal(BDT.Strm.OutV(1), BDT.Strm.OutV(2) + BDT.Strm.OutV(3), 6)
        Assert.InRange(BDT.Strm.OutV(1), 96.0, Average(0) - 0.01)
        Return {BDT.Strm.OutV(1), BDT.Strm.OutV(2), BDT.Strm.OutV(3)}
    End Function

    Public Function NarrowBoxes() As Dictionary(Of Integer, String)
        Return New Dictionary(Of Integer, String) From {{10, "VTAB"}, {11, "TAG"}, {12, "D"}, {13, "V"}, {20, "TAGS"}, {21, "TAG"}, {25, "UNIT"}}
    End Function

    ''' <summary>
    ''' A small task: node N1 fed by S1 from the environment, S2 and S3 leaving it, temperature T1; all measured, each
    ''' with its tag (Tags) in the source SrcID. The values before the import are 1.
    ''' </summary>
    Public Sub MakeTask(ByVal SrcID As String)
        InitReconVariables() : InitSolverVariables()
        BDT.BalStep = 60
        DefaultUnits()
        ' The settings of a new task (the solver's limits), as Task_Create takes them.
        TaskCFG_Defaults()
        BDT.C.n = 1 : RedimPresComps(3, 1)
        BDT.C.ID(1) = "WATER" : BDT.C.DtbID(1) = "WATER" : BDT.C.MW(1) = 18.015
        BDT.Node.n = 1 : RedimPresNodes(1)
        BDT.Node.ID(0) = "ENVIRON" : BDT.Node.ID(1) = "N1" : BDT.Node.BaN(1) = 1
        BDT.Strm.n = 3 : RedimPresStrms(3) : RedimPresIncid(3, 1)
        RedimPresGUI(CFG.IncidMax, CFG.FractMax)
        For s As Integer = 1 To 3
            BDT.Strm.ID(s) = "S" & s : BDT.MS(s) = s
            BDT.Strm.Tp(s) = ValTP.M : BDT.Strm.InV(s) = 1 : BDT.Strm.MErr(s) = 2
            BDT.FlowBas(s) = BDT.BalBas : BDT.ConcBas(s) = BDT.BalBas
            BDT.C.Tp(s, 1) = ValTP.f : BDT.C.InV(s, 1) = 1
        Next s
        BDT.SN1(1) = 0 : BDT.SN2(1) = 1 : BDT.SN1(2) = 1 : BDT.SN2(2) = 0 : BDT.SN1(3) = 1 : BDT.SN2(3) = 0
        BDT.Node.nInS(1) = 3
        BDT.Node.InS(1, 1) = 1 : BDT.Node.InS(1, 2) = -2 : BDT.Node.InS(1, 3) = -3
        BDT.T.n = 1 : UpdateArrays()
        BDT.T.ID(1) = "T1" : BDT.T.Tp(1) = ValTP.M : BDT.T.InV(1) = 1 : BDT.T.MErr(1) = 1
        For s As Integer = 1 To 3
            BDT.Strm.ImpRef(s) = IMP_Pack(SrcID, Tags(s - 1), GetVarUnit("S", s), "", "", "")
        Next s
        BDT.T.ImpRef(1) = IMP_Pack(SrcID, Tags(3), GetVarUnit("T", 1), "", "", "")
        BDT_Init = CloneObj(BDT)
        WRK.Path = WorkDir & "\" : WRK.JustName = "IMPTASK" : WRK.Ext = ".BDT"
        DefResultFiles(WRK.Path, WRK.JustName)
        RF.LOG = Path.Combine(WorkDir, "IMPORT.LOG")
    End Sub

    ''' <summary>Imports the task's measured values for the test hour, as an unattended run does.</summary>
    Public Function ImportTask(ByRef Mess As String, Optional ByVal HoursLater As Integer = 0) As Boolean
        TSK.AutoTime2 = GetAppDateTimeShort(BalEnd.AddHours(HoursLater))
        BDT.BalTime2 = TSK.AutoTime2
        Return IsImportOK(Nothing, 0, 0, False, Mess)
    End Function

    ''' <summary>Asserts that the task holds the hour's averages of the readings.</summary>
    Public Sub AssertImported()
        For s As Integer = 1 To 3
            Assert.Equal(Average(s - 1), BDT.Strm.InV(s), 6)
        Next s
        Assert.Equal(Average(3), BDT.T.InV(1), 6)
    End Sub

    Public Function LogText() As String
        Return File.ReadAllText(RF.LOG)
    End Function
End Module
