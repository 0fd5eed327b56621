' Sets up and tears down the application's shared module state. App_Start takes a task file path,
' or an empty one for an interactive run, and probes optional libraries. It then fills fixed
' lookup tables, derives every folder from the application root, and reads or writes back the text
' configuration. Finally it decides from the licence level and run mode whether to continue, and
' calls App_Stop and App_End when the mode is not allowed. App_Stop closes open connections and
' resets the globals to their *_Init templates. The startup order matters: DerivePaths must set
' PathTo.Conf before the config file is read, and DefSubdirsForUserDir needs PathTo.User and
' USR.ID to be set beforehand.
Option Strict Off
Option Explicit On

Imports System.IO

Imports Oracle.ManagedDataAccess.Client

Namespace Torlafen.Net
Partial Module M03_Declar2

    ''' <summary>
    ''' StepMsg is updated before each stage, so the Catch at the end records which stage failed. An
    ''' exception inside the main Try is not rethrown: it is only logged, and the remaining steps of
    ''' that block are skipped.
    ''' </summary>
    Public Sub App_Start(ByVal TaskFullName As String)

        '------------------------------------------------------------------- 20121009
        Dim L_TXT As String = ""
        Dim MsgExpire As String = ""

        Dim tReturn As Date

        Dim hasMarkOK As Boolean

        '------------------------------------------------------------------- 20121009

        Dim StepHead As String = "App_Start: "
        Dim StepMsg As String = StepHead & "Starting"

        ' The version string is read first, and its numeric form is derived from that string.
        G_Version = GetCurVersion()
        G_VersionNum = GetVersionNum(G_Version)

        G_ErrCapt = "Error..."
        G_InfoCapt = "Info..."
        G_ExcCapt = "Microsoft Excel [via RECON]"

        NodeStrip = 4
        ExchStrip = 4

        '--------------------20141126
        Dim dummyStr As String = ""
        ' The EPPlus, SQLite and Excel-bitness probes only store flags. Their results go to the
        ' debug output so later feature choices can be traced.
        G_EPPlus = CheckEPPlus(False)
        G_SQLite = IsSQLiteAvailable()
        G_Bits = GetExcelBits(dummyStr)
        SaveDebug($"EPPlus = {G_EPPlus}, SQLite = {G_SQLite}, Bits = {G_Bits}")

        ' This has its own Try so that an Oracle problem cannot abort startup. Reading
        ' OracleClientFactory.Instance loads the managed provider assembly, and if that throws,
        ' G_OraClient falls back to False even when the installation check returned True.
        Try '--------------------------------20211130
            Dim dummy As String = ""
            G_OraClient = OraChecker.IsOracleClientInstalled(dummy)
            Dim path As String = OracleClientFactory.Instance.GetType().Assembly.Location
            Dim fullName As String = OracleClientFactory.Instance.GetType().Assembly.FullName
        Catch ex As Exception
            G_OraClient = False
            StepMsg = StepHead & "Ora client error " & ex.Message
            SaveDebug(StepMsg)
        End Try


        Try

            ' The value-type codes are built from the single-letter codes, giving "MC", "MN", "NN"
            ' and "NO".
            ValTP.M = "M"
            ValTP.n = "N"
            ValTP.f = "F"
            ValTP.z = "Z"

            ValTP.MC = ValTP.M & "C"
            ValTP.MN = ValTP.M & "N"
            ValTP.NN = ValTP.n & "N"
            ValTP.No = ValTP.n & "O"

            WRK.Path = ""

            PathTo.App = App_StartupPath()
            ' Every path built below is concatenated directly onto PathTo.App, so it must end with
            ' a backslash.
            If Not PathTo.App.EndsWith("\") Then PathTo.App &= "\"
            ' Upper-cased and trimmed, so the "TASK"/"USER" search is case-insensitive. An empty
            ' name means an interactive run.
            ' The path keeps its spelling in TaskFile, for file systems that tell case apart.
            Dim TaskFile As String = Trim(TaskFullName)
            TaskFullName = UCase(TaskFile)
            If TaskFullName = "" Then
                TSK.AutoMode = False
                PathTo.App = PathTo.App
                WRK.JustName = ""
                PathTo.Task = PathTo.App & "TASK\"
            Else
                Dim tPos As Integer
                ' The root is taken as the text before a "TASK" folder. If "TASK" is missing
                ' (InStr gives 0) or starts before position 4, "USER" is tried instead. For
                ' "C:\RECON\TASK\A.TSK", "TASK" is at 10, so PathTo.App becomes the first 9
                ' characters, "C:\RECON\". If neither word is found, tPos stays 0 and the startup
                ' path is kept.
                tPos = InStr(TaskFullName, "TASK")
                If tPos < 4 Then
                    tPos = InStr(TaskFullName, "USER")
                End If
                TSK.AutoMode = True
                If tPos > 1 Then
                    PathTo.App = Left(TaskFile, tPos - 1)
                End If
                ' The job name drops folder and extension, so "C:\RECON\TASK\A.TSK" gives "A". The
                ' task folder is the file's own directory.
                WRK.JustName = System.IO.Path.GetFileNameWithoutExtension(TaskFile)
                PathTo.Task = SlashAddition(System.IO.Path.GetDirectoryName(TaskFile))
            End If

            TSK.AutoTime2 = ""
            StepMsg = StepHead & "Paths"
            Call DerivePaths()
            ' The working directory is moved to the root so that relative file names resolve
            ' there.
            System.IO.Directory.SetCurrentDirectory(PathTo.App)
        Dim tCFG As String = PathTo.Conf & "RECON.CFG"
        If CFG_FromText(tCFG) Then
            '-----------------------------------
            'OK => configuration read from TEXT
        End If
        ' The defaults apply when the file is missing, the chunk size is 0 or the encoding is
        ' empty. Only the encoding is written back to RECON.CFG here.
        If FilePresent(tCFG) AndAlso CFG.Chunk <> 0 AndAlso CFG.Encoding <> "" Then
            '-----------------------------------
        Else
            '-----------------------------------
            CFG.Encoding = GetDefaultEncoding()
            CFG.Chunk = GetDefaultcHUNK()
            If CFG_To(tCFG, "TEXT", "ENCODING", CFG.Encoding) Then
                '-----------------------------------
            End If
        End If

        ' Mirrors the encoding and chunk size into ConfigHelper.AppCfg.
        ConfigHelper.AppCfg = New ClsAppSettings With {
                             .DefaultEncoding = CFG.Encoding,
                             .ChunkSize = CFG.Chunk
                             }
            ' WRK.Path was cleared above, so unless something in between set it, the work folder
            ' becomes the task folder.
            If WRK.Path = "" Then
                WRK.Path = PathTo.Task
            End If
            WRK.Ext = ".BDT"

            Dim j As Integer

            StepMsg = StepHead & "Fuel elements"
            ' ReDim with upper bound 10 gives 11 slots, indexes 0 to 10, one per element code.
            ReDim G_FuelElems(10) '--------------------20180317
            G_FuelElems(0) = "O"
            G_FuelElems(1) = "C"
            G_FuelElems(2) = "H"
            G_FuelElems(3) = "N"
            G_FuelElems(4) = "S"
            G_FuelElems(5) = "CL"
            G_FuelElems(6) = "F"
            G_FuelElems(7) = "BR"
            G_FuelElems(8) = "I"
            G_FuelElems(9) = "AH" '--------------------20191220
            G_FuelElems(10) = "AR" '-------------------20210321


            StepMsg = StepHead & "Flue gasses"
            ' There are ten flue-gas names (upper bound 9). Each FG array is sized from that same
            ' bound, so index i names the same gas in every array. Array.Copy copies j + 1 = 10
            ' names into FG.ID.
            ReDim G_FGasComps(9)
            G_FGasComps(0) = "Oxygen"
            G_FGasComps(1) = "Carbon dioxide"
            G_FGasComps(2) = "Steam"
            G_FGasComps(3) = "Nitrogen"
            G_FGasComps(4) = "Sulfur dioxide"
            G_FGasComps(5) = "Chlorine"
            G_FGasComps(6) = "Fluorine"
            G_FGasComps(7) = "Bromine"
            G_FGasComps(8) = "Iodine"
            G_FGasComps(9) = "Argon" '----------------20210126
            j = G_FGasComps.GetUpperBound(0)
            FG.Known = False
            ReDim FG.ID(j)
            ReDim FG.Tp(j)
            ReDim FG.Idx(j)
            ReDim FG.MW(j)
            ReDim FG.FHeat(j)
            Array.Copy(G_FGasComps, FG.ID, j + 1)

            Call InitKeysForBDT()

            StepMsg = StepHead & "Texts"
            ' Message texts are kept only if they were already read and the array is valid.
            ' Otherwise the array shrinks to 1x1 and is marked unread, so it can be loaded again
            ' later.
            If TSK.MsgRead AndAlso IsArrayOK(MsgText) Then
            Else
                ReDim MsgText(0, 0) '----------------20210108
                TSK.MsgRead = False
            End If
            If IsArrayOK(MsgText) Then
            Else
            End If 'IsArrayOK(MsgText)

            VarTP.Initialize() '--------------------20230209
            StepMsg = StepHead & "Target files"
            ' RF is reset from its template before DefResultFiles builds the result file names
            ' from the work folder and job name.
            RF = RF_Init
            Call DefResultFiles(WRK.Path, WRK.JustName) 'LOG, XLS -> WI

            If TSK.AppVersion = 0 Then
                Call CheckLicense()
            End If

            StepMsg = StepHead & "Directories"
            Call InspectPaths()

            ' Log and warning files are opened only for unattended runs. Library mode writes a
            ' plain "Start", while auto mode writes message 511 from the message table.
            If TSK.AutoMode OrElse TSK.DLLMode Then
                Call CreateLOG(Date.Today, "")
                Call CreateWRN(RF_Auto.Wrn)
                L_TXT = "Start"
                If Not TSK.DLLMode Then
                    L_TXT = Msg(511, -1) 'Начато выполнение автоматического режима
                End If
                Call AppendToFile(RF.LOG, GetAppDateTime(Now, True) & ": " & WRK.JustName & " - " & L_TXT)
                L_TXT = ""
            End If

            StepMsg = StepHead & "Tests"
            If Not TSK.DLLMode Then
                Call InitTests()
            End If

            StepMsg = StepHead & "Main config"
            Call ReadMainConfig()

            TSK.TaskChanged = False

            HDB.Present = False
            HDB.Open = False

            StepMsg = StepHead & "Licensing"
            ' User records, sources and targets are prepared only in interactive runs. Level 1 and
            ' above creates the users file if it is missing and resets USR. Level 3 and above also
            ' resets the source and target state.
            If TSK.DLLMode OrElse TSK.AutoMode Then
                '----------------------45
            Else
                If TSK.AppVersion > 0 Then '------------------20230129
                    If System.IO.File.Exists(PathTo.User & "RUSERS.XML") Then
                        '----------------------------------------
                    Else
                        Call MakeUsersReady()
                    End If
                    USR = CType(CloneObj(USR_Init), TypeUsr)
                End If
                If TSK.AppVersion >= 3 Then
                    src = CType(CloneObj(SRC_Init), TypeSRC) '-----202102291
                    TRG = CType(CloneObj(TRG_Init), TypeTRG) '-----202102291
                End If
            End If

            ' Stopping is the default, and each allowed case clears it. A level outside 0 to 5
            ' matches no Case, so it stops without a log line.
            Dim mustStop As Boolean = True
            Select Case TSK.AppVersion
                Case 0, 1, 2 'developer, student, basic
                    If TSK.DLLMode Then
                        '--------------------------------20141121
                        L_TXT = "Professional version required for a library mode"
                    ElseIf TSK.AutoMode Then
                        L_TXT = "Professional version required for an automatic mode" '20210421
                    Else
                        mustStop = False
                    End If
                Case 3
                    '----------------------------------------
                    mustStop = False
                Case 4, 5 'trial/SaaS
                    ' The trial/SaaS term is one month from PromDate. A PromDate on day D of month
                    ' M gives day D of month M+1. If that is still after today, the day before it
                    ' is appended to LicensedTo as the last valid day.
                    tReturn = GetWinDate(TSK.PromDate, hasMarkOK)
                    If hasMarkOK Then
                        tReturn = DateAdd(DateInterval.Month, 1, tReturn)
                        If tReturn > DateTime.Today Then
                            tReturn = DateAdd("D", -1, tReturn)
                            TSK.LicensedTo &= " {->" & GetAppDate(tReturn) & "}"
                            mustStop = False
                            Exit Select
                        End If
                    End If
                    ' After expiry the error is always shown. An interactive run then drops to
                    ' level 0 and continues, while auto and library runs stop.
                    If TSK.AppVersion = 4 Then
                        L_TXT = "Your license to trial version of the application already expired!"
                        MsgExpire = "Can't continue in trial mode."
                    Else
                        L_TXT = "Your license to SaaS version of the application already expired!"
                        MsgExpire = "Can't continue in SaaS mode."
                    End If
                    ShowError(L_TXT & vbCrLf & MsgExpire, App_ProductName())
                    If TSK.DLLMode OrElse TSK.AutoMode Then
                    Else
                        TSK.AppVersion = 0
                        mustStop = False
                    End If
            End Select

            ' ErrNumber is set after App_Stop because App_Stop resets it to 0. Execution still
            ' falls through to the "Finishing" steps below.
            If mustStop Then
                If L_TXT <> "" Then
                    MsgExpire = "Can't continue."
                    Call AppendToFile(RF.LOG, L_TXT, MsgExpire)
                End If

                Call App_Stop()
                Call App_End()
                TSK.ErrNumber = 9
            End If

            StepMsg = StepHead & "Finishing"

            ' Task limits follow the licence level, which may have just been lowered to 0.
            Call SetTaskLimits(TSK.AppVersion)

            Call DefIHF()

            Call InitReconVariables()
            Call InitSolverVariables()

        Catch ex As Exception
            ' The failed stage goes to the task log as well as the debug output.
            Call AppendToFile(RF.LOG, StepMsg)
            SaveDebug(StepMsg)
        Finally
        End Try
        '--------------------------------------------------------------------------
    End Sub 'App_Start

    ''' <summary>
    ''' Closes every open resource first, then Excel. Shared arrays are resized to one slot rather
    ''' than cleared, and the records are reset from their *_Init templates. This leaves App_Start's
    ''' checks and later index-0 access with valid, empty state.
    ''' </summary>
    Public Sub App_Stop()

        ReDim ImpTag(0)
        ImpTag(0) = CType(CloneObj(ImpVal_Init), TypeValDCS)

        Call CloseStraps()

        Call CloseSources()
        Call CloseTargets()

        Call CloseHistory(True)
        Call CloseVariants()

        Call CloseFCH()

        ReDim FCH.Comp(0, 4)
        ReDim FCH.vaMixC(0), FCH.vaElmC(0), FCH.vaElmM(0)
        ReDim FCH.vvTHP(0), FCH.vvCRT(0)

        ' The source arrays are reduced to a single element, and the one file-name entry is set to
        ' an empty string.
        ReDim src.Ole(0), src.Ora(0), src.Obj(0), src.OleFailed(0), src.OraFailed(0)
        ReDim src.ds(0), src.dsf(0)
        ReDim src.rf(0)
        src.rf(0) = ""

        Call QuitExcel()

        Call InitReconVariables()
        Call InitSolverVariables()

        ' Clearing the mode flags and licence text makes the next App_Start decide auto, library
        ' and licence state afresh.
        TSK.AppVersion = 0

        TSK.LicensedTo = ""
        TSK.PromDate = ""
        TSK.AutoMode = False
        TSK.DLLMode = False
        TSK.AutoRep = False
        TSK.AutoTime2 = ""

        TSK.TaskChanged = False
        TSK.ErrNumber = 0

        TSK.MsgRead = False
        ReDim MsgText(0, 0)

        ReDim SPOS(0)

        ReDim Grid2D(0, 0)
        ReDim G_Miss2D(0, 0)
        ReDim G_Zero2D(0, 0)

        G_Exc = CType(CloneObj(G_Exc_Init), TypeExc)

        ' The working and "all" copies of each table are reset from the same template.
        ELM = CType(CloneObj(ELM_Init), TypeELM)
        ELMall = CType(CloneObj(ELM_Init), TypeELM)

        Api = CType(CloneObj(Api_Init), TypeAPI)
        APIall = CType(CloneObj(Api_Init), TypeAPI)

        CRT = CType(CloneObj(CRT_Init), TypeCRT)
        CRTall = CType(CloneObj(CRT_Init), TypeCRT)

        THP = CType(CloneObj(THP_Init), TypeTHP)
        THPall = CType(CloneObj(THP_Init), TypeTHP)

        Call CursorDefault2Current()

    End Sub 'App_Stop

    ''' <summary>
    ''' Builds the 30 bracketed section headers for .BDT work files. Each header's position is its
    ''' index in G_BDT_KEYS, from 0 for "[TITLE]" to 29.
    ''' </summary>
    Public Sub InitKeysForBDT()
        ReDim G_BDT_KEYS(29)
        G_BDT_KEYS(0) = "[TITLE]"
        G_BDT_KEYS(1) = "[UNITS]"
        G_BDT_KEYS(2) = "[ATMPRES]"

        G_BDT_KEYS(3) = "[COMPONENTS]"
        G_BDT_KEYS(4) = "[STREAMS]"
        G_BDT_KEYS(5) = "[NODES]"
        G_BDT_KEYS(6) = "[REACTIONS]"
        G_BDT_KEYS(7) = "[REACTORS]"
        G_BDT_KEYS(8) = "[TEMPERATURES]"
        G_BDT_KEYS(9) = "[PRESSURES]"
        G_BDT_KEYS(10) = "[WETNESSES]"
        G_BDT_KEYS(11) = "[ROUGHNESSES]"
        G_BDT_KEYS(12) = "[AUXILIARIES]"
        G_BDT_KEYS(13) = "[FUNCTIONS]"
        G_BDT_KEYS(14) = "[EXCHANGERS]"

        G_BDT_KEYS(15) = "[HEATNODES]"
        G_BDT_KEYS(16) = "[EQUATIONS]"
        G_BDT_KEYS(17) = "[GROUPS]"
        G_BDT_KEYS(18) = "[YIELDS]"
        G_BDT_KEYS(19) = "[COMMENTS]"

        G_BDT_KEYS(20) = "[STRMLAYOUT]"
        G_BDT_KEYS(21) = "[NODELAYOUT]"
        G_BDT_KEYS(22) = "[EXCHLAYOUT]"
        G_BDT_KEYS(23) = "[COMMLAYOUT]"
        G_BDT_KEYS(24) = "[IMAGLAYOUT]"

        G_BDT_KEYS(25) = "[INTERVALS]"
        G_BDT_KEYS(26) = "[TARGET]"
        G_BDT_KEYS(27) = "[QMINTAG]"
        '---------------------------------------------------------------20210325
        G_BDT_KEYS(28) = "[LASTIMPORT]"
        G_BDT_KEYS(29) = "[OUTOFEXPORT]"
    End Sub

    ''' <summary>
    ''' Returns without changes when PathTo.User (set by DerivePaths) or USR.ID is empty. With ID
    ''' "U1", UserDir becomes PathTo.User &amp; "U1\", with PRINT, REPORT and YIELD folders beneath
    ''' it.
    ''' </summary>
    Public Sub DefSubdirsForUserDir()

        If String.IsNullOrEmpty(PathTo.User) Then
            Exit Sub
        End If

        If String.IsNullOrEmpty(USR.ID) Then
            Exit Sub
        End If

        PathTo.UserDir = PathTo.User & USR.ID & "\"
        PathTo.UserPrint = PathTo.UserDir & "PRINT\"
        PathTo.UserReport = PathTo.UserDir & "REPORT\"
        PathTo.UserYield = PathTo.UserDir & "YIELD\"
        Call CreateUserSubdirs()

    End Sub

    ''' <summary>
    ''' Each of the four folders is created if missing and then checked again. A folder that still
    ''' does not exist triggers an error message, but the remaining folders are still attempted.
    ''' </summary>
    Public Sub CreateUserSubdirs()

        If Directory.Exists(PathTo.UserDir) Then
        Else
            Directory.CreateDirectory(PathTo.UserDir)
        End If
        If Directory.Exists(PathTo.UserDir) Then
        Else
            ShowError("User_Registered: Can't create '" & PathTo.UserDir & "'!", "")
        End If

        If Directory.Exists(PathTo.UserPrint) Then
        Else
            Directory.CreateDirectory(PathTo.UserPrint)
        End If
        If Directory.Exists(PathTo.UserPrint) Then
        Else
            ShowError("User_Registered: Can't create '" & PathTo.UserPrint & "'!", "")
        End If

        If Directory.Exists(PathTo.UserReport) Then
        Else
            Directory.CreateDirectory(PathTo.UserReport)
        End If
        If Directory.Exists(PathTo.UserReport) Then
        Else
            ShowError("User_Registered: Can't create '" & PathTo.UserReport & "'!", "")
        End If

        If Directory.Exists(PathTo.UserYield) Then
        Else
            Directory.CreateDirectory(PathTo.UserYield)
        End If
        If Directory.Exists(PathTo.UserYield) Then
        Else
            ShowError("User_Registered: Can't create '" & PathTo.UserYield & "'!", "")
        End If

    End Sub

    ''' <summary>
    ''' Nothing is assigned when PathTo.App is empty or does not exist, so earlier values stay in
    ''' place. Every subfolder is a fixed upper-case name appended to PathTo.App, which must
    ''' therefore end in a backslash.
    ''' </summary>
    Public Sub DerivePaths()

        If String.IsNullOrEmpty(PathTo.App) Then
        Else
            If PathPresent(PathTo.App) Then
                PathTo.Conf = PathTo.App & "CONF\"
                PathTo.Data = PathTo.App & "DATA\"
                PathTo.DataExcel = PathTo.App & "DATA-EXCEL\"
                PathTo.Docs = PathTo.App & "DOCS\"
                PathTo.LogBook = PathTo.App & "LOGBOOK\"
                PathTo.Shared = PathTo.App & "SHARED\"
                PathTo.SharedReport = PathTo.App & "SHARED\REPORT\"
                PathTo.SharedYield = PathTo.App & "SHARED\YIELD\"
                PathTo.User = PathTo.App & "USER\"
            End If
        End If

    End Sub

End Module 'M03_Declar2
End Namespace
