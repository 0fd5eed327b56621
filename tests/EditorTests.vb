Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' The task editors as the main window opens them (Accessories, ItemParams, Program >
''' Administration): what OK keeps, what Cancel drops, and the rules that refuse an edit.
''' </summary>
Public Class EditorTests

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so every test starts from a freshly
    ''' copied and loaded example task, not from what an earlier test changed.
    ''' </summary>
    Public Sub New()
        EditorTask.LoadExample()
    End Sub

    ' ------------------------------------------------------------------ components, reactions

    <Fact>
    Public Sub ComponentAddedInTheComponentsEditor()
        ' OnDialog only arms a timer, so it has to come before the call that opens frmComp
        ' modally. Here that call is DefCompounds, further down, which returns only once the
        ' dialog is closed.
        OnDialog(Of frmComp)(Sub(F)
                                 F.cmdAdd.PerformClick()
                                 ' The example's two components fill grid rows 0 and 1, so the row
                                 ' cmdAdd appends is row 2. Column 0 takes the ID and column 1 the
                                 ' description.
                                 TypeInto(F.grdComp, 2, 0, "MEOH")
                                 TypeInto(F.grdComp, 2, 1, "Methanol")
                                 F.cmdOK.PerformClick()
                             End Sub)
        Assert.True(DefCompounds())
        ' Grid rows count from 0 but the task's arrays here count from 1: grid row 2 is read back
        ' at index 3, and the count is the example's 2 plus the added one.
        Assert.Equal(3, BDT.C.n)
        Assert.Equal("MEOH", BDT.C.ID(3))
        Assert.Equal("Methanol", BDT.C.Desc(3))
    End Sub

    <Fact>
    Public Sub ComponentAddedInTheComponentsEditorAndTheTaskReconciled()
        ' The new component's concentrations take the stream editor's default (f, 0, 0) in every
        ' stream, so Solver > Reconcile accepts the task.
        OnDialog(Of frmComp)(Sub(F)
                                 F.cmdAdd.PerformClick()
                                 TypeInto(F.grdComp, 2, 0, "MEOH")
                                 F.cmdOK.PerformClick()
                             End Sub)
        Assert.True(DefCompounds())
        ' The joined message-box texts serve as the assertion's message, so a refused solve
        ' reports what the program said instead of a bare False.
        Dim Boxes As String = SolveFromMenu(False)
        Assert.True(BDT_Solv.Solved, Boxes)
        ' The index order follows the stream tests, where (3, 1) is read for S3. So (1, 3) is the
        ' new third component's entry in the first stream, which must have taken type f.
        Assert.Equal(ValTP.f, BDT.C.Tp(1, 3))
    End Sub

    <Fact>
    Public Sub ComponentWithATakenIDRefused()
        Dim StillOpen As Boolean
        OnDialog(Of frmComp)(Sub(F)
                                 F.cmdAdd.PerformClick()
                                 TypeInto(F.grdComp, 2, 0, "H2O")
                                 ' AnswerMessage must be armed before the click that shows the
                                 ' box. The refusal's message box is modal, so PerformClick does
                                 ' not return until the timer presses OK.
                                 AnswerMessage(DialogResult.OK)
                                 F.cmdOK.PerformClick()
                                 ' This is read after the refused OK returns. The form must still
                                 ' be showing and its DialogResult must not be OK; otherwise the
                                 ' edit was accepted.
                                 StillOpen = F.Visible AndAlso F.DialogResult <> DialogResult.OK
                                 ' Cancel on an edited form asks whether to discard the changes.
                                 ' Yes lets it close, which ends the modal call inside
                                 ' DefCompounds so the test can go on.
                                 AnswerMessage(DialogResult.Yes)
                                 F.cmdCancel.PerformClick()
                             End Sub)
        ' DefCompounds yields False here because the dialog was left by Cancel, while the OK tests
        ' expect True.
        Assert.False(DefCompounds())
        Assert.True(StillOpen)
        Assert.Equal(2, BDT.C.n)
    End Sub

    ' Composition to Excel with one component, linked to the database as methane: the sheet
    ' lists its elements, carbon and hydrogen.
    <Fact>
    Public Sub CompositionOfTheOnlyComponentWrittenToExcel()
        ' The workbook lands in PathTo.UserPrint, or in PathTo.User when that is empty. An old
        ' PRINT.XLSX is removed so the assertions can only pass on this run's output.
        Dim Book As String = Path.Combine(If(PathTo.UserPrint = "", PathTo.User, PathTo.UserPrint), "PRINT.XLSX")
        If File.Exists(Book) Then File.Delete(Book)
        OnDialog(Of frmComp)(Sub(F)
                                 ' Clicking row 1 makes the second component current, so cmdDelete
                                 ' removes it and leaves one component in row 0.
                                 ClickCell(F.grdComp, 1, 0)
                                 F.cmdDelete.PerformClick()
                                 ' Clicking column 2 of row 0 opens a list, and the PickInSelec
                                 ' armed just before it answers that list, linking the remaining
                                 ' component to Methane.
                                 PickInSelec("Methane") : ClickCell(F.grdComp, 0, 2)
                                 F.cmdExcel2.PerformClick()
                                 F.cmdOK.PerformClick()
                             End Sub)
        Assert.True(DefCompounds())
        Using P As New OfficeOpenXml.ExcelPackage(New FileInfo(Book))
            Dim Ws = P.Workbook.Worksheets(1)
            ' Ws.Dimension.Address spans the sheet's used range, so every written cell's text goes
            ' into the list that is searched for the element symbols.
            Dim Cells = Ws.Cells(Ws.Dimension.Address).Select(Function(C) C.Text).ToList()
            Assert.Contains("C", Cells) : Assert.Contains("H", Cells)
        End Using
    End Sub

    <Fact>
    Public Sub ReactionDefinedInTheReactionsEditor()
        OnDialog(Of frmReac)(Sub(F)
                                 F.cmdAdd.PerformClick()
                                 ' Rows 0 and 1 of grdReac2 stand for the two components, and
                                 ' column 1 takes the value. -10 and 10 sum to zero, which the
                                 ' next test's -10 and 5 do not.
                                 TypeInto(F.grdReac2, 0, 1, "-10")
                                 TypeInto(F.grdReac2, 1, 1, "10")
                                 F.cmdOK.PerformClick()
                             End Sub)
        Assert.True(DefReactions())
        Assert.Equal(1, BDT.Reac.n)
        ' The ID is not typed: the editor names the first reaction R1 itself. The typed rows come
        ' back as SC(1, 1) and SC(1, 2).
        Assert.Equal("R1", BDT.Reac.ID(1))
        Assert.Equal(-10.0, BDT.Reac.SC(1, 1))
        Assert.Equal(10.0, BDT.Reac.SC(1, 2))
    End Sub

    <Fact>
    Public Sub UnbalancedReactionRefused()
        Dim StillOpen As Boolean
        OnDialog(Of frmReac)(Sub(F)
                                 F.cmdAdd.PerformClick()
                                 ' With 5 instead of 10 the sum is -5, not zero, so OK is refused
                                 ' with a message box and the count stays at 0 after Cancel.
                                 TypeInto(F.grdReac2, 0, 1, "-10")
                                 TypeInto(F.grdReac2, 1, 1, "5")
                                 AnswerMessage(DialogResult.OK)
                                 F.cmdOK.PerformClick()
                                 StillOpen = F.Visible AndAlso F.DialogResult <> DialogResult.OK
                                 AnswerMessage(DialogResult.Yes)
                                 F.cmdCancel.PerformClick()
                             End Sub)
        Assert.False(DefReactions())
        Assert.True(StillOpen)
        Assert.Equal(0, BDT.Reac.n)
    End Sub

    <Fact>
    Public Sub TemperatureAddedInTheVariableList()
        OnDialog(Of frmList)(Sub(F)
                                 F.cmdAdd.PerformClick()
                                 ' Column 3 of grdVar takes the value. The ID T1 and the type f
                                 ' checked below are filled in by the editor itself.
                                 TypeInto(F.grdVar, 0, 3, "80")
                                 F.cmdOK.PerformClick()
                             End Sub)
        Assert.True(DefAuxiliaries("T"))
        Assert.Equal(1, BDT.T.n)
        Assert.Equal("T1", BDT.T.ID(1))
        Assert.Equal(ValTP.f, BDT.T.Tp(1))
        Assert.Equal(80.0, BDT.T.InV(1))
        ' A value with more than seven significant digits keeps them when the list is opened again and confirmed.
        OnDialog(Of frmList)(Sub(F)
                                 ' 80.1234567 carries nine significant digits. Any rounding the
                                 ' grid applies when it shows the stored value would be written
                                 ' back by a later OK and fail the exact equality below.
                                 TypeInto(F.grdVar, 0, 3, "80.1234567")
                                 F.cmdOK.PerformClick()
                             End Sub)
        Assert.True(DefAuxiliaries("T"))
        ' This third round changes nothing. Only what the grid displays from the stored value and
        ' reads back on OK decides whether the digits survive.
        OnDialog(Of frmList)(Sub(F) F.cmdOK.PerformClick())
        Assert.True(DefAuxiliaries("T"))
        Assert.Equal(80.1234567, BDT.T.InV(1))
    End Sub

    ' ------------------------------------------------------------------ nodes, streams, exchangers

    <Fact>
    Public Sub NodeEditKeptAfterOKAndDroppedAfterCancel()
        OnDialog(Of frmNode)(Sub(F)
                                 F.txtNodeDesc.Text = "Mixer edited"
                                 F.cmdOK.PerformClick()
                             End Sub)
        ' SelID and wMode are set before ItemParams opens the dialog. These tests use wMode 2 for
        ' nodes, 3 for streams and 4 for the exchanger.
        SEL.SelID = "N1" : WorkMode.wMode = 2
        MainWindow().ItemParams("N", 1)
        Assert.Equal("Mixer edited", BDT.Node.Desc(1))

        ' The second round reuses the same node. After Cancel and Yes the description must still
        ' be the one the first OK kept, which checks both halves at once.
        OnDialog(Of frmNode)(Sub(F)
                                 F.txtNodeDesc.Text = "Mixer cancelled"
                                 AnswerMessage(DialogResult.Yes)
                                 F.cmdCancel.PerformClick()
                             End Sub)
        MainWindow().ItemParams("N", 1)
        Assert.Equal("Mixer edited", BDT.Node.Desc(1))
    End Sub

    <Fact>
    Public Sub NodeRenamedToAnotherNodesIDRefused()
        Dim StillOpen As Boolean
        OnDialog(Of frmNode)(Sub(F)
                                 ' N2 is another node of the example, so OK must be refused, and
                                 ' the ID stays N1 after the Cancel.
                                 F.txtNodeID.Text = "N2"
                                 AnswerMessage(DialogResult.OK)
                                 F.cmdOK.PerformClick()
                                 StillOpen = F.Visible AndAlso F.DialogResult <> DialogResult.OK
                                 AnswerMessage(DialogResult.Yes)
                                 F.cmdCancel.PerformClick()
                             End Sub)
        SEL.SelID = "N1" : WorkMode.wMode = 2
        MainWindow().ItemParams("N", 1)
        Assert.True(StillOpen)
        Assert.Equal("N1", BDT.Node.ID(1))
    End Sub

    <Fact>
    Public Sub StreamEditKeptAfterOK()
        OnDialog(Of frmStrm)(Sub(F)
                                 ' Column 3 is the edited value in both grids. The concentrations
                                 ' 60 and 40 add up to 100 and come back as InV(3, 1) and InV(3,
                                 ' 2) for S3.
                                 TypeInto(F.grdRate, 0, 3, "17")
                                 TypeInto(F.grdConc, 0, 3, "60")
                                 TypeInto(F.grdConc, 1, 3, "40")
                                 F.cmdOK.PerformClick()
                             End Sub)
        SEL.SelID = "S3" : WorkMode.wMode = 3
        MainWindow().ItemParams("S", 3)
        Assert.Equal(17.0, BDT.Strm.InV(3))
        Assert.Equal(60.0, BDT.C.InV(3, 1))
        Assert.Equal(40.0, BDT.C.InV(3, 2))
    End Sub

    <Fact>
    Public Sub StreamEditDroppedAfterCancel()
        ' The value is taken before the dialog opens, so the assertion compares with the loaded
        ' value, whatever it is, rather than with a fixed number.
        Dim Before As Double = BDT.Strm.InV(3)
        OnDialog(Of frmStrm)(Sub(F)
                                 TypeInto(F.grdRate, 0, 3, "17")
                                 AnswerMessage(DialogResult.Yes)
                                 F.cmdCancel.PerformClick()
                             End Sub)
        SEL.SelID = "S3" : WorkMode.wMode = 3
        MainWindow().ItemParams("S", 3)
        Assert.Equal(Before, BDT.Strm.InV(3))
    End Sub

    <Fact>
    Public Sub StreamWithUnknownConcentrationsAndNoEstimateRefused()
        ' S3's concentrations are unknown (N) and have no estimates (0), as in a task saved so; only
        ' its flow is typed, so the concentration grid has no current cell: the solver needs an estimate.
        Dim TaskFile As String = WRK.Path.Replace("\", "/") & "EXAMPLE.BDT"
        ' Both Replace calls zero the number that follows "N" where it reads 55 or 45. The file is
        ' written back before Task_Load reloads it, so the editor sees unknowns without estimates.
        File.WriteAllText(TaskFile, File.ReadAllText(TaskFile).Replace("""N"",55,0,", """N"",0,0,").Replace("""N"",45,0,", """N"",0,0,"))
        Assert.True(Task_Load())
        Dim StillOpen As Boolean
        OnDialog(Of frmStrm)(Sub(F)
                                 TypeInto(F.grdRate, 0, 3, "17")
                                 AnswerMessage(DialogResult.OK)
                                 F.cmdOK.PerformClick()
                                 StillOpen = F.Visible AndAlso F.DialogResult <> DialogResult.OK
                                 AnswerMessage(DialogResult.Yes)
                                 F.cmdCancel.PerformClick()
                             End Sub)
        SEL.SelID = "S3" : WorkMode.wMode = 3
        MainWindow().ItemParams("S", 3)
        Assert.True(StillOpen)
        ' After the refused OK and the Cancel, S3's first entry still holds the zero written into
        ' the file, so nothing from the dialog was kept.
        Assert.Equal(0.0, BDT.C.InV(3, 1))
    End Sub

    <Fact>
    Public Sub TaskCheckRightAfterTheStartReportsNoErrors()
        ' System > Task check before any solve has given the log its file.
        Using D As New DialogAnswerer
            MainWindow().SetAllMenus()
            MainWindow().mnuSystem7.PerformClick()
            ' Exactly one box is expected: the task caption, a colon and message 774. Any further
            ' warning or error box would fail the array comparison.
            Assert.Equal({GetTaskCapt(False, True) & ": " & Msg(774, -1)}, D.Texts)
        End Using
    End Sub

    <Fact>
    Public Sub ExchangerEditKeptAfterOKOnceItsStreamsHaveModels()
        ' Without a heat function and a temperature at each end, OK is refused.
        Dim Refused As Boolean
        ' wMode 4 is set before the dialog is opened through ItemParams further down, as with the
        ' other item kinds.
        WorkMode.wMode = 4
        OnDialog(Of frmExch)(Sub(F)
                                 F.txtArea.Text = "30"
                                 AnswerMessage(DialogResult.OK)
                                 F.cmdOK.PerformClick()
                                 Refused = F.Visible AndAlso F.DialogResult <> DialogResult.OK
                                 AnswerMessage(DialogResult.Yes)
                                 F.cmdCancel.PerformClick()
                             End Sub)
        SEL.SelID = "E1"
        MainWindow().ItemParams("E", 1)
        Assert.True(Refused)
        ' The example's area of 25 survives the refused 30, which is checked once the dialog has
        ' been cancelled and closed.
        Assert.Equal(25.0, BDT.Exch.Area(1))

        ' Brine (the built-in function -10) and the temperatures T1 and T2 at both ends.
        BDT.T.n = 2 : UpdateArrays()
        BDT.T.ID(1) = "T1" : BDT.T.Tp(1) = ValTP.f : BDT.T.InV(1) = 80
        BDT.T.ID(2) = "T2" : BDT.T.Tp(2) = ValTP.f : BDT.T.InV(2) = 40
        ' Index 0 holds -10 for all four arrays. Index 1 points at T1 or T2, in the pattern 1, 2,
        ' 2, 1.
        BDT.Exch.HI(1, 0) = -10 : BDT.Exch.HO(1, 0) = -10 : BDT.Exch.CI(1, 0) = -10 : BDT.Exch.CO(1, 0) = -10
        BDT.Exch.HI(1, 1) = 1 : BDT.Exch.HO(1, 1) = 2 : BDT.Exch.CI(1, 1) = 2 : BDT.Exch.CO(1, 1) = 1
        OnDialog(Of frmExch)(Sub(F)
                                 F.txtArea.Text = "30"
                                 ' With those values set, the same 30 now passes OK and is kept.
                                 F.cmdOK.PerformClick()
                             End Sub)
        MainWindow().ItemParams("E", 1)
        Assert.Equal(30.0, BDT.Exch.Area(1))
    End Sub

    <Fact>
    Public Sub NodeDescriptionEditedInTheIDTable()
        OnDialog(Of frmEdit)(Sub(F)
                                 TypeInto(F.grdEdit, 0, 1, "Mixer edited")
                                 F.cmdOK.PerformClick()
                             End Sub)
        ' Nodes_Click(16) opens the ID table. Row 0 column 1 of grdEdit is the first node's
        ' description, read back as Node.Desc(1).
        MainWindow().Nodes_Click(16)
        Assert.Equal("Mixer edited", BDT.Node.Desc(1))
    End Sub

    ' The window closed after an edit, and No to "Discard the changes?": the table stays open, and
    ' OK then keeps the edit.
    <Fact>
    Public Sub NodeDescriptionKeptWhenItsDiscardIsDeclined()
        Dim StillOpen As Boolean
        OnDialog(Of frmEdit)(Sub(F)
                                 TypeInto(F.grdEdit, 0, 1, "Mixer edited")
                                 ' The No is armed before F.Close, whose close request asks
                                 ' whether to discard. F.Visible is read only after Close returns;
                                 ' then OK keeps the edit and ends the dialog.
                                 AnswerMessage(DialogResult.No)
                                 F.Close()
                                 StillOpen = F.Visible
                                 F.cmdOK.PerformClick()
                             End Sub)
        MainWindow().Nodes_Click(16)
        Assert.True(StillOpen)
        Assert.Equal("Mixer edited", BDT.Node.Desc(1))
    End Sub

    <Fact>
    Public Sub HeatNodeGetsAModelAndTemperatureForEachStream()
        ' A single temperature T1 is made first, because each stream row below is pointed at it.
        BDT.T.n = 1 : UpdateArrays()
        BDT.T.ID(1) = "T1" : BDT.T.Tp(1) = ValTP.f : BDT.T.InV(1) = 50
        OnDialog(Of frmNodeH)(Sub(F)
                                  ' Each PickInSelec arms its own timer before the click that
                                  ' opens a list. N1 goes to cmdAdd; then each row gets BRINE(T)
                                  ' through column 1 and T1 through column 2.
                                  PickInSelec("N1")
                                  F.cmdAdd.PerformClick()
                                  For r As Integer = 0 To F.Grid2.Rows.Count - 1
                                      PickInSelec("BRINE(T)") : ClickCell(F.Grid2, r, 1)
                                      PickInSelec("T1") : ClickCell(F.Grid2, r, 2)
                                  Next
                                  F.cmdOK.PerformClick()
                              End Sub)
        MainWindow().Nodes_Click(6)
        Assert.Equal(1, BDT.HNode.n)
        Assert.Equal(1, BDT.HNode.Node(1))
        For j As Integer = 1 To BDT.Node.nInS(1)
            ' For each incoming stream of node 1 the pair must be -10 and 1: the BRINE(T) pick and
            ' T1's index.
            Assert.Equal({-10, 1}, {BDT.HNode.Func(1, j, 0), BDT.HNode.Func(1, j, 1)})
        Next
    End Sub

    <Fact>
    Public Sub ReactionAssignedToAReactorNode()
        BDT.Reac.n = 1 : UpdateArrays()
        BDT.Reac.ID(1) = "R1" : BDT.Reac.SC(1, 1) = -1 : BDT.Reac.SC(1, 2) = 1
        OnDialog(Of frmNodeR)(Sub(F)
                                  ' One call serves two lists in turn: the first frmSelec shown
                                  ' gets N2 and the next gets R1. The timer stops after the
                                  ' second, because Picked then equals the number of IDs.
                                  PickInSelec("N2", "R1")
                                  F.cmdAdd.PerformClick()
                                  F.cmdAdd2.PerformClick()
                                  F.cmdOK.PerformClick()
                              End Sub)
        MainWindow().Nodes_Click(7)
        Assert.Equal(1, BDT.RNode.n)
        ' The expected values are node 2, one reaction on it, and that reaction being the first,
        ' R1.
        Assert.Equal({2, 1, 1}, {BDT.RNode.Node(1), BDT.RNode.NR(1), BDT.RNode.Reac(1, 1)})
    End Sub

    <Fact>
    Public Sub HeatFunctionAdded()
        OnDialog(Of frmFunc)(Sub(F)
                                 F.cmdAdd.PerformClick()
                                 ' Row 0 column 1 of grdFunc2 holds the first coefficient of the
                                 ' new function, which the editor names F1.
                                 TypeInto(F.grdFunc2, 0, 1, "4.18")
                                 F.cmdOK.PerformClick()
                             End Sub)
        Assert.True(DefFunctions())
        Assert.Equal(1, BDT.F.n)
        Assert.Equal("F1", BDT.F.ID(1))
        Assert.Equal(4.18, BDT.F.Coef(1, 1))
    End Sub

    <Fact>
    Public Sub HeatFunctionDeletedFromItsDescriptionCell()
        ' Delete takes the function of the selected cell's row, whichever column the cell is in.
        Dim Left As New List(Of String)
        Using D As New DialogAnswerer
            OnDialog(Of frmFunc)(Sub(F)
                                     ' Two functions, F1 and F2, are added. Typing into row 1
                                     ' column 1 leaves the current cell in F2's description
                                     ' column, so Delete must find the function from the row, not
                                     ' from column 0.
                                     F.cmdAdd.PerformClick()
                                     F.cmdAdd.PerformClick()
                                     TypeInto(F.grdFunc, 1, 1, "Water")
                                     F.cmdDelete.PerformClick()
                                     ' The remaining IDs are read from column 0 while the form is
                                     ' still open, before Cancel closes it.
                                     For Each R As DataGridViewRow In F.grdFunc.Rows
                                         Left.Add(CStr(R.Cells(0).Value))
                                     Next
                                     F.cmdCancel.PerformClick()
                                 End Sub)
            ' The return value is not checked. The DialogAnswerer around the call deals with any
            ' message box the Cancel brings up.
            DefFunctions()
        End Using
        Assert.Equal({"F1"}, Left)
    End Sub

    ' ------------------------------------------------------------------ user equations, tables

    <Fact>
    Public Sub UserEquationWrittenCheckedAndKept()
        Dim Result As String = ""
        OnDialog(Of frmUDE)(Sub(F)
                                F.cmdAdd.PerformClick()
                                F.txtDesc.Text = "Mixer balance"
                                ' Stream IDs in the code are stored as indices, so [S<S1>] becomes
                                ' [S<1>]. The check computes S1 + S2 - S3 from the streams'
                                ' current values.
                                F.txtCode.Text = "[S<S1>]+[S<S2>]-[S<S3>]"
                                F.cmdCheck.PerformClick()
                                ' lblRHS2 is read before OK closes the form. It holds "= "
                                ' followed by the result.
                                Result = F.lblRHS2.Text
                                F.cmdOK.PerformClick()
                            End Sub)
        MainWindow().AccessoriesUE_Click(1)
        Assert.Equal(1, BDT.UDE.n)
        Assert.Equal("UE1", BDT.UDE.ID(1))
        Assert.Equal("[S<1>]+[S<2>]-[S<3>]", BDT.UDE.Body(1))
        Assert.Equal(1, BDT.UDE.Used(1))
        ' The expected text is built with Trim(Str(...)), so both sides share Str's number format.
        Assert.Equal("= " & Trim(Str(BDT.Strm.InV(1) + BDT.Strm.InV(2) - BDT.Strm.InV(3))), Result)
    End Sub

    <Fact>
    Public Sub UserEquationWithTheLogarithmOfADigitChecked()
        Dim Result As String = ""
        Using Boxes As New DialogAnswerer
            OnDialog(Of frmUDE)(Sub(F)
                                    F.cmdAdd.PerformClick()
                                    ' LN takes a plain digit here. Mid(Result, 3) drops the "= "
                                    ' prefix, and the value is compared with S1 times ln 2 to 9
                                    ' decimal places.
                                    F.txtCode.Text = "[S<S1>]*LN(2)"
                                    F.cmdCheck.PerformClick()
                                    Result = F.lblRHS2.Text
                                    F.cmdCancel.PerformClick()
                                End Sub)
            MainWindow().AccessoriesUE_Click(1)
        End Using
        Assert.Equal(BDT.Strm.InV(1) * Math.Log(2), Val(Mid(Result, 3)), 9)
    End Sub

    <Fact>
    Public Sub UserEquationWithUnknownVariableOrTakenNameRefusedAndAllDroppedAfterCancel()
        Dim Refused(1) As Boolean
        OnDialog(Of frmUDE)(Sub(F)
                                F.cmdAdd.PerformClick()
                                ' S9 is not one of the example's six streams, so the first OK is
                                ' refused.
                                F.txtCode.Text = "[S<S1>]-[S<S9>]"
                                AnswerMessage(DialogResult.OK)
                                F.cmdOK.PerformClick()
                                Refused(0) = F.Visible AndAlso F.DialogResult <> DialogResult.OK
                                ' Once this is fixed, the first equation is valid. The second one
                                ' added is then named UE1, the name the editor gives the first,
                                ' which causes the second refusal.
                                F.txtCode.Text = "[S<S1>]-[S<S3>]"
                                F.cmdAdd.PerformClick()
                                F.txtName.Text = "UE1"
                                F.txtCode.Text = "[S<S2>]"
                                AnswerMessage(DialogResult.OK)
                                F.cmdOK.PerformClick()
                                Refused(1) = F.Visible AndAlso F.DialogResult <> DialogResult.OK
                                AnswerMessage(DialogResult.Yes)
                                ' Yes to the discard question drops both equations, so the count
                                ' asserted below is 0.
                                F.cmdCancel.PerformClick()
                            End Sub)
        MainWindow().AccessoriesUE_Click(1)
        Assert.Equal({True, True}, Refused)
        Assert.Equal(0, BDT.UDE.n)
    End Sub

    <Fact>
    Public Sub ExchangerHeatTransferEquationBuilt()
        BDT.T.n = 2 : UpdateArrays()
        BDT.T.ID(1) = "T1" : BDT.T.Tp(1) = ValTP.f : BDT.T.InV(1) = 80
        BDT.T.ID(2) = "T2" : BDT.T.Tp(2) = ValTP.f : BDT.T.InV(2) = 40
        BDT.Exch.HI(1, 1) = 1 : BDT.Exch.HO(1, 1) = 2 : BDT.Exch.CI(1, 1) = 2 : BDT.Exch.CO(1, 1) = 1
        OnDialog(Of frmUDE)(Sub(F)
                                ' Both helpers are armed inside the equation dialog before cmdHTC.
                                ' The E1 pick answers the selection list, and frmHTC3 is confirmed
                                ' with OK; each timer waits for its own form type.
                                PickInSelec("E1")
                                OnDialog(Of frmHTC3)(Sub(H) H.cmdOK.PerformClick())
                                F.cmdHTC.PerformClick()
                                F.cmdOK.PerformClick()
                            End Sub)
        MainWindow().AccessoriesUE_Click(1)
        Assert.Equal(1, BDT.UDE.n)
        Assert.Equal("HTC_E1", BDT.UDE.ID(1))
        ' 25 is the exchanger's area, checked in the exchanger test. LMTD<1:2:2:1> repeats the
        ' indices written above into HI, HO, CI and CO, in that order.
        Assert.Equal("[HTC<1>]-[Q<1>]/(25*[LMTD<1:2:2:1>])", BDT.UDE.Body(1))
    End Sub

    ''' <summary>
    ''' The equation written for E1 holds on the reconciled example (E1 without shell passes: pass factor 1), its heat
    ''' transfer coefficient unit KJ/S/M^2/K (Options > Units) and solved again, as the reconciled-values button computes
    ''' it: [Q<E1>] comes in the basic unit, as [HTC<E1>] and a heat-flux stream do.
    ''' </summary>
    <Fact>
    Public Sub ExchangerHeatTransferEquationHoldsOnTheSolvedTask()
        ' The example is solved first and then solved again with the coefficient in KJ, so the
        ' equation built for E1 is evaluated on that second result.
        HistoryTests.SolveExampleWithItsExchanger(0)
        ' Export tags is the Professional edition's: a planner (rank 7) behind the licence check.
        TSK.AppVersion = 3 : USR.ID = "PLANNER" : RGT.UserRank = 7
        HtcUnitTests.SolveAgainInKJ()
        Dim Result As String = ""
        OnDialog(Of frmUDE)(Sub(F)
                                PickInSelec("E1")
                                OnDialog(Of frmHTC3)(Sub(H) H.cmdOK.PerformClick())
                                F.cmdHTC.PerformClick()
                                AnswerMessage(DialogResult.OK)
                                ' The box cmdCalcC shows is answered OK by the timer armed just
                                ' before. lblRHS2 then holds the residual, whose absolute value
                                ' must be below 0.001.
                                F.cmdCalcC.PerformClick()
                                Result = F.lblRHS2.Text
                                F.cmdOK.PerformClick()
                            End Sub)
        MainWindow().AccessoriesUE_Click(1)
        Assert.True(Math.Abs(Val(Mid(Result, 3))) < 0.001, Result)
        ' E1's export tags show its coefficient in the task's unit.
        OnDialog(Of frmExp)(Sub(X)
                                ' The export-tags window's HTC tab is selected by its key. Row 0
                                ' column 2 of its grid is expected to read 0.919 to three places.
                                X.tabImp.SelectedIndex = X.tabImp.TabPages.IndexOfKey("HTC")
                                Result = CStr(X.grdImp.Rows(0).Cells(2).Value)
                                X.cmdCancel.PerformClick()
                            End Sub)
        ' The window opens from a right click on the drawing at 440, 200 followed by the
        ' mnuExchangers8 item, after its OnDialog has been armed.
        ImportTests.RightClickItem(MainWindow(), 440, 200, "mnuExchangers8")
        Assert.Equal(0.919, Val(Result), 3)
    End Sub

    <Fact>
    Public Sub StrappingTableFilledAndReadByAnEquation()
        ' The table is written into STRAPS.ACCDB in the application's DATA folder. The kept copy
        ' is put back in Finally, even when an assertion fails.
        Dim PutBack As Action = KeepDataFile("STRAPS.ACCDB")
        Try
            BDT.A.n = 1 : UpdateArrays()
            ' L1 = 1.5 lies between the two points typed into the table below.
            BDT.A.ID(1) = "L1" : BDT.A.Tp(1) = ValTP.f : BDT.A.InV(1) = 1.5
            Dim Result As String = ""
            OnDialog(Of frmUDE)(Sub(F)
                                    F.cmdAdd.PerformClick()
                                    OnDialog(Of frmStrap)(Sub(S)
                                                              S.Text10.Text = "TKT" : S.Text11.Text = "Test tank"
                                                              S.Text12.Text = "M" : S.Text13.Text = "M^3"
                                                              S.cmdNew.PerformClick()
                                                              S.Text19.Focus()
                                                              ' The points (1, 10) and (2, 20) lie on a straight
                                                              ' line that gives 10 + 0.5 × 10 = 15 at 1.5,
                                                              ' matching the "= 15" expected from the check.
                                                              S.Text19.Text = "1" : S.Text110.Text = "10" : S.cmdNew.PerformClick()
                                                              S.Text19.Text = "2" : S.Text110.Text = "20" : S.cmdNew.PerformClick()
                                                              S.cmdClose.PerformClick()
                                                          End Sub)
                                    ' One call answers two lists opened by cmdStrp: TKT for the
                                    ' table, then L1 for the variable.
                                    PickInSelec("TKT", "L1")
                                    F.cmdStrp.PerformClick()
                                    F.cmdCheck.PerformClick()
                                    Result = F.lblRHS2.Text
                                    F.cmdOK.PerformClick()
                                End Sub)
            MainWindow().AccessoriesUE_Click(1)
            ' The variable is stored by index, so L1 appears as 1 inside [@TKT<1>].
            Assert.Equal("[@TKT<1>]", BDT.UDE.Body(1))
            Assert.Equal("= 15", Result)
        Finally
            PutBack()
        End Try
    End Sub

    <Fact>
    Public Sub StrappingTablesEditorTakesAKeyWhileItsListIsEmpty()
        ' The strapping tables start empty: a key released in the list of tables, which then has
        ' no current cell, leaves the editor working.
        Dim Failure As Exception = Nothing
        ' The strapping editor is reached through Program > Administration, so the administrator's
        ' login and menus are set before its item is clicked.
        USR.ID = "ADMIN"
        MainWindow().SetMenuProgram()
        OnDialog(Of frmStrap)(Sub(S)
                                  Try
                                      ' The exception is caught inside the action so that cmdClose
                                      ' still runs and the modal call returns. It is asserted only
                                      ' after the dialog is gone.
                                      GetType(Control).GetMethod("OnKeyUp", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(S.Grid, {New KeyEventArgs(Keys.Down)})
                                  Catch ex As Exception
                                      Failure = ex
                                  End Try
                                  S.cmdClose.PerformClick()
                              End Sub)
        MainWindow().mnuProgramAdmin11.PerformClick()
        Assert.Null(Failure)
    End Sub

    ' ------------------------------------------------------------------ chemical database

    <Fact>
    Public Sub CompoundAddedToTheChemicalDatabase()
        ' Program > Administration is the administrator's (a licensed login): the test begins
        ' behind that check.
        Dim PutBack As Action = KeepDataFile("RFCH.ACCDB")
        Try
            ' Rows(0) and Rows(1) are the grid's row counts before and after cmdNew; exactly one
            ' more row is expected.
            Dim Rows(1) As Integer, Element(1) As String
            USR.ID = "ADMIN"
            MainWindow().SetMenuProgram()
            OnDialog(Of frmFchC)(Sub(F)
                                     Rows(0) = F.Grid.Rows.Count
                                     ' Text10 is left empty while the name and CAS number are
                                     ' typed. GetCompCAS later reads the CAS back from the
                                     ' database by name.
                                     F.Text10.Text = "" : F.Text11.Text = "Acetone" : F.Text12.Text = "67-64-1"
                                     F.Combo14.SelectedIndex = 0
                                     F.cmdNew.PerformClick()
                                     Rows(1) = F.Grid.Rows.Count
                                     ' The element box takes its name from the element list only: Delete
                                     ' there leaves the name as it was.
                                     PickInSelec("C")
                                     F.Command17.PerformClick()
                                     Element(0) = F.Text17.Text
                                     F.Text17.Focus()
                                     ' PressKey sets the text to empty between key down and key
                                     ' up, as a Delete would. Equal texts before and after mean
                                     ' the box ends up with its name again.
                                     PressKey(F.Text17, Keys.Delete, "")
                                     Element(1) = F.Text17.Text
                                     F.cmdClose.PerformClick()
                                 End Sub)
            MainWindow().mnuProgramAdmin5.PerformClick()
            Assert.Equal(Rows(0) + 1, Rows(1))
            Assert.Equal("67-64-1", GetCompCAS("Acetone"))
            Assert.NotEqual("", Element(0))
            Assert.Equal(Element(0), Element(1))
        Finally
            PutBack()
        End Try
    End Sub

    <Fact>
    Public Sub CompoundWithoutElementsShowsNoCriticalDataOfTheOneBefore()
        ' A new compound has no elements yet: picked after Methane, its critical-property page
        ' is empty, not Methane's.
        Dim PutBack As Action = KeepDataFile("RFCH.ACCDB")
        Try
            Dim Tc(1) As String
            USR.ID = "ADMIN"
            MainWindow().SetMenuProgram()
            OnDialog(Of frmFchC)(Sub(F)
                                     F.Text10.Text = "" : F.Text11.Text = "Acetone" : F.Text12.Text = "67-64-1"
                                     F.Combo14.SelectedIndex = 0
                                     F.cmdNew.PerformClick()
                                     ' Row finds a grid row by the name in column 1. First throws
                                     ' when no row has the name, so both compounds must be listed.
                                     Dim Row = Function(Name As String) F.Grid.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells(1).Value) = Name).Index
                                     ' Methane is clicked first so that its critical data fill
                                     ' Text30. The new compound, clicked next, must leave the box
                                     ' empty rather than keep Methane's value.
                                     ClickCell(F.Grid, Row("Methane"), 1)
                                     Tc(0) = F.Text30.Text
                                     ClickCell(F.Grid, Row("Acetone"), 1)
                                     Tc(1) = F.Text30.Text
                                     F.cmdClose.PerformClick()
                                 End Sub)
            MainWindow().mnuProgramAdmin5.PerformClick()
            Assert.NotEqual("", Tc(0))
            Assert.Equal("", Tc(1))
        Finally
            PutBack()
        End Try
    End Sub

    <Fact>
    Public Sub KinematicViscosityBoxTakesNoLetter()
        ' The kinematic viscosity at 100 F (Text62) takes a number only, as the other property boxes.
        Dim Typed As New KeyPressEventArgs("a"c)
        USR.ID = "ADMIN"
        MainWindow().SetMenuProgram()
        OnDialog(Of frmFchC)(Sub(F)
                                 GetType(Control).GetMethod("OnKeyPress", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(F.Text62, {Typed})
                                 F.cmdClose.PerformClick()
                             End Sub)
        MainWindow().mnuProgramAdmin5.PerformClick()
        Assert.Equal(Chr(0), Typed.KeyChar)
    End Sub

    <Fact>
    Public Sub MixtureComponentKeepsItsNameOnDelete()
        ' The mixture editor's component box takes its name from the component list only.
        Dim Name(1) As String
        USR.ID = "ADMIN"
        MainWindow().SetMenuProgram()
        OnDialog(Of frmFchM)(Sub(F)
                                 ' Water is picked from the list Command17 opens, and the Delete
                                 ' keypress must leave the box showing Water.
                                 PickInSelec("Water")
                                 F.Command17.PerformClick()
                                 Name(0) = F.Text17.Text
                                 F.Text17.Focus()
                                 PressKey(F.Text17, Keys.Delete, "")
                                 Name(1) = F.Text17.Text
                                 F.cmdClose.PerformClick()
                             End Sub)
        MainWindow().mnuProgramAdmin6.PerformClick()
        Assert.Equal("Water", Name(0))
        Assert.Equal(Name(0), Name(1))
    End Sub

    ' ------------------------------------------------------------------ export targets

    ''' <summary>
    ''' Program > Administration > Targets: targets on the Access source ACC1 and the Excel source
    ''' XLS1 added, then ACC1's deleted: XLS1's target still shows the Excel type.
    ''' </summary>
    <Fact>
    Public Sub TargetDeletedInTheTargetsEditorLeavesTheOthersTheirType()
        ' ImportData.Start and Finish bracket the test in Try/Finally, so Finish runs even when an
        ' assertion fails.
        ImportData.Start()
        Try
            Dim Db As String = Path.Combine(WorkDir, "PLANT.ACCDB"), Book As String = Path.Combine(WorkDir, "PLANT.XLSX")
            ' An Access database and a workbook are made and defined as the sources ACC1 and XLS1.
            ' The objects DefineSource returns are closed at once.
            MakeNarrowDb(Db) : MakeNarrowWorkbook(Book)
            DefineSource("MDB", "ACC1", Db, Boxes:=NarrowBoxes()).Close()
            DefineSource("XLS", "XLS1", Book, Boxes:=NarrowBoxes()).Close()
            Dim Shown(2) As String
            USR.ID = "ADMIN"
            MainWindow().SetMenuProgram()
            OnDialog(Of frmTrg)(Sub(F)
                                    For Each ID As String In {"ACC1", "XLS1"}
                                        ' Each source is selected by its text in lstSources, and
                                        ' cmdPlus adds a target for it, in the order ACC1, XLS1.
                                        F.lstSources.SelectedIndex = F.lstSources.Items.IndexOf(ID)
                                        F.cmdPlus.PerformClick()
                                    Next
                                    ' The type label is read for each target, and the two readings
                                    ' are expected to differ. The first target, ACC1's, is then
                                    ' removed with cmdMinus.
                                    F.lstTargets.SelectedIndex = 0 : Shown(0) = F.lblType4.Text
                                    F.lstTargets.SelectedIndex = 1 : Shown(1) = F.lblType4.Text
                                    F.lstTargets.SelectedIndex = 0
                                    F.cmdMinus.PerformClick()
                                    ' The target left is picked, should the list not show it picked.
                                    If F.lstTargets.SelectedIndex <> 0 Then F.lstTargets.SelectedIndex = 0
                                    ' After the removal the only target left is XLS1's, so its
                                    ' type label must read as it did before.
                                    Shown(2) = F.lblType4.Text
                                    F.cmdOK.PerformClick()
                                End Sub)
            MainWindow().mnuProgramAdmin13.PerformClick()
            Assert.NotEqual(Shown(0), Shown(1))
            Assert.Equal(Shown(1), Shown(2))
            ' The target arrays count from 1: the one left is at index 1 and points to XLS1's
            ' source entry.
            Assert.Equal("XLS1", TRG.ID(1))
            Assert.Equal(src.src(GetSourceIdx("XLS1")), TRG.TRG(1))
        Finally
            ImportData.Finish()
        End Try
    End Sub

    ''' <summary>
    ''' Reads the NAME and CAS columns of CHEMCOMP from RFCH.ACCDB into a two-dimensional array and
    ''' returns the CAS of the first row whose name matches exactly.
    ''' </summary>
    Private Shared Function GetCompCAS(ByVal Name As String) As String
        Dim Data(,) As String = New String(0, 0) {}
        FileToArray(PathTo.Data, "RFCH.ACCDB", "SELECT NAME,CAS FROM CHEMCOMP", Data)
        For i As Integer = 0 To UBound(Data)
            If Data(i, 0) = Name Then Return Data(i, 1)
        Next
        ' Nothing is returned when no row has the name, so a missing compound shows up as a failed
        ' equality with the expected CAS.
        Return Nothing
    End Function

End Class
