Imports System.IO

''' <summary>
''' The one start shared by the tests. The program's folder is the folder of its executable
''' (App_StartupPath), here the test output folder, where the build copies DATA, CONF and TASK
''' (copied again should they be missing). App_Start then runs as the program's own
''' interactive start runs it: the Msg texts are read and, without a licence file, the Lite limits
''' are set. That start runs once per test run; every later call of Start is the reset each test
''' makes first: the program's module state (edition, paths, settings, the open task ...) goes
''' back to what it was right after App_Start.
''' </summary>
Public Module TestApp

    Private Started As Boolean

    ''' <summary>
    ''' Each module field after App_Start: serialized where it can be (a fresh copy at every
    ''' reset), else the object itself (forms, connections, graphics).
    ''' </summary>
    Private ReadOnly Saved As New List(Of Tuple(Of Reflection.FieldInfo, Byte(), Object))

    ''' <summary>
    ''' The application folder, with a trailing backslash as PathTo.App has it.
    ''' </summary>
    Public ReadOnly Property AppDir As String
        Get
            Return App_StartupPath().TrimEnd("\"c, "/"c) & "\"
        End Get
    End Property

    Public Sub Start()
        If Started Then
            Restore()
            Exit Sub
        End If
        Dim Source As String = AppDomain.CurrentDomain.BaseDirectory
        For Each Folder As String In {"DATA", "CONF", "TASK"}
            CopyFolder(Path.Combine(Source, Folder), Path.Combine(AppDir.TrimEnd("\"c), Folder))
        Next
        App_Start("")
        Started = True
        Snapshot()
    End Sub

    Private Function ModuleFields() As IEnumerable(Of Reflection.FieldInfo)
        Dim Flags As Reflection.BindingFlags = Reflection.BindingFlags.Static Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic
        Return From T In GetType(frmGUI).Assembly.GetTypes()
               Where T.IsDefined(GetType(Microsoft.VisualBasic.CompilerServices.StandardModuleAttribute), False)
               From F In T.GetFields(Flags)
               Where Not F.IsLiteral AndAlso Not F.IsInitOnly
               Select F
    End Function

    Private Sub Snapshot()
        Dim Fmt As New Runtime.Serialization.Formatters.Binary.BinaryFormatter()
        For Each F As Reflection.FieldInfo In ModuleFields()
            Dim Value As Object = F.GetValue(Nothing)
            Dim Bytes As Byte() = Nothing
            If Value IsNot Nothing Then
                Try
                    Using Ms As New MemoryStream()
                        Fmt.Serialize(Ms, Value)
                        Bytes = Ms.ToArray()
                    End Using
                Catch
                End Try
            End If
            Saved.Add(Tuple.Create(F, Bytes, Value))
        Next
    End Sub

    Private Sub Restore()
        Dim Fmt As New Runtime.Serialization.Formatters.Binary.BinaryFormatter()
        For Each S In Saved
            If S.Item2 Is Nothing Then
                S.Item1.SetValue(Nothing, S.Item3)
            Else
                Using Ms As New MemoryStream(S.Item2)
                    S.Item1.SetValue(Nothing, Fmt.Deserialize(Ms))
                End Using
            End If
        Next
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
