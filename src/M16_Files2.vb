' Handles the file side of a balance task held in the shared BDT structure. It writes log and
' report files, keeps the list of recent tasks, upgrades task data loaded from older file
' versions, and copies reconciled outputs back into inputs. It also manages simulation
' configuration and data files, copies history between .ACCDB files or a SQL Server, reads and
' writes CSV, and finds the program registered for a file extension. Most routines work on
' module-level state such as BDT, BDT_Solv, WRK, TSK, SLV, HDB and CFG rather than on parameters,
' so that state must be loaded first. Per-task file names are built from WRK.Path and
' WRK.JustName, and simulation files follow the pattern JustName@S<n> with .CFG or .DAT.
Imports System.Data.OleDb
Imports Microsoft.VisualBasic.FileIO
Imports DocumentFormat.OpenXml.Drawing.Diagrams
Imports System.IO
Imports Microsoft.Data.Sqlite
Imports SQLitePCL
Imports Microsoft.Win32
Imports System.Reflection
Namespace Torlafen.Net
Module M16_Files2

    ''' <summary>
    ''' Flags for the shlwapi AssocQueryString call, combined bitwise. ASSOCF_INIT_BYEXENAME and
    ''' ASSOCF_OPEN_BYEXENAME share the value &amp;H2. GetAssociatedEXE passes 0, so none of these
    ''' flags is set there.
    ''' </summary>
    Public Enum ASSOCF
        ASSOCF_INIT_NOREMAPCLSID = &H1
        ASSOCF_INIT_BYEXENAME = &H2
        ASSOCF_OPEN_BYEXENAME = &H2
        ASSOCF_INIT_DEFAULTTOSTAR = &H4
        ASSOCF_INIT_DEFAULTTOFOLDER = &H8
        ASSOCF_NOUSERSETTINGS = &H10
        ASSOCF_NOTRUNCATE = &H20
        ASSOCF_VERIFY = &H40
        ASSOCF_REMAPRUNDLL = &H80
        ASSOCF_NOFIXUPS = &H100
        ASSOCF_IGNOREBASECLASS = &H200
    End Enum

    ''' <summary>
    ''' Kinds of string AssocQueryString can return. Numbering starts at 1 and each following member
    ''' is one higher, so ASSOCSTR_EXECUTABLE, the one used below, is 2.
    ''' </summary>
    Public Enum ASSOCSTR
        ASSOCSTR_COMMAND = 1
        ASSOCSTR_EXECUTABLE
        ASSOCSTR_FRIENDLYDOCNAME
        ASSOCSTR_FRIENDLYAPPNAME
        ASSOCSTR_NOOPEN
        ASSOCSTR_SHELLNEWVALUE
        ASSOCSTR_DDECOMMAND
        ASSOCSTR_DDEIFEXEC
        ASSOCSTR_DDEAPPLICATION
        ASSOCSTR_DDETOPIC
        ASSOCSTR_INFOTIP
        ASSOCSTR_QUICKTIP
        ASSOCSTR_TILEINFO
        ASSOCSTR_CONTENTTYPE
        ASSOCSTR_DEFAULTICON
        ASSOCSTR_SHELLEXTENSION
        ASSOCSTR_MAX
    End Enum

    ''' <summary>
    ''' ANSI entry point of AssocQueryString. pszOut must already be a string long enough for the
    ''' answer, and pcchOut passes that capacity in characters.
    ''' </summary>
    Private Declare Function AssocQueryString Lib "shlwapi.dll" Alias "AssocQueryStringA" (ByVal flags As ASSOCF, ByVal str As ASSOCSTR, ByVal pszAssoc As String, ByVal pszExtra As String, ByVal pszOut As String, ByRef pcchOut As Long) As Long

    ''' <summary>
    ''' Capacity in characters of the buffer that GetAssociatedEXE hands to AssocQueryString.
    ''' </summary>
    Private Const MAX_PATH As Integer = 260

    '©F===============================================================================
    Public Sub CreateLOG(Datum As Date, Optional JustName As String = "")
        ' Builds the log path as the log folder, then the date as yyyyMMdd, an underscore, the
        ' task name and .LOG, so a task named PUMP gets <yyyyMMdd>_PUMP.LOG. The path becomes the
        ' current RF.LOG, a separator line is appended, and StartError then writes its header into
        ' that same file.
        Dim Path As String

        ' An empty name falls back to the open task's name, so the log always carries a task name.
        If JustName = "" Then JustName = WRK.JustName
        Path = PathTo.LogBook & Format(Datum, "yyyyMMdd") & "_" & JustName & ".LOG"
        RF.LOG = Path
        ' The file is appended to rather than replaced, so a second run of the same task on the
        ' same day adds to the existing log; the 65 asterisks mark where each run starts.
        AppendToFile(RF.LOG, New String("*", 65))

        StartError(RF.LOG)
    End Sub

    '©F===============================================================================
    Public Sub CreateRepLOG(Datum As Date, JustName As String)
        ' Uses the same naming as CreateLOG, but an empty JustName gives a date-only file such as
        ' <yyyyMMdd>.LOG instead of falling back to the task name.
        Dim Path As String, strInfo As String

        If JustName = "" Then
            Path = PathTo.LogBook & Format(Datum, "yyyyMMdd") & ".LOG"
        Else
            Path = PathTo.LogBook & Format(Datum, "yyyyMMdd") & "_" & JustName & ".LOG"
        End If
        RF.LOG = Path
        AppendToFile(RF.LOG, New String("*", 65))

        strInfo = "Info on reporting"
        ' Outside DLL mode the header text comes from the message table; in DLL mode the fixed
        ' English text set just above is used.
        If TSK.DLLMode = False Then strInfo = Msg(1942)
        StartError(RF.LOG, , strInfo)
    End Sub

    '©F===============================================================================
    Public Sub KillOldLOG(intMaxCount As Integer)
        ' Lists the .LOG files of the log folder through ObsahDir and deletes entries from index 1
        ' upward so that about intMaxCount remain. With an upper bound of 12 and intMaxCount 10,
        ' Maxim is 2 and entries 1 and 2 are deleted. When the count is already at or below the
        ' limit, Maxim is zero or negative and the loop does not run.
        Dim Idx As Integer, Dir(0) As String, Maxim As Integer

        ObsahDir(PathTo.LogBook, "*.LOG", Dir, 0)
        Maxim = UBound(Dir) - intMaxCount
        For Idx = 1 To Maxim
            KillFile(PathTo.LogBook & Dir(Idx))
        Next Idx
        Dir = Nothing
    End Sub

    '©F===============================================================================
    Public Sub CreateGER(FileGER As String)
        ' Only in automatic mode and only for a non-blank name is the report file created.
        ' OpenMode.Output truncates an existing file, so each call starts it afresh. The header
        ' helpers receive a single space as their prefix argument, followed by an underlined title
        ' and a blank line.
        Dim Cntr As Integer, strInfo As String, hFILE As Integer

        If Not TSK.AutoMode Then Return
        If Trim(FileGER) = "" Then Return
        strInfo = ""
        hFILE = FreeFile()
        FileOpen(hFILE, FileGER, OpenMode.Output)
        SaveHeader2(hFILE, " ")
        SaveImpTime(hFILE, " ")
        PrintUnderlined(hFILE, " " & Msg(1036), "=")
        PrintLine(hFILE, "")
        FileClose(hFILE)
    End Sub

    '©F===============================================================================
    Public Sub CreateWRN(FileWRN As String)
        ' Same layout as CreateGER for the warnings file, except that the header helpers get an
        ' empty prefix and the title is upper-cased before it is underlined.
        Dim Cntr As Integer, strHeader As String, hFILE As Integer

        If Not TSK.AutoMode Then Return
        If Trim(FileWRN) = "" Then Return
        hFILE = FreeFile()
        FileOpen(hFILE, FileWRN, OpenMode.Output)
        SaveHeader2(hFILE, "")
        SaveImpTime(hFILE, "")
        strHeader = Msg(455)
        PrintUnderlined(hFILE, UCase(strHeader), "=")
        PrintLine(hFILE, "")
        FileClose(hFILE)
    End Sub

    '©F===============================================================================
    Public Function PrevRuns_Add(Path As String, File As String) As Boolean
        ' Moves Path+File to the front of the recent-task list. A case-insensitive match on the
        ' joined path and name finds an existing slot; otherwise the list grows by one, up to
        ' CFG.PrevMax, and the new entry starts from the last slot. Entries above that slot shift
        ' down by one. Example: list A,B,C with B added again gives TheIndex 1, A moves to slot 1,
        ' and B takes slot 0, giving B,A,C.
        Dim RetVal As Boolean, Index As Integer, TheIndex As Integer, ix As Integer

        ' Any runtime error jumps to L0, which reports it unless in automatic mode and returns
        ' False.
        On Error GoTo L0

        RetVal = False
        TheIndex = -1
        With PrevTasks
            For ix = 0 To .Pocet - 1
                If UCase(Path & File) = UCase(.Cesta(ix) & .Jmeno(ix)) Then
                    TheIndex = ix
                    Exit For
                End If
            Next ix
            If TheIndex < 0 Then
                ' Growth stops at CFG.PrevMax. When the list is already full, Pocet stays the
                ' same, and the last entry is shifted to index Pocet, outside the counted range,
                ' so it drops off the list.
                If .Pocet < CFG.PrevMax Then .Pocet += 1
                TheIndex = .Pocet
            End If
            ' The shift runs from the top down, so each entry is copied on before its own slot is
            ' overwritten.
            For Index = TheIndex - 1 To 0 Step -1
                .Cesta(Index + 1) = .Cesta(Index)
                .Jmeno(Index + 1) = .Jmeno(Index)
            Next Index
            .Cesta(0) = Path
            .Jmeno(0) = File
        End With
        Return True

L0:
        RetVal = False
        If TSK.AutoMode = False Then ShowErrorVBW("PrevRuns_Add", Msg(406) _
                & ":" & vbCr & vbLf & WRK.JustName)

        Return RetVal
    End Function

    '©F===============================================================================
    Public Sub PrevRuns_Load(TheFile As String)
        ' Reads saved full task paths, one per line, and rebuilds PrevTasks from those files that
        ' still exist. Each path is split into its folder, with a trailing slash added by
        ' SlashAddition, and its file name. Missing files are skipped without leaving gaps, and
        ' the original order is kept. Filling stops once CFG.PrevMax entries are kept.
        Dim Pole(0) As String, N As Integer, oldN As Integer, i As Integer
        Dim nStep As Integer, strVal As String, TheCFG As String
        ReDim Pole(0)
        Pole(0) = ""
        FileReading(TheFile, Pole)

        ' When CFG.FractMax is below 1, PREVMAX is read from the COMMON section of RECON.CFG in
        ' the configuration folder, so the list size used below comes from that file.
        If CFG.FractMax < 1 Then
            TheCFG = PathTo.Conf & "RECON.CFG"
            If CFG_From(TheCFG, "COMMON", "PREVMAX", strVal, False) Then CFG.PrevMax = CInt(Val(strVal))
        End If

        ' The arrays are sized for CFG.PrevMax before any entry is stored, so the n = PrevMax stop
        ' below keeps every write in range.
        RedimPrevTasks(CFG.PrevMax)

        'Initiation 
        PrevTasks.Pocet = 0
        ' An empty first line is taken as an empty list, so Pocet stays 0.
        If Pole(0) = "" Then Exit Sub
        n = 0
        oldN = UBound(Pole)
        For i = 0 To oldN
            If Pole(i) <> "" Then
                nStep = 0
                If FilePresent(Pole(i)) Then
                    PrevTasks.Cesta(n) = System.IO.Path.GetDirectoryName(Pole(i))
                    PrevTasks.Cesta(n) = SlashAddition(PrevTasks.Cesta(n))
                    PrevTasks.Jmeno(n) = System.IO.Path.GetFileName(Pole(i))
                    n = n + 1
                    PrevTasks.Pocet = n
                    If n = CFG.PrevMax Then Exit For
                End If
            End If
        Next i

    End Sub


    '©F===============================================================================
    Public Sub PrevRuns_Save(File As String)
        ' Writes each entry as path followed by name, one per line. When the list is empty nothing
        ' is written, so an existing file keeps its old content. If Pocet is above CFG.PrevMax,
        ' for example after the limit was lowered, only the first PrevMax entries are saved.
        Dim Idx As Integer, Pole(0) As String

        If PrevTasks.Pocet > 0 Then
            ReDim Pole(PrevTasks.Pocet - 1)
            For Idx = 0 To PrevTasks.Pocet - 1
                Pole(Idx) = PrevTasks.Cesta(Idx) & PrevTasks.Jmeno(Idx)
            Next Idx
            If PrevTasks.Pocet > CFG.PrevMax Then
                ReDim Preserve Pole(CFG.PrevMax - 1)
            End If
            FileWriting(File, Pole)
        End If
    End Sub

    '©F===============================================================================
    Public Function BDT_Update(strFile As String, intVersion As Integer) As Boolean
        ' Upgrades task data loaded from an older file version, where intVersion is that file's
        ' version number. Versions from 11001 up need nothing and return True at once. Versions
        ' below 8000 return False. For the rest, each block below applies only to files older than
        ' its threshold, so an old file passes through every later upgrade step in turn before the
        ' data is saved again.
        Dim aa As Boolean, idx As String, flowV As Integer, enV As Integer, temV As Integer, strV As Integer
        Dim preV As Integer, isF As Integer, stm As Integer, curS As Integer, curE As Integer, curN As Integer, curNode As Integer
        Dim nodModel As Integer, nodTemper As Integer, nodPress As Integer, strWetn As Integer, tmpS As Integer
        Dim i As Integer, J As Integer, nodV As Integer
        Dim strErr As String, J1 As Integer, J2 As Integer, Nstr As Integer

        strErr = ""
        ' For every version below 11001 the GUI identifier and its coordinates are reset to empty
        ' and zero, before the version switch runs.
        If intVersion < 11001 Then ''(2017.02)
            '''GUI
            With GUI
                .ID = "" : .X1I = 0 : .Y1I = 0 : .X2I = 0 : .Y2I = 0
            End With
            aa = True
        End If

Path_001:
        ' Select Case takes the first lower bound that matches. The branches that only set aa =
        ' True accept their range and go on to the shared upgrade steps after End Select.
        Select Case intVersion
            Case Is >= 11001
                aa = True
                Return aa
            Case Is >= 10300
                aa = True
                ' In the 10300 range, versions above 10607 are only re-saved. For 10300 to 10607,
                ' IsSSteamUpdated may fill in missing steam codes. Only when it reports a change
                ' does the code go on into the upgrade steps, after showing any undecided streams;
                ' otherwise the data is re-saved as it stands.
                If intVersion > 10607 Then
                    aa = BDT_Save(strFile)
                    Return aa
                End If
                If Not IsSSteamUpdated(strErr) Then
                    aa = BDT_Save(strFile)
                    Return aa
                End If
                ' In automatic or DLL mode nothing is shown. Interactively, the list of stream IDs
                ' returned in strErr is written to the log, which is then opened for reading.
                If TSK.AutoMode OrElse TSK.DLLMode Then
                ElseIf strErr <> "" Then
                    strErr = Msg(2151) & ": " & Msg(2152) & vbCrLf & strErr
                    ErrBeep()
                    CursorDefault2Current()
                    StartError(RF.LOG, True)
                    AppendToFile(RF.LOG, strErr)
                    BrowseText(RF.LOG)
                End If
            Case Is >= 10200
                aa = True
            Case Is >= 10004
                aa = True
            Case Is >= 10000
                aa = True
            Case Is >= 8202
                aa = True
            Case Is >= 8106
                aa = True
            Case Is >= 8105
                aa = True
            Case Is >= 8002
                aa = True
            Case Is >= 8000
                aa = True
            Case Else
                aa = False
                Return aa
        End Select
        ' Shared steps for every accepted version up to 10607. Default units are set, a density
        ' unit without "^3" has its "3" passed through ReplaceCode to become "^3", and the balance
        ' basis is derived from the flow unit.
        Call DefaultUnits()
        If InStr(BDT.U.Dens, "^3") = 0 Then BDT.U.Dens = ReplaceCode(BDT.U.Dens, "3", "^3")
        BDT.BalBas = GetBalanceBasis(BDT.U.Flow)
        ' A missing balance step is derived from the length of BalTime2. A 10-character value,
        ' such as a date without a time, gives 1440 minutes; any other value gives 60.
        If BDT.BalStep <= 0 Then
            If Len(BDT.BalTime2) = 10 Then
                BDT.BalStep = 1440
            Else
                BDT.BalStep = 60
            End If
        End If
        If BDT.BalStep <= 0 Then BDT.BalStep = 60
        ' A daily step with a 10-character end time gets " 24:00" appended, so the value grows to
        ' 16 characters and the balance ends at the close of that day.
        If Len(BDT.BalTime2) = 10 And BDT.BalStep = 1440 Then
            BDT.BalTime2 = BDT.BalTime2 & " " & "24:00"
        End If

Path_004:
        ' Before 10300, each stream's flow basis is set to the task's balance basis.
        If intVersion < 10300 Then
            For stm = 1 To BDT.Strm.n
                BDT.FlowBas(stm) = BDT.BalBas
            Next stm
        End If

        ' Before 10004, the per-stream model fields are reset and then derived. For streams with
        ' EnS = 0 and HyS = 1, model 3 or 13 is chosen from the density model, falling back to the
        ' viscosity model. Other streams with a positive SDiam.V copy it into SDiam.Val and take
        ' model, temperature, pressure and wetness indexes from the heat-node table of their end
        ' nodes.
        If intVersion < 10004 Then
            For stm = 1 To BDT.Strm.n
                BDT.SModel(stm).Var = 0 : BDT.SDiam(stm).Val = 0.0# : BDT.sTemp(stm).Var = 0
                BDT.SPres(stm).Var = 0 : BDT.SWetn(stm).Var = 0 : BDT.SWater(stm) = 0
                If BDT.EnS(stm) = 0 Then
                    If BDT.HyS(stm) = 1 Then
                        If BDT.SDens(stm).Model = 1 Then
                            BDT.SModel(stm).Var = 3
                        ElseIf BDT.SDens(stm).Model = 2 Then
                            BDT.SModel(stm).Var = 13
                        ElseIf BDT.SVisc(stm).Model = 1 Then
                            BDT.SModel(stm).Var = 3
                        ElseIf BDT.SVisc(stm).Model = 2 Then
                            BDT.SModel(stm).Var = 13
                        End If
                    Else
                        If IsGTZero(BDT.SDiam(stm).V) Then
                            BDT.SDiam(stm).Val = BDT.SDiam(stm).V
                            ' curN and curE are the stream's end nodes taken from SN1 and SN2. The
                            ' heat-node entry for this stream at SN2 is looked up first, then the
                            ' one at SN1.
                            curN = BDT.SN1(stm) : curE = BDT.SN2(stm)
                            curNode = 0 : tmpS = 0
                            If IsHeatNode(curE, J1) Then
                                Nstr = BDT.Node.nInS(curE)
                                For i = 1 To Nstr
                                    ' InS entries are compared by absolute value, so the stream
                                    ' matches whichever sign it is listed with.
                                    If stm = Math.Abs(BDT.Node.InS(curE, i)) Then
                                        curNode = BDT.HNode.Func(J1, i, 0)
                                        nodTemper = BDT.HNode.Func(J1, i, 1) : nodPress = BDT.HNode.Func(J1, i, 2) : strWetn = BDT.HNode.Func(J1, i, 3)
                                        Exit For
                                    End If
                                Next i
                            End If
                            If IsHeatNode(curN, J2) Then
                                Nstr = BDT.Node.nInS(curN)
                                For i = 1 To Nstr
                                    If stm = Math.Abs(BDT.Node.InS(curN, i)) Then
                                        tmpS = BDT.HNode.Func(J2, i, 0)
                                        J = BDT.HNode.Func(J2, i, 1) : preV = BDT.HNode.Func(J2, i, 2) : isF = BDT.HNode.Func(J2, i, 3)
                                        Exit For
                                    End If
                                Next i
                            End If

                            ' deciding about methods
                            If curNode = 0 And tmpS = 0 Then
                            ElseIf tmpS = 0 Then
                                ' Only the SN2-side node defines a model, so its model,
                                ' temperature, pressure and wetness indexes are taken.
                                BDT.SModel(stm).Var = curNode : BDT.sTemp(stm).Var = nodTemper : BDT.SPres(stm).Var = nodPress
                                BDT.SWetn(stm).Var = strWetn
                            ElseIf curNode = 0 Then
                                ' Only the SN1-side node defines a model, so its four values are
                                ' taken instead.
                                BDT.SModel(stm).Var = tmpS : BDT.sTemp(stm).Var = J : BDT.SPres(stm).Var = preV
                                BDT.SWetn(stm).Var = isF
                            Else
                                ' Both nodes define a model. Nothing is copied, and different
                                ' models only produce a beep.
                                If tmpS <> curNode Then ErrBeep()
                            End If
                        End If
                    End If
                End If
            Next stm
        End If

        ' Before 10000, each stream's concentration basis also takes the balance basis.
        If intVersion < 10000 Then
            For stm = 1 To BDT.Strm.n
                BDT.ConcBas(stm) = BDT.BalBas
            Next stm
        End If
        ' Interactively, the original file is first backed up with an extension made of the
        ' version's last three digits, so 10207 becomes " 10207" after Str, then "207", giving
        ' ".207". The upgraded data is then saved, and after a successful save the task's .GRT
        ' file is deleted. In automatic or DLL mode nothing is written and True is returned.
        If TSK.AutoMode = False AndAlso TSK.DLLMode = False Then
            idx = "." & Right(Trim(Str(intVersion)), 3)
            If FileBackUp(strFile, idx) = False Then ErrBeep()
            aa = BDT_Save(strFile)
            If aa = True Then
                KillFile(WRK.Path & WRK.JustName & ".GRT")
                aa = True
            End If
        Else
            aa = True
        End If
        Return aa
    End Function

    '©F===============================================================================
    Public Function IsSSteamUpdated(Optional ByRef Mess As String = "") As Boolean
        ' Gives the steam code "S" to qualifying streams that lack a code, and collects in Mess
        ' the IDs of streams it leaves undecided. A stream qualifies when EnS is 0, ConcBas is 10
        ' or more and SWater is 0. BDT is snapshotted first. If any qualifying stream already has
        ' a code, the snapshot is restored and False is returned, so changes to earlier streams in
        ' this call are undone.
        Dim IdxS As Integer, OK As Boolean, Sbdt As TypeBDT

        OK = False : Mess = ""
        Sbdt = CType(CloneObj(BDT), TypeBDT)
        For IdxS = 1 To BDT.Strm.n
            If BDT.EnS(IdxS) = 0 Then
                If BDT.ConcBas(IdxS) >= 10 Then
                    If BDT.SWater(IdxS) = 0 Then
                        If BDT.SSteam(IdxS) = "" Then
                            ' A code is chosen only when both the temperature and pressure indexes
                            ' are set. Otherwise a HyS = 1 stream is counted and listed, and any
                            ' other stream is left alone and not counted.
                            If BDT.sTemp(IdxS).Var > 0 And BDT.SPres(IdxS).Var > 0 Then
                                ' Flow bases 0, 1 and 3 get "S". Basis 2 keeps its empty code but
                                ' counts as handled and is listed in Mess. Any other basis only
                                ' beeps.
                                Select Case BDT.FlowBas(IdxS)
                                    Case 0, 1 : BDT.SSteam(IdxS) = "S" : OK = True
                                    Case 2 : BDT.SSteam(IdxS) = BDT.SSteam(IdxS) : OK = True : Mess = Mess & BDT.Strm.ID(IdxS) & vbCrLf
                                    Case 3 : BDT.SSteam(IdxS) = "S" : OK = True
                                    Case Else : ErrBeep()
                                End Select
                            ElseIf BDT.HyS(IdxS) = 1 Then
                                BDT.SSteam(IdxS) = BDT.SSteam(IdxS) : OK = True : Mess = Mess & BDT.Strm.ID(IdxS) & vbCrLf
                            End If
                        Else
                            Mess = ""
                            BDT = CType(CloneObj(Sbdt), TypeBDT)
                            Return False
                        End If
                    End If
                End If
            End If
        Next IdxS
        ' Drops the final line break, so two undecided streams A and B give "A", CR LF, "B".
        If Mess <> "" Then Mess = Left(Mess, Len(Mess) - Len(vbCrLf))
        Sbdt = CType(CloneObj(BDT_Init), TypeBDT)
        Return OK
    End Function

    '©F===============================================================================
    Public Sub ArtificialVar(TheType As String, TheName As String, ByRef RatePos As Integer)

        ' Adds a variable of type TheType. The count is raised and the arrays resized before
        ' FreeName and PutName handle the name, so the arrays already have room when the name is
        ' stored. The variable's position is then returned in RatePos through GetVarPos.
        EnhanceVarCount(TheType)
        UpdateArrays()
        FreeName(TheType, TheName)
        PutName(TheType, TheName)
        RatePos = GetVarPos(TheType, TheName, "")
    End Sub

    '©F===============================================================================
    Public Sub ResultsToHistory(Frm As Form)
        ' Offers to store solved results in the history database. It returns silently if the task
        ' is unsolved, in optimisation mode, below application version 3, without accessible
        ' history, or if SLV.BilSlo is 0 while there is more than one component.
        Dim Mess As String, Sit As MsgBoxStyle, MinQ As Double, StatusOk As String
        Dim Ans As Double

        Mess = ""
        If BDT.Solved = False Then Exit Sub
        If WorkMode.wMode = APPMOD.OPT Then Return
        If TSK.AppVersion < 3 Then Exit Sub
        If HDB.Accessible = False Then Exit Sub
        If SLV.BilSlo = 0 And BDT.C.n > 1 Then Exit Sub

        ' Without a balance end time, the user may take the current time. If GetDateForHist
        ' returns an empty string, both balance times stay unset. Otherwise BalTime1 is derived
        ' from the new BalTime2.
        If BDT.BalTime2 = "" Then
            Mess = Msg(803) & " " & Msg(1206)         'Balance time !!!
            Mess = Mess & vbCrLf & Msg(929)           ' Would You like To save actual time (Now) ?
            If AnswerIsYes(GetTaskCapt(False, True), Mess, 1) Then
                StatusOk = GetDateForHist("")
                If StatusOk <> "" Then
                    BDT.BalTime2 = GetBalTime2(StatusOk)
                    BDT.BalTime1 = GetBalTime1(BDT.BalTime2)
                End If
            End If
        End If
        Mess = ""
        If BDT.BalTime2 <> "" Then
            Mess = Msg(482) & ": " & GetBalInterval2(BDT.BalTime2) & vbCrLf
        End If
        If Mess <> "" Then Mess = Mess & vbCrLf
        MinQ = GetMinQ()
        ' A GetMinQ result above 1 adds a warning line and makes No the default button, so a plain
        ' Enter does not save.
        If MinQ > 1 Then
            Sit = MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2
            Mess = Mess & Msg(543) & " !" & vbCrLf & vbCrLf
        Else
            Sit = MsgBoxStyle.YesNo Or MsgBoxStyle.Question
        End If
        Mess = Mess & Msg(1796) & ": " & GetHistoryName() & vbCrLf
        Mess = Mess & Msg(606)

        Ans = MsgBox(Mess, Sit, GetTaskCapt(False, True))
        If Ans = MsgBoxResult.Yes Then
            If BDT.BalTime2 <> "" Then
                ' SLV.StatusMax is set to zero for the save and put back afterwards, so
                ' IsHistRecSaved runs without that limit.
                StatusOk = SLV.StatusMax : SLV.StatusMax = 0
                If IsHistRecSaved(Frm, False) = False Then
                    ShowError(Msg(405))
                End If
                SLV.StatusMax = StatusOk
            Else
                ' Without a balance time only the history is opened; no record is saved.
                If HistOpenOK(0) = True Then
                End If
            End If
            CloseHistory(True)                             ' disconnected from the History 
            ' Presence is checked again after closing, so HDB.Present reflects the history as it
            ' now stands.
            HDB.Present = IsHistPresent()
        End If
    End Sub

    '©F===============================================================================
    Public Sub UpdateGuesses(ByRef PrevInV(,) As String, Optional TypesMNF As Boolean = False, Optional ByRef Improper2D(,) As String = Nothing)
        ' Copies reconciled outputs into the inputs of non-measured values, or of every type when
        ' TypesMNF is set. Each accepted value is appended to Prev2D before InV is overwritten.
        ' Values failing IsProperValue go to Improper2D and keep their input.
        Dim IdxS As Integer, IdxC As Integer, Tp As String, TpS As String, strErr2 As String
        ' Each group below follows one pattern. IsValueObservable must succeed, meaning a type is
        ' known and the solved type is not NN. Then the value is taken when its type is N or
        ' TypesMNF is set. Prev2D and Improper2D grow one entry per handled value through
        ' AppendNonmeasInputValue.
        Dim Success As Boolean, Prev2D(-1, -1) As String, UXX(-1, -1) As String, IdxX As Integer, IdxY As Integer, ArrUX(,) As String
        Dim isProper As Boolean

        strErr2 = "" : Tp = "" : TpS = ""
        ' Nothing is copied unless the task is solved, and then PrevInV and Improper2D are left as
        ' they came in.
        If BDT.Solved = False Then Return
        For IdxS = 1 To BDT.Strm.n
            Success = IsValueObservable("S", IdxS, 0, Tp, TpS)
            If Success = False Then
            ElseIf Tp = ValTP.N Or TypesMNF = True Then
                ' Stream flows skip IsProperValue. The output is accepted when the stream type
                ' does not start with N or the output is non-zero; an N-type stream with a zero
                ' output is listed as improper instead.
                If Left(BDT.Strm.Tp(IdxS), 1) <> ValTP.N Or IsNonZero(BDT.Strm.OutV(IdxS)) Then
                    AppendNonmeasInputValue("S", IdxS, 0, Prev2D, TypesMNF)
                    BDT.Strm.InV(IdxS) = BDT.Strm.OutV(IdxS)
                Else 'STREAM flow
                    AppendNonmeasInputValue("S", IdxS, 0, Improper2D, TypesMNF)
                End If
            End If

            ' Component values are handled only for streams whose components are balanced, and
            ' each component gets the range check against the concentration unit.
            If AreCompsBalanced(IdxS) Then
                For IdxC = 1 To BDT.C.n
                    Success = IsValueObservable("C", IdxS, IdxC, Tp, TpS)
                    If Success = False Then Continue For
                    If Tp = ValTP.N Or TypesMNF = True Then
                        isProper = IsProperValue("C", BDT.C.Tp(IdxS, IdxC), BDT.U.Conc, BDT.C.OutV(IdxS, IdxC))
                        If isProper Then
                            AppendNonmeasInputValue("C", IdxS, IdxC, Prev2D, TypesMNF)
                            BDT.C.InV(IdxS, IdxC) = BDT.C.OutV(IdxS, IdxC)
                        Else
                            AppendNonmeasInputValue("C", IdxS, IdxC, Improper2D, TypesMNF)
                        End If
                    End If
                Next IdxC
            End If
        Next IdxS

        For IdxS = 1 To BDT.T.n
            Success = IsValueObservable("T", IdxS, 0, Tp, TpS)
            If Success = False Then Continue For
            If Tp = ValTP.N Or TypesMNF = True Then
                isProper = IsProperValue("T", BDT.T.Tp(IdxS), BDT.U.Temp, BDT.T.OutV(IdxS))
                If isProper Then
                    AppendNonmeasInputValue("T", IdxS, 0, Prev2D, TypesMNF)
                    BDT.T.InV(IdxS) = BDT.T.OutV(IdxS)
                Else
                    AppendNonmeasInputValue("T", IdxS, 0, Improper2D, TypesMNF)
                End If
            End If
        Next IdxS

        For IdxS = 1 To BDT.P.n
            Success = IsValueObservable("P", IdxS, 0, Tp, TpS)
            If Success = False Then Continue For
            If Tp = ValTP.N Or TypesMNF = True Then
                isProper = IsProperValue("P", BDT.P.Tp(IdxS), BDT.U.Pres, BDT.P.OutV(IdxS))
                If isProper Then
                    AppendNonmeasInputValue("P", IdxS, 0, Prev2D, TypesMNF)
                    BDT.P.InV(IdxS) = BDT.P.OutV(IdxS)
                Else
                    AppendNonmeasInputValue("P", IdxS, 0, Improper2D, TypesMNF)
                End If
            End If
        Next IdxS

        For IdxS = 1 To BDT.X.n
            Success = IsValueObservable("X", IdxS, 0, Tp, TpS)
            If Success = False Then Continue For
            If Tp = ValTP.N Or TypesMNF = True Then
                isProper = IsProperValue("X", BDT.X.Tp(IdxS), BDT.U.Wetn, BDT.X.OutV(IdxS))
                If isProper Then
                    AppendNonmeasInputValue("X", IdxS, 0, Prev2D, TypesMNF)
                    BDT.X.InV(IdxS) = BDT.X.OutV(IdxS)
                Else
                    AppendNonmeasInputValue("X", IdxS, 0, Improper2D, TypesMNF)
                End If
            End If
        Next IdxS

        For IdxS = 1 To BDT.Eps.n
            Success = IsValueObservable("EPS", IdxS, 0, Tp, TpS)
            If Success = False Then Continue For
            If Tp = ValTP.N Or TypesMNF = True Then
                isProper = IsProperValue("EPS", BDT.Eps.Tp(IdxS), BDT.U.Leng, BDT.Eps.OutV(IdxS))
                If isProper Then
                    AppendNonmeasInputValue("EPS", IdxS, 0, Prev2D, TypesMNF)
                    BDT.Eps.InV(IdxS) = BDT.Eps.OutV(IdxS)
                Else
                    AppendNonmeasInputValue("EPS", IdxS, 0, Improper2D, TypesMNF)
                End If
            End If
        Next IdxS

        For IdxS = 1 To BDT.A.n
            Success = IsValueObservable("V", IdxS, 0, Tp, TpS)
            If Success = False Then Continue For
            If Tp = ValTP.N Or TypesMNF = True Then
                ' Values of this last group have no unit field, so they are checked with the unit
                ' string "1".
                isProper = IsProperValue("V", BDT.A.Tp(IdxS), "1", BDT.A.OutV(IdxS))
                If isProper Then
                    AppendNonmeasInputValue("V", IdxS, 0, Prev2D, TypesMNF)
                    BDT.A.InV(IdxS) = BDT.A.OutV(IdxS)
                Else
                    AppendNonmeasInputValue("V", IdxS, 0, Improper2D, TypesMNF)
                End If
            End If
        Next IdxS

        ' Prev2D is transposed before being copied into PrevInV. When nothing was accepted,
        ' PrevInV keeps whatever the caller passed in.
        If IsArrayOK(Prev2D) Then
            UXX = GetTranspArray(Prev2D)
            ReDim PrevInV(UBound(UXX, 1), UBound(UXX, 2))
            For IdxX = 0 To UBound(UXX, 1)
                For IdxY = 0 To UBound(UXX, 2)
                    PrevInV(IdxX, IdxY) = UXX(IdxX, IdxY)
                Next IdxY
            Next IdxX
        End If
        ' Improper2D is transposed the same way. ArrUX holds the data because ReDim without
        ' Preserve clears the array it resizes.
        If IsArrayOK(Improper2D) Then
            ArrUX = GetTranspArray(Improper2D)
            ReDim Improper2D(UBound(ArrUX, 1), UBound(ArrUX, 2))
            For IdxX = 0 To UBound(ArrUX, 1)
                For IdxY = 0 To UBound(ArrUX, 2)
                    Improper2D(IdxX, IdxY) = ArrUX(IdxX, IdxY)
                Next IdxY
            Next IdxX
        End If
    End Sub

    '©F===============================================================================
    Public Sub AcceptUpdates(ByRef Improper2D(,) As String)
        ' Asks whether to review values that could not be applied. On Yes the rows are copied into
        ' the shared Grid2D and the frmUnapt dialog is shown; Grid2D is the data prepared for that
        ' form.
        Dim TheTitle As String, TheMsg As String

        ' An empty array, or an empty first cell, means nothing was rejected, so no question is
        ' asked.
        If Improper2D.Length = 0 Then Return
        If String.IsNullOrEmpty(Improper2D(0, 0)) Then Return
        TheTitle = GetTaskCapt(True, False)
        TheMsg = Msg(1242) & vbCrLf
        TheMsg = TheMsg & Msg(1170)
        If MsgBox(TheMsg, MsgBoxStyle.Question + MsgBoxStyle.YesNo, TheTitle) <> MsgBoxResult.Yes Then Exit Sub
        '   Preparing data for next Form:
        CopyMatr(Improper2D, Grid2D)
        ' Form for grid and buttons:
        Dim frm As New frmUnapt
        ' The dialog's result is not checked; the method ends once the dialog closes.
        Dim res As DialogResult = frm.ShowDialog()

    End Sub

    '©F===============================================================================
    Public Sub UpdateMeasurement(Optional ByRef Improper2D(,) As String = Nothing)
        ' Overwrites measured inputs with reconciled outputs after two confirmations, each with No
        ' as the default button. It needs a solved task with SLV.NX and SLV.IterX both non-zero.
        ' Only the Tp result of IsValueObservable decides here: type M values that pass
        ' IsProperValue are copied and recorded in UXX. Non-M stream flows and rejected values are
        ' appended to Improper2D.
        Dim IdxS As Integer, IdxC As Integer, Success As Boolean, Tp As String, TpS As String
        Dim ArrUX(,) As String, UXX(,) As String, IdxX As Integer, IdxY As Integer, strErr2 As String
        Dim TheTitle As String, TheMsg As String
        Dim Tpm As String
        Dim isProper As Boolean

        Tpm = ""
        Tp = "" : TpS = ""
        If BDT.Solved = False Then Exit Sub
        If SLV.NX = 0 Then Exit Sub
        If SLV.IterX = 0 Then Exit Sub

        ReDim UXX(-1, -1)
        TheTitle = GetTaskCapt(True, False)
        strErr2 = Msg(2024) & " (M):"
        strErr2 = strErr2 & vbCrLf & Msg(2026)
        If MsgBox(strErr2, MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, TheTitle) <> MsgBoxResult.Yes Then
            ' Declining returns an empty array in Improper2D, so callers see that nothing was
            ' rejected.
            Improper2D = UXX
            Exit Sub
        End If

        TheMsg = Msg(800) & vbCrLf & vbCrLf
        TheMsg = TheMsg & Msg(2309) & vbCrLf                  ' You can cancel and define the 
        TheMsg = TheMsg & Msg(162)
        ErrBeep()
        If MsgBox(TheMsg, MsgBoxStyle.YesNo + MsgBoxStyle.Critical + MsgBoxStyle.DefaultButton2, TheTitle) <> MsgBoxResult.Yes Then
            Improper2D = UXX
            Exit Sub
        End If
        ' The task's .BDT is backed up before any change. The first backup goes to .BAK and later
        ' ones to .BK1, so the earliest .BAK is never overwritten here.
        Dim strBAK As String = WRK.Path & WRK.JustName & ".BAK"
        If Not FilePresent(strBAK) Then
            FileBackUp(WRK.Path & WRK.JustName & ".BDT", ".BAK")
        Else
            FileBackUp(WRK.Path & WRK.JustName & ".BDT", ".BK1")
        End If
        ' Copy BDT to BDT.BAK
        For IdxS = 1 To BDT.Strm.n
            Success = IsValueObservable("S", IdxS, 0, Tp, TpS)
            ' Stream flows need no IsProperValue check. Every non-M stream, not only a rejected
            ' one, is listed in Improper2D.
            If Tp = ValTP.M Then
                AppendMeasInputValue("S", IdxS, 0, UXX)
                BDT.Strm.InV(IdxS) = BDT.Strm.OutV(IdxS)
            Else
                AppendMeasInputValue("S", IdxS, 0, Improper2D)
            End If
            If AreCompsBalanced(IdxS) Then
                For IdxC = 1 To BDT.C.n
                    Success = IsValueObservable("C", IdxS, IdxC, Tp, TpS)
                    If Tp = ValTP.M Then
                        isProper = IsProperValue("C", BDT.C.Tp(IdxS, IdxC), BDT.U.Conc, BDT.C.OutV(IdxS, IdxC))
                        If isProper Then
                            AppendMeasInputValue("C", IdxS, IdxC, UXX)
                            BDT.C.InV(IdxS, IdxC) = BDT.C.OutV(IdxS, IdxC)
                        Else
                            AppendMeasInputValue("C", IdxS, IdxC, Improper2D)
                        End If
                    End If
                Next IdxC
            End If
        Next IdxS

        For IdxS = 1 To BDT.T.n
            Success = IsValueObservable("T", IdxS, 0, Tp, TpS)
            If Tp = ValTP.M Then
                isProper = IsProperValue("T", BDT.T.Tp(IdxS), BDT.U.Temp, BDT.T.OutV(IdxS))
                If isProper Then
                    AppendMeasInputValue("T", IdxS, 0, UXX)
                    BDT.T.InV(IdxS) = BDT.T.OutV(IdxS)
                Else
                    AppendMeasInputValue("T", IdxS, 0, Improper2D)
                End If
            End If
        Next IdxS
        For IdxS = 1 To BDT.P.n
            Success = IsValueObservable("P", IdxS, 0, Tp, TpS)
            If Tp = ValTP.M Then
                isProper = IsProperValue("P", BDT.P.Tp(IdxS), BDT.U.Pres, BDT.P.OutV(IdxS))
                If isProper Then
                    AppendMeasInputValue("P", IdxS, 0, UXX)
                    BDT.P.InV(IdxS) = BDT.P.OutV(IdxS)
                Else
                    AppendMeasInputValue("P", IdxS, 0, Improper2D)
                End If
            End If
        Next IdxS
        For IdxS = 1 To BDT.X.n
            Success = IsValueObservable("X", IdxS, 0, Tp, TpS)
            If Tp = ValTP.M Then
                isProper = IsProperValue("X", BDT.X.Tp(IdxS), BDT.U.Wetn, BDT.X.OutV(IdxS))
                If isProper Then
                    AppendMeasInputValue("X", IdxS, 0, UXX)
                    BDT.X.InV(IdxS) = BDT.X.OutV(IdxS)
                Else
                    AppendMeasInputValue("X", IdxS, 0, Improper2D)
                End If
            End If
        Next IdxS

        For IdxS = 1 To BDT.Eps.n
            Success = IsValueObservable("EPS", IdxS, 0, Tp, TpS)
            If Tp = ValTP.M Then
                isProper = IsProperValue("EPS", BDT.Eps.Tp(IdxS), BDT.U.Leng, BDT.Eps.OutV(IdxS))
                If isProper Then
                    AppendMeasInputValue("EPS", IdxS, 0, UXX)
                    BDT.Eps.InV(IdxS) = BDT.Eps.OutV(IdxS)
                Else
                    AppendMeasInputValue("EPS", IdxS, 0, Improper2D)
                End If
            End If
        Next IdxS

        For IdxS = 1 To BDT.A.n
            Success = IsValueObservable("V", IdxS, 0, Tp, TpS)
            If Tp = ValTP.M Then
                isProper = IsProperValue("V", BDT.A.Tp(IdxS), 1.ToString, BDT.A.OutV(IdxS))
                If isProper Then
                    AppendMeasInputValue("V", IdxS, 0, UXX)
                    BDT.A.InV(IdxS) = BDT.A.OutV(IdxS)
                Else
                    AppendMeasInputValue("V", IdxS, 0, Improper2D)
                End If
            End If
        Next IdxS
    End Sub

    '©F===============================================================================
    Public Function IsValueObservable(VarTP As String, i As Integer, j As Integer, ByRef Tp As String, ByRef TpS As String) As Boolean

        ' Looks up a value's type code in the working BDT and, when BDT_Solv is solved, in the
        ' solved copy. The tags S, MF, HF and M all read stream types, and components are indexed
        ' through BDT.MS(i). It returns True when a type was found and the solved type is not NN.
        ' Any lookup exception, such as an index out of range, returns False. An unknown VarTP
        ' leaves Tp empty and so returns False.
        Tp = ""
        TpS = ""
        Try
            Select Case VarTP
                Case "S", "MF", "HF", "M" : Tp = BDT.Strm.Tp(i)
                Case "C" : Tp = BDT.C.Tp(BDT.MS(i), j)
                Case "T" : Tp = BDT.T.Tp(i)
                Case "P" : Tp = BDT.P.Tp(i)
                Case "X" : Tp = BDT.X.Tp(i)
                Case "EPS" : Tp = BDT.Eps.Tp(i)
                Case "V" : Tp = BDT.A.Tp(i)
            End Select
            ' TpS stays empty when the solved copy is not solved, and an empty TpS passes the NN
            ' test.
            If BDT_Solv.Solved = True Then
                Select Case VarTP
                    Case "S", "MF", "HF", "M" : TpS = BDT_Solv.Strm.Tp(i)
                    Case "C" : TpS = BDT_Solv.C.Tp(BDT_Solv.MS(i), j)
                    Case "T" : TpS = BDT_Solv.T.Tp(i)
                    Case "P" : TpS = BDT_Solv.P.Tp(i)
                    Case "X" : TpS = BDT_Solv.X.Tp(i)
                    Case "EPS" : TpS = BDT_Solv.Eps.Tp(i)
                    Case "V" : TpS = BDT_Solv.A.Tp(i)
                End Select
            End If
        Catch ex As Exception
            Return False
        End Try
        Return Tp <> "" AndAlso TpS <> ValTP.NN
    End Function

    '©F===============================================================================
    Public Sub SaveToTarget(Frm As Form)
        ' Exports solved results to the configured target after confirmation. Its guards match
        ' ResultsToHistory, and it also needs a non-empty ExpTarget and a balance end time. When
        ' SLV.StatusMax is set, the user decides whether to keep it: No exports with StatusMax 0
        ' for this run only, and Cancel stops.
        Dim bilInterval As String
        Dim Answer As MsgBoxResult, Mess As String, Sit As MsgBoxStyle, SlvOK As Boolean
        Dim MinQ As Double, StatusMax As Double

        If BDT.ExpTarget = "" Then Return
        If BDT.Solved = False Then Exit Sub
        If BDT.BalTime2 = "" Then Exit Sub
        If WorkMode.wMode = APPMOD.OPT Then Return
        If TSK.AppVersion < 3 Then Exit Sub
        If SLV.BilSlo = 0 And BDT.C.n > 1 Then Exit Sub
        Dim strTrgName As String = BDT.ExpTarget
        StatusMax = SLV.StatusMax
        '
        Try
            MinQ = GetMinQ()

            Mess = Msg(482) & ": " & GetBalInterval2(BDT.BalTime2) & vbCrLf 'Readings for solving  
            Mess = Mess & Msg(555) & ": " & Str(MinQ) & vbCrLf
            StatusMax = SLV.StatusMax
            If SLV.StatusMax = 0 Then
                If MinQ > 1 Then
                    Sit = MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2
                    Mess = Mess & vbCrLf & Msg(543) & "!" & vbCrLf
                Else
                    Sit = MsgBoxStyle.YesNo Or MsgBoxStyle.Question
                    Mess = Mess & vbCrLf
                End If
                Mess = Mess & Msg(587) & " " & BDT.ExpTarget & " ?" 'Systemize the actual values ?'
                Answer = MsgBox(Mess, Sit, GetTaskCapt(False, True))       ' yes = continue
                If Answer <> MsgBoxResult.Yes Then Exit Sub
            Else
                Mess = Mess & vbCrLf
                Mess = Mess & "This task has maximum status defined ( " & Str(SLV.StatusMax) & " )" & vbCrLf
                Mess = Mess & "Yes  = accept it" & vbCrLf
                Mess = Mess & "No  = ignore it" & vbCrLf
                Mess = Mess & vbCrLf
                ' OkCancel (1) Or AbortRetryIgnore (2) gives style 3, the Yes/No/Cancel buttons
                ' that the text above describes. Adding DefaultButton3 when MinQ is above 1 makes
                ' Cancel the default.
                Sit = MsgBoxStyle.OkCancel Or MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Question
                If MinQ > 1 Then
                    Mess = Mess & vbCrLf & Msg(543) & "!" & vbCrLf
                    Sit = MsgBoxStyle.OkCancel Or MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton3
                End If
                Mess = Mess & Msg(587) & " " & BDT.ExpTarget & " ?" 'Systemize the actual values ?'
                Answer = MsgBox(Mess, Sit, GetTaskCapt(False, True))       ' yes = continue
                If Answer = MsgBoxResult.Cancel Then Exit Sub
                If Answer = MsgBoxResult.No Then SLV.StatusMax = 0
            End If

            ' ============  Saving to TARGET ================
            Call RunExport(Frm, True)
            '-----------------------------------------------
            SLV.StatusMax = StatusMax
            Exit Sub
        Catch ex As Exception
            ' The message is shown, and Finally still restores the target name and StatusMax.
            Dim strEx As String = ex.Message
            ShowError(strEx)
        Finally
            ' BDT.ExpTarget and SLV.StatusMax are put back whether or not the export completes.
            ' Exceptions are reported.
            BDT.ExpTarget = strTrgName
            SLV.StatusMax = StatusMax
        End Try
    End Sub

    '©F===============================================================================
    Public Sub SaveToFakeTarget(ByRef Frm As Form)
        ' Runs an export preview instead of the real export. It needs a target and a solved task,
        ' and it reports a missing balance time instead of returning silently. StatusMax may be
        ' cleared for the preview and is restored afterwards. On success, EXPORT.XLSX in the user
        ' print folder is opened in a viewer if that file exists.
        Dim bilInterval As String, MinQ As Double
        Dim Answer As MsgBoxResult, Mess As String, Sit As MsgBoxStyle, SlvOK As Boolean
        Dim StatusOk As Boolean, FileName As String, StatusMax As Double

        If BDT.ExpTarget = "" Then Exit Sub
        If BDT.Solved = False Then Exit Sub
        If BDT.BalTime2 = "" Then
            Mess = Msg(2087) & " " & Msg(1206)
            ShowError(Mess)
            Return
        End If
        If WorkMode.wMode = APPMOD.OPT Then Return
        If TSK.AppVersion < 3 Then Exit Sub
        If SLV.BilSlo = 0 And BDT.C.n > 1 Then Exit Sub

        StatusMax = SLV.StatusMax
        If SLV.StatusMax > 0 Then
            Mess = "This task has maximum status defined ( " & CStr(SLV.StatusMax) & " )" & vbCrLf & vbCrLf
            Mess = Mess & "Yes  = accept it" & vbCrLf
            Mess = Mess & "No  = ignore it"
            Sit = MsgBoxStyle.YesNo Or MsgBoxStyle.Question
            Answer = MsgBox(Mess, Sit, "Export-Preview")
            If Answer <> MsgBoxResult.Yes Then SLV.StatusMax = 0
        End If
        Call RunExportPreview(Frm, StatusOk)
        SLV.StatusMax = StatusMax               ' back - reestablishing
        If StatusOk Then
            FileName = PathTo.UserPrint & "EXPORT.XLSX"
            If FilePresent(FileName) Then StartExcelViewer(FileName, ".XLSX")
        End If
    End Sub

    '©F===============================================================================
    Public Sub SimulationsArray(ByRef SimConf(,) As String, Optional WantedIndex As String = "*")
        ' Fills SimConf with one row per simulation numbered 1 to 9, holding number, description,
        ' input and output. Files JustName@S<WantedIndex>.CFG in the task folder are sorted and
        ' read through SIM_Load. A second pass reads each .CFG as plain lines, strips the brackets
        ' from input and output, deletes the file and writes both values back through SIM_Save.
        Dim TrgCount As Integer, k As Integer, idx As Integer, ff As Integer, NewTrg As String, prevK As Integer = -1, Hodnota As String = ""

        TrgCount = 3
        k = -1 : prevK = -1
        ReDim SimConf(0, TrgCount)
        SimConf(0, 0) = "" : SimConf(0, 1) = "" : SimConf(0, 2) = "" : SimConf(0, 3) = ""


        If WRK.JustName = "" Then Exit Sub
        Try
            ' With the default "*" the pattern matches every simulation file of the task; a single
            ' number limits the search to one.
            Dim pattern As String = WRK.JustName & "@S" & WantedIndex & ".CFG"
            Dim FileTarget() As String = Directory.GetFiles(WRK.Path, pattern)
            If FileTarget.Length = 0 Then Exit Sub
            SortAndOrderVector(0, FileTarget)
            Dim UpBound As Integer = FileTarget.GetUpperBound(0)
            ReDim SimConf(UpBound, TrgCount)
            Dim Nr As Integer, strText As String = ""
            k = -1
            For idx = 0 To UpBound
                AnalyzeSimName(FileTarget(idx), Nr)
                ' Only numbers 1 to 9 are accepted. Names for which AnalyzeSimName gives -1, or a
                ' larger number, are skipped and take no row.
                If Nr >= 1 AndAlso Nr <= 9 Then
                    k += 1
                    SimConf(k, 0) = Trim(Str(Nr))
                    SIM_Load(Nr, "DESC", strText) : SimConf(k, 1) = strText
                    If strText = "" Then SimConf(k, 1) = "<" & Msg(2344) & ">"
                    SIM_Load(Nr, "INPUT", strText) : SimConf(k, 2) = strText
                    SIM_Load(Nr, "OUTPUT", strText) : SimConf(k, 3) = strText
                End If
            Next idx
            prevK = k : k = -1
            For idx = 0 To UpBound
                ' This test uses strText from the last SIM_Load of the first pass, so when that
                ' value is non-empty the whole second pass is skipped.
                If strText <> "" Then Exit For
                AnalyzeSimName(FileTarget(idx), Nr)
                If Nr >= 1 AndAlso Nr <= 9 Then
                    k += 1
                    SimConf(k, 0) = Trim(Str(Nr))
                    ff = FreeFile()
                    FileOpen(ff, FileTarget(idx), OpenMode.Input)
                    ' First line is the description; the second and third lines are input and
                    ' output, with square brackets removed and trimmed.
                    If Not EOF(ff) Then Hodnota = LineInput(ff) : SimConf(k, 1) = Hodnota
                    If Not EOF(ff) Then Hodnota = LineInput(ff) : Hodnota = Hodnota.Replace("[", "").Trim() : Hodnota = Hodnota.Replace("]", "").Trim() : SimConf(k, 2) = Hodnota
                    If Not EOF(ff) Then Hodnota = LineInput(ff) : Hodnota = Hodnota.Replace("[", "").Trim() : Hodnota = Hodnota.Replace("]", "").Trim() : SimConf(k, 3) = Hodnota
                    FileClose(ff)
                    KillFile(FileTarget(idx))
                    SIM_Save(Nr, "INPUT", SimConf(k, 2))
                    SIM_Save(Nr, "OUTPUT", SimConf(k, 3))
                End If
                prevK = k
            Next idx
        Catch ex As Exception
            ErrBeep()
        Finally
            ' Finally trims SimConf to the rows filled (prevK + 1), or resets it to one empty row
            ' when none were filled or an error came first.
            If prevK = -1 Then
                ReDim SimConf(0, TrgCount)
            Else
                RedimPreserveStr2(SimConf, prevK, TrgCount)
            End If
        End Try

    End Sub

    '©F===============================================================================
    Public Sub SimulationsArray2(WantedIndex As String, ByRef SimData(,) As String)
        ' Reads JustName@S<WantedIndex>.DAT into SimData, one row per non-blank line split on
        ' commas. A line is kept only when its first and last fields parse as numbers, so header
        ' or text lines drop out. The column count grows to the widest kept line. A missing or
        ' blank file leaves SimData as a single empty cell.
        Dim SimDatCount As Integer, k As Integer, j As Integer, idx As Integer
        Dim ff As Integer, NewTrg As String, Hodnota As String = ""
        Dim TableOfData As String() = {}

        SimDatCount = 0
        ReDim SimData(0, SimDatCount)
        SimData(0, 0) = ""
        If WRK.JustName = "" Then Return
        Dim prevK As Integer = -1, i As Integer
        Try
            Dim strFile As String = WRK.Path & WRK.JustName & "@S" & WantedIndex & ".DAT"
            If Not FilePresent(strFile) Then Return
            k = -1
            ff = FreeFile()
            FileOpen(ff, strFile, OpenMode.Input)
            Do While Not EOF(ff)
                Hodnota = LineInput(ff)
                Hodnota = Trim(If(Hodnota, ""))
                If Hodnota <> "" Then
                    k = k + 1
                    ReDim Preserve TableOfData(k)
                    TableOfData(k) = Hodnota
                End If
            Loop
            FileClose(ff)
            If k = -1 Then Exit Sub
            ' Rows are sized for every non-blank line; the Finally block trims them to those
            ' actually kept, counted in prevK.
            ReDim SimData(k, UBound(SimData, 2))

            For i = 0 To k
                Dim words() As String = TableOfData(i).Split(",")
                If words.Length <= 0 Then Continue For
                Dim upbo = UBound(words)
                Dim OK As Boolean
                OK = IsAppDbl(words(0)) And IsAppDbl(words(upbo))
                If OK Then
                    ' ReDim Preserve may change only the last dimension, so the row count stays
                    ' and only the columns grow; a line of 5 fields makes upbo 4 and needs 5
                    ' columns.
                    If upbo > UBound(SimData, 2) Then ReDim Preserve SimData(k, upbo)
                    prevK += 1
                    For j = 0 To upbo
                        SimData(prevK, j) = words(j)
                    Next j
                End If
            Next i
        Catch ex As Exception
            ErrBeep()
        Finally
            SimDatCount = UBound(SimData, 2)
            If prevK = -1 Then
                ReDim SimData(0, SimDatCount)
            Else
                RedimPreserveStr2(SimData, prevK, SimDatCount)
            End If
            TableOfData = Nothing
        End Try
    End Sub

    '©F===============================================================================
    Public Function IsAnySimulFile(Ext As String, ByRef FirstIdx As Integer, Optional ByRef LastIdx As Integer = 0) As Boolean
        ' Looks for files matching JustName@S?<Ext>, where ? matches one character, so only
        ' one-digit simulation numbers are found. Ext must include its dot: PUMP and ".DAT" give
        ' PUMP@S?.DAT. Only when ObsahDir's upper bound is above 0 are the files sorted and the
        ' numbers of the first and last entry returned in FirstIdx and LastIdx.
        Dim TaskFile(0) As String, idx As Integer, maxim As Integer, pattern As String

        FirstIdx = 0 : LastIdx = 0
        pattern = WRK.JustName & "@S?" & Ext
        ObsahDir(WRK.Path, pattern, TaskFile, 0)
        maxim = UBound(TaskFile)
        If maxim > 0 Then
            SortAndOrderVector(1, TaskFile)
            AnalyzeSimName(TaskFile(0), FirstIdx)
            maxim = UBound(TaskFile)
            AnalyzeSimName(TaskFile(maxim), LastIdx)
            Return TaskFile(0) <> ""
        Else
            Return False
        End If
    End Function

    '©F===============================================================================
    Public Sub AnalyzeSimName(FileName As String, ByRef Idx As Integer)
        Dim Pos As Integer, SimNr As Integer, Hodnota As String

        Dim FileNam As String = System.IO.Path.GetFileNameWithoutExtension(FileName)

        Idx = -1
        Pos = InStr(FileNam, "@S")
        If Pos = 0 Then Exit Sub
        If Pos > Len(FileNam) - 2 Then Exit Sub
        Hodnota = Mid(FileNam, Pos + 2)
        If IsAppInt(Hodnota, SimNr) Then Idx = SimNr
    End Sub

    '©F===============================================================================
    Public Function GetHistoryName() As String
        ' Without a SQL Server name, the history is the task's .ACCDB file in the task folder.
        ' Otherwise the server name is returned with a marker for display.
        Dim strH As String
        If SQL.HServer = "" Then
            strH = WRK.JustName & ".ACCDB"
        Else
            strH = SQL.HServer & " (SQL Server)"
        End If
        Return strH
    End Function

    '©F===============================================================================
    Public Function IsHistPresent(Optional TaskName As String = "") As Boolean
        ' For the .ACCDB file, presence comes from IsHistConverted, which also sets
        ' HDB.Accessible. For SQL Server, the task counter is looked up only while the server is
        ' accessible. A positive counter means present, and for the open task it is stored in
        ' HDB.TaskIdx. Accessible is then refreshed from whether the connection object exists.
        Dim OK As Boolean, HistIdx As Integer

        OK = False
        If TaskName = "" Then TaskName = WRK.JustName
        If TaskName = "" Then Return False
        If SQL.HServer = "" Then
            OK = IsHistConverted(TaskName)
            HDB.Accessible = OK
        Else
            If HDB.Accessible Then
                HistIdx = GetHistTaskCounter(TaskName, "", "", False)
                If TaskName = WRK.JustName Then HDB.TaskIdx = HistIdx
                OK = (HistIdx > 0)
                HDB.Accessible = (HDB.Ole IsNot Nothing)
            End If
        End If
        Return OK
    End Function

    '©F===============================================================================
    Public Sub CopyTaskHistory(SrcPath As String, SrcTask As String)
        ' Copies another task's history into the current task. For an .ACCDB file, the whole file
        ' is copied after the open history is closed. For SQL Server, the source rows are read
        ' into arrays, the current task's history is deleted and registered again, and each HIST
        ' row is inserted under a new counter, followed by its rows from HIST2 to HIST5.
        Dim SrcHist As String, TrgHist As String, str_err As String
        Dim CounterSrc As Integer, CounterTrg As Integer
        Dim hist1(,) As String, hist2(,) As String
        Dim hist3(,) As String, hist4(,) As String, hist5(,) As String
        Dim nRec As Integer, Cntr As Integer, i As Integer
        Dim HistName As String, HistCounter As Integer

        If SQL.HServer = "" Then
            SrcHist = SrcPath & SrcTask & ".ACCDB"
            If FilePresent(SrcHist) Then
                TrgHist = WRK.Path & WRK.JustName & ".ACCDB"
                CloseHistory(True)
                If IsFileCopied(SrcHist, TrgHist) = False Then ErrBeep()
            End If
        Else
            ' HDB.TaskIdx is pointed at the source task first because ReadHist and ReadHistX query
            ' by it. A zero counter means the source has no history, and nothing is deleted.
            HDB.TaskIdx = GetHistTaskCounter(SrcTask, "", "", False)
            If HDB.TaskIdx = 0 Then Exit Sub

            ' Each array starts as one row with 7, 9, 4, 19 and 11 columns respectively, one more
            ' than each upper bound.
            ReDim hist1(0, 6), hist2(0, 8), hist3(0, 3), hist4(0, 18), hist5(0, 10)
            '# Reading all definitions from remote HIST
            ReadHist(hist1, nRec)
            ReadHistX("HIST2", GetHist2Cols(), hist2, nRec)
            ReadHistX("HIST3", GetHist3Cols(), hist3, nRec)
            ReadHistX("HIST4", GetHist4Cols(), hist4, nRec)
            ReadHistX("HIST5", GetHist5Cols(), hist5, nRec)

            '# Deleting this task in remote DB.
            DeleteTaskHistory(WRK.JustName, True)
            '# Defining new HistIdx
            HDB.TaskIdx = GetHistTaskCounter(WRK.JustName, BDT.Desc, "", True)

            ' HIST rows are handled one by one, each mapping its source counter to a newly
            ' assigned target counter. A single row with an empty name means the source had no
            ' variables, and copying stops.
            Cntr = UBound(hist1)
            HistName = ""
            For i = 0 To Cntr
                HistName = hist1(i, 1) : If HistName = "" And Cntr = 0 Then Exit Sub
                Call HistCounters(i, hist1, CounterSrc, CounterTrg)
                Call InsertHist2(CounterSrc, CounterTrg, hist2)
                Call InsertHist3(CounterSrc, CounterTrg, hist3)
                Call InsertHist4(CounterSrc, CounterTrg, hist4)
                Call InsertHist5(CounterSrc, CounterTrg, hist5)
            Next i
        End If
    End Sub

    '©F===============================================================================
    Public Sub HistCounters(i As Integer, ByRef HistArr(,) As String, ByRef CounterSrc As Integer, ByRef CounterTrg As Integer)
        ' Reads one HIST row. Column 0 is the source counter, columns 1 to 4 are the two names and
        ' their indexes, and column 5 is passed on unchanged. The row is inserted for the current
        ' task, and CounterTrg receives the new counter, or 0 if the insert fails, which makes the
        ' InsertHist routines skip this variable.
        Dim Sqls As String, Name1 As String, Index1 As Integer, Name2 As String, Index2 As Integer

        CounterTrg = 0
        CounterSrc = Val(HistArr(i, 0))

        Name1 = HistArr(i, 1) : Index1 = Val(HistArr(i, 2))
        Name2 = HistArr(i, 3) : Index2 = Val(HistArr(i, 4))
        Sqls = GetInsertHistSQL(Name1, Index1, Name2, Index2, HistArr(i, 5))
        If ExecuteDML(HDB.Ole, Sqls, False) Then
            CounterTrg = GetHistVarCounter(Name1, Index1, Index2)
        End If
    End Sub

    '©F===============================================================================
    Public Sub ReadHist(ByRef HistArr(,) As String, ByRef nRec As Integer)
        ' Queries all HIST rows of the task in HDB.TaskIdx into HistArr through the shared
        ' HDB.Dst. With no rows, nRec is 0 and HistArr keeps its earlier content.
        Dim Sqls As String

        nRec = 0
        Sqls = GetHistTabArraySQL(HDB.TaskIdx, "")
        HDB.Dst = GetHistSnap(Sqls, nRec)
        If nRec > 0 Then ReadAllCols(HDB.Dst, HistArr)

    End Sub

    '©F===============================================================================
    Public Sub ReadHistX(strHistX As String, strColsX As String, ByRef HistArrX(,) As String, ByRef nRecX As Integer)
        ' Same as ReadHist for the table that HTab maps strHistX to, limited to the columns in
        ' strColsX.
        Dim Sqls As String

        nRecX = 0
        Sqls = GetHistNTabArraySQL(HDB.TaskIdx, HTab(strHistX), strColsX)
        HDB.Dst = GetHistSnap(Sqls, nRecX)
        If nRecX > 0 Then Call ReadAllCols(HDB.Dst, HistArrX)

    End Sub

    '©F===============================================================================
    Public Sub InsertHist2(CounterSrc As Integer, CounterTrg As Integer, HistArr2(,) As String)
        ' Searches again and again for a row whose column 0 equals the source counter; 42 is
        ' searched as "42" after Trim(Str()). Each found row is inserted under CounterTrg and then
        ' marked "-1", so the next search moves on. The loop ends when no row matches. Arrays are
        ' reference types, so the marks persist in the caller's array. A failed insert is not
        ' reported, and its row is still marked.
        Dim num_row As Integer, SqlData As String, TheDate As Date, Index1 As Integer, ErrStr As String
        Dim Name2 As String, Index2 As String, List1 As Object, List2 As Object, List3 As Object
        Dim str_err As String

        If CounterTrg = 0 Then Return
        Do
            num_row = GetArrayIdx(0, Trim(Str(CounterSrc)), HistArr2, 0)
            If num_row >= 0 Then
                ' Columns: 1 date, 2 first index, 3 second name, 4 second index, 5 error text, 6
                ' to 8 three list values.
                TheDate = CDate(HistArr2(num_row, 1))
                Index1 = Val(HistArr2(num_row, 2))
                Name2 = HistArr2(num_row, 3)
                Index2 = HistArr2(num_row, 4)
                ErrStr = HistArr2(num_row, 5)
                List1 = HistArr2(num_row, 6)
                List2 = HistArr2(num_row, 7)
                List3 = HistArr2(num_row, 8)
                SqlData = GetInsertHist2SQL(CounterTrg, TheDate, Name2, Index2, ErrStr, List1, List2, List3)
                If Not ExecuteDML(HDB.Ole, SqlData, False) Then
                End If
                HistArr2(num_row, 0) = "-1"
            Else
                Exit Do
            End If
        Loop
    End Sub

    '©F===============================================================================
    Public Sub InsertHist3(CounterSrc As Integer, CounterTrg As Integer, HistArr3(,) As String)
        ' Works like InsertHist2, with column 1 the date and column 2 the description.
        Dim num_row As Integer, SqlData As String, TheDate As Date, desc As String
        Dim str_err As String

        If CounterTrg = 0 Then Return
        Do
            num_row = GetArrayIdx(0, Trim(Str(CounterSrc)), HistArr3, 0)
            If num_row >= 0 Then
                TheDate = CDate(HistArr3(num_row, 1))
                desc = HistArr3(num_row, 2)
                SqlData = GetInsertHist3SQL(CounterTrg, TheDate, desc)
                If Not ExecuteDML(HDB.Ole, SqlData, False) Then
                End If
                HistArr3(num_row, 0) = "-1"
            Else
                Exit Do
            End If
        Loop
    End Sub

    '©F===============================================================================
    Public Sub InsertHist4(CounterSrc As Integer, CounterTrg As Integer, HistArr4(,) As String)
        Dim num_row As Integer, SqlData As String, TheDate As Date, caseSt As Integer
        ' HistV(1) to HistV(14) take columns 5 to 18 of the row. HistV(0) stays empty and columns
        ' 2 to 4 are not used.
        Dim HistV(14) As String, str_err As String

        If CounterTrg = 0 Then Return
        Do
            num_row = GetArrayIdx(0, Trim(Str(CounterSrc)), HistArr4, 0)
            If num_row >= 0 Then
                TheDate = CDate(HistArr4(num_row, 1))
                For caseSt = 1 To UBound(HistV)
                    HistV(caseSt) = HistArr4(num_row, caseSt + 4)
                Next
                SqlData = GetInsertHist4SQL(CounterTrg, TheDate, HistV)
                If Not ExecuteDML(HDB.Ole, SqlData, False) Then
                End If
                HistArr4(num_row, 0) = "-1"
            Else
                Exit Do
            End If
        Loop
    End Sub

    '©F===============================================================================
    Public Sub InsertHist5(CounterSrc As Integer, CounterTrg As Integer, HistArr5(,) As String)
        ' Works like InsertHist2 for the eleven-column table. An empty column 8 becomes
        ' DateTime.MinValue instead of failing in CDate.
        Dim num_row As Integer, SqlData As String, str_err As String
        Dim TheDate As Date, mass As String, Rec_Idx As String, UnitKg As String, MMCounter As String
        Dim Name1 As String, Name2 As String, Params As String, Val2 As String, basVal As String
        Dim Scale As Integer, magnit As Date, PN As Integer, Res_Name As String

        If CounterTrg = 0 Then Return
        Do
            num_row = GetArrayIdx(0, Trim(Str(CounterSrc)), HistArr5, 0)
            If num_row > -1 Then
                TheDate = CDate(HistArr5(num_row, 1))
                Name1 = HistArr5(num_row, 2)
                Name2 = HistArr5(num_row, 3)
                UnitKg = HistArr5(num_row, 4)
                MMCounter = HistArr5(num_row, 5)
                basVal = HistArr5(num_row, 6)
                Res_Name = HistArr5(num_row, 7)
                If HistArr5(num_row, 8) = "" Then
                    magnit = System.DateTime.MinValue
                Else
                    magnit = CDate(HistArr5(num_row, 8))
                End If
                mass = HistArr5(num_row, 9)
                PN = Val(HistArr5(num_row, 10))
                SqlData = GetInsertHist5SQL(CounterTrg, TheDate, Name1, Name2, UnitKg, MMCounter, basVal, Res_Name, magnit, mass, PN)
                If Not ExecuteDML(HDB.Ole, SqlData, False) Then
                End If
                HistArr5(num_row, 0) = "-1"
            Else
                Exit Do
            End If
        Loop
    End Sub

    '©F===============================================================================
    Public Sub CopyTaskExcel(SrcPath As String, SrcTask As String, Ext As String)
        ' Open workbooks are closed and Excel quit first, so the target file is not held open
        ' while it is overwritten.
        Dim SrcFile As String, TrgFile As String

        SrcFile = SrcPath & SrcTask & Ext
        If FilePresent(SrcFile) = False Then Exit Sub
        TrgFile = WRK.Path & WRK.JustName & Ext
        CloseWBooks(G_Excel)
        QuitExcel()
        If IsFileCopied(SrcFile, TrgFile) = False Then ErrBeep()
    End Sub

    '©F===============================================================================
    Public Sub CopyTaskFile(SrcPath As String, SrcTask As String, SrcExt As String, Optional TrgSuffix As String = "")
        ' Copies SrcTask+SrcExt into the current task folder under the current name plus
        ' TrgSuffix, so suffix "@S1" gives JustName@S1 with the same extension. A missing source
        ' does nothing; a failed copy only beeps.
        Dim SrcFile As String, TrgFile As String, JustName As String

        SrcFile = SrcPath & SrcTask & SrcExt
        If FilePresent(SrcFile) = False Then Exit Sub
        JustName = WRK.JustName & TrgSuffix
        TrgFile = WRK.Path & JustName & SrcExt
        If IsFileCopied(SrcFile, TrgFile) = False Then ErrBeep()
    End Sub

    '©F===============================================================================
    Public Function GetRegisteredApplication(ParamFileName As String, FileExtension As String, ByRef AppName As String, ByRef ShellAppName As String) As Boolean
        ' Resolves the program registered in HKEY_CLASSES_ROOT for an extension. The default value
        ' of the extension key names a file type, and that type's shell\open\command default value
        ' is the command line. When "%1" appears after position 0, the text is cut short of the
        ' character before it. A missing key leaves a Nothing reference, and the resulting
        ' exception returns False.
        Dim ext As String, appID As String, assocApp As String, index As Integer

        Try
            ext = FileExtension
            ' A missing leading dot is added, so "xlsx" and ".xlsx" give the same key.
            If Not FileExtension.StartsWith(".") Then ext = "." & FileExtension
            Dim rclasses As RegistryKey = Microsoft.Win32.Registry.ClassesRoot
            Dim regExt As RegistryKey = rclasses.OpenSubKey(ext)
            appID = regExt.GetValue(Nothing).ToString()
            regExt.Close()
            Dim regAssoc As RegistryKey = rclasses.OpenSubKey(appID & "\shell\open\command")
            assocApp = regAssoc.GetValue(Nothing).ToString()
            regAssoc.Close()
            index = assocApp.IndexOf("%1")
            If index > 0 Then
                assocApp = assocApp.Substring(0, index - 1)
                AppName = assocApp
                ' ShellAppName is the trimmed command followed by the file name in double quotes,
                ' ready to be run.
                assocApp = assocApp & " " & Convert.ToChar(34) & ParamFileName & Convert.ToChar(34)
                ShellAppName = assocApp
            Else
                AppName = assocApp
                ShellAppName = assocApp & " " & Convert.ToChar(34) & ParamFileName & Convert.ToChar(34)
            End If
            Return True

        Catch exp As Exception
            Return False
        End Try

    End Function

    '©F===============================================================================
    Public Function GetExplorerRegisteredApplication(ParamFileName As String, FileExtension As String, ByRef AppName As String, ByRef ShellAppName As String) As Boolean
        ' Reads the per-user Explorer choice from the Application value under the user's FileExts
        ' key for the extension. Text before " %1" is kept when that appears after position 0.
        ' ShellAppName appends the quoted file name. A missing key or value ends in the Catch and
        ' returns False.
        Dim ext As String, assocApp As String, index As Integer
        Dim HKCU As String

        Try
            ext = FileExtension
            If Not FileExtension.StartsWith(".") Then ext = "." & FileExtension
            Dim Rcu As RegistryKey = Microsoft.Win32.Registry.CurrentUser
            HKCU = "Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts\" & ext
            Dim regExt As RegistryKey = Rcu.OpenSubKey(HKCU)
            assocApp = regExt.GetValue("Application").ToString()
            regExt.Close()
            index = assocApp.IndexOf(" %1")
            If index > 0 Then
                assocApp = assocApp.Substring(0, index)
                AppName = assocApp
                assocApp = assocApp & " " & Convert.ToChar(34) & ParamFileName & Convert.ToChar(34)
                ShellAppName = assocApp
            Else
                AppName = assocApp
                ShellAppName = assocApp & " " & Convert.ToChar(34) & ParamFileName & Convert.ToChar(34)
            End If
            Return True

        Catch exp As Exception
            Return False
        End Try

    End Function

    '©F===============================================================================
    Public Function GetAssociatedEXE(sExtension As String) As String
        ' Asks shlwapi for the executable of the "open" verb, into a buffer of MAX_PATH spaces,
        ' and cuts the answer at its first null character. Only the bare file name is returned, so
        ' C:\Tools\edit.exe gives edit; an empty answer gives an empty string.
        Dim sAppName As String, lRet As Long

        sAppName = New String(" ", MAX_PATH)
        lRet = AssocQueryString(0, ASSOCSTR.ASSOCSTR_EXECUTABLE, sExtension, "open", sAppName, Len(sAppName))
        sAppName = TrimNull(sAppName)
        GetAssociatedEXE = ""
        If sAppName <> "" Then GetAssociatedEXE = System.IO.Path.GetFileNameWithoutExtension(sAppName)
    End Function

    '©F===============================================================================
    Private Function TrimNull(s As String) As String
        ' Keeps the text before the first null character, trimmed. Without a null character the
        ' whole string is trimmed.
        Dim i As Integer

        i = InStr(s, vbNullChar)
        If i <> 0 Then
            TrimNull = Trim(Left(s, i - 1))
        Else
            TrimNull = Trim(s)
        End If
    End Function

    '©F===============================================================================
    Public Function IsDllRegistered(MyDllName As String) As Boolean
        ' Returns True when AssemblyName.GetAssemblyName can read an assembly manifest from the
        ' given path. A missing file, a file that is not an assembly, or a load failure gives
        ' False. Other exception types are not caught here.
        Dim OK As Boolean
        Try
            Dim MyAssemName As AssemblyName = AssemblyName.GetAssemblyName(MyDllName)
            OK = True
        Catch NotFound As FileNotFoundException
        Catch BadImage As BadImageFormatException
        Catch Bad As System.IO.FileLoadException
        End Try
        Return OK
    End Function

    '©F===============================================================================
    Public Sub WriteCSV(FileName As String, ValArr As Object(,))
        ' Writes a 2-D array as comma-separated lines. Nothing cells become empty fields, numbers
        ' are written from their parsed value, and other text is written as is, in double quotes
        ' when it contains a comma.
        Dim Path As String, delimit As String, Sw As StreamWriter
        Dim rows As Integer, cols As Integer, irow As Integer, icol As Integer
        Dim lineOut As String, Val As Double

        If Not IsArrayOK(ValArr) Then Exit Sub
        ' AppendText would add to an existing file, so it is deleted first. Write errors are
        ' reported.
        If System.IO.File.Exists(FileName) Then KillFile(FileName)
        Path = "" : delimit = ""
        Try

            Sw = System.IO.File.AppendText(FileName)
            If System.IO.File.Exists(FileName) Then
                rows = ValArr.GetUpperBound(0)
                For irow = 0 To rows
                    cols = ValArr.GetUpperBound(1)
                    For icol = 0 To cols
                        lineOut = ""
                        If IsNothing(ValArr(irow, icol)) Then '(2019.01)'
                        ElseIf Not IsAppDbl(ValArr(irow, icol).ToString(), Val) Then
                            lineOut = ValArr(irow, icol).ToString() '(2019.01)'' added .ToString()
                            lineOut = If(lineOut.Contains(","), String.Format("""{0}""", lineOut), lineOut)
                        Else
                            ' Any occurrence of the GetDelim character is replaced by a dot; if
                            ' GetDelim returns a comma, 3,5 is written as 3.5, and the field
                            ' splitting is kept intact.
                            lineOut = Val.ToString().Replace(GetDelim(), ".")
                        End If
                        ' A comma follows every cell except the last, so each line has cols + 1
                        ' fields, empty cells included.
                        If icol < cols Then lineOut = lineOut & ","
                        Sw.Write(lineOut)
                    Next icol
                    Sw.Write(Environment.NewLine)
                Next irow
            End If
            Sw.Close()

        Catch ex As Exception
            ErrBeep()
            If Not TSK.AutoMode Then ShowError(ex.Message)
        End Try

    End Sub

    '©F===============================================================================
    Public Sub ReadCSV(FileName As String, ByRef ValArr As Object(,), Optional InclHeader As Boolean = True)
        ' Reads a delimited text file into a 2-D object array through the Jet OLE DB text driver.
        ' The file's folder serves as the database and its file name as the table. Values come
        ' back typed by the driver. A missing file or any failure leaves ValArr as Nothing.
        Dim Path As String, JustName As String, MyConnectionString As String
        Dim strError As String, Sqls As String

        If Not System.IO.File.Exists(FileName) Then
            ValArr = Nothing
            Exit Sub
        End If
        strError = ""
        Try
            Path = System.IO.Path.GetDirectoryName(FileName)
            JustName = System.IO.Path.GetFileName(FileName)
            MyConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Path &
            ";Extended Properties='text;HDR=Yes;FMT=Delimited;CharacterSet=65001;'"

            ' InclHeader True switches to HDR=No, so the first line is returned as a data row
            ' rather than used for column names.
            If InclHeader = True Then
                MyConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Path &
                ";Extended Properties='text;HDR=No;FMT=Delimited;CharacterSet=65001;'"
            End If
            Dim cnOled As New System.Data.OleDb.OleDbConnection(MyConnectionString)

            Try
                cnOled.Open()
                Dim dbcmd As New System.Data.OleDb.OleDbCommand("SELECT * FROM " &
                "[" & JustName & "]", cnOled)
                Dim adp As New System.Data.OleDb.OleDbDataAdapter()
                adp.SelectCommand = dbcmd
                Dim ds As New DataSet()
                adp.Fill(ds)
                adp.Dispose()
                Dim dtTable As DataTable = ds.Tables(0)
                Const RowIdx0 As Integer = 0, ColIdx0 = 0
                Dim LastRow As Integer = dtTable.Rows.Count - 1, LastCol As Integer = dtTable.Columns.Count - 1
                ReDim ValArr(LastRow, LastCol)
                For i = 0 To LastRow
                    For j = 0 To LastCol
                        ValArr(i, j) = dtTable.Rows(i)(j)
                    Next j
                Next i

            Catch ex As Exception
                ' On failure a beep signals it, and ValArr comes back as Nothing, as for a
                ' missing file.
                strError = ex.Message : ErrBeep()
                ValArr = Nothing
            Finally
                ' The connection is closed whether or not the read succeeded.
                cnOled.Close()
            End Try

        Catch ex As Exception
            strError = ex.Message : ErrBeep()
            ValArr = Nothing
        End Try
    End Sub

    '©F===============================================================================
    Public Sub EditSimData(SimIdx As Integer)
        ' Opens JustName@S<SimIdx>.DAT in Notepad, creating it first if absent. A new file gets
        ' the simulation's INPUT list as its first line. Each list entry from index 1 on is then
        ' bracketed, its references converted and evaluated by PutValues. The values are written
        ' as a second comma-separated line only if every entry returns i = 0. If the file still
        ' does not exist, a beep is given.
        Dim strData As String, Val As String, SimFile As String, ConfFile As String
        Dim i As Integer, CharPos As Integer, SimDef() As String, IsOK As Boolean

        strData = "" : Val = "" : CharPos = 0
        SimFile = WRK.Path & WRK.JustName & "@S" & SimIdx & ".DAT"
        ConfFile = WRK.Path & WRK.JustName & "@S" & SimIdx & ".CFG"
        If FilePresent(SimFile) = False Then
            SIM_Load(SimIdx, "INPUT", strData)
            If strData <> "" Then
                AppendToFile(SimFile, strData)
                Dim ErrMess As String = ""
                ReDim SimDef(-1)
                LineDemount(strData, SimDef, ",", "")
                strData = "" : IsOK = True
                For j = 1 To UBound(SimDef)
                    SimDef(j) = "[" & SimDef(j) & "]"
                    SimDef(j) = ConvertReferences(SimDef(j), True)
                    SimDef(j) = PutValues(SimDef(j), True, False, Not BDT.Solved, i, ErrMess)
                    If i = 0 Then
                        strData = strData & "," & SimDef(j)
                    Else
                        IsOK = False
                    End If
                Next
                If IsOK Then
                    ' Mid from position 2 drops the leading comma that was added before the first
                    ' value.
                    strData = Mid(strData, 2)
                    AppendToFile(SimFile, strData)
                End If
            End If
        End If
        If FilePresent(SimFile) Then
            OpenAndCheckNotepad(SimFile)
        Else
            ErrBeep()
        End If
    End Sub

    '©F===============================================================================
    Public Sub SIM_Create(WantedIndex As Integer)
        ' Creates JustName@S<n>.CFG with empty INPUT and OUTPUT keys in the SIMUL section. An
        ' existing file is left alone, and the results of CFG_To are not checked.
        Dim ff As Integer, SimFile As String

        SimFile = WRK.Path & WRK.JustName & "@S" & WantedIndex & ".CFG"
        If FilePresent(SimFile) Then Exit Sub

        If CFG_To(SimFile, "SIMUL", "INPUT", "") Then
        End If
        If CFG_To(SimFile, "SIMUL", "OUTPUT", "") Then
        End If

    End Sub

    '©F===============================================================================
    Public Sub SIM_Load(WantedIndex As Integer, Key As String, ByRef Hodnota As String)
        ' Hodnota is cleared first, so a missing file or key returns an empty string. Because
        ' SIM_Create runs first, loading a new number also creates its empty configuration file.
        Dim SimFile As String
        Hodnota = ""
        SIM_Create(WantedIndex)
        SimFile = WRK.Path & WRK.JustName & "@S" & WantedIndex & ".CFG"
        If Not FilePresent(SimFile) Then Exit Sub

        If CFG_From(SimFile, "SIMUL", Key, Hodnota, False) Then
        End If
    End Sub

    '©F===============================================================================
    Public Sub SIM_Save(WantedIndex As Integer, Key As String, Hodnota As String)
        ' Writes one key into the SIMUL section of the simulation's .CFG, creating the file first
        ' if needed.
        Dim SimFile As String

        SIM_Create(WantedIndex)
        SimFile = WRK.Path & WRK.JustName & "@S" & WantedIndex & ".CFG"
        If Not FilePresent(SimFile) Then Exit Sub

        If CFG_To(SimFile, "SIMUL", Key, Hodnota) Then
        End If
    End Sub

    '©F===============================================================================
    Public Function CountUdes(TabIdx As Integer, Optional ByRef vntUDEs() As String = Nothing) As Integer
        ' Counts the user-defined elements that belong to a table and lists their IDs in vntUDEs,
        ' or sets it to Nothing when there are none. Tables 0 and 1 visit elements in ID order
        ' through the index array from SortVector and pick Used 0 or -1, or 1 or 2. Tables 2 and 3
        ' both pick Used = 3 but visit elements in stored order, since Idx is reset to Cntr.
        Dim Cntr As Integer, Idx As Integer, k As Integer
        Dim OK As Boolean, Arru(-1) As Integer, strID As String = ""

        SortVector(1, BDT.UDE.ID, Arru)
        ' Sized for every element plus one; the result is trimmed to the matches at the end.
        ReDim vntUDEs(BDT.UDE.n)
        Cntr = 0
        For Cntr = 1 To BDT.UDE.n
            Idx = Arru(Cntr)
            Select Case TabIdx
                Case 0 'INTAB'
                    If BDT.UDE.Used(Idx) = 0 Or BDT.UDE.Used(Idx) = -1 Then
                        vntUDEs(k) = BDT.UDE.ID(Idx)
                        k += 1
                    End If
                Case 1 'OUTAB'
                    OK = (BDT.UDE.Used(Idx) = 1 Or BDT.UDE.Used(Idx) = 2)
                    If OK Then
                        vntUDEs(k) = BDT.UDE.ID(Idx)
                        k += 1
                    End If
                Case 2 'REFTAB'
                    Idx = Cntr
                    If BDT.UDE.Used(Idx) = 3 Then
                        vntUDEs(k) = BDT.UDE.ID(Idx)
                        k += 1
                    End If
                Case 3 'Externitems'
                    Idx = Cntr
                    If BDT.UDE.Used(Idx) = 3 Then
                        vntUDEs(k) = BDT.UDE.ID(Idx)
                        k += 1
                    End If
            End Select
        Next Cntr
        If k = 0 Then
            vntUDEs = Nothing
        Else
            ' Trimmed to indexes 0 to k-1, so 3 matches give a 3-element array and a return value
            ' of 3.
            ReDim Preserve vntUDEs(k - 1)
        End If
        Return k
    End Function

End Module
End Namespace
