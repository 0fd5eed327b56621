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
            Dim Proc As String = GetProcessRequired(G_CommandLine) & ""
            If Proc = "" Then
                App_Start("")
                If WhatIfStarted() OrElse ErrManStarted(G_CommandLine) Then e.Cancel = True
                Exit Sub
            End If

            Dim TaskFile As String = App_StartupPath() & "\TASK\" & Proc
            Select Case Proc
                Case "AC"
                    ParAC.Ac = Proc
                    Dim Required As Boolean = IsCalculationRequired(G_CommandLine, ParAC, WRK, USR)
                    If WRK.JustName <> "" Then TaskFile = OnDisk(WRK.Path & WRK.JustName & WRK.Ext)
                    App_Start(TaskFile)
                    If Required Then
                        G_ExportPref = ParAC.ExportPref : G_StatusMax = ParAC.StatusMax
                        G_NoImport = ParAC.NoImport : G_NoExport = ParAC.NoExport : G_NoHistory = ParAC.NoHistory
                        Dim ErrNum As Integer, Solved As Boolean, Status As Double
                        CyclicRun(0, TaskFile, ParAC.BegDate, ParAC.EndDate, ParAC.StepMinutes, ErrNum, Solved, Status)
                    End If
                Case "AS"
                    Dim Path As String = "", Name As String = "", Ext As String = "", SimID As String = ""
                    Dim Required As Boolean = IsSimulationRequired(G_CommandLine, Path, Name, Ext, SimID)
                    If Name <> "" Then TaskFile = OnDisk(Path & Name & Ext)
                    App_Start(TaskFile)
                    If Required AndAlso Task_Load() Then
                        SEL.SelID = SimID
                        RunSimulations()
                    End If
                Case "AR"
                    App_Start(TaskFile)
                    Dim UserTemp() As String = Nothing
                    If IsReportingRequired(G_CommandLine, UserTemp) Then
                        If G_EPPlus Then AutoReportsEPPlus() Else AutoReports()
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
                        Exit Sub
                    End If
                Case "PDIS"
                    App_Start(TaskFile)
                    Dim UserName As String = "", UserRank As String = "", UserLang As String = "", PDISPath As String = ""
                    If IsRunningUnderPDIS(G_CommandLine, UserName, UserRank, UserLang, PDISPath) Then
                        USR.ID = UserName : USR.Rank = UserRank : USR.Lang = CInt(Val(UserLang))
                        Exit Sub
                    End If
            End Select
            App_Stop()
            e.Cancel = True
        End Sub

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

        ''' <summary>
        ''' The file as it is spelled on disk. UpdateCommand and CommandParser upper-case the
        ''' command line, which a file system that tells case apart does not find.
        ''' </summary>
        Private Shared Function OnDisk(ByVal ThePath As String) As String
            If IO.File.Exists(ThePath) Then Return ThePath
            Dim Found As String = If(ThePath.StartsWith("\") OrElse ThePath.StartsWith("/"), "/", "")
            For Each Part As String In ThePath.Replace("\", "/").Split("/"c)
                If Part = "" Then Continue For
                Dim Dir As String = If(Found = "", ".", Found)
                Dim Match As String = Nothing
                If IO.Directory.Exists(Dir) Then
                    Match = IO.Directory.GetFileSystemEntries(Dir).Select(Function(E) IO.Path.GetFileName(E)).FirstOrDefault(Function(N) String.Equals(N, Part, StringComparison.OrdinalIgnoreCase))
                End If
                Found = IO.Path.Combine(Found, If(Match, Part))
            Next
            Return Found
        End Function

    End Class

End Namespace
