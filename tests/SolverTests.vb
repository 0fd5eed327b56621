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
            ' The same rows to Excel (RunProp and RunSen offer it after the report).
            SenExcel()
            Using Pkg As New OfficeOpenXml.ExcelPackage(New FileInfo((G_Exc.PathXLS & G_Exc.NameXLS).Replace("\", "/")))
                Dim Cells = Pkg.Workbook.Worksheets("SEN").Cells.Select(Function(c) c.Text).ToList()
                Assert.Contains("MF  S4", Cells) : Assert.Contains("0.735", Cells)
            End Using
        Finally
            TSK.DLLMode = False
        End Try
    End Sub

    ' An empty system of NEQ equations in NX measured and NY unmeasured variables, for Elim.
    Private Shared Sub NewElimSystem(ByVal NEQ As Integer, ByVal NX As Integer, ByVal NY As Integer)
        TestApp.Start()
        InitSolverVariables()
        SLV.NEQ = NEQ : SLV.NX = NX : SLV.NY = NY : SLV.EpsA = 0.00000000000001 : SLV.EpsR = 0.0001
        ReDim SLV.IX(NEQ, NX) : ReDim SLV.IY(NEQ, NY) : ReDim SLV.GX(20) : ReDim SLV.GY(20)
        ReDim SLV.iGX(20) : ReDim SLV.iGY(20) : ReDim SLV.iPX(NX) : ReDim SLV.iPY(NY) : ReDim SLV.iSP(NY)
        ReDim SLV.GC(NEQ) : ReDim SLV.GCres(NEQ)
    End Sub

    ' y1 + x1 - x2 + 2 = 0 and y1 - x3 + 5 = 0. Elim pivots y1 in row 1, then x1 in row 2:
    ' row 2 becomes x1 - x2 + x3 - 3 = 0 (the one redundancy) and row 1 y1 - x3 + 5 = 0.
    <Fact>
    Public Sub Elim_SmallSystem_GivesTheReducedForm()
        NewElimSystem(2, 3, 1)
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

    ' 4 y1 + 4 y3 + x1 = 1, 2 y2 + x2 = 2 and y1 + y3 + x3 = 3: y3 leaves row 3 with y1, so it is
    ' free and row 1 (pivot y1) rests on it; row 2 (pivot y2) moves first, its equation number with it.
    <Fact>
    Public Sub Elim_MovesASolvableRowWithItsEquationNumber()
        NewElimSystem(3, 3, 3)
        SLV.IY(1, 1) = 1 : SLV.GY(1) = 4 : SLV.IY(1, 3) = 2 : SLV.GY(2) = 4 : SLV.IY(2, 2) = 3 : SLV.GY(3) = 2
        SLV.IY(3, 1) = 4 : SLV.GY(4) = 1 : SLV.IY(3, 3) = 5 : SLV.GY(5) = 1 : SLV.KGY = 5
        SLV.IX(1, 1) = 1 : SLV.GX(1) = 1 : SLV.IX(2, 2) = 2 : SLV.GX(2) = 1 : SLV.IX(3, 3) = 3 : SLV.GX(3) = 1 : SLV.KGX = 3
        SLV.GC(1) = 1 : SLV.GC(2) = 2 : SLV.GC(3) = 3
        Assert.Equal(0, Elim())
        Assert.Equal(2, SLV.HMY) : Assert.Equal(1, SLV.nSP)
        ' Row 1 holds equation 2 (constant 2 / 2), row 2 equation 1 (1 / 4).
        Assert.Equal({0.0, 1.0, 0.25}, SLV.GCres.Take(3))
        Assert.Equal({0, 2, 1, 3}, SLV.jPY)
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

    ' E1 heats S1 (cold side, water H2OL(T,P) at 450 K and 300 kPa, which is steam) with S2 (hot
    ' side, H2OL(T,P) at 350 K, liquid): the stream phase check lists S1, not S2.
    <Fact>
    Public Sub PhaseCheck_ChecksEachExchangerStreamWithItsOwnSide()
        SolverTask.Build()
        BDT.T.n = 2 : BDT.P.n = 1 : UpdateArrays()
        BDT.T.InV(1) = 450 : BDT.T.InV(2) = 350 : BDT.P.InV(1) = 300000
        BDT.Exch.n = 1 : RedimPresExchs(1) : BDT.Exch.ID(1) = "E1" : BDT.Exch.BAL(1) = 1
        BDT.Exch.CS(1) = 1 : BDT.Exch.HS(1) = 2
        For Each Side As Integer(,) In {BDT.Exch.CI, BDT.Exch.CO, BDT.Exch.HI, BDT.Exch.HO}
            Side(1, 0) = -4 : Side(1, 2) = 1
        Next
        BDT.Exch.CI(1, 1) = 1 : BDT.Exch.CO(1, 1) = 1 : BDT.Exch.HI(1, 1) = 2 : BDT.Exch.HO(1, 1) = 2
        SLV.BilTep = 1 : RF.LOG = ""
        Dim Found(,) As String = Nothing
        CheckStreamPhase(True, Found)
        Dim Text As String = String.Join(" ", Found.Cast(Of String)())
        Assert.Contains("S1", Text) : Assert.DoesNotContain("S2", Text)
    End Sub

    ' A reaction extent at N2 with an export tag is retrieved for export with its reconciled extent.
    <Fact>
    Public Sub ExportTags_GiveTheReactionExtent()
        SolverTask.Build(True)
        BDT.RNode.n = 1 : BDT.Reac.n = 1 : RedimPresRNodes(1, 1) : RedimPresReactions(1, 1)
        BDT.RNode.Node(1) = 2 : BDT.RNode.NR(1) = 1 : BDT.RNode.Reac(1, 1) = 1 : BDT.RNode.RExt(1, 1) = 7.5
        BDT.RNode.ExpTagRE(1, 1) = "RX1[" & GetRExtentUnit(BDT.U.Flow) & "]"
        Dim Tags(), Kinds(), Tps(), Units() As String, Rates(), Concs() As Integer, MVals(), RVals(), EVals() As Double
        Assert.Equal(0, RetrieveETagParams(Tags, Rates, Concs, Kinds, Tps, MVals, RVals, EVals, Units))
        Assert.Equal({"RX1"}, Tags)
        Assert.Equal(7.5, RVals(0), 9)
    End Sub

    ' A virtual auxiliary of S2's water concentration, S2 taking its composition from S1 (MS 1): the
    ' result goes to S1's concentration row, which takes the balance basis; S2's own row keeps its basis.
    <Fact>
    Public Sub VirtualConcentrationResult_SetsTheBasisOfItsRow()
        SolverTask.Build(True)
        BDT.MS(2) = 1 : BDT.ConcBas(1) = BDT.BalBas + 1 : BDT.ConcBas(2) = BDT.BalBas + 1
        BDT_Solv = CloneObj(BDT)
        BDT_Solv.nViA = 1 : BDT_Solv.A.ID = {"", "[C<2:1>]"} : BDT_Solv.A.OutV = {0, 0.3}
        TakeVirtResults()
        Assert.Equal(0.3, BDT.C.OutV(1, 1))
        Assert.Equal({BDT.BalBas, BDT.BalBas + 1}, {BDT.ConcBas(1), BDT.ConcBas(2)})
    End Sub

    ' Dixon's r21 (11 to 13 values) and r22 (14 to 20) take the high end's gap over the range
    ' without the lowest one or two values: 15 after 1 to 10 gives 6 / 13 = 0.46, below 0.575;
    ' 19 after 1 to 13 gives 7 / 16 = 0.44, below 0.546. Neither is an outlier.
    <Fact>
    Public Sub DeanDixon_HighEndRatioOfElevenAndMoreValues()
        Dim Hi1 As Boolean, HiN As Boolean
        Assert.False(DeanDixTest(11, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 15}, Hi1, HiN))
        Assert.False(HiN)
        Assert.False(DeanDixTest(14, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 19}, Hi1, HiN))
        Assert.False(HiN)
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
            Dim Head As String = Trial.ToString.PadLeft(10)
            Assert.Contains(Rows, Function(r) r.StartsWith(Head))
        Next
        Assert.Contains(Rows, Function(r) r.Contains("Qmin-CRIT") AndAlso r.Contains("3.840"))
        Assert.False(G_MonteCarlo)
    End Sub

    ' Variants (Pro: the test begins behind the edition check): Solver > Variants, New, Open,
    ' change S1 to 104 and save, run the variant (S1 reconciled to 104 - 4 * 9 / 8.5), compare it
    ' with the base task in the comparison workbook.
    <Fact>
    Public Sub Variant_IsCreatedRunAndCompared()
        Assert.Equal(0, SolverTask.Solve())
        File.Delete(WRK.Path & WRK.JustName & "@V.ACCDB")
        TSK.AppVersion = 3
        Try
            ' As Solver > Variants prepares them (frmGUI Solver_Click 19).
            BDT_Curr = CloneObj(BDT) : BDT_Curr2 = CloneObj(BDT)
            RememberTask()
            WorkMode.wMode = 7 : WorkMode.OMode = 1800
            Dim Sames(-1, -1) As String
            VariantsAsBase(Nothing, Sames)
            ClearValuesInAllVariants()
            Using Vari As New frmVari
                Vari.Show()
                Vari.txtHeader.Text = "More feed" : Vari.cboParam.SelectedIndex = 0
                Vari.cmdNew.PerformClick()
                Assert.Equal(1, GetMaxVariantID(False))
                Vari.List1.SelectedIndex = 0
                Vari.cmdOpen.PerformClick()
            End Using
            Assert.Equal(1, BDT.Vari.ID)
            ' The edit and the save that IsVariantSaved does once its question is answered.
            BDT.Strm.InV(1) = 104
            SaveVariant()
            Dim Rows(-1, -1) As String
            Variant2Array(1, Rows)
            Assert.Equal("S1", Rows(0, 8)) : Assert.Equal("104", Rows(0, 10))
            Dim OK As Boolean
            RunVariant(1, Nothing, OK)
            Assert.True(OK)
            Assert.Equal(104 - 4 * 9 / 8.5, BDT_Solv.Strm.OutV(1), 6)
            Dim Started As Date = Now.AddSeconds(-1)
            Using Vari As New frmVari
                Vari.Show()
                Vari.List1.SelectedIndex = 0
                Vari.cmdCompare.PerformClick()
            End Using
            Dim Book As String = (G_Exc.PathXLS & G_Exc.NameXLS).Replace("\", "/")
            Assert.True(File.GetLastWriteTime(Book) >= Started)
            Using Pkg As New OfficeOpenXml.ExcelPackage(New FileInfo(Book))
                Dim Cells = Pkg.Workbook.Worksheets.SelectMany(Function(w) w.Cells.Select(Function(c) c.Text)).ToList()
                Assert.Contains("S1", Cells) : Assert.Contains("104", Cells)
            End Using
        Finally
            TSK.AppVersion = 0
            WorkMode.wMode = 0 : G_VariMode = False
        End Try
    End Sub

    ' The variables that stored variants share with the task, as Solver > Variants lists them first:
    ' fifteen variants that each keep S1, S2 and S3 of the unsolved task give 45 rows, more rows
    ' than the task has variables.
    <Fact>
    Public Sub VariantsAsBase_ListsEveryVariantsSharedVariables()
        SolverTask.Build()
        File.Delete(WRK.Path & WRK.JustName & "@V.ACCDB")
        TSK.AppVersion = 3
        Try
            Assert.True(AreVariantsCreated(Nothing))
            Assert.True(IsVariOpen())
            For v As Integer = 1 To 15
                SaveTabVariant(v, "V" & v, 0)
                For s As Integer = 1 To 3
                    SaveVari2Row(v, "MF", s, "S" & s, 0, "", "KG/S", ValTP.M, "", "", "")
                Next s
            Next v
            Dim Sames(-1, -1) As String
            VariantsAsBase(Nothing, Sames)
            Assert.Equal(45, UBound(Sames, 1))
            Assert.Equal({"15", "MF", "S3"}, {Sames(45, 0), Sames(45, 1), Sames(45, 2)})
        Finally
            TSK.AppVersion = 0
        End Try
    End Sub

    ' Simulations as the automatic run (/A=AS) starts them: simulation 1 sets S1 to 100 and 110
    ' and reads S2 and S3; each scenario is solved (S2 = 60 + 2.25 (S1 - 95) / 8.5) and the table
    ' goes to <task>@S1.XLSX.
    <Fact>
    Public Sub Simulations_SolveEachScenario()
        Assert.Equal(0, SolverTask.Solve())
        File.Delete(WRK.Path & WRK.JustName & "@S1.CFG")
        SIM_Save(1, "INPUT", "S<S1>") : SIM_Save(1, "OUTPUT", "S<S2>,S<S3>")
        File.WriteAllLines(WRK.Path & WRK.JustName & "@S1.DAT", {"S<S1>", "100", "110"})
        Dim Book As String = Path.Combine(WRK.Path, WRK.JustName & "@S1.XLSX")
        File.Delete(Book)
        TSK.AutoMode = True : SEL.SelID = "1"
        Try
            RunSimulations()
        Finally
            TSK.AutoMode = False
        End Try
        Using Pkg As New OfficeOpenXml.ExcelPackage(New FileInfo(Book))
            Dim Values = Pkg.Workbook.Worksheets.SelectMany(Function(w) w.Cells.Select(Function(c) c.Value)).
                OfType(Of Object).Select(Function(v) Val(CStr(v))).ToList()
            Assert.Contains(Values, Function(v) Math.Abs(v - (60 + 2.25 * 5 / 8.5)) < 0.001)
            Assert.Contains(Values, Function(v) Math.Abs(v - (60 + 2.25 * 15 / 8.5)) < 0.001)
        End Using
        ' The task's own data are back after the scenarios.
        Assert.Equal(100.0, BDT.Strm.InV(1))
    End Sub

    ' A user equation S2 - S3 = 0 ([S<2>]-[S<3>] as the task stores it) joins the node balance:
    ' A = [1 -1 -1; 0 1 -1], r = (5, 25), A S A' = diag(8.5, 4.5), so x = m - S A' (r1/8.5, r2/4.5).
    <Fact>
    Public Sub UserEquation_JoinsTheReconciliation()
        SolverTask.Build()
        BDT.UDE.n = 1 : RedimPresUDE(1)
        BDT.UDE.ID(1) = "U1" : BDT.UDE.Body(1) = "[S<2>]-[S<3>]" : BDT.UDE.Used(1) = 1
        BDT_Init = CloneObj(BDT)
        SLV.UzivVyp = 1
        TSK.AutoMode = True
        Try
            Assert.Equal(0, RunBase(0))
        Finally
            TSK.AutoMode = False
        End Try
        Assert.Equal(2, SLV.NEQ)
        Assert.Equal(100 - 4 * 5 / 8.5, BDT_Solv.Strm.OutV(1), 6)
        Assert.Equal(60 - 2.25 * (25 / 4.5 - 5 / 8.5), BDT_Solv.Strm.OutV(2), 6)
        Assert.Equal(BDT_Solv.Strm.OutV(2), BDT_Solv.Strm.OutV(3), 6)
    End Sub

    ' Element balance: an element that makes 0.1 of the water's mass flows with each stream
    ' (DerivIR_M: sign 0.1 at the flow), and the variable that gives its content moves the element
    ' flow in proportion (DerivIR_V: sign dConc / A). Heated node: the heat flow S3 leaves N1 with
    ' its enthalpy 1 (DerivHNS_M: -1 at its flow).
    <Fact>
    Public Sub JacobianBuilders_ElementAndHeatEntries()
        SolverTask.Build()
        BDT.A.n = 1 : RedimPresAux(1)
        BDT.A.ID(1) = "H%" : BDT.A.Tp(1) = ValTP.M : BDT.A.InV(1) = 10 : BDT.A.MErr(1) = 1
        BDT.EnS(3) = 1
        BDT.HNode.n = 1 : RedimPresHNodes1(1) : RedimPresHNodes2(1, 3) : BDT.HNode.Node(1) = 1
        Assert.Equal(0, Prepare())
        ELM.n = 1 : RedimPresElems(1, 1, ELM) : ELM.ID(1) = "H" : ELM.Frac(1, 1) = 0.1 : ELM.Aux(1, 1) = 1
        ReDim SLV.IX(1, SLV.NX) : ReDim SLV.GX(10) : SLV.KGX = 1 : SLV.iEQ = 1
        Dim X = Function(c As Integer) If(SLV.IX(1, c) = 0, 0.0, SLV.GX(SLV.IX(1, c)))
        Dim CV() As Double = Nothing
        Dim Flw As Double = -GetEFlowStream(2, 1, False, CV)
        Assert.Equal(-6.0, Flw, 9)
        DerivIR_M(-1, 2, 1, Flw, True)
        Assert.Equal(-0.1, X(SLV.iHmot(2)), 6)
        DerivIR_V(1, 1, 1, 1, 10.0, True)
        Assert.Equal(1.0, X(SLV.iRuz(1)), 9)
        Dim Err As Boolean
        DerivHNS_M(1, 3, 1, 0, Err)
        Assert.False(Err)
        Assert.Equal(-1.0, X(SLV.iHmot(3)), 6)
    End Sub

    ' Two components, three nodes (the example task TASK/EXAMPLE.BDT: mixer, separator, tank; the
    ' measured flows and compositions do not balance). With quadratic programming the solver
    ' reaches the weighted least-squares optimum, checked by an independent Lagrange-Newton
    ' solution of the same equations (component balances, sum of fractions = 1): QMIN 3.551.
    <Fact>
    Public Sub TwoComponents_SQP_ReachesTheLeastSquaresOptimum()
        SolverTask.Build()
        File.Copy(Path.Combine(TestApp.AppDir.TrimEnd("\"c), "TASK", "EXAMPLE.BDT"), WRK.Path & "EXAMPLE.BDT", True)
        WRK.JustName = "EXAMPLE"
        Assert.True(Task_Load())
        DefResultFiles(WRK.Path, WRK.JustName) : RF.LOG = WRK.Path & "RECON.LOG"
        SLV.BilSlo = 1 : SLV.BilTep = 0 : SLV.SQPD = 1 : SLV.SQP = 3
        TSK.AutoMode = True
        Try
            Assert.Equal(0, RunBase(0))
        Finally
            TSK.AutoMode = False
        End Try
        Assert.Equal(3.551, SLV.QMIN, 3)
        Dim Expected() As Double = {10.007, 5.058, 15.065, 7.637, 7.428, 7.637}
        For s As Integer = 1 To 6
            Assert.Equal(Expected(s - 1), BDT_Solv.Strm.OutV(s), 2)
        Next s
        Assert.Equal(79.94, BDT_Solv.C.OutV(1, 1), 2)
        Assert.Equal(54.78, BDT_Solv.C.OutV(3, 1), 2)
    End Sub

    ' A library caller (CalculateModel) hands the opening values of the stock stream S3 in the
    ' order of their tags: its amount at the start of the period (5), then its temperature then
    ' (45). The opening stream S3&PZ takes the previous temperature T1&PZ; S3 keeps T1.
    <Fact>
    Public Sub Library_OpeningValuesGoToTheOpeningStream()
        SolverTask.Build()
        BDT.StS(3) = 1 : BDT.nStS = 1
        BDT.T.n = 1 : UpdateArrays()
        BDT.T.ID(1) = "T1" : BDT.T.Tp(1) = ValTP.M : BDT.T.InV(1) = 50 : BDT.T.MErr(1) = 1
        BDT.sTemp(3).Var = 1
        BDT.BalTime2 = "04.05.2024 10:00" : BDT.BalTime1 = GetBalTime1(BDT.BalTime2)
        BDT_Init = CloneObj(BDT)
        TSK.DLLMode = True
        Try
            Dim ErrNum As Integer = -1
            Assert.Equal(0, CalculateModel({"M&S3&PZ", "T&T1&PZ"}, {"5", "45"}, 0, ErrNum))
        Finally
            TSK.DLLMode = False
        End Try
        Dim Opening As Integer = GetVectorIdx(1, "S3&PZ", BDT_Anal.Strm.ID)
        Assert.Equal("T1", BDT_Anal.T.ID(BDT_Anal.sTemp(3).Var))
        Assert.Equal("T1&PZ", BDT_Anal.T.ID(BDT_Anal.sTemp(Opening).Var))
        Assert.Equal(BDT_Anal.T.InV(1) - 5, BDT_Anal.T.InV(BDT_Anal.sTemp(Opening).Var), 6)
    End Sub

    ' The stock stream S3 has its amount for the hour 08:00-09:00 in the task's history (Task >
    ' history > create, store results); then it gets the temperature T1. Solving the next hour
    ' takes the opening amount from the history, but not the opening temperature, which is not
    ' there: the run asks first whether the values are to be updated, as it asks for an amount.
    <Fact>
    Public Sub OpeningTemperatureMissingFromTheHistoryIsToConfirm()
        SolverTask.Build()
        WRK.JustName = "STOCK" : DefResultFiles(WRK.Path, WRK.JustName)
        File.WriteAllText(WRK.Path & "STOCK.BDT", "")
        CloseHistory(True) : KillHistoryFile(WRK.Path, WRK.JustName)
        TSK.AppVersion = 3 : USR.ID = "TEST"
        Try
            Using D As New DialogAnswerer
                D.OnForm = Sub(F)
                               If TypeOf F Is frmStock Then DirectCast(F, frmStock).cmdOK.PerformClick() Else F.Close()
                           End Sub
                Dim G As frmGUI = MainWindow()
                G.SetAllMenus() : G.mnuTaskHistory0.PerformClick()
                BDT.StS(3) = 1 : BDT.nStS = 1 : BDT_Init = CloneObj(BDT)
                BDT.BalTime2 = "04.05.2024 09:00" : BDT.BalTime1 = GetBalTime1(BDT.BalTime2)
                TSK.AutoMode = True : Assert.Equal(0, RunBase(0)) : TSK.AutoMode = False
                G.SetAllMenus() : G.mnuTaskHistory1.PerformClick()
                BDT.T.n = 1 : UpdateArrays()
                BDT.T.ID(1) = "T1" : BDT.T.Tp(1) = ValTP.M : BDT.T.InV(1) = 50 : BDT.T.MErr(1) = 1
                BDT.sTemp(3).Var = 1
                BDT.BalTime2 = "04.05.2024 10:00" : BDT.BalTime1 = GetBalTime1(BDT.BalTime2)
                BDT_Init = CloneObj(BDT)
                D.Answer = "No" : D.Texts.Clear()
                RunBase(0)
                Assert.Contains(D.Texts, Function(T) T.Contains(Msg(1804)))
            End Using
        Finally
            TSK.AutoMode = False : TSK.AppVersion = 0 : USR.ID = ""
            CloseHistory(True) : KillHistoryFile(WRK.Path, WRK.JustName)
        End Try
    End Sub

End Class
