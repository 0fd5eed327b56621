Imports System.IO
Imports System.Windows.Forms

Public Class WiqTests
    Implements IDisposable

    Private ReadOnly Dialogs As New WiqDialogs

    Public Sub Dispose() Implements IDisposable.Dispose
        Dialogs.Dispose()
        ImportData.Finish()
        Directory.SetCurrentDirectory(TestApp.AppDir)
    End Sub

    ''' <summary>
    ''' ErrMan as its task chooser (frmHistTp) starts it for a task: the task is opened, its data imported and
    ''' reconciled (RunGEE); the gross error found is eliminated in frmElim with a comment, and the TP table editor
    ''' then fixes another stream's type. The task is saved with both types, and the history holds both changes.
    ''' </summary>
    <Fact>
    Public Sub ErrMan_ImportsEliminatesAndEditsTheTypes()
        ImportData.Start()
        ' the task's own application folder: TASK beside CONF (with the sources) and DATA
        My.Computer.FileSystem.CopyDirectory(TestApp.AppDir & "DATA", WorkDir & "\DATA", True)
        File.Copy(TestApp.AppDir & "CONF\TEMP_HST.ACCDB", WorkDir & "\CONF\TEMP_HST.ACCDB", True)
        If Directory.Exists(WorkDir & "\TASK") Then Directory.Delete(WorkDir & "\TASK", True)
        Dim Acc As String = Path.Combine(WorkDir, "ERRMAN.ACCDB")
        MakeNarrowDb(Acc)
        Using c As New Microsoft.Data.Sqlite.SqliteConnection("Data Source=" & Acc)
            c.Open()
            Using cmd = c.CreateCommand()
                ' a gross error: FI-S3 reads 15 too low
                cmd.CommandText = "UPDATE VTAB SET V = V - 15 WHERE TAG = 'FI-S3'"
                cmd.ExecuteNonQuery()
            End Using
        End Using
        DefineSource("MDB", "ACC1", Acc, Boxes:=NarrowBoxes()).Close()
        MakeTask("ACC1")
        WRK.Path = WorkDir & "\TASK\" : WRK.JustName = "ERRTASK"
        Directory.CreateDirectory(WRK.Path)
        BDT.BalTime2 = GetAppDateTimeShort(BalEnd)
        Dim TaskFile As String = WRK.Path & "ERRTASK.BDT"
        Assert.True(BDT_Save(TaskFile))
        Assert.True(IsHistCreated())
        CloseHistory(True)
        TSK.AutoMode = False
        Dialogs.OnForm = Sub(F As Form)
                             Select Case True
                                 Case TypeOf F Is frmElim
                                     Dim E = DirectCast(F, frmElim)
                                     E.cmdAddAll.PerformClick()
                                     E.cmdStart.PerformClick()
                                     For i As Integer = 0 To E.lstResults.Items.Count - 1
                                         If E.lstResults.Items(i).ToString.Contains("S3 ") Then E.lstResults.SelectedIndex = i
                                     Next
                                     E.cmdAccept.PerformClick()
                                 Case TypeOf F Is frmName
                                     DirectCast(F, frmName).txtName.Text = "FI-S3 fouled"
                                     DirectCast(F, frmName).cmdOK.PerformClick()
                                 Case TypeOf F Is frmEditTp
                                     For Each R As DataGridViewRow In DirectCast(F, frmEditTp).grdTp.Rows
                                         If CStr(R.Cells(1).Value) = "S2" Then R.Cells(3).Value = ValTP.f
                                     Next
                                     DirectCast(F, frmEditTp).cmdOK.PerformClick()
                                 Case Else
                                     F.Close()
                             End Select
                         End Sub
        ' as frmHistTp.ProcessOldModel starts it
        ParAC.NoImport = False
        RunErrMan(TaskFile)

        ' the imported value of FI-S3 is the suspect of the gross-error report
        Assert.Matches("MF\s+S3\s.*FI-S3\s+20\.000", File.ReadAllText(RF_Auto.GER))
        Assert.DoesNotContain(Dialogs.Texts, Function(t) t.Contains("Error number"))
        WRK.Path = WorkDir & "\TASK\" : WRK.JustName = "ERRTASK"
        Assert.True(Task_Load())
        Assert.Equal(ValTP.n, GetValType("MF", 3, 0))
        Assert.Equal(ValTP.f, GetValType("MF", 2, 0))
        Dim Changes(,) As String = Nothing
        Assert.True(HasTaskTypeChanges(Changes))
        Assert.Equal({"S2|F|FI-S3 fouled", "S3|N|FI-S3 fouled"}, Enumerable.Range(0, Changes.GetLength(0)).Select(Function(r) Changes(r, 1) & "|" & Changes(r, 5) & "|" & Changes(r, 4)).OrderBy(Function(x) x))
        CloseHistory(True)
    End Sub
End Class

''' <summary>
''' Answers the program's dialogs while a test drives it: a message box gets its Yes (else its first) button and its
''' text is kept; the topmost other modal form is handed once to OnForm through the message loop.
''' </summary>
Public Class WiqDialogs
    Implements IDisposable
    Private ReadOnly Tick As New Timer With {.Interval = 100}
    Private ReadOnly Handled As New HashSet(Of Form)
    Public ReadOnly Texts As New List(Of String)
    Public OnForm As Action(Of Form)

    Public Sub New()
        AddHandler Tick.Tick, AddressOf OnTick
        Tick.Start()
    End Sub

    Private Sub OnTick(sender As Object, e As EventArgs)
        Dim Open = Application.OpenForms.Cast(Of Form).Where(Function(f) f.Visible).ToList
        Handled.RemoveWhere(Function(f) Not Open.Contains(f))
        Dim Box = Open.FirstOrDefault(Function(f) f.GetType.Name.Contains("MessageBox"))
        If Box IsNot Nothing Then
            Dim Field = Box.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            Texts.Add(Box.Text & ": " & If(Field Is Nothing, "", CStr(Field.GetValue(Box))))
            Dim Buttons = AllControls(Box).OfType(Of Button).ToList
            Dim B = If(Buttons.FirstOrDefault(Function(x) x.Text.Replace("&", "") = "Yes"), Buttons.FirstOrDefault())
            If B IsNot Nothing Then B.PerformClick() Else Box.Close()
        ElseIf OnForm IsNot Nothing Then
            Dim Top = Open.LastOrDefault(Function(f) f.Modal)
            If Top Is Nothing OrElse Handled.Contains(Top) Then Exit Sub
            Handled.Add(Top)
            Top.BeginInvoke(New Action(Sub()
                                           Try
                                               OnForm(Top)
                                           Catch ex As Exception
                                               Texts.Add("EXCEPTION " & ex.ToString)
                                               Top.Close()
                                           End Try
                                       End Sub))
        End If
    End Sub

    Private Shared Iterator Function AllControls(c As Control) As IEnumerable(Of Control)
        For Each x As Control In c.Controls
            Yield x
            For Each y In AllControls(x) : Yield y : Next
        Next
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Tick.Stop() : Tick.Dispose()
    End Sub
End Class
