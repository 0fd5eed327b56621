Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' The main window's mouse handlers in the Professional edition (raised in memory: the tests
''' begin behind the edition check) for a user of rank 7.
''' </summary>
Public Class Main23Tests

    Private Shared Sub Click(ByVal F As frmGUI, ByVal X As Integer, ByVal Y As Integer)
        Dim Flags As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic
        For Each Handler As String In {"OnMouseDown", "OnMouseUp"}
            GetType(Control).GetMethod(Handler, Flags).Invoke(F, {New MouseEventArgs(MouseButtons.Left, 1, X, Y + G_MenuH, 0)})
        Next
    End Sub

    ''' <summary>
    ''' Streams > Add stream keeps its mode over the clicks of a stream (N3's lower edge, a bend,
    ''' N2's right edge), and Streams > Reroute over those that lay it anew (the stream, a lower
    ''' bend, N2 again).
    ''' </summary>
    <Fact>
    Public Sub StreamDrawnAndReroutedAtRank7()
        EditorTask.LoadExample()
        TSK.AppVersion = 3 : USR.ID = "PLANNER" : RGT.UserRank = 7
        Try
            Dim F As frmGUI = TestApp.MainWindow()
            F.DescForm()
            F.SetAllMenus()
            F.mnuStreams0.PerformClick()
            OnDialog(Of frmName)(Sub(D) D.cmdOK.PerformClick())
            OnDialog(Of frmStrm)(Sub(D) D.cmdOK.PerformClick())
            For Each P As Point In {New Point(470, 79), New Point(470, 130), New Point(359, 130)}
                Click(F, P.X, P.Y)
            Next
            Assert.Equal(7, BDT.Strm.n)
            Assert.Equal("N2", BDT.Node.ID(BDT.SN2(7)))
            F.mnuStreams3.PerformClick()
            For Each P As Point In {New Point(470, 105), New Point(470, 160), New Point(359, 130)}
                Click(F, P.X, P.Y)
            Next
            Assert.Equal(160.0, GUI.Y2F(7, 1), 0)
        Finally
            TSK.AppVersion = 0 : WorkMode.wMode = 0
        End Try
    End Sub

End Class
