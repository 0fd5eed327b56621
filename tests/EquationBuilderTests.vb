Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' User equations (Accessories > User equations) with their builders, behind the edition check:
''' turbine and Stodola on a heat node with a heat function, PS on a concentration and a flow, Best2 on a
''' source's tags.
''' </summary>
Public Class EquationBuilderTests

    Private ReadOnly Listed As New List(Of String)

    ''' <summary>
    ''' Answers the program's dialogs as a user does: the solver runs without heat balances, each
    ''' selection list is noted and takes the next pick (an empty pick closes it), a turbine or
    ''' Stodola builder's stream lists are noted and it is cancelled, and the equations window runs Act.
    ''' </summary>
    Private Function Dialogs(ByVal Picks As String(), ByVal Act As Action(Of frmUDE)) As DialogAnswerer
        Dim Queue As New Queue(Of String)(Picks), D As New DialogAnswerer
        D.OnForm = Sub(F As Form)
                       If TypeOf F Is frmSolver Then
                           DirectCast(F, frmSolver).chkHeat.Checked = False
                           DirectCast(F, frmSolver).cmdOK.PerformClick()
                       ElseIf TypeOf F Is frmSelec Then
                           Dim Pick As String = Queue.Dequeue()
                           Listed.Add(String.Join(",", DirectCast(F, frmSelec).lvwTag0.Items.Cast(Of ListViewItem).Select(Function(It) Trim(It.Text))))
                           For Each It As ListViewItem In DirectCast(F, frmSelec).lvwTag0.Items
                               It.Selected = (Trim(It.Text) = Pick)
                           Next
                           If Pick = "" Then F.Close() Else DirectCast(F, frmSelec).TakeItem()
                       ElseIf TypeOf F Is frmUDE Then
                           Act(DirectCast(F, frmUDE))
                       Else
                           Dim Lists = From Name In {"cboInput1", "cboOutput1"} Select String.Join(",", CType(F.Controls.Find(Name, True)(0), ComboBox).Items.Cast(Of String))
                           Listed.Add(F.Name & " " & String.Join("/", Lists))
                           F.Close()
                       End If
                   End Sub
        Return D
    End Function

    Private Code As String = "", Res As String = ""

    ''' <summary>
    ''' In the equations window: Add, the builder's button, then Check and Cancel; the code written and the check's
    ''' result are kept in Code and Res.
    ''' </summary>
    Private Function Written(ByVal Builder As Action(Of frmUDE)) As Action(Of frmUDE)
        Return Sub(U)
                   U.cmdAdd.PerformClick()
                   Builder(U)
                   Code = U.txtCode.Text
                   U.cmdCheck.PerformClick()
                   Res = U.lblRHS2.Text
                   U.cmdCancel.PerformClick()
               End Sub
    End Function

    ''' <summary>
    ''' N1 of the example made a heat node: S1 and S3 of the steam model H2O(T,P), S2 of the heat
    ''' function F1. Both builders open with S1 in and S3 out; S2 is in neither list.
    ''' </summary>
    <Fact>
    Public Sub TurbineAndStodolaLeaveTheHeatFunctionStreamOut()
        EditorTask.LoadExample() : TSK.AppVersion = 3
        Dim TaskFile As String = WRK.Path.Replace("\", "/") & "EXAMPLE.BDT"
        File.WriteAllText(TaskFile, File.ReadAllText(TaskFile).Replace("[FUNCTIONS]" & vbLf & "0", "[FUNCTIONS]" & vbLf & "1" & vbLf & """F1"",""""" & vbLf & "0,4.18,0,0,0,0,0,0,0,0") _
                          .Replace("[HEATNODES]" & vbLf & "0", String.Join(vbLf, {"[HEATNODES]", "1", "1,3", "-3,0,0,0", "1,0,0,0", "-3,0,0,0"})))
        Assert.True(Task_Load())
        Using Boxes As DialogAnswerer = Dialogs({"N1", "N1"}, Sub(U)
                                                              U.cmdTE.PerformClick()
                                                              U.cmdStod.PerformClick()
                                                              U.cmdCancel.PerformClick()
                                                          End Sub)
            MainWindow().AccessoriesUE_Click(1)
            Assert.Empty(Boxes.Texts)
        End Using
        Assert.Equal({"frmTE S1/S3", "frmStod S1/S3"}, Listed.Where(Function(L) L.StartsWith("frm")))
    End Sub

    ''' <summary>
    ''' PS on the solved example: the computed water concentration of S3 against the measured one of
    ''' S1. A reading of S1 higher by 0.1 moves the reconciled one of S3 by 0.0207.
    ''' </summary>
    <Fact>
    Public Sub ParametricSensitivityOfAConcentration()
        EditorTask.LoadExample() : TSK.AppVersion = 3
        Using Boxes As DialogAnswerer = Dialogs({"C   H2O<S3>", "C   H2O<S1>"}, Written(Sub(U) U.cmdPS.PerformClick()))
            MainWindow().SetAllMenus()
            MainWindow().mnuSolver0.PerformClick()
            Assert.True(BDT_Solv.Solved, String.Join(vbLf, Boxes.Texts))
            MainWindow().AccessoriesUE_Click(1)
        End Using
        Assert.Equal("[PSEN<C:S3:H2O:C:S1:H2O>]", Code)
        Assert.InRange(Val(Mid(Res, 3)), 0.2, 0.22)
    End Sub

    ''' <summary>
    ''' PS on a flow, S3 of the example left unmeasured: its computed flow against the measured one
    ''' of S1 is written with S and gives the sensitivity of the typed [PSEN&lt;S:S3::MF:S1:&gt;], not 0.
    ''' </summary>
    <Fact>
    Public Sub ParametricSensitivityOfAFlow()
        EditorTask.LoadExample() : TSK.AppVersion = 3
        Dim TaskFile As String = WRK.Path.Replace("\", "/") & "EXAMPLE.BDT"
        File.WriteAllText(TaskFile, File.ReadAllText(TaskFile).Replace("""Mixed feed"",""M""", """Mixed feed"",""N"""))
        Assert.True(Task_Load())
        Dim Typed As String = ""
        Using Boxes As DialogAnswerer = Dialogs({"MF  S3", "MF  S1"}, Written(Sub(U)
                                                                           U.txtCode.Text = "[PSEN<S:S3::MF:S1:>]" : U.cmdCheck.PerformClick() : Typed = U.lblRHS2.Text
                                                                           U.txtCode.Text = "" : U.cmdPS.PerformClick()
                                                                       End Sub))
            MainWindow().SetAllMenus()
            MainWindow().mnuSolver0.PerformClick()
            MainWindow().AccessoriesUE_Click(1)
        End Using
        Assert.Equal("[PSEN<S:S3::S:S1:>]", Code)
        Assert.NotEqual(0, Val(Mid(Res, 3)))
        Assert.Equal(Typed, Res)
    End Sub

    ''' <summary>
    ''' Best2 on the task of the import tests: the source ACC1 chosen, its tags are listed; two of
    ''' them and the flow unit give the average of their readings in the balance hour (100 and 60).
    ''' </summary>
    <Fact>
    Public Sub MultipleMetersListTheSourceTagsAndAverage()
        ImportData.Start()
        Try
            Dim Db As String = Path.Combine(WorkDir, "PLANT.ACCDB")
            MakeNarrowDb(Db)
            DefineSource("MDB", "ACC1", Db, Boxes:=NarrowBoxes()).Close()
            MakeTask("ACC1")
            Dim Mess As String = ""
            Assert.True(ImportTask(Mess), Mess)
            Using Boxes As DialogAnswerer = Dialogs({"ACC1", Tags(0), Tags(1), "", "MF"}, Written(Sub(U) U.cmdBest2.PerformClick()))
                MainWindow().AccessoriesUE_Click(1)
            End Using
            Assert.Equal(String.Join(",", Tags), Listed.ElementAtOrDefault(1))
            Assert.Equal("[AVGT([ACC1]:[FI-S1;FI-S2]:[" & BDT.U.Flow & "])]", Code)
            Assert.Equal("= 80", Res)
        Finally
            ImportData.Finish()
        End Try
    End Sub

End Class
