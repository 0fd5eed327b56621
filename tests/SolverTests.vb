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

End Class
