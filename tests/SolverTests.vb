Imports System.IO

Public Class SolverTests

    ' Weighted least squares by hand: the imbalance 5 goes to the streams in proportion to
    ' MErr² (4, 2.25, 2.25 of 8.5), with the sign of each stream at the node.
    <Fact>
    Public Sub Solve_NodeImbalance_GetsWeightedLeastSquaresCorrection()
        SolverTask.Build()
        TSK.AutoMode = True
        Try
            Assert.Equal(0, RunBase(0))
        Finally
            TSK.AutoMode = False
        End Try
        Dim Lambda As Double = 5 / 8.5
        Assert.Equal(100 - 4 * Lambda, BDT_Solv.Strm.OutV(1), 6)
        Assert.Equal(60 + 2.25 * Lambda, BDT_Solv.Strm.OutV(2), 6)
        Assert.Equal(35 + 2.25 * Lambda, BDT_Solv.Strm.OutV(3), 6)
        Assert.Equal(ValTP.MC, BDT_Solv.Strm.Tp(1))
        ' QMIN = sum((OutV - InV) / MErr * 1.96)^2; one redundancy gives chi2(0.95, 1).
        Dim Q As Double = (4 * Lambda / 2 * 1.96) ^ 2 + 2 * (2.25 * Lambda / 1.5 * 1.96) ^ 2
        Assert.Equal(Q, SLV.QMIN, 6)
        Assert.Equal(1, SLV.IterX)
        Assert.Equal(3.841, SLV.ChiKrit, 2)
        Dim Res As String = File.ReadAllText(RF.Res)
        Assert.Contains("QMIN", Res.ToUpper)
    End Sub

    ' The analyses of the Solver menu, run on BDT_Anal as RunClas, RunGErr, RunSolv, RunProp and
    ' RunSen hand it over; each must write its report from the task's numbers.
    <Fact>
    Public Sub Analyses_WriteTheirReports()
        Assert.Equal(0, SolverTask.Solve())
        BDT = CloneObj(BDT_Anal)
        AnalClas(RF.CLS)
        Assert.Contains("S1", File.ReadAllText(RF.CLS))
        ' QMIN 11.3 exceeds chi2 3.84: S1, S2 and S3 are gross-error candidates.
        SLV.SRatio = 0.05
        Dim Err2D(,) As String = Nothing
        Assert.Equal(0, AnalGErr(RF.GER, Err2D))
        Dim Ger As String = File.ReadAllText(RF.GER)
        Assert.Contains("S1", Ger) : Assert.Contains("S2", Ger)
        Assert.Equal(0, AnalNormAdjust(RF.GER, Err2D))
        Assert.Contains("S3", File.ReadAllText(RF.GER))
        ' One node and one equation, taken up by the redundancy: nothing is left to analyse.
        Assert.Equal(0, AnalSolv(RF.SLV))
        Assert.Contains(Msg(1055), File.ReadAllText(RF.SLV))

        ' S3 computed from S1 - S2 and from S4: property estimation and sensitivity of S3.
        Assert.Equal(0, SolverTask.Solve(True))
        BDT = CloneObj(BDT_Anal)
        Assert.Equal(1, SLV.NY)
        Assert.Equal(-1, AnalProp(RF.PRP, 1, "S3"))
        ' By hand: S3 = S4 + 2.25 (S1 - S2 - S4) / 8.5, so dS3/dS1 = 0.265, dS3/dS2 = -0.265,
        ' dS3/dS4 = 0.735, and the shares of var(S3) are 0.265² 4 : 0.265² 2.25 : 0.735² 2.25.
        Dim Prp As String = File.ReadAllText(RF.PRP)
        Assert.Matches("S1 +17 %", Prp) : Assert.Matches("S2 +10 %", Prp) : Assert.Matches("S4 +74 %", Prp)
        Assert.Equal(-1, AnalSen(RF.SEN, 1, "S3"))
        Dim Sen As String = File.ReadAllText(RF.SEN)
        Assert.Matches("S1 +0.265", Sen) : Assert.Matches("S2 +-0.265", Sen) : Assert.Matches("S4 +0.735", Sen)
    End Sub

End Class
