Imports System.Windows.Forms

''' <summary>
''' The example with N2 made a heat node in its editor (Nodes > heat nodes), its streams S3, S4,
''' S5 given water H2OL(T,P) at T1, T2, T3 (measured) and P1 (fixed, 300 kPa).
''' </summary>
Public Class HeatNodeTests

    Public Sub New()
        EditorTask.LoadExample()
        BDT.T.n = 3 : BDT.P.n = 1 : UpdateArrays()
        For k As Integer = 1 To 3
            BDT.T.ID(k) = "T" & k : BDT.T.Tp(k) = ValTP.M : BDT.T.InV(k) = {50, 45, 55}(k - 1) : BDT.T.MErr(k) = 1
        Next k
        BDT.P.ID(1) = "P1" : BDT.P.Tp(1) = ValTP.f : BDT.P.InV(1) = 300
    End Sub

    ''' <summary>Opens the heat node editor, makes N2 a heat node, fills Rows of its streams and does Act.</summary>
    Private Sub EditHeatNode(ByVal Rows As Integer, ByVal Act As Action(Of frmNodeH))
        OnDialog(Of frmNodeH)(Sub(F)
                                  PickInSelec("N2")
                                  F.cmdAdd.PerformClick()
                                  For r As Integer = 0 To Rows - 1
                                      For c As Integer = 1 To 3
                                          PickInSelec({"H2OL(T,P)", "T" & r + 1, "P1"}(c - 1)) : PressCell(F.Grid2, r, c)
                                      Next
                                  Next
                                  Act(F)
                              End Sub)
        MainWindow().Nodes_Click(6)
    End Sub

    ''' <summary>
    ''' Presses the mouse on a cell of the grid as a user does (Mono's grid makes it current and raises
    ''' CellClick on the press); the release goes to the selection list that the click opens.
    ''' </summary>
    Private Sub PressCell(ByVal G As DataGridView, ByVal Row As Integer, ByVal Col As Integer)
        Dim R As Drawing.Rectangle = G.GetCellDisplayRectangle(Col, Row, False)
        GetType(DataGridView).GetMethod("OnMouseDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(G, {New MouseEventArgs(MouseButtons.Left, 1, R.X + R.Width \ 2, R.Y + R.Height \ 2, 0)})
    End Sub

    ''' <summary>
    ''' Only S3 filled, its Pressure cell left current: OK shows the check's message about S4 and
    ''' the editor stays open.
    ''' </summary>
    <Fact>
    Public Sub HeatNodeCheckShowsItsMessageWithThePressureCellCurrent()
        Dim StillOpen As Boolean
        Using D As New DialogAnswerer
            EditHeatNode(1, Sub(F)
                                Try
                                    F.cmdOK.PerformClick()
                                    StillOpen = F.Visible AndAlso F.DialogResult = DialogResult.None
                                Finally
                                    F.cmdCancel.PerformClick()
                                End Try
                            End Sub)
            Assert.True(StillOpen)
            Assert.Contains("S4", String.Join(vbLf, D.Texts))
        End Using
    End Sub

    ''' <summary>
    ''' Reconciled with the heat balance, System > Show values > Pressures: S3's bubble shows its
    ''' pressure P1.
    ''' </summary>
    <Fact>
    Public Sub HeatNodeStreamShowsItsPressure()
        EditHeatNode(3, Sub(F) F.cmdOK.PerformClick())
        Dim Boxes As String = SolveFromMenu(True)
        Assert.True(BDT.Solved, Boxes)
        MainWindow().mnuSystem12.PerformClick()
        Dim Info(,) As String = Nothing, Colors() As Integer = Nothing
        FillStrmInfo(3, False, Info, Colors)
        Assert.Equal(" 300.0  " & BDT.U.Pres, Info(1, 1))
    End Sub

End Class
