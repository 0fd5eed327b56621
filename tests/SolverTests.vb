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
        ' As in library mode, a failure is logged instead of shown in a message box.
        TSK.DLLMode = True
        Try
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
        Finally
            TSK.DLLMode = False
        End Try
    End Sub

    ' y1 + x1 - x2 + 2 = 0 and y1 - x3 + 5 = 0. Elim pivots y1 in row 1, then x1 in row 2:
    ' row 2 becomes x1 - x2 + x3 - 3 = 0 (the one redundancy) and row 1 y1 - x3 + 5 = 0.
    <Fact>
    Public Sub Elim_SmallSystem_GivesTheReducedForm()
        TestApp.Start()
        InitSolverVariables()
        SLV.NEQ = 2 : SLV.NX = 3 : SLV.NY = 1 : SLV.EpsA = 0.00000000000001 : SLV.EpsR = 0.0001
        ReDim SLV.IX(2, 3) : ReDim SLV.IY(2, 1) : ReDim SLV.GX(20) : ReDim SLV.GY(20)
        ReDim SLV.iGX(20) : ReDim SLV.iGY(20) : ReDim SLV.iPX(3) : ReDim SLV.iPY(1) : ReDim SLV.iSP(1)
        ReDim SLV.GC(2) : ReDim SLV.GCres(2)
        SLV.IY(1, 1) = 1 : SLV.GY(1) = 1 : SLV.IY(2, 1) = 2 : SLV.GY(2) = 1 : SLV.KGY = 2
        SLV.IX(1, 1) = 1 : SLV.GX(1) = 1 : SLV.IX(1, 2) = 2 : SLV.GX(2) = -1 : SLV.IX(2, 3) = 3 : SLV.GX(3) = -1 : SLV.KGX = 3
        SLV.GC(1) = 2 : SLV.GC(2) = 5
        Assert.Equal(0, Elim())
        Assert.Equal(1, SLV.HMY) : Assert.Equal(1, SLV.IterX) : Assert.Equal(0, SLV.nNOV) : Assert.Equal(1, SLV.nSP)
        Dim X = Function(r As Integer, c As Integer) If(SLV.IX(r, c) = 0, 0.0, SLV.GX(SLV.IX(r, c)))
        Assert.Equal({1.0, -1.0, 1.0}, {X(2, 1), X(2, 2), X(2, 3)})
        Assert.Equal(-3.0, SLV.GCres(2))
        Assert.Equal({0.0, 0.0, -1.0}, {X(1, 1), X(1, 2), X(1, 3)})
        Assert.Equal(5.0, SLV.GCres(1))
    End Sub

    ' Two components: per component the node balance sum(sign F c) gives sign c at each flow and
    ' sign F at each concentration (DerivN_M, DerivN_C); each stream's sum(c) - 1 gives 1 at its
    ' concentrations (DerivNorm_C); a reaction extent enters with minus its coefficient (DerivR_RE).
    <Fact>
    Public Sub JacobianBuilders_GiveTheEquationsDerivatives()
        SolverTask.Build()
        BDT.C.n = 2 : RedimPresComps(3, 2) : BDT.C.ID(2) = "SALT"
        For s As Integer = 1 To 3
            BDT.C.Tp(s, 1) = ValTP.M : BDT.C.InV(s, 1) = 0.9 : BDT.C.MErr(s, 1) = 0.01
            BDT.C.Tp(s, 2) = ValTP.n : BDT.C.InV(s, 2) = 0.1
        Next s
        SLV.BilSlo = 1
        Assert.Equal(0, Prepare()) : Assert.Equal(0, Prepare2()) : Assert.Equal(0, BilEqp())
        Dim X = Function(r As Integer, c As Integer) If(SLV.IX(r, c) = 0, 0.0, SLV.GX(SLV.IX(r, c)))
        Dim Y = Function(r As Integer, c As Integer) If(SLV.IY(r, c) = 0, 0.0, SLV.GY(SLV.IY(r, c)))
        ' Row 1: component 1 at N1 (S1 in, S2 and S3 out); row 2: component 2.
        Assert.Equal(0.9, X(1, SLV.iHmot(1)), 9) : Assert.Equal(-0.9, X(1, SLV.iHmot(2)), 9)
        Assert.Equal(100.0, X(1, SLV.iKonc(1, 1)), 9) : Assert.Equal(-35.0, X(1, SLV.iKonc(3, 1)), 9)
        Assert.Equal(0.1, X(2, SLV.iHmot(1)), 9) : Assert.Equal(-60.0, Y(2, SLV.iKonc(2, 2)), 9)
        ' Rows 3 to 5: normalisation of S1 to S3.
        Assert.Equal(1.0, X(3, SLV.iKonc(1, 1))) : Assert.Equal(1.0, Y(3, SLV.iKonc(1, 2)))
        ' A reaction of coefficient -2 on component 2 at reaction node 1, extent in Y column 7.
        BDT.RNode.n = 1 : BDT.Reac.n = 1 : RedimPresRNodes(1, 1) : RedimPresReactions(1, 2)
        BDT.RNode.NR(1) = 1 : BDT.RNode.Reac(1, 1) = 1 : BDT.Reac.SC(1, 2) = -2
        ReDim SLV.IRPOS(1, 1) : SLV.IRPOS(1, 1) = 7 : ReDim SLV.IY(5, 7) : ReDim SLV.GY(5) : SLV.KGY = 1 : SLV.iEQ = 2
        DerivR_RE(1, 2, 1, True)
        Assert.Equal(2.0, Y(2, 7))
    End Sub

    <Fact>
    Public Sub GetEps_CorrectsTheLogMeanForShellPasses()
        ' Counterflow (pass 0) needs no correction; one shell with R = 1 and P = 0.5 gives 0.802.
        Assert.Equal(1.0, GetEps(100, 50, 0, 50, 0))
        Assert.Equal(0.8023, GetEps(100, 50, 0, 50, 1), 4)
        ' A cross of the temperatures where the factor has no value leaves the log mean as it is.
        Assert.Equal(1.0, GetEps(100, 20, 10, 95, 1))
    End Sub

    ' Solver > Monte Carlo: ten trials of the one-node task with Gaussian noise on the measured
    ' flows, each solved, listed in <task>@MC.MCA with its status and QMIN, then summarised.
    <Fact>
    Public Sub MonteCarlo_RunsItsTrials()
        Assert.Equal(0, SolverTask.Solve())
        Dim Mca As String = WRK.Path & WRK.JustName & "@MC.MCA"
        File.Delete(Mca)
        ' Library mode keeps the closing "calculation finished" box out of the way (it goes to the log).
        TSK.DLLMode = True
        Try
            Using Monte As New frmMonte
                Monte.Show()
                Monte.List1.SelectedIndex = 1
                Monte.cmdStart.PerformClick()
            End Using
        Finally
            TSK.DLLMode = False
        End Try
        Dim Rows As String() = File.ReadAllLines(Mca)
        For Trial As Integer = 1 To 10
            Assert.Contains(Rows, Function(r) r.StartsWith(Trial.ToString.PadLeft(10)))
        Next
        Assert.Contains(Rows, Function(r) r.Contains("Qmin-CRIT") AndAlso r.Contains("3.840"))
        Assert.False(G_MonteCarlo)
    End Sub

End Class
