Imports System.IO

''' <summary>
''' Small tasks made through the program's own structures. One node: N1 with the measured inlet
''' S1 (from the environment) and the measured outlets S2 and S3; the measured flows do not
''' balance (100 - 60 - 35 = 5), so the reconciliation spreads the difference by the weights
''' MErr². Two nodes: S3 is unmeasured and goes on to N2, which S4 (measured 38) leaves; S3 is
''' then computed and the one redundancy is S1 - S2 - S4 = 2.
''' </summary>
Public Module SolverTask

    Public Sub Build(Optional ByVal TwoNodes As Boolean = False)
        TestApp.Start()
        InitReconVariables() : InitSolverVariables()
        BDT.BalStep = 60
        DefaultUnits()
        Dim nS As Integer = If(TwoNodes, 4, 3), nN As Integer = If(TwoNodes, 2, 1)
        BDT.C.n = 1 : RedimPresComps(nS, 1)
        BDT.C.ID(1) = "WATER" : BDT.C.DtbID(1) = "WATER" : BDT.C.MW(1) = 18.015
        BDT.Node.n = nN : RedimPresNodes(nN)
        BDT.Node.ID(0) = "ENVIRON"
        For n As Integer = 1 To nN
            BDT.Node.ID(n) = "N" & n : BDT.Node.BaN(n) = 1
        Next n
        BDT.Strm.n = nS : RedimPresStrms(nS) : RedimPresIncid(nS, nN)
        RedimPresGUI(CFG.IncidMax, CFG.FractMax)
        Dim Vals() As Double = {0, 100, 60, 35, 38}
        Dim Errs() As Double = {0, 2, 1.5, 1.5, 1.5}
        Dim From() As Integer = {0, 0, 1, 1, 2}
        Dim Into() As Integer = {0, 1, 0, If(TwoNodes, 2, 0), 0}
        For s As Integer = 1 To nS
            BDT.Strm.ID(s) = "S" & s : BDT.MS(s) = s
            BDT.Strm.Tp(s) = ValTP.M : BDT.Strm.InV(s) = Vals(s) : BDT.Strm.OutV(s) = Vals(s) : BDT.Strm.MErr(s) = Errs(s)
            BDT.FlowBas(s) = BDT.BalBas : BDT.ConcBas(s) = BDT.BalBas
            BDT.C.Tp(s, 1) = ValTP.f : BDT.C.InV(s, 1) = 1 : BDT.C.OutV(s, 1) = 1
            BDT.SN1(s) = From(s) : BDT.SN2(s) = Into(s)
        Next s
        If TwoNodes Then BDT.Strm.Tp(3) = ValTP.n : BDT.Strm.MErr(3) = 0
        IncidStreams()
        SLV.BilSlo = 0 : SLV.BilTep = 0 : SLV.HydrVyp = 0 : SLV.UzivVyp = 0
        SLV.IterMax = 10 : SLV.QXB = 0.001 : SLV.QEB = 0.01 : SLV.QNH = 0.001
        BDT_Init = CloneObj(BDT)
        ' The task file must exist for RunBase.
        Dim Dir As String = Path.Combine(Path.GetTempPath(), "solvertask")
        Directory.CreateDirectory(Dir)
        WRK.Path = Dir & "\" : WRK.JustName = "T" & nS & "S" : WRK.Ext = ".BDT"
        DefResultFiles(WRK.Path, WRK.JustName)
        RF.LOG = Path.Combine(Dir, "RECON.LOG")
        File.WriteAllText(Path.Combine(Dir, WRK.JustName & WRK.Ext), "")
    End Sub

    ''' <summary>
    ''' Builds and solves a task as an automatic run does (no drawing or viewer); the analyses
    ''' then work on BDT_Anal as the Solver menu hands it to them.
    ''' </summary>
    Public Function Solve(Optional ByVal TwoNodes As Boolean = False) As Integer
        Build(TwoNodes)
        TSK.AutoMode = True
        Try
            Return RunBase(0)
        Finally
            TSK.AutoMode = False
        End Try
    End Function

End Module
