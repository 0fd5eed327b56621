' Reads the program's command line to decide whether this is an automatic report, calculation or
' simulation run, and prepares shared state for a fresh start. CommandParser splits the uppercased
' line into key/value pairs stored from index 1. Each Is...Required function walks its own fixed
' key table in table order, fills globals or ByRef records, and returns whether its run mode
' applies. InitReconVariables empties the BDT balance data completely, while ReduceReconVariables
' empties a smaller set and keeps settings such as units, colours, sources and targets. InitTests
' checks the data files and a writable application folder, ending the program only outside
' automatic or DLL mode, and InspectPaths creates any missing working folders.
Imports System.IO

Namespace Torlafen.Net
Partial Module M03_Declar2

    ''' <summary>
    ''' Returns True only for an automatic report run ("a=AR", or no "a" at all) that names an
    ''' application folder with "pA" and ends up with at least one template. Global side effects
    ''' such as period end, day count, print flag, folders and PathTo.App happen even when it
    ''' returns False, and only a "pA" run reaches App_Start.
    ''' </summary>
    Public Function IsReportingRequired(CmdLine As String, ByRef UserTemp() As String) As Boolean

        ' Outputs and the two folder globals are cleared first, so an early return leaves them
        ' empty. G_AutoPeriodEnd is not cleared and keeps its earlier value unless an end key sets
        ' it.
        UserTemp = Nothing
        G_AutoPathToXltAct = ""
        G_AutoPathToXlsAct = ""

        If String.IsNullOrEmpty(CmdLine) Then Return False

        Dim KeyArr() As String = {}
        Dim ValArr() As String = {}
        CommandParser(CmdLine, KeyArr, ValArr)

        If Not IsArrayOK(KeyArr) Then Return False
        Dim n As Integer = UBound(KeyArr)
        ' CommandParser fills entries from index 1, so an upper bound of 0 means the line held no
        ' switches.
        If n = 0 Then Return False

        Dim out As String = ""
        Dim i As Integer
        ' Keys are handled in this table's order, not the order typed. The end keys eY..eD come
        ' before sY..sD, which measure back from G_AutoPeriodEnd, and d2 comes before d1. A later
        ' key overrides an earlier one, so "nD" beats "sM" and "eD" beats "eM" when both are
        ' given.
        Dim Keys() As String = {"a", "eY", "eM", "eW", "eD",
                                "sY", "sM", "sW", "sD", "d2", "d1", "nD",
                                "dT", "dR", "t", "nP", "pA"}
        Dim NKY As Integer = UBound(Keys)
        Dim Key As String = ""
        Dim j As Integer
        Dim Z As Date
        ' Zt is yesterday. WDN is today's weekday counted from Monday = 1 to Sunday = 7.
        Dim Zt As Date = DateAdd(DateInterval.Day, -1, Now.Date)
        Dim WDN As Integer = Weekday(Now.Date, FirstDayOfWeek.Monday)

        ' Defaults are zero days, a single report and printing on.
        G_AutoRepDays = 0
        G_MultiRep = False
        G_AutoRepPrint = True
        TSK.AutoRep = False
        ReDim UserTemp(0)

        For i = 0 To NKY
            ' Uppercased to match, since CommandParser uppercases the whole line.
            Key = UCase(Keys(i))
            ' A positive j is the switch's position in KeyArr and also indexes its value in
            ' ValArr.
            j = GetVectorIdx(1, Key, KeyArr)
            If j > 0 Then
                If String.IsNullOrEmpty(ValArr(j)) Then ValArr(j) = ""
                Select Case i
                    Case 0 '"a" -> Application
                        Select Case ValArr(j)
                            ' The value is compared untrimmed, and any other value rejects the
                            ' whole line at once.
                            Case "AR"
                                'pass (automatic report)...
                            Case Else
                                Return False
                        End Select
                    Case 1 '"eY" -> end of previous year
                        Z = GetNewYear(Now.Date, 0)
                        G_AutoPeriodEnd = DateAdd(DateInterval.Day, -1, Z)
                    Case 2 '"eM" -> end of previous month
                        Z = GetMonth1st(Now.Date, 0)
                        G_AutoPeriodEnd = DateAdd(DateInterval.Day, -1, Z)
                    Case 3 '"eW" -> end of previous week (week starts with Monday)
                        Z = Now.Date
                        ' Subtracting the Monday-based weekday lands on the last Sunday. On a
                        ' Wednesday (WDN = 3), today minus 3 days is the Sunday before; on a
                        ' Sunday (7), it is the Sunday a week earlier.
                        G_AutoPeriodEnd = DateAdd(DateInterval.Day, -WDN, Z)
                    Case 4 '"eD" -> day before
                        G_AutoPeriodEnd = Zt
                    Case 5 '"sY" -> YTD
                        Z = GetNewYear(G_AutoPeriodEnd, 0)
                        ' This is an inclusive count from the first day to the period end, hence
                        ' the + 1. For an end of 31 January with Z on 1 January, the difference is
                        ' 30, giving 31 days.
                        G_AutoRepDays = DateDiff(DateInterval.Day, Z, G_AutoPeriodEnd, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                    Case 6 '"sM" -> MTD
                        Z = GetMonth1st(G_AutoPeriodEnd, 0)
                        G_AutoRepDays = DateDiff(DateInterval.Day, Z, G_AutoPeriodEnd, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                    Case 7 '"sW" -> WTD
                        ' Counts days from Monday through the end date: an end on Sunday gives 7,
                        ' an end on Monday gives 1.
                        G_AutoRepDays = Weekday(G_AutoPeriodEnd, FirstDayOfWeek.Monday)
                    Case 8 '"sD" -> one Day
                        G_AutoRepDays = 1
                    Case 9 '"d2" -> PeriodEnd
                        Z = GetWinDateTime(ValArr(j), True)
                        G_AutoPeriodEnd = Z
                    Case 10 '"d1" -> PeriodStart
                        Z = GetWinDateTime(ValArr(j), True)
                        ' Counts back from whatever G_AutoPeriodEnd holds now, so a fixed range
                        ' needs d2 as well. With d1 = 1 March and d2 = 31 March, the result is 30
                        ' + 1 = 31 days.
                        G_AutoRepDays = DateDiff(DateInterval.Day, Z, G_AutoPeriodEnd, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                    Case 11 '"nD"
                        ' Val reads only the leading number, so a non-numeric value gives 0 days.
                        G_AutoRepDays = Val(ValArr(j))
                    Case 12 '"dT","Path to .xlt"
                        ValArr(j) = OnDisk(ValArr(j))
                        ' A folder is taken only if PathPresent accepts it; otherwise the PathTo
                        ' default is filled in after App_Start.
                        If PathPresent(ValArr(j)) Then G_AutoPathToXltAct = SlashAddition(ValArr(j))
                    Case 13 '"dR","Path to .xls"
                        ValArr(j) = OnDisk(ValArr(j))
                        If PathPresent(ValArr(j)) Then G_AutoPathToXlsAct = SlashAddition(ValArr(j))
                    Case 14  '"t","Templates list (spread)"
                        ' The list is split at ":" into UserTemp. An upper bound above 0 means at
                        ' least one template was given, which switches on multi-report mode.
                        LineDemount(ValArr(j), UserTemp, ":", "")
                        G_MultiRep = (UBound(UserTemp) > 0)
                        TSK.AutoRep = G_MultiRep
                    Case 15 '"nP","no print"
                        G_AutoRepPrint = False
                    Case 16 '"pA","Application path"
                        ValArr(j) = OnDisk(ValArr(j))
                        If PathPresent(ValArr(j)) Then out = SlashAddition(ValArr(j))
                End Select
            End If
        Next i

        ' "pA" wins. Otherwise the application folder is the text before "SHARED" in the template
        ' folder, or before "SHARED\REPORT" in the report folder, so "C:\APP\SHARED\" gives
        ' "C:\APP\". The test j > 3 needs at least three characters in front of the match.
        If out <> "" Then
            PathTo.App = out
        Else
            j = InStr(G_AutoPathToXltAct, "SHARED")
            If j > 3 Then
                PathTo.App = Left(G_AutoPathToXltAct, j - 1)
            Else
                j = InStr(G_AutoPathToXlsAct, Join({"SHARED", "REPORT"}, "\"))
                If j > 3 Then PathTo.App = Left(G_AutoPathToXlsAct, j - 1)
            End If
        End If
        ' Without "pA" the call ends here as False, even if PathTo.App was just set from the
        ' template or report folder.
        If out = "" Then Return False

        ' App_Start runs before the fallback folders are read from PathTo.Shared and
        ' PathTo.SharedReport.
        App_Start("")
        If G_AutoPathToXltAct = "" Then G_AutoPathToXltAct = PathTo.Shared
        If G_AutoPathToXlsAct = "" Then G_AutoPathToXlsAct = PathTo.SharedReport

        ' When no "t" list was given, the template list is built from the shared folder and the
        ' multi-report flags are recomputed from it.
        If UBound(UserTemp) = 0 Then
            CreateTempList(PathTo.Shared, UserTemp)
            G_MultiRep = (UBound(UserTemp) > 0)
            TSK.AutoRep = G_MultiRep
        End If

        Return G_MultiRep

    End Function

    ''' <summary>
    ''' Returns True for a calculation run that names a work file with "tN" and also gives a begin
    ''' date, an end date or "nI". The "a" switch is optional, but if present it must equal
    ''' ParAC.Ac.
    ''' </summary>
    Public Function IsCalculationRequired(CmdLine As String,
                                          ByRef MyAC As TypeAC,
                                          ByRef MyWRK As TypeWRK,
                                          ByRef MyUSR As TypeUsr) As Boolean
        ' All outputs are reset first. The three No* flags start True, so an empty or switch-less
        ' line reports nothing to import, export or keep as history.
        MyAC.BegDate = ""
        MyAC.EndDate = ""
        MyAC.StepMinutes = 0
        MyWRK.Path = ""
        MyWRK.JustName = ""
        MyWRK.Ext = ""
        MyAC.ExportPref = ""
        MyAC.NoImport = True
        MyAC.NoExport = True
        MyAC.NoHistory = True
        MyAC.StatusMax = 0
        MyUSR.ID = ""
        MyUSR.Pass = ""
        MyUSR.Lang = 0
        MyUSR.Rank = "1"
        ' Nothing also compares equal to "" in Visual Basic, so a null line returns here too.
        If CmdLine = "" Then Return False

        Dim KeyArr() As String = {}
        Dim ValArr() As String = {}
        CommandParser(CmdLine, KeyArr, ValArr)
        Dim n As Integer = UBound(KeyArr)
        If n = 0 Then Return False

        Dim i As Integer
        Dim Keys() As String = {"a", "tN", "d1", "d2", "ds", "nE",
                                "nH", "eP", "mS", "nI",
                                "uN", "uP", "uL"}
        Dim NKY As Integer = UBound(Keys)
        Dim Key As String = ""
        Dim j As Integer

        ' Once switches are present, the No* flags default to False and are turned on only by
        ' "nE", "nH" and "nI".
        MyAC.NoExport = False
        MyAC.NoHistory = False
        MyAC.NoImport = False

        For i = 0 To NKY
            Key = UCase(Keys(i))
            j = GetVectorIdx(1, Key, KeyArr)
            If j > 0 Then
                Select Case i
                    Case 0 '"a" -> Application
                        Select Case UCase(Trim(ValArr(j)))
                            Case ParAC.Ac
                                'pass ...
                            Case Else
                                Return False
                        End Select
                    Case 1 '"tN" -> WRK file
                        With MyWRK
                            Dim FileName As String = ValArr(j)
                            ' The file name is split into its folder (with a trailing separator
                            ' from SlashAddition), bare name and extension.
                            .Path = SlashAddition(BasePath(FileName))
                            .JustName = BaseName(FileName)
                            .Ext = BaseExt(FileName)
                        End With
                    Case 2 '"d1"
                        MyAC.BegDate = ValArr(j)
                    Case 3 '"d2"
                        MyAC.EndDate = ValArr(j)
                    Case 4 '"ds"
                        MyAC.StepMinutes = Val(ValArr(j))
                        ' The step is clamped to 1..1440 minutes, one day at most. "ds=0" or a
                        ' non-numeric value gives 1, and "ds=2000" gives 1440.
                        If MyAC.StepMinutes < 1 Then MyAC.StepMinutes = 1
                        If MyAC.StepMinutes > 1440 Then MyAC.StepMinutes = 1440
                    Case 5 '"nE"
                        MyAC.NoExport = True
                    Case 6 '"nH"
                        MyAC.NoHistory = True
                    Case 7 '"eP"
                        MyAC.ExportPref = UCase(Trim(ValArr(j)))
                    Case 8 '"mS"
                        MyAC.StatusMax = Val(ValArr(j))
                    Case 9 '"nI"
                        MyAC.NoImport = True
                    Case 10 '"uN"
                        ' User ID and password also arrive in upper case, because of the
                        ' uppercasing in CommandParser.
                        MyUSR.ID = ValArr(j)
                    Case 11 '"uP"
                        MyUSR.Pass = ValArr(j)
                    Case 12 '"uL"
                        MyUSR.Lang = ValArr(j)
                End Select
            End If
        Next i

        ' And/Or do not short-circuit here, but every operand is a plain comparison. The result is
        ' true when a work name is given together with a begin date, an end date or no-import.
        Return (MyWRK.JustName <> "" And
               (MyAC.BegDate <> "" Or
                MyAC.EndDate <> "" Or
                MyAC.NoImport))

    End Function

    ''' <summary>
    ''' Returns True for a simulation run ("a=AS", or no "a") whose "tN" switch yields a work file
    ''' name. "sN" supplies SimID, which may be set even when the result is False.
    ''' </summary>
    Public Function IsSimulationRequired(CmdLine As String,
                                         ByRef WRK_Path As String,
                                         ByRef WRK_JustName As String,
                                         ByRef WRK_Ext As String,
                                         ByRef SimID As String) As Boolean

        WRK_Path = ""
        WRK_JustName = ""
        WRK_Ext = ""
        SimID = ""
        If String.IsNullOrEmpty(CmdLine) Then Return False

        Dim KeyArr() As String = {}
        Dim ValArr() As String = {}
        CommandParser(CmdLine, KeyArr, ValArr)

        If Not IsArrayOK(KeyArr) Then Return False
        Dim n As Integer = UBound(KeyArr)
        If n = 0 Then Return False

        Dim Keys() As String = {"a", "tN", "sN"}
        Dim NKY As Integer = UBound(Keys)

        Dim i As Integer
        Dim Key As String = ""
        Dim j As Integer
        For i = 0 To NKY
            Key = UCase(Keys(i))
            j = GetVectorIdx(1, Key, KeyArr)
            If j > 0 Then
                If String.IsNullOrEmpty(ValArr(j)) Then ValArr(j) = ""
                Select Case i
                    Case 0 '"a" -> Application
                        ' Trimmed before comparing, unlike the "AR" check in IsReportingRequired.
                        Select Case UCase(Trim(ValArr(j)))
                            Case "AS"
                                'pass (AS = automatic simulation)...
                            Case Else
                                Return False
                        End Select
                    Case 1 '"tN" -> WRK file
                        Dim FileName As String = ValArr(j)
                        WRK_Path = SlashAddition(BasePath(FileName))
                        WRK_JustName = BaseName(FileName)
                        WRK_Ext = BaseExt(FileName)
                    Case 2 '"sN"
                        SimID = ValArr(j)
                End Select
            End If
        Next i

        Return (WRK_JustName <> "")

    End Function

    ''' <summary>
    ''' Fills Keys and Vals in parallel, starting at index 1. For "/A=AR /T=X", Keys(1) is "A" with
    ''' Vals(1) "AR", and Keys(2) is "T" with Vals(2) "X".
    ''' </summary>
    Public Sub CommandParser(CmdLine As String,
                             ByRef Keys() As String,
                             ByRef Vals() As String)

        ReDim Keys(0)
        ReDim Vals(0)
        If String.IsNullOrEmpty(CmdLine) Then Exit Sub
        ' The leading slash is dropped because the split separator is " /", and the first switch
        ' has no blank in front of it.
        If Left(CmdLine, 1) = "/" Then CmdLine = Mid(CmdLine, 2)
        ' The whole line is uppercased here, so values come back uppercase too; callers compare
        ' against "AR", "AS" and "SHARED" in upper case for this reason. A switch begins after a
        ' blank, so a path that holds slashes (as on Linux) stays one value.
        LineDemount(UCase(CmdLine), Keys, " /", "")
        If Not IsArrayOK(Keys) Then Exit Sub
        Dim n As Integer = UBound(Keys)
        If n = 0 Then Exit Sub

        ' Vals is sized to match Keys so each key and its value share an index.
        ReDim Vals(n)
        For i = 1 To n
            ' Each entry is split at "=" into key and value in place. Quotes are then stripped
            ' from the value only, so T="A:B" yields key T and value A:B.
            LineSplitting(Keys(i), "=", Keys(i), Vals(i))
            Vals(i) = ReplaceCode(Vals(i), """", "")
        Next i

    End Sub

    ''' <summary>
    ''' Returns all balance data in BDT, plus src, TRG and ELM, to an empty state. Counts become 0,
    ''' texts and units become empty, and flags become False. Every array is set to its minimal size
    ''' through the RedimPres helpers.
    ''' </summary>
    Public Sub InitReconVariables()

        BDT.Desc = ""
        BDT.BalBas = 0
        BDT.U.Mass = ""
        BDT.U.Mole = ""
        BDT.U.Cnt = ""
        BDT.U.Flow = ""
        BDT.U.Conc = ""
        BDT.U.Temp = ""
        BDT.U.Pres = ""
        BDT.U.Leng = ""
        BDT.U.Heat = ""
        BDT.U.Dens = ""
        BDT.U.Visc = ""
        BDT.U.HTC = ""
        BDT.U.Wetn = ""
        BDT.U.Volu = ""
        BDT.U.Spen = ""
        BDT.AtmPres = 0
        BDT.Strm.n = 0
        BDT.C.n = 0
        BDT.T.n = 0
        BDT.P.n = 0
        BDT.X.n = 0
        BDT.Eps.n = 0
        BDT.A.n = 0
        BDT.Node.n = 0
        BDT.Reac.n = 0
        BDT.RNode.n = 0
        BDT.F.n = 0
        BDT.Exch.n = 0
        BDT.HNode.n = 0
        BDT.Com.n = 0
        BDT.UDE.n = 0
        BDT.Group.n = 0
        BDT.Yield.n = 0
        BDT.nEnS = 0
        BDT.nHyS = 0
        BDT.nStS = 0
        BDT.Node.nHyN = 0
        BDT.nViA = 0
        BDT.nViX = 0
        BDT.BalTime2 = ""
        BDT.DayHour1 = "0"
        BDT.ExpTarget = ""
        BDT.ExpQmin = ""
        BDT.BalTime1 = ""
        BDT.StockFact = 1
        BDT.Solved = False
        BDT.BasicSI = False
        BDT.EColor = 0
        BDT.NColor = 0
        BDT.CColor = 0
        src.n = 0
        TRG.n = 0
        ' n_Old is set to -1, a value no count of 0 or more can equal, while n is set to 0.
        BDT.Strm.n_Old = -1
        BDT.C.n_Old = -1
        BDT.T.n_Old = -1
        BDT.P.n_Old = -1
        BDT.X.n_Old = -1
        BDT.Eps.n_Old = -1
        BDT.A.n_Old = -1
        BDT.Node.n_Old = -1
        BDT.Reac.n_Old = -1
        BDT.RNode.n_Old = -1
        BDT.F.n_Old = -1
        BDT.Exch.n_Old = -1
        BDT.HNode.n_Old = -1
        BDT.Com.n_Old = -1
        BDT.UDE.n_Old = -1
        BDT.Group.n_Old = -1
        BDT.Yield.n_Old = -1
        BDT.Vari.ID = 0
        BDT.Vari.Desc = ""
        BDT.Vari.Param = 0
        src.n_Old = -1
        TRG.n_Old = -1
        ELM.n = 0
        ' ELM.n is zeroed above before RedimPresElems receives ELM.
        RedimPresComps(0, 0)
        RedimPresElems(0, 0, ELM)
        RedimPresExchs(0)
        RedimPresIncid(0, 0)
        RedimPresHNodes1(0)
        RedimPresHNodes2(0, 0)
        RedimPresNodes(0)
        RedimPresReactions(0, 0)
        RedimPresRNodes(0, 0)
        RedimPresFuncs(0)
        RedimPresStrms(0)
        RedimPresTemps(0)
        RedimPresPress(0)
        RedimPresWetness(0)
        RedimPresEps(0)
        RedimPresAux(0)
        RedimPresDescs(0)
        RedimPresUDE(0)
        RedimPresG(0)
        RedimPresSources(0)
        RedimPresTargets(0)
        ReDim BDT.DelRec(0)
        ' These are fixed sizes of 14 and 4 elements (indexes 0..13 and 0..3).
        ReDim BDT.OutOfExp(13)
        ReDim BDT.OutOfExp2(3)
    End Sub

    ''' <summary>
    ''' Empties the model contents like InitReconVariables, but keeps several settings. Kept are the
    ''' description, units, atmospheric pressure, balance times, DayHour1, StockFact, colours, the
    ''' nEnS/nHyS/nStS/nViA/nViX counters, src, TRG, ELM.n and the OutOfExp arrays. The source and
    ''' target arrays are not resized.
    ''' </summary>
    Public Sub ReduceReconVariables()

        BDT.UDE.n = 0
        BDT.Strm.n = 0
        BDT.C.n = 0
        BDT.T.n = 0
        BDT.P.n = 0
        BDT.X.n = 0
        BDT.Eps.n = 0
        BDT.A.n = 0
        BDT.Node.n = 0
        BDT.Reac.n = 0
        BDT.RNode.n = 0
        BDT.F.n = 0
        BDT.Exch.n = 0
        BDT.HNode.n = 0
        BDT.Com.n = 0
        BDT.Group.n = 0
        BDT.Yield.n = 0
        BDT.Node.nHyN = 0
        BDT.ExpTarget = ""
        BDT.ExpQmin = ""
        BDT.Solved = False
        BDT.BasicSI = False
        BDT.Strm.n_Old = -1
        BDT.C.n_Old = -1
        BDT.T.n_Old = -1
        BDT.P.n_Old = -1
        BDT.X.n_Old = -1
        BDT.Eps.n_Old = -1
        BDT.A.n_Old = -1
        BDT.UDE.n_Old = -1
        BDT.Node.n_Old = -1
        BDT.Reac.n_Old = -1
        BDT.RNode.n_Old = -1
        BDT.F.n_Old = -1
        BDT.Exch.n_Old = -1
        BDT.HNode.n_Old = -1
        BDT.Com.n_Old = -1
        BDT.Group.n_Old = -1
        BDT.Yield.n_Old = -1
        BDT.Vari.ID = 0
        BDT.Vari.Desc = ""
        BDT.Vari.Param = 0
        RedimPresStrms(0)
        RedimPresComps(0, 0)
        RedimPresTemps(0)
        RedimPresPress(0)
        RedimPresWetness(0)
        RedimPresEps(0)
        RedimPresAux(0)
        RedimPresUDE(0)
        ' ELM is passed as it stands, since its count is not reset here.
        RedimPresElems(0, 0, ELM)
        RedimPresExchs(0)
        RedimPresIncid(0, 0)
        RedimPresHNodes1(0)
        RedimPresHNodes2(0, 0)
        RedimPresNodes(0)
        RedimPresReactions(0, 0)
        RedimPresRNodes(0, 0)
        RedimPresFuncs(0)
        RedimPresDescs(0)
        RedimPresG(0)
        ReDim BDT.DelRec(0)
    End Sub

    ''' <summary>
    ''' The text database counts as missing only when both RTEXTS.XML and RECON.ACCDB are absent,
    ''' and the application folder must be writable. In interactive mode a failure shows a message
    ''' and ends the program. In automatic or DLL mode it is only logged to RF.LOG, and execution
    ''' continues.
    ''' </summary>
    Public Sub InitTests()
        Dim s As String = ""
        Dim b1 As Boolean = File.Exists(PathTo.Data & "RTEXTS.XML")
        Dim b2 As Boolean = File.Exists(PathTo.Data & "RECON.ACCDB")
        If (Not b1) And (Not b2) Then
            s = "Missing text database !"
            If Not TSK.AutoMode And Not TSK.DLLMode Then
                ' Only this first check beeps before its message.
                ErrBeep()
                s &= vbCrLf & "Can't continue."
                MsgBox(s, vbCritical, App_ProductName())
                App_Stop()
                App_End()
            Else
                AppendToFile(RF.LOG, s)
            End If
        End If

        If IsReadOnly(PathTo.App) Then
            s = "Not writable path '" & PathTo.App & "' !"
            If Not TSK.AutoMode And Not TSK.DLLMode Then
                s &= vbCrLf & "Can't continue."
                MsgBox(s, vbCritical, App_ProductName())
                App_Stop()
                App_End()
            Else
                AppendToFile(RF.LOG, s)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Creates each working folder if missing and calls ShowError when it still does not exist,
    ''' carrying on either way. DLL mode stops after the log, task and configuration folders, and
    ''' automatic mode stops before the user folder.
    ''' </summary>
    Public Sub InspectPaths()
        If Not Directory.Exists(PathTo.LogBook) Then
            Directory.CreateDirectory(PathTo.LogBook)
        End If
        If Not Directory.Exists(PathTo.LogBook) Then
            ShowError("Can't create '" & PathTo.LogBook & "'!", "")
        End If

        If Not Directory.Exists(PathTo.Task) Then
            Directory.CreateDirectory(PathTo.Task)
        End If
        If Not Directory.Exists(PathTo.Task) Then
            ShowError("Can't create '" & PathTo.Task & "'!", "")
        End If

        If Not Directory.Exists(PathTo.Conf) Then
            Directory.CreateDirectory(PathTo.Conf)
        End If
        If Not Directory.Exists(PathTo.Conf) Then
            ShowError("Can't create '" & PathTo.Conf & "'!", "")
        End If

        If TSK.DLLMode Then Exit Sub

        If Not Directory.Exists(PathTo.Data) Then
            Directory.CreateDirectory(PathTo.Data)
        End If
        If Not Directory.Exists(PathTo.Data) Then
            ShowError("Can't create '" & PathTo.Data & "'!", "")
        End If

        If Not Directory.Exists(PathTo.DataExcel) Then
            Directory.CreateDirectory(PathTo.DataExcel)
        End If
        If Not Directory.Exists(PathTo.DataExcel) Then
            ShowError("Can't create '" & PathTo.DataExcel & "'!", "")
        End If

        If Not Directory.Exists(PathTo.Docs) Then
            Directory.CreateDirectory(PathTo.Docs)
        End If
        If Not Directory.Exists(PathTo.Docs) Then
            ShowError("Can't create '" & PathTo.Docs & "'!", "")
        End If

        If Not Directory.Exists(PathTo.Shared) Then
            Directory.CreateDirectory(PathTo.Shared)
        End If
        If Not Directory.Exists(PathTo.Shared) Then
            ShowError("Can't create '" & PathTo.Shared & "'!", "")
        End If

        If Not Directory.Exists(PathTo.SharedReport) Then
            Directory.CreateDirectory(PathTo.SharedReport)
        End If
        If Not Directory.Exists(PathTo.SharedReport) Then
            ShowError("Can't create '" & PathTo.SharedReport & "'!", "")
        End If

        If Not Directory.Exists(PathTo.SharedYield) Then
            Directory.CreateDirectory(PathTo.SharedYield)
        End If
        If Not Directory.Exists(PathTo.SharedYield) Then
            ShowError("Can't create '" & PathTo.SharedYield & "'!", "")
        End If

        If TSK.AutoMode Then Exit Sub

        ' The call is made for its folder creation and error report; the If body does nothing with
        ' the result.
        If Not PathAvailable(PathTo.User) Then
        End If

    End Sub

    ''' <summary>
    ''' Returns True when strPath already exists or could be created. Otherwise it shows an error
    ''' and returns False.
    ''' </summary>
    Public Function PathAvailable(strPath As String) As Boolean

        If Not Directory.Exists(strPath) Then
            Directory.CreateDirectory(strPath)
        End If
        If Not Directory.Exists(strPath) Then
            ShowError("Can't create '" & strPath & "'!", "")
            Return False
        End If
        Return True

    End Function

End Module
End Namespace
