Imports Microsoft.VisualBasic.ApplicationServices
Imports Torlafen.Net

Namespace My

    Partial Friend Class MyApplication

        ''' <summary>
        ''' The start: the command line, its short forms turned into switches (UpdateCommand), then
        ''' App_Start and the main window. A /A= mode first passes App_Start as an automatic run,
        ''' which refuses an edition without it, logs why and ends the program; else it does its
        ''' job and ends without the main window, except the logins RM and PDIS, which open it.
        ''' </summary>
        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As StartupEventArgs) Handles Me.Startup
            AddHandler System.Windows.Forms.Application.ThreadException, AddressOf UI_ThreadException
            G_CommandLineOrig = Interaction.Command()
            G_CommandLine = UpdateCommand(G_CommandLineOrig)
            If Not RunCommandLine() Then e.Cancel = True
        End Sub

        ''' <summary>
        ''' Does what G_CommandLine asks (the start's work above); True when the main window is
        ''' to open.
        ''' </summary>
        Friend Shared Function RunCommandLine() As Boolean
            Dim Proc As String = GetProcessRequired(G_CommandLine) & ""
            If Proc = "" Then
                App_Start("")
                Return Not (WhatIfStarted() OrElse ErrManStarted(G_CommandLine))
            End If

            Dim TaskFile As String = App_StartupPath() & "\TASK\" & Proc
            Select Case Proc
                Case "AC"
                    ParAC.Ac = Proc
                    Dim Required As Boolean = IsCalculationRequired(G_CommandLine, ParAC, WRK, USR)
                    ' A variant is named as <task>@V<n>: the task runs with variant n.
                    Dim VID As Integer
                    CutOffVID(WRK.JustName, VID)
                    If WRK.JustName <> "" Then TaskFile = OnDisk(WRK.Path & WRK.JustName & WRK.Ext)
                    App_Start(TaskFile)
                    If Required Then
                        G_ExportPref = ParAC.ExportPref : G_StatusMax = ParAC.StatusMax
                        G_NoImport = ParAC.NoImport : G_NoExport = ParAC.NoExport : G_NoHistory = ParAC.NoHistory
                        Dim ErrNum As Integer, Solved As Boolean, Status As Double
                        CyclicRun(VID, TaskFile, ParAC.BegDate, ParAC.EndDate, ParAC.StepMinutes, ErrNum, Solved, Status)
                        ' The error goes to the log; a task that did not load (3) CyclicRun logs itself.
                        If ErrNum <> 3 Then AppendMessage(ErrNum)
                    End If
                Case "AS"
                    Dim Path As String = "", Name As String = "", Ext As String = "", SimID As String = ""
                    Dim Required As Boolean = IsSimulationRequired(G_CommandLine, Path, Name, Ext, SimID)
                    If Name <> "" Then TaskFile = OnDisk(Path & Name & Ext)
                    App_Start(TaskFile)
                    If Required AndAlso Task_Load() Then
                        ' The balances the task holds are solved, as in an automatic calculation.
                        SetAutoRunParams(0, 1, 1)
                        SEL.SelID = SimID
                        RunSimulations()
                    End If
                Case "AR"
                    App_Start(TaskFile)
                    Dim UserTemp() As String = Nothing
                    If IsReportingRequired(G_CommandLine, UserTemp) Then
                        ' The templates named or found are the report groups, all of them run.
                        G_GroupName = UserTemp.Select(Function(T) BaseName(T)).ToArray()
                        If G_EPPlus Then
                            ' As AutoReports runs them, through the EPPlus group run.
                            G_SelGroup = Enumerable.Repeat(True, UBound(G_GroupName)).ToArray()
                            ReDim G_SelGroupName(UBound(G_GroupName)), G_SelTemplates(0), G_NewRepGroup(0), MessLine(0)
                            G_PathToXltAct = G_AutoPathToXltAct : G_PathToXlsAct = G_AutoPathToXlsAct
                            AppendDateCode = G_AppendDateCode
                            Dim StartAN As Date = If(G_AutoRepDays = 0, GetMonth1st(G_AutoPeriodEnd, 0), DateAdd(DateInterval.Day, -G_AutoRepDays + 1, G_AutoPeriodEnd))
                            RunReportEPPLus(StartAN, G_AutoPeriodEnd, UBound(G_GroupName))
                        Else
                            AutoReports()
                        End If
                    End If
                Case "PUMP"
                    App_Start(TaskFile)
                    Dim ProcID As String = "", BegDate As String = "", EndDate As String = "", SrcID As String = "", TrgID As String = "", FileID As String = ""
                    Dim StepMinutes, PerStamp As Integer, AvgVal, RecVal As Boolean
                    If IsDataPumpingRequired(G_CommandLine, ProcID, BegDate, EndDate, StepMinutes, SrcID, TrgID, FileID, PerStamp, AvgVal, RecVal) Then
                        RunPumping(BegDate, EndDate, StepMinutes, SrcID, TrgID, FileID, PerStamp, AvgVal, RecVal)
                    End If
                Case "RM"
                    App_Start(TaskFile)
                    Dim UserName As String = "", UserPass As String = "", UserLang As String = "", UserRank As String = ""
                    If IsRunningUnderRM(G_CommandLine, UserName, UserPass, UserLang) Then
                        App_Start("")
                        ConfirmUser(UserName, UserPass, UserRank, UserLang)
                        Return True
                    End If
                Case "PDIS"
                    App_Start(TaskFile)
                    Dim UserName As String = "", UserRank As String = "", UserLang As String = "", PDISPath As String = ""
                    If IsRunningUnderPDIS(G_CommandLine, UserName, UserRank, UserLang, PDISPath) Then
                        USR.ID = UserName : USR.Rank = UserRank : USR.Lang = CInt(Val(UserLang))
                        ' The host's user is registered as a confirmed login is (ConfirmUser).
                        AcceptRegistration() : DefSubdirsForUserDir()
                        Return True
                    End If
            End Select
            App_Stop()
            Return False
        End Function

        ''' <summary>
        ''' An error that no handler of the window caught is logged and shown, and the program goes
        ''' on (a window's event handler failing must not close the main window).
        ''' </summary>
        Private Shared Sub UI_ThreadException(ByVal sender As Object, ByVal e As Threading.ThreadExceptionEventArgs)
            Try
                SaveDebug("Unhandled: " & e.Exception.ToString())
                ShowError(e.Exception.Message, GetTaskCapt(False, True))
            Catch
            End Try
        End Sub

    End Class

End Namespace
