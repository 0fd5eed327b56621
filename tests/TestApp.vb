Imports System.IO

''' <summary>
''' The one start shared by the tests. The program takes its folder from the running executable
''' (App_StartupPath); the DATA, CONF and TASK folders that the build copies into the test
''' output folder are copied there when it is another folder. App_Start then runs as the program's own
''' interactive start runs it: the Msg texts are read and, without a licence file, the Lite limits
''' are set. It runs once per test run; tests that change the task load their own.
''' </summary>
Public Module TestApp

    Private Started As Boolean

    ''' <summary>
    ''' The application folder, with a trailing backslash as PathTo.App has it.
    ''' </summary>
    Public ReadOnly Property AppDir As String
        Get
            Return System.Windows.Forms.Application.StartupPath.TrimEnd("\"c, "/"c) & "\"
        End Get
    End Property

    Public Sub Start()
        If Started Then Exit Sub
        Dim Source As String = AppDomain.CurrentDomain.BaseDirectory
        For Each Folder As String In {"DATA", "CONF", "TASK"}
            CopyFolder(Path.Combine(Source, Folder), Path.Combine(AppDir.TrimEnd("\"c), Folder))
        Next
        App_Start("")
        Started = True
    End Sub

    ''' <summary>
    ''' The main window as the program's modules reach it: the default instance of frmGUI
    ''' (My.Forms), which DrawSchema and the menu code use.
    ''' </summary>
    Public Function MainWindow() As frmGUI
        Dim Flags As Reflection.BindingFlags = Reflection.BindingFlags.Static Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic
        Dim Forms As Object = GetType(frmGUI).Assembly.GetType("My.MyProject").GetProperty("Forms", Flags).GetValue(Nothing)
        Return CType(Forms.GetType().GetProperty("frmGUI").GetValue(Forms), frmGUI)
    End Function

    Private Sub CopyFolder(ByVal Source As String, ByVal Target As String)
        If Not Directory.Exists(Source) OrElse Path.GetFullPath(Source) = Path.GetFullPath(Target) Then Exit Sub
        Directory.CreateDirectory(Target)
        For Each TheFile As String In Directory.GetFiles(Source)
            Dim Dest As String = Path.Combine(Target, Path.GetFileName(TheFile))
            If Not File.Exists(Dest) Then File.Copy(TheFile, Dest)
        Next
        For Each SubDir As String In Directory.GetDirectories(Source)
            CopyFolder(SubDir, Path.Combine(Target, Path.GetFileName(SubDir)))
        Next
    End Sub

End Module
