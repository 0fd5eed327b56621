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
            Dim Book As String = Path.Combine(If(PathTo.UserPrint = "", PathTo.User, PathTo.UserPrint), "PRINT.XLSX")
            If File.Exists(Book) Then File.Delete(Book)
            F.cmdStart.PerformClick()
            Using Pkg As New OfficeOpenXml.ExcelPackage(New FileInfo(Book))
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

    ''' <summary>Four water streams, two exchangers, eight temperatures, marked solved.</summary>
    Private Shared Sub BuildNetwork()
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
        Dim T() As Double = {0, 170, 90, 80, 140, 150, 30, 20, 110}
        BDT.T.n = 8 : RedimPresTemps(8)
        For k As Integer = 1 To 8
            BDT.T.ID(k) = "T" & k : BDT.T.Tp(k) = ValTP.M : BDT.T.InV(k) = T(k) : BDT.T.OutV(k) = T(k)
        Next
        BDT.Exch.n = 2 : RedimPresExchs(2)
        BDT.Exch.ID(1) = "E1" : BDT.Exch.HS(1) = 1 : BDT.Exch.CS(1) = 4 : BDT.Exch.Q(1) = 240
        BDT.Exch.HI(1, 1) = 1 : BDT.Exch.HO(1, 1) = 2 : BDT.Exch.CI(1, 1) = 3 : BDT.Exch.CO(1, 1) = 4
        BDT.Exch.ID(2) = "E2" : BDT.Exch.HS(2) = 2 : BDT.Exch.CS(2) = 3 : BDT.Exch.Q(2) = 180
        BDT.Exch.HI(2, 1) = 5 : BDT.Exch.HO(2, 1) = 6 : BDT.Exch.CI(2, 1) = 7 : BDT.Exch.CO(2, 1) = 8
        BDT.Solved = True
    End Sub

End Class
