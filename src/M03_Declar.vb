Imports VB = Microsoft.VisualBasic 'Err, array handling
Imports System.Math
Imports System.IO
Imports System.Reflection
Imports System.Globalization 'UCase$, LCase$
Imports Microsoft.Win32 'Registry
Imports Microsoft.VisualBasic.FileIO
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary

Imports System.Runtime.Serialization.Formatters

Namespace Torlafen.Net
Partial Module M03_Declar2

  Private Const NL As String = vbNewLine

  Public Sub ReadMainConfig()
    ' Failures here only beep; reading goes on either way.
    If Not IsConfigConverted() Then ErrBeep()
    If Not MainCFG_From(PathTo.Conf + "RECON.CFG") Then ErrBeep() 'Reads RECON.CFG +version control
    ADM.Lang = CFG.Lang
    ADM.Debug = CFG.Debug
    ADM.Charset = CFG.Charset
    ADM.FName = CFG.FName
    'Version control in case of reading "old" config file
    If CFG.VersionNum < G_VersionNum Then
      CFG.VersionNum = G_VersionNum
      If Not CFG_To(PathTo.Conf + "RECON.CFG", "WINTIS", "VERSION", Str(CFG.VersionNum)) Then ErrBeep()
    End If
    ADM.VersionNum = CFG.VersionNum
    USR.Lang = CFG.Lang
  End Sub

  Public Function IsConfigConverted() As Boolean 'called from ReadMainConfig only
    On Error GoTo L0
    IsConfigConverted = True 'assumption
    Dim bFileCFG As Boolean = FilePresent(PathTo.Conf + "RECON.CFG")
    Dim bFileCON As Boolean = FilePresent(PathTo.Conf + "RECON.CON")
    ' A RECON.CON file or a missing RECON.CFG resets every setting to defaults, writes them to
    ' RECON.CFG and deletes RECON.CON.
    If bFileCON Or Not bFileCFG Then 'at least RECON.CFG should be defined
      CFG_Defaults() 'so allright to change all RECON.CFG parameters
      If Not MainCFG_To(PathTo.Conf + "RECON.CFG") Then IsConfigConverted = False
      KillFile(PathTo.Conf + "RECON.CON")
      Dim s As String = "New configuration file created:" + NL
      s += PathTo.Conf + "RECON.CFG"
      ShowInfo(s, "IsConfigConverted:")
    End If
    ' Re-checked after any rebuild so the test at L0 sees the final state of both files.
    bFileCFG = FilePresent(PathTo.Conf + "RECON.CFG")
    bFileCON = FilePresent(PathTo.Conf + "RECON.CON")
L0:
    ' Reached both normally and through On Error; a leftover RECON.CON with no RECON.CFG after the
    ' rebuild also counts as failure, so the user is told and False is returned.
    If Err.Number <> 0 Or (Not bFileCFG And bFileCON) Then
      Dim s As String = Msg(1431, -1) + NL + NL
      s += " '" + PathTo.Conf + "RECON.CFG' " + NL + NL
      s += Msg(1425, -1)
      ShowError(s, "IsConfigConverted:")
      Return False
    End If

  End Function

  'Cut off version number from JustName
  Public Sub CutOffVID(ByRef JustName As String, ByRef VID As Integer)
    JustName = LTrim(JustName)
    ' Without a valid suffix VID stays 0 and JustName keeps its text, trimmed only on the left.
    VID = 0
    Dim idx As Integer = InStr(JustName, "@V")
    ' Needs a name before "@V" and at least one character after it. Example: "AB @V3" gives idx 4,
    ' Len 6, chars "3", VID 3 and JustName "AB".
    If 1 < idx And idx <= Len(JustName) - 2 Then
      'something interesting has been found after @V
      Dim chars As String 'substring to be checked
      chars = Mid(JustName, idx + 2)
      'check whether there is a valid version number after @V
      Dim num As Integer
      If IsAppInt(chars, num) Then
        VID = num
        'Cut off version from JustName
        JustName = Trim(Left(JustName, idx - 1)) 'particle before version
      End If
    End If
  End Sub

  'Get full, relative path, just name and version number of the Task
  Public Sub AnalyzeTaskName(ByRef FullName As String, ByRef TaskPath As String, ByRef JustName As String, ByRef VID As Integer)
    TaskPath = "" : JustName = "" : VID = 0
    ' Empty input leaves all outputs empty and VID 0.
    FullName = Trim(FullName) : If FullName = "" Then Exit Sub
    JustName = Path.GetFileNameWithoutExtension(FullName) 'cut out needless directories and extension
    If Trim(JustName) = "" Then Exit Sub 'not valid task name
    Dim tp As String = Path.GetDirectoryName(FullName)
    tp = SlashAddition(tp)
    ' A bare name is looked for in the TASK folder under the startup path.
    If tp = "" Then 'only the task name input
      tp = SlashAddition(App_StartupPath()) + "TASK\"
    End If
    'Here tp finally points to the task diretory
    TaskPath = tp  'Return the result
    CutOffVID(JustName, VID) 'JustName cut off, VID from JustName
    ' FullName is rebuilt without the version suffix and always with the .BDT extension.
    FullName = TaskPath + JustName + ".BDT"
  End Sub

  'To get maximal number of Ecriteria components
  Public Function GetMaxComp() As Integer
    ' The largest magnitude wins: with values 3 and -5 the result is 5.
    GetMaxComp = GetMaxInt(BDT.C.NEC)
    Dim v As Integer = GetMinInt(BDT.C.NEC)
    If Not IsNothing(v) Then v = System.Math.Abs(v)
    GetMaxComp = GetMaxInt(GetMaxComp, v)
    Return GetMaxComp
  End Function

  'to create a copy of a class object
  Public Function CloneObjOld(ByVal obj As Object) As Object
    Const wcMaxObjDataSize As Integer = 10000
    Dim oStream As New MemoryStream(wcMaxObjDataSize)
    Dim oFmtr As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()

    ' Serialize the object into the memory stream.
    oFmtr.Serialize(oStream, obj)

    'Reset the stream pointer back to the beginning.
    oStream.Seek(0, SeekOrigin.Begin)

    'Deseralize a copy of the object.
    CloneObjOld = oFmtr.Deserialize(oStream)

    'Shut down the stream.
    oStream.Close()
  End Function

  Public Function CloneObj(ByVal obSource As Object) As Object
    ' First we need to create a new memory stream helper
    Dim ms As New MemoryStream()

    ' Create a new Binary Formatter.  Note we could replace this with
    ' any valid formatter.
    Dim bf As New BinaryFormatter()

    ' Create the binary formatter that will serialize the object
    bf.Context = New StreamingContext(StreamingContextStates.Clone)
    ' Specify our object graph is to be serialized to the memory stream
    bf.AssemblyFormat = Formatters.FormatterAssemblyStyle.Simple
    bf.Serialize(ms, obSource)

    ' Rewind our memory stream back to the start, so we can
    ' deserialize it.
    ms.Position = 0

    Dim resolver As DeserializationBinder = New DeserializationBinder ' A custom binder class.

    Dim obj As Object = Nothing
    Try
      ' On any error the user sees a message box and Nothing is returned.
      obj = DeserializationBinder.Deserialize(ms) '(can not do more)
    Catch ex As Exception
      MsgBox(ex.Message, MsgBoxStyle.Critical, "DeepCopy")
    End Try

    ms.Close()

    ' Return the newly deserialized object, which is an "exact" deep clone
    ' of the original source object
    Return obj
  End Function

  Public Sub CloneHDB(SrcHDB As TypeHDB, ByRef TrgHDB As TypeHDB)
    TrgHDB.FullName = SrcHDB.FullName : TrgHDB.Ole = SrcHDB.Ole
    If Not IsNothing(SrcHDB.Ole) Then TrgHDB.Ole.ConnectionString = SrcHDB.Ole.ConnectionString
    TrgHDB.Dst = SrcHDB.Dst
    TrgHDB.Sql = SrcHDB.Sql : TrgHDB.Present = SrcHDB.Present
    TrgHDB.Open = SrcHDB.Open : TrgHDB.Accessible = SrcHDB.Accessible
    TrgHDB.Server = SrcHDB.Server : TrgHDB.TaskIdx = SrcHDB.TaskIdx
  End Sub

End Module

Public Class DeserializationBinder
  Inherits SerializationBinder
  Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
    Return Type.GetType(String.Format("{0}, {1}", typeName, assemblyName))
  End Function

  Shared Function Deserialize(ByVal stream As Stream) As Object
    Dim formatter As New BinaryFormatter()
    formatter.Binder = New DeserializationBinder
    Return formatter.Deserialize(stream)
  End Function
End Class
End Namespace
