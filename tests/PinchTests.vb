Imports System.IO

Public Class PinchTests

    ' Solver > pinch (Professional edition) on a solved network of two exchangers: E1 cools H1
    ' 170 -> 90 C against C2 80 -> 140 C, E2 cools H2 150 -> 30 C against C1 20 -> 110 C, 240
    ' and 180 kJ/s. Both exchangers approach to 10 C at their cold ends; the analysis with
    ' dTmin 10 C writes the grid diagram and the three curves with the heat cascade.
    <Fact>
    Public Sub PinchOfASolvedNetwork_ShowsTheMinimumApproachAndWritesItsWorkbook()
        TestApp.Start()
        Dim SavedBDT As TypeBDT = CloneObj(BDT), SavedVersion As Integer = TSK.AppVersion
        Dim F As New frmPinch
        Try
            BuildNetwork()
            TSK.AppVersion = 3
            F.Show()
            Assert.True(F.chkE.Checked)
            Assert.Equal("10.0", F.lblMinTE.Text)
            Assert.Equal(420, Val(F.lblSumQE.Text.Replace(",", "")))
            Using Pkg As OfficeOpenXml.ExcelPackage = StartToBook(F)
                Dim Names = Pkg.Workbook.Worksheets.Select(Function(W) W.Name).ToList()
                Assert.Equal({"NG", "GCC", "DF", "CC"}, Names)
                Dim GCC = Pkg.Workbook.Worksheets("GCC")
                Assert.Contains("min dT =  10", GCC.Cells(5, 1).Text)
                ' Grand composite curve on shifted temperatures: no utility at either end, the
                ' largest surplus (75 kJ/s) at 115 C.
                Assert.Equal(25, GCC.Cells(8, 1).GetValue(Of Double)) : Assert.Equal(0, GCC.Cells(8, 2).GetValue(Of Double))
                Assert.Equal(115, GCC.Cells(10, 1).GetValue(Of Double)) : Assert.Equal(75, GCC.Cells(10, 2).GetValue(Of Double))
                Assert.Equal(0, GCC.Cells(12, 2).GetValue(Of Double))
            End Using
        Finally
            F.Close()
            BDT = SavedBDT : TSK.AppVersion = SavedVersion
        End Try
    End Sub

    ' Solver > pinch on two exchangers that keep 10 C and more: E1 cools H1 200 -> 100 C against
    ' C2 70 -> 140 C (100 kJ/s), E2 cools H2 100 -> 80 C against C1 30 -> 90 C (60 kJ/s). The
    ' curves come no closer than 21.8 C, so the analysis takes that threshold, its pinch at 100 C
    ' hot and 78.2 C cold. Both cold streams start below 78.2 C and end above it, so the grid
    ' diagram draws each across the pinch line.
    <Fact>
    Public Sub ColdStreamsThatCrossThePinch_AreDrawnAcrossThePinchLine()
        TestApp.Start()
        Dim SavedBDT As TypeBDT = CloneObj(BDT), SavedVersion As Integer = TSK.AppVersion
        Dim F As New frmPinch
        Try
            BuildNetwork({0, 200, 100, 70, 140, 100, 80, 30, 90}, {0, 100, 60})
            TSK.AppVersion = 3
            F.Show()
            Assert.Equal("10.0", F.lblMinTE.Text)
            Using Pkg As OfficeOpenXml.ExcelPackage = StartToBook(F)
                Dim NG = Pkg.Workbook.Worksheets("NG")
                Assert.Contains("threshold", NG.Cells(5, 1).Text)
                Dim Lines = NG.Drawings.OfType(Of OfficeOpenXml.Drawing.ExcelShape)().Where(Function(L) L.Style = eShapeStyle.Line).ToList()
                Dim PinchCol As Integer = Lines.First(Function(L) (L.Border.Fill.Color.ToArgb() And &HFFFFFF) = &H228B22).From.Column
                For Each Cold As String In {"C1", "C2"}
                    Dim Row As Integer = Enumerable.Range(1, NG.Dimension.End.Row).First(Function(r) NG.Cells(r, 1).Text = "CS" AndAlso NG.Cells(r, 2).Text = Cold) - 1
                    Dim Drawn = Lines.First(Function(L) L.From.Row = Row AndAlso L.To.Row = Row AndAlso L.To.Column > L.From.Column)
                    Assert.True(Drawn.From.Column < PinchCol AndAlso Drawn.To.Column > PinchCol, Cold & " drawn from column " & Drawn.From.Column & " to " & Drawn.To.Column & ", pinch line at " & PinchCol)
                Next
            End Using
        Finally
            F.Close()
            BDT = SavedBDT : TSK.AppVersion = SavedVersion
        End Try
    End Sub

    ' Solver > pinch on the two exchangers of the test above and a third made of two heat nodes:
    ' NH cools SH1 120 C to SH2 90 C and passes 30 kJ/s by the heat flow QX to NC, which heats SC1
    ' 40 C to SC2 70 C. NC was made a heat node first, so it comes before NH in the heat node list.
    ' The threshold is 30 C, the pinch at 100 C hot and 70 C cold: NH gives 20 kJ/s from above
    ' 100 C to NC's side wholly below 70 C, and E2 20 kJ/s from H2, wholly below 100 C, to C1
    ' above 70 C, so 40 kJ/s cross the pinch.
    <Fact>
    Public Sub HeatNodeExchangerListedColdSideFirst_KeepsItsHeatAcrossThePinch()
        TestApp.Start()
        Dim SavedBDT As TypeBDT = CloneObj(BDT), SavedVersion As Integer = TSK.AppVersion
        Dim F As New frmPinch
        Try
            BuildNetwork({0, 200, 100, 70, 140, 100, 80, 30, 90}, {0, 100, 60})
            AddHeatNodeExchanger()
            TSK.AppVersion = 3
            F.Show()
            Assert.True(F.chkE.Checked And F.chkN.Checked)
            Using Pkg As OfficeOpenXml.ExcelPackage = StartToBook(F)
                Dim NG = Pkg.Workbook.Worksheets("NG")
                Assert.Contains("threshold: min dT =  30", NG.Cells(5, 1).Text)
                Dim Across = Enumerable.Range(1, NG.Dimension.End.Row).Where(Function(r) NG.Cells(r, 2).Text = "Q Across").ToList()
                Assert.Equal(2, Across.Count)
                For Each r As Integer In Across
                    Assert.Equal(40, NG.Cells(r, NG.Dimension.End.Column).GetValue(Of Double)(), 6)
                Next
            End Using
        Finally
            F.Close()
            BDT = SavedBDT : TSK.AppVersion = SavedVersion
        End Try
    End Sub

    ''' <summary>Clicks Start in the pinch window and opens the PRINT.XLSX it writes (an old one deleted first).</summary>
    Private Shared Function StartToBook(F As frmPinch) As OfficeOpenXml.ExcelPackage
        Dim Book As String = Path.Combine(If(PathTo.UserPrint = "", PathTo.User, PathTo.UserPrint), "PRINT.XLSX")
        If File.Exists(Book) Then File.Delete(Book)
        F.cmdStart.PerformClick()
        Return New OfficeOpenXml.ExcelPackage(New FileInfo(Book))
    End Function

    ''' <summary>Four water streams, two exchangers, eight temperatures, marked solved.</summary>
    Private Shared Sub BuildNetwork()
        BuildNetwork({0, 170, 90, 80, 140, 150, 30, 20, 110}, {0, 240, 180})
    End Sub

    ''' <summary>
    ''' The same network with H1 in and out, C2 in and out, H2 in and out and C1 in and out at
    ''' T(1) to T(8), and the duties of E1 and E2 at Q(1) and Q(2).
    ''' </summary>
    Private Shared Sub BuildNetwork(T() As Double, Q() As Double)
        InitReconVariables() : InitSolverVariables()
        BDT.U = New TypeU
        DefaultUnits()
        BDT.C.n = 1 : RedimPresComps(4, 1)
        BDT.C.ID(1) = "H2O" : BDT.C.DtbID(1) = "Water"
        BDT.Node.n = 0 : RedimPresNodes(0)
        BDT.Strm.n = 4 : RedimPresStrms(4) : RedimPresIncid(4, 0)
        Dim Names() As String = {"", "H1", "H2", "C1", "C2"}
        Dim Flows() As Double = {0, 3, 1.5, 2, 4}
        For s As Integer = 1 To 4
            BDT.Strm.ID(s) = Names(s) : BDT.MS(s) = s
            BDT.Strm.Tp(s) = ValTP.M : BDT.Strm.InV(s) = Flows(s) : BDT.Strm.OutV(s) = Flows(s) : BDT.Strm.MErr(s) = 0.1
            BDT.C.Tp(s, 1) = ValTP.f : BDT.C.InV(s, 1) = 100 : BDT.C.OutV(s, 1) = 100
        Next
        BDT.T.n = 8 : RedimPresTemps(8)
        For k As Integer = 1 To 8
            BDT.T.ID(k) = "T" & k : BDT.T.Tp(k) = ValTP.M : BDT.T.InV(k) = T(k) : BDT.T.OutV(k) = T(k)
        Next
        BDT.Exch.n = 2 : RedimPresExchs(2)
        BDT.Exch.ID(1) = "E1" : BDT.Exch.HS(1) = 1 : BDT.Exch.CS(1) = 4 : BDT.Exch.Q(1) = Q(1)
        BDT.Exch.HI(1, 1) = 1 : BDT.Exch.HO(1, 1) = 2 : BDT.Exch.CI(1, 1) = 3 : BDT.Exch.CO(1, 1) = 4
        BDT.Exch.ID(2) = "E2" : BDT.Exch.HS(2) = 2 : BDT.Exch.CS(2) = 3 : BDT.Exch.Q(2) = Q(2)
        BDT.Exch.HI(2, 1) = 5 : BDT.Exch.HO(2, 1) = 6 : BDT.Exch.CI(2, 1) = 7 : BDT.Exch.CO(2, 1) = 8
        BDT.Solved = True
    End Sub

    ''' <summary>
    ''' Adds nodes NH and NC, streams SH1 and SH2 (1 kg/s through NH), SC1 and SC2 (through NC),
    ''' the heat flow QX of 30 kJ/s from NH to NC, and T9-T12 at 120, 90, 40 and 70 C; NC is the
    ''' first heat node, NH the second.
    ''' </summary>
    Private Shared Sub AddHeatNodeExchanger()
        BDT.Node.n = 2 : RedimPresNodes(2)
        BDT.Node.ID(1) = "NH" : BDT.Node.ID(2) = "NC"
        BDT.Strm.n = 9 : RedimPresStrms(9) : RedimPresIncid(9, 2)
        Dim Names() As String = {"SH1", "SH2", "SC1", "SC2", "QX"}
        For s As Integer = 5 To 9
            BDT.Strm.ID(s) = Names(s - 5) : BDT.MS(s) = s
            BDT.Strm.Tp(s) = ValTP.M : BDT.Strm.InV(s) = 1 : BDT.Strm.OutV(s) = 1 : BDT.Strm.MErr(s) = 0.1
        Next
        BDT.Strm.InV(9) = 30 : BDT.Strm.OutV(9) = 30 : BDT.EnS(9) = 1
        BDT.SN2(5) = 1 : BDT.SN1(6) = 1 : BDT.SN2(7) = 2 : BDT.SN1(8) = 2 : BDT.SN1(9) = 1 : BDT.SN2(9) = 2
        BDT.Node.nInS(1) = 3 : BDT.Node.InS(1, 1) = 5 : BDT.Node.InS(1, 2) = -6 : BDT.Node.InS(1, 3) = -9
        BDT.Node.nInS(2) = 3 : BDT.Node.InS(2, 1) = 7 : BDT.Node.InS(2, 2) = -8 : BDT.Node.InS(2, 3) = 9
        BDT.T.n = 12 : RedimPresTemps(12)
        For k As Integer = 9 To 12
            BDT.T.ID(k) = "T" & k : BDT.T.Tp(k) = ValTP.M : BDT.T.InV(k) = {120, 90, 40, 70}(k - 9) : BDT.T.OutV(k) = BDT.T.InV(k)
        Next
        ' Func(heat node, place of the stream in the node, 1) is the stream's temperature.
        BDT.HNode.n = 2 : RedimPresHNodes1(2) : RedimPresHNodes2(2, 3)
        BDT.HNode.Node(1) = 2 : BDT.HNode.Func(1, 1, 1) = 11 : BDT.HNode.Func(1, 2, 1) = 12
        BDT.HNode.Node(2) = 1 : BDT.HNode.Func(2, 1, 1) = 9 : BDT.HNode.Func(2, 2, 1) = 10
    End Sub

End Class
