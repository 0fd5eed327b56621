Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' The example task as the editors' tests open it, and a way to act in a dialog that the
''' program's own code opens modally: a timer of the dialog's message loop finds the open form
''' of the given type and runs the test's action on it (typing into its grids, pressing its
''' buttons).
''' </summary>
Public Module EditorTask

    ''' <summary>
    ''' Loads a fresh copy of TASK\EXAMPLE.BDT (2 components, 3 nodes, 6 streams, 1 exchanger)
    ''' as Program > Open does, and draws it.
    ''' </summary>
    Public Sub LoadExample()
        TestApp.Start()
        Dim Dir As String = Path.Combine(ImportData.WorkDir, "EDITOR")
        Directory.CreateDirectory(Dir)
        File.Copy(TestApp.AppDir & "TASK/EXAMPLE.BDT", Path.Combine(Dir, "EXAMPLE.BDT"), True)
        WRK.Path = Dir & "\" : WRK.JustName = "EXAMPLE" : WRK.Ext = ".BDT"
        Assert.True(Task_Load())
        BDT_Prev = CloneObj(BDT) : GUI_Prev = CloneObj(GUI)
        ZM.X1 = 0 : ZM.Y1 = 0 : ZM.FactX = 1 : ZM.FactY = 1
        WorkMode.wMode = 0 : WorkMode.OMode = 0
        DrawSchema(False)
    End Sub

    ''' <summary>
    ''' Runs Act on the first open form of type T once the program has shown it. The form is
    ''' activated first, as a window manager does when the dialog comes up (Xvfb has none, and
    ''' several editors take grid edits only once Activated has run).
    ''' </summary>
    Public Sub OnDialog(Of T As Form)(ByVal Act As Action(Of T))
        Dim Tm As New Timer With {.Interval = 50}
        AddHandler Tm.Tick, Sub()
                                For Each F As Form In Application.OpenForms
                                    If TypeOf F Is T AndAlso F.Visible Then
                                        Tm.Stop() : Tm.Dispose()
                                        GetType(Form).GetMethod("OnActivated", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(F, {EventArgs.Empty})
                                        Act(CType(F, T))
                                        Exit Sub
                                    End If
                                Next
                            End Sub
        Tm.Start()
    End Sub

    ''' <summary>
    ''' Answers the next message box (MsgBox) that the program shows with the button of Answer.
    ''' </summary>
    Public Sub AnswerMessage(ByVal Answer As DialogResult)
        Dim Tm As New Timer With {.Interval = 50}
        AddHandler Tm.Tick, Sub()
                                For Each F As Form In Application.OpenForms
                                    If F.GetType().Name <> "MessageBoxForm" OrElse Not F.Visible Then Continue For
                                    For Each B As Control In F.Controls
                                        If TypeOf B Is Button AndAlso B.Text.Replace("&", "") = Answer.ToString() Then
                                            Tm.Stop() : Tm.Dispose()
                                            CType(B, Button).PerformClick()
                                            Exit Sub
                                        End If
                                    Next
                                Next
                            End Sub
        Tm.Start()
    End Sub

    ''' <summary>
    ''' Types a value into a grid cell as a user does: the cell becomes current, its editing box
    ''' gets the text between a key going down and up, and the edit is committed.
    ''' </summary>
    Public Sub TypeInto(ByVal Grd As DataGridView, ByVal Row As Integer, ByVal Col As Integer, ByVal Text As String)
        Grd.CurrentCell = Grd.Rows(Row).Cells(Col)
        Grd.BeginEdit(True)
        Dim Box As Control = Grd.EditingControl
        Dim Flags As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic
        GetType(Control).GetMethod("OnKeyDown", Flags).Invoke(Box, {New KeyEventArgs(Keys.End)})
        Box.Text = Text
        GetType(Control).GetMethod("OnKeyUp", Flags).Invoke(Box, {New KeyEventArgs(Keys.End)})
        Grd.NotifyCurrentCellDirty(True)
        Grd.EndEdit()
    End Sub

    ''' <summary>
    ''' Presses a key in a box as a user does: the key goes down, the box's text becomes what the
    ''' key makes of it, and the key comes up.
    ''' </summary>
    Public Sub PressKey(ByVal Box As Control, ByVal Key As Keys, ByVal Text As String)
        Dim Flags As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic
        GetType(Control).GetMethod("OnKeyDown", Flags).Invoke(Box, {New KeyEventArgs(Key)})
        Box.Text = Text
        GetType(Control).GetMethod("OnKeyUp", Flags).Invoke(Box, {New KeyEventArgs(Key)})
    End Sub

    ''' <summary>
    ''' Clicks a grid cell as a user does: the cell becomes current and the grid's CellClick runs.
    ''' </summary>
    Public Sub ClickCell(ByVal Grd As DataGridView, ByVal Row As Integer, ByVal Col As Integer)
        Grd.CurrentCell = Grd.Rows(Row).Cells(Col)
        GetType(DataGridView).GetMethod("OnCellClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Grd, {New DataGridViewCellEventArgs(Col, Row)})
    End Sub

    ''' <summary>
    ''' Picks the rows IDs, one in each of the next selection lists (frmSelec) that the program
    ''' opens.
    ''' </summary>
    Public Sub PickInSelec(ByVal ParamArray IDs() As String)
        Dim Picked As Integer, Showing As Form = Nothing
        Dim Tm As New Timer With {.Interval = 50}
        AddHandler Tm.Tick, Sub()
                                ' A form may be shown again for the next choice once it has closed.
                                If Showing IsNot Nothing AndAlso Not Showing.Visible Then Showing = Nothing
                                For Each F As Form In Application.OpenForms
                                    If Not TypeOf F Is frmSelec OrElse Not F.Visible OrElse F Is Showing Then Continue For
                                    Showing = F
                                    Picked += 1
                                    If Picked = IDs.Length Then Tm.Stop() : Tm.Dispose()
                                    For Each Item As ListViewItem In CType(F, frmSelec).lvwTag0.Items
                                        Item.Selected = (Trim(Item.Text) = IDs(Picked - 1))
                                    Next
                                    CType(F, frmSelec).TakeItem()
                                    Exit Sub
                                Next
                            End Sub
        Tm.Start()
    End Sub

    ''' <summary>
    ''' Keeps a copy of a database of the application's DATA folder; the returned action puts it
    ''' back.
    ''' </summary>
    Public Function KeepDataFile(ByVal Name As String) As Action
        Dim TheFile As String = Path.Combine(TestApp.AppDir.TrimEnd("\"c), "DATA", Name)
        Dim Copy As String = TheFile & ".kept"
        File.Copy(TheFile, Copy, True)
        Return Sub()
                   CloseStraps() : CloseFCH()
                   File.Copy(Copy, TheFile, True) : File.Delete(Copy)
               End Sub
    End Function

    ''' <summary>
    ''' Solver > Reconcile as a user runs it: the solver window with the heat balance on or off, Run, and every other
    ''' window it opens closed. Returns the texts of the message boxes shown.
    ''' </summary>
    Public Function SolveFromMenu(ByVal Heat As Boolean) As String
        Using D As New DialogAnswerer
            D.OnForm = Sub(F As Form)
                           If TypeOf F Is frmSolver Then
                               DirectCast(F, frmSolver).chkHeat.Checked = Heat
                               DirectCast(F, frmSolver).cmdOK.PerformClick()
                           Else
                               F.Close()
                           End If
                       End Sub
            MainWindow().SetAllMenus()
            MainWindow().mnuSolver0.PerformClick()
            Return String.Join(vbLf, D.Texts)
        End Using
    End Function

End Module
