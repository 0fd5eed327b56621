Imports System.IO
Imports System.Reflection
Imports Torlafen.Net

''' <summary>
''' The configuration layer (M08_System): RECON.CFG, the task's .CFG, the user's RUSER.CFG, the
''' Blowfish coding of passwords, users and the Lite edition. Each test works in its own folder.
''' </summary>
Public Class ConfigTests
    Implements IDisposable
    ''' <summary>
    ''' A fresh temporary folder for each test, holding CONF, USER and TASK, removed with everything
    ''' in it by Dispose.
    ''' </summary>
    Private ReadOnly AppDir As String
    ' The program's state as the shared start left it; Dispose puts it back for the other tests.
    Private ReadOnly Saved As Object()

    ''' <summary>
    ''' xUnit makes a new instance for each test, so every test gets its own folder and its own
    ''' snapshot; TestApp.Start must run before the snapshot so that Saved holds the shared start's
    ''' state. The order of the array is the order Dispose reads back by index, so a global added
    ''' here needs the same position there.
    ''' </summary>
    Public Sub New()
        TestApp.Start()
        Saved = New Object() {PathTo, WRK, CFG, USR, ADM, SLV, DRW, SQL, TSK, Max, BDT, PAR}
        AppDir = Path.Combine(Path.GetTempPath(), "cfg" & Guid.NewGuid().ToString("N"))
        For Each d As String In {"CONF", "USER", "TASK"}
            Directory.CreateDirectory(Path.Combine(AppDir, d))
        Next
        ' The trailing backslash matters because paths are built by concatenation, as with "TASK\"
        ' below; DerivePaths runs after App is set, and the tests expect PathTo.Conf and
        ' PathTo.User to lie inside the new folder.
        PathTo.App = AppDir & "\"
        DerivePaths()
        WRK.Path = PathTo.App & "TASK\" : WRK.JustName = "T1"
        ' Fresh users and a defaulted CFG, so no test sees values an earlier test wrote.
        USR = New TypeUsr : ADM = New TypeUsr
        CFG = New TypeCFG : CFG_Defaults()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Globals are put back before the folder is deleted, so the program's paths no longer
        ' point into it.
        PathTo = Saved(0) : WRK = Saved(1) : CFG = Saved(2) : USR = Saved(3) : ADM = Saved(4)
        SLV = Saved(5) : DRW = Saved(6) : SQL = Saved(7) : TSK = Saved(8) : Max = Saved(9) : BDT = Saved(10) : PAR = Saved(11)
        Directory.Delete(AppDir, True)
    End Sub

    Private ReadOnly Property MainFile As String
        Get
            Return PathTo.Conf & "RECON.CFG"
        End Get
    End Property

    ''' <summary>
    ''' A control of a dialog (the designer's fields are Friend).
    ''' </summary>
    Private Shared Function Ctl(Of T)(ByVal F As Windows.Forms.Form, ByVal Name As String) As T
        ' The lookup is by property because VB wraps WithEvents designer fields in properties; an
        ' unknown name makes GetProperty return Nothing and the call fail.
        Return CType(F.GetType().GetProperty(Name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(F), T)
    End Function

    ''' <summary>
    ''' Opens a dialog as the menu does, lets Act change it and presses its OK.
    ''' </summary>
    Private Shared Function RunDialog(ByVal F As Windows.Forms.Form, ByVal Act As Action(Of Windows.Forms.Form)) As Windows.Forms.DialogResult
        ' Show rather than ShowDialog, so no modal loop blocks the test; Act runs after Show, so
        ' the form's own start has already filled the controls and cannot overwrite what Act sets.
        F.Show()
        Act(F)
        Ctl(Of Windows.Forms.ToolStripButton)(F, "cmdOK").PerformClick()
        ' The result is taken from what the OK handler set, before the form is closed and
        ' disposed.
        Dim Result As Windows.Forms.DialogResult = F.DialogResult
        F.Close() : F.Dispose()
        Return Result
    End Function

    <Fact>
    Public Sub Language_IsWrittenToReconCfgAndReadAtTheNextStart()
        TSK.AppVersion = 0 : CFG.Encoding = "UTF8"
        Assert.Equal(Windows.Forms.DialogResult.OK, RunDialog(New frmLang, Sub(F) Ctl(Of Windows.Forms.RadioButton)(F, "optLang3").Checked = True))
        ' CFG is replaced and USR.Lang zeroed, so the 3 asserted below can come only from
        ' RECON.CFG as the dialog wrote it.
        CFG = New TypeCFG : USR.Lang = 0
        ReadMainConfig()
        Assert.Equal(3, CFG.Lang) : Assert.Equal(3, USR.Lang)
        ' RTEXTS.XML holds language 0: the chosen language shows those texts.
        Assert.Equal(Msg(616, 0), Msg(616, -1))
        ' The code page list has no UTF-8 entry; showing it as 1252 does not change it.
        Assert.Equal("UTF8", CFG.Encoding)
    End Sub

    <Fact>
    Public Sub Fonts_OfTheTaskAreWrittenToItsCfgAndReadWithTheTask()
        Dim F As String = WRK.Path & "T1.CFG"
        Assert.True(CreateTaskCFG(F))
        ' The task's name goes into PAR.TabTag here, and an empty string in the colours test,
        ' whose values land in RECON.CFG.
        PAR.TabTag = WRK.JustName
        Assert.Equal(Windows.Forms.DialogResult.OK, RunDialog(New frmFonts, Sub(D)
                                                                             Ctl(Of Windows.Forms.NumericUpDown)(D, "vsbFont1").Value = 2
                                                                             Ctl(Of Windows.Forms.NumericUpDown)(D, "vsbThick0").Value = 3
                                                                         End Sub))
        ' DRW is replaced before reading, so FNode 2 and SThick 3 must come from T1.CFG.
        DRW = New TypeDRW
        Assert.True(TaskCFG_From(F))
        Assert.Equal(2, DRW.FNode) : Assert.Equal(3, DRW.SThick)
    End Sub

    <Fact>
    Public Sub Colours_AreWrittenToReconCfgAndReadAtTheNextStart()
        PAR.TabTag = ""
        Assert.Equal(Windows.Forms.DialogResult.OK, RunDialog(New frmColors, Sub(D)
                                                                              ' The picker is not opened, so the value it would
                                                                              ' leave in CFG is set by hand before OK.
                                                                              CFG.NColor = 255 ' as the colour picker leaves it
                                                                              Ctl(Of Windows.Forms.NumericUpDown)(D, "Numeric11").Value = 4
                                                                          End Sub))
        CFG = New TypeCFG
        ReadMainConfig()
        Assert.Equal(255, CFG.NColor) : Assert.Equal(4, CFG.FNode)
    End Sub

    <Fact>
    Public Sub Limits_OfTheTaskAreWrittenToItsCfgAndReachTheSolver()
        Dim F As String = WRK.Path & "T1.CFG"
        Assert.True(CreateTaskCFG(F))
        PAR.TabTag = WRK.JustName
        Assert.Equal(Windows.Forms.DialogResult.OK, RunDialog(New frmLimits, Sub(D)
                                                                              Ctl(Of Windows.Forms.NumericUpDown)(D, "VScroll02").Value = 25
                                                                              Ctl(Of Windows.Forms.ComboBox)(D, "cboQXB").SelectedItem = "0.0001"
                                                                          End Sub))
        SLV = New TypeSLV
        Assert.True(TaskCFG_From(F))
        ' QEB was not touched in the dialog and reads back as 0.01.
        Assert.Equal(25, SLV.IterMax) : Assert.Equal(0.0001, SLV.QXB) : Assert.Equal(0.01, SLV.QEB)
    End Sub

    <Fact>
    Public Sub Units_AreSetByTheDialogAndTheTaskIsConverted()
        InitReconVariables()
        BDT.U.Flow = "KG/S" : BDT.U.Pres = "KPA" : DefaultUnits() : BDT.AtmPres = 101.325
        BDT.Strm.n = 1 : UpdateArrays() : BDT.Strm.ID(1) = "S1" : BDT.Strm.Tp(1) = "M" : BDT.Strm.InV(1) = 2
        ' An exchanger's heat flow, with the stock factor a run leaves for a task with stock streams and a 60-minute step.
        BDT.Exch.n = 1 : UpdateArrays() : BDT.Exch.ID(1) = "E1" : BDT.Exch.Q(1) = 5 : BDT.StockFact = 3600
        ' Options > units: the task goes to basic units while the dialog is open, then to the new ones.
        BasicUnitFactors(BDT.U.Flow, BDT.U.Conc, BDT.U.Temp, BDT.U.Pres, BDT.U.Wetn, BDT.U.Heat, BDT.U.Leng, BDT.U.Dens, BDT.U.Visc, BDT.U.Volu, BDT.U.Spen)
        ' The task goes to basic units before the dialog opens; the new units are applied only by
        ' the second UnitsBDT after the dialog closes.
        Assert.True(UnitsBDT(True, False))
        PAR.VarTP = ""
        Dim Units As New frmUnits
        Units.Show()
        Ctl(Of Windows.Forms.ComboBox)(Units, "cboTime").SelectedItem = "H"
        Ctl(Of Windows.Forms.ComboBox)(Units, "cboPres").SelectedItem = "BAR"
        Ctl(Of Windows.Forms.Button)(Units, "cmdOK").PerformClick()
        ' FrmChanged tells the caller that the dialog changed the units.
        Assert.True(FrmChanged)
        Units.Dispose()
        Assert.Equal("KG/H", BDT.U.Flow) : Assert.Equal("BAR", BDT.U.Pres)
        ' The dialog converts the atmospheric pressure itself: 101.325 kPa becomes 1.01325 bar.
        Assert.Equal(1.01325, BDT.AtmPres, 9)
        BasicUnitFactors(BDT.U.Flow, BDT.U.Conc, BDT.U.Temp, BDT.U.Pres, BDT.U.Wetn, BDT.U.Heat, BDT.U.Leng, BDT.U.Dens, BDT.U.Visc, BDT.U.Volu, BDT.U.Spen)
        Assert.True(UnitsBDT(False, False))
        ' 2 kg/s times 3600 s/h gives 7200 kg/h; the heat flow 5 goes the same way to 18000.
        Assert.Equal(7200, BDT.Strm.InV(1), 6)
        Assert.Equal(18000, BDT.Exch.Q(1), 6)
        ' Pounds-force per square foot: 1 psf = 6894.7 Pa / 144, so 1.01325 bar is 2116.2 psf.
        Units = New frmUnits
        Units.Show()
        Ctl(Of Windows.Forms.ComboBox)(Units, "cboPres").SelectedItem = "PSF"
        Ctl(Of Windows.Forms.Button)(Units, "cmdOK").PerformClick()
        Units.Dispose()
        Assert.Equal(101325 / (6894.7 / 144), BDT.AtmPres, 3)
    End Sub

    <Fact>
    Public Sub CfgTo_UpdatesKeysInPlaceAndKeepsOtherLines()
        Dim F As String = PathTo.Conf & "A.CFG"
        File.WriteAllLines(F, {"; note", "[A]", "X=1", "", "[B]", "Z=3"})
        ' Section names match without regard to case, and a new key is added after the section's
        ' last key, ahead of the blank line.
        Assert.True(CFG_To(F, "a", "y", "2"))
        ' A section may be given with its brackets; an existing key keeps its place, and its name
        ' is rewritten as passed ("x").
        Assert.True(CFG_To(F, "[A]", "x", "5"))
        ' A missing section is appended at the end after a blank line; an empty value is written
        ' as "W=".
        Assert.True(CFG_To(F, "C", "W", ""))
        Assert.Equal({"; note", "[A]", "x=5", "y=2", "", "[B]", "Z=3", "", "[C]", "W="}, File.ReadAllLines(F))
        Dim V As String = "keep"
        ' Key lookup also ignores case. On a missing key, or on an empty value when the last
        ' argument is False, CFG_From returns False and leaves V unchanged; with True, an empty
        ' value is returned as "".
        Assert.True(CFG_From(F, "B", "z", V, False)) : Assert.Equal("3", V)
        Assert.False(CFG_From(F, "B", "X", V, False)) : Assert.Equal("3", V)
        Assert.False(CFG_From(F, "C", "W", V, False)) : Assert.Equal("3", V)
        Assert.True(CFG_From(F, "C", "W", V, True)) : Assert.Equal("", V)
        Assert.False(CFG_From(PathTo.Conf & "NONE.CFG", "A", "X", V, True))
    End Sub

    <Fact>
    Public Sub MainCfg_RoundTripsEveryWrittenField()
        ' The fields are set on one boxed object and copied back by CType, since SetValue on a
        ' structure variable would change only a copy. Each field gets a value unique to its
        ' position (100 + I, I / 1000 or "V" & I), so two swapped keys would fail the comparison;
        ' fields of other types keep their values.
        Dim Boxed As Object = CFG, I As Integer = 0
        For Each Fld As FieldInfo In GetType(TypeCFG).GetFields()
            I += 1
            If Fld.FieldType Is GetType(Integer) Then Fld.SetValue(Boxed, 100 + I)
            If Fld.FieldType Is GetType(Double) Then Fld.SetValue(Boxed, I / 1000.0)
            If Fld.FieldType Is GetType(String) Then Fld.SetValue(Boxed, "V" & I)
        Next
        CFG = CType(Boxed, TypeCFG)
        Dim Written As TypeCFG = CFG
        Assert.True(MainCFG_To(MainFile))
        CFG = New TypeCFG
        Assert.True(MainCFG_From(MainFile))
        ' Task-only settings and scratch fields are not part of RECON.CFG.
        Dim NotInFile As String() = {"SColorZF", "Target2", "FLimit", "EPrefix", "Caption", "Number"}
        For Each Fld As FieldInfo In GetType(TypeCFG).GetFields()
            If Array.IndexOf(NotInFile, Fld.Name) < 0 Then Assert.Equal(Fld.GetValue(Written), Fld.GetValue(CFG))
        Next
    End Sub

    <Fact>
    Public Sub MainCfg_KeysMissingFromTheFileKeepTheirDefaults()
        ' IterMax and BColor are zeroed first, so the 10 and 16777215 asserted below show
        ' ReadMainConfig putting defaults back for keys the file lacks.
        File.WriteAllLines(MainFile, {"[TEXT]", "ENCODING=1250", "CHUNK=7"})
        CFG.IterMax = 0 : CFG.BColor = 0
        ReadMainConfig()
        Assert.Equal("1250", CFG.Encoding)
        Assert.Equal(7, CFG.Chunk)
        Assert.Equal(10, CFG.IterMax)
        Assert.Equal(16777215, CFG.BColor)
    End Sub

    <Fact>
    Public Sub TaskCfg_RoundTripsAndBringsTheLimitsToTheSolver()
        ' RECON.CFG gives the limits of a task without its own settings.
        CFG.QXB = 0.002 : CFG.QEB = 0.03 : CFG.IterMax = 17 : CFG.FNode = 4
        Assert.True(MainCFG_To(MainFile))
        Dim F As String = WRK.Path & "T1.CFG"
        SLV = New TypeSLV
        ' T1.CFG does not exist yet, and the solver and drawing limits still come from RECON.CFG.
        Assert.True(TaskCFG_From(F))
        Assert.Equal(0.002, SLV.QXB) : Assert.Equal(0.03, SLV.QEB) : Assert.Equal(17, SLV.IterMax)
        Assert.Equal(4, DRW.FNode)
        ' The task's own settings, as the limits dialog and the solver dialog leave them.
        CFG.QXB = 0.0001 : CFG.IterMax = 40 : CFG.FLimit = "1E-05" : CFG.Target2 = "TRG2"
        SLV.SQP = 3 : SLV.QNH = 0.01 : DRW.SThick = 3 : SQL.HServer = "HS" : SQL.EPrefix = "EX_"
        Assert.True(TaskCFG_To(F))
        ' Everything the task file should hold is reset here, so each value below must be read
        ' back from T1.CFG or RECON.CFG; the limits land in SLV, while FLimit and Target2 land in
        ' CFG.
        CFG = New TypeCFG : SLV = New TypeSLV : DRW = New TypeDRW : SQL.HServer = "" : SQL.EPrefix = ""
        Assert.True(TaskCFG_From(F))
        Assert.Equal(0.0001, SLV.QXB) : Assert.Equal(0.03, SLV.QEB) : Assert.Equal(40, SLV.IterMax)
        Assert.Equal(3, SLV.SQP) : Assert.Equal(0.01, SLV.QNH) : Assert.Equal(3, DRW.SThick)
        Assert.Equal("1E-05", CFG.FLimit) : Assert.Equal("TRG2", CFG.Target2)
        Assert.Equal("HS", SQL.HServer) : Assert.Equal("EX_", SQL.EPrefix)
    End Sub

    <Fact>
    Public Sub TaskCfg_OfATaskWithoutOneKeepsNoLimitOfTheTaskBefore()
        File.WriteAllLines(MainFile, {"[SOLVER]", "QXB=.002"})
        Dim Before As String = WRK.Path & "T0.CFG"
        File.WriteAllLines(Before, {"[SOLVER]", "ITERMAX=40", "QEB=.0001"})
        ' T0 stands for the task opened before; its ITERMAX and QEB must not survive the switch to
        ' T1, which has no file.
        Assert.True(TaskCFG_From(Before))
        Assert.Equal(40, SLV.IterMax)
        Assert.True(TaskCFG_From(WRK.Path & "T1.CFG"))
        ' IterMax and QEB fall back to the defaults, while QXB comes from RECON.CFG.
        Assert.Equal(10, SLV.IterMax) : Assert.Equal(0.01, SLV.QEB) : Assert.Equal(0.002, SLV.QXB)
    End Sub

    <Fact>
    Public Sub UserCfg_IsMadeForANewUserAndReadBack()
        USR.ID = "JOE" : USR.Lang = 3 : ADM.FName = "Arial" : ADM.Charset = 238
        PathTo.UserDir = PathTo.User & "JOE\" : Directory.CreateDirectory(Path.Combine(AppDir, "USER", "JOE"))
        USR.CFG = PathTo.UserDir & "RUSER.CFG"
        ' The file is made for JOE from the values set above; the administrator's font and charset
        ' are expected in CFG after it is read back.
        Assert.True(IsUserConfigConverted(PathTo.UserDir, USR.ID))
        USR.Lang = 1 : Assert.True(CFG_ToWintis(USR.CFG))
        USR = New TypeUsr : CFG.Lang = 0
        Assert.True(UserCFG_From(PathTo.UserDir & "RUSER.CFG"))
        Assert.Equal(1, USR.Lang) : Assert.Equal(1, CFG.Lang)
        Assert.Equal("Arial", CFG.FName) : Assert.Equal(238, CFG.Charset)
        ' An empty user ID gives False.
        Assert.False(IsUserConfigConverted(PathTo.UserDir, ""))
    End Sub

    <Fact>
    Public Sub Users_AdminIsMadeAndAChangedPasswordLogsIn()
        MakeUsersReady()
        Dim Rank As String = "", Lang As String = ""
        ' MakeUsersReady leaves an ADMIN whose password is ADMIN and whose rank is "7".
        Assert.True(IsUserConfirmed("ADMIN", "ADMIN", Rank, Lang))
        Assert.Equal("7", Rank)
        ' The login dialog stores a new password the way the user list reads it.
        Dim Login As New frmLogin2
        Login.Show()
        Dim Box = Function(Name As String) Login.Controls.Find(Name, True)(0)
        ' Both are typed in lower case, yet the new password is confirmed in upper case below, so
        ' the check does not depend on the case typed.
        Box("txtUsername").Text = "admin" : Box("txtPass").Text = "admin"
        ' The first call handles the old password; the test then fills and enables the second
        ' new-password box itself before the second call, which must end the dialog with OK.
        Login.CheckRegistration()
        Box("txtNewPass1").Text = "secret" : Box("txtNewPass2").Enabled = True : Box("txtNewPass2").Text = "secret"
        Login.CheckRegistration()
        Assert.Equal(Windows.Forms.DialogResult.OK, Login.DialogResult)
        Login.Dispose()
        Assert.True(IsUserConfirmed("ADMIN", "SECRET", Rank, Lang), "new password of the login dialog")
        ' A user added in the user list logs in with his ID as password.
        Dim Users As New frmUsers
        Users.Show()
        Users.Controls.Find("TextBox1", True)(0).Text = "joe"
        Users.AddRecord()
        Users.Dispose()
        Assert.True(IsUserConfirmed("JOE", "JOE", Rank, Lang), "user added by the user list")
    End Sub

    <Fact>
    Public Sub Settings_BackedUpAndRestoredEachToItsFile()
        ' Program > Administration > Backup and Restore, by the administrator.
        CFG.IterMax = 17 : Assert.True(MainCFG_To(MainFile))
        File.WriteAllLines(PathTo.Conf & "RECON.TSK", {PathTo.App & "TASK\T1.BDT"})
        USR.ID = "ADMIN"
        ' DescForm and SetMenuProgram are needed for the menu items to exist and work before their
        ' clicks.
        Dim G As frmGUI = MainWindow()
        G.DescForm() : G.SetMenuProgram() ' the menu texts and items as the window's start leaves them
        ' Each answer is queued before its click, because the confirmation message appears during
        ' the click.
        EditorTask.AnswerMessage(Windows.Forms.DialogResult.OK)
        G.mnuProgramAdmin9.PerformClick()
        ' RECON.CFG and RECON.TSK are both changed after the backup, so the asserts below prove
        ' that the restore brings each file back.
        CFG.IterMax = 3 : Assert.True(MainCFG_To(MainFile))
        File.WriteAllLines(PathTo.Conf & "RECON.TSK", {PathTo.App & "TASK\T2.BDT"})
        EditorTask.AnswerMessage(Windows.Forms.DialogResult.OK)
        G.mnuProgramAdmin10.PerformClick()
        Assert.Equal(17, CFG.IterMax)
        Assert.Equal({PathTo.App & "TASK\T1.BDT"}, File.ReadAllLines(PathTo.Conf & "RECON.TSK"))
    End Sub

    <Fact>
    Public Sub SwitchUser_LogsInAnotherUserOfTheList()
        ' Program > Administration > Switch user: JOE of the user list logs in with his password.
        MakeUsersReady()
        USR.ID = "ADMIN"
        Dim G As frmGUI = MainWindow()
        G.SetMenuProgram()
        ' The handler runs when the click below opens the user list, and adds JOE before that list
        ' is closed.
        EditorTask.OnDialog(Of frmUsers)(Sub(F)
                                              F.Controls.Find("TextBox1", True)(0).Text = "joe"
                                              F.AddRecord()
                                              F.Close()
                                          End Sub)
        G.mnuProgramAdmin2.PerformClick()
        Dim NameBox As Boolean
        EditorTask.OnDialog(Of frmLogin2)(Sub(F)
                                               NameBox = F.txtUsername.Enabled
                                               ' In this single-line If, all three statements after
                                               ' Then run only when the name box is enabled.
                                               If NameBox Then F.txtUsername.Text = "joe" : F.txtPass.Text = "joe" : F.cmdOK.PerformClick()
                                               ' Cancel closes a dialog that did not end with OK,
                                               ' so the modal login cannot hang the test.
                                               If F.DialogResult <> Windows.Forms.DialogResult.OK Then F.cmdCancel.PerformClick()
                                           End Sub)
        G.mnuProgramAdmin0.PerformClick()
        Assert.True(NameBox, "the user name can be typed")
        Assert.Equal("JOE", USR.ID)
        Assert.Equal(PathTo.User & "JOE\RUSER.CFG", USR.CFG)
        Assert.Contains("JOE", G.lblUser.Text)
    End Sub

    <Fact>
    Public Sub AutomaticCalculation_WithABadDateLogsTheError()
        ' /A=AC on a copy of the example (Professional: the edition raised in memory).
        Dim Dir As String = TestApp.AppDir.TrimEnd("\"c)
        Dim TaskFile As String = Path.Combine(Dir, "TASK", "CFGAC.BDT")
        Dim LogFile As String = Path.Combine(Dir, "LOGBOOK", Date.Today.ToString("yyyyMMdd") & "_CFGAC.LOG")
        File.Copy(Path.Combine(Dir, "TASK", "EXAMPLE.BDT"), TaskFile, True)
        TSK.AppVersion = 3 : TSK.LicensedTo = "Test"
        Try
            ' The path is rewritten with backslashes and a leading \\, and the date has month 13.
            ' RunCommandLine is private and static, so it is called through reflection; it reads
            ' G_CommandLine.
            G_CommandLine = UpdateCommand("/A=AC /tN=\\" & TaskFile.TrimStart("/"c).Replace("/", "\") & " /d1=31.13.2026")
            GetType(frmGUI).Assembly.GetType("My.MyApplication").GetMethod("RunCommandLine", BindingFlags.Static Or BindingFlags.NonPublic).Invoke(Nothing, Nothing)
            ' The logbook is named after today's date and the task, so the invalid date is
            ' expected to appear as error 4 in that file.
            Assert.Contains(ErrDescDLL(4), File.ReadAllText(LogFile))
        Finally
            For Each F As String In Directory.GetFiles(Path.Combine(Dir, "TASK"), "CFGAC*").Concat(Directory.GetFiles(Path.Combine(Dir, "LOGBOOK"), "*CFGAC*"))
                File.Delete(F)
            Next
        End Try
    End Sub

    <Fact>
    Public Sub WithoutLicence_LiteLimitsApply()
        TSK.AppVersion = 3
        ' With the Professional edition raised in memory and no licence, CheckLicense falls back
        ' to Lite.
        CheckLicense()
        Assert.Equal(CInt(TypeAppVersions.GW_LIT), TSK.AppVersion)
        SetTaskLimits(TSK.AppVersion)
        ' The Lite maxima in the order NS, NN, NE, NUE and NC; the title then carries no edition.
        Assert.Equal({50, 20, 5, 10, 10}, {Max.NS, Max.NN, Max.NE, Max.NUE, Max.NC})
        Assert.Equal("RECON", GetAppTitle())
    End Sub
End Class
