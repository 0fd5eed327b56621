Imports System.IO

''' <summary>
''' A small task made through the program's own structures: node N1 with the measured inlet S1
''' (from the environment) and the measured outlets S2 and S3. The measured flows do not balance
''' (100 - 60 - 35 = 5), so the reconciliation spreads the difference by the weights MErr².
''' </summary>
Public Module SolverTask

    Public Sub Build(Optional ByVal S1 As Double = 100, Optional ByVal S2 As Double = 60, Optional ByVal S3 As Double = 35)
        TestApp.Start()
        InitReconVariables() : InitSolverVariables()
        BDT.BalStep = 60
        DefaultUnits()
        BDT.C.n = 1 : RedimPresComps(3, 1)
        BDT.C.ID(1) = "WATER" : BDT.C.DtbID(1) = "WATER" : BDT.C.MW(1) = 18.015
        BDT.Node.n = 1 : RedimPresNodes(1)
        BDT.Node.ID(0) = "ENVIRON" : BDT.Node.ID(1) = "N1" : BDT.Node.BaN(1) = 1
        BDT.Strm.n = 3 : RedimPresStrms(3) : RedimPresIncid(3, 1)
        RedimPresGUI(CFG.IncidMax, CFG.FractMax)
        Dim Vals() As Double = {0, S1, S2, S3}
        Dim Errs() As Double = {0, 2, 1.5, 1.5}
        For s As Integer = 1 To 3
            BDT.Strm.ID(s) = "S" & s : BDT.MS(s) = s
            BDT.Strm.Tp(s) = ValTP.M : BDT.Strm.InV(s) = Vals(s) : BDT.Strm.OutV(s) = Vals(s) : BDT.Strm.MErr(s) = Errs(s)
            BDT.FlowBas(s) = BDT.BalBas : BDT.ConcBas(s) = BDT.BalBas
            BDT.C.Tp(s, 1) = ValTP.f : BDT.C.InV(s, 1) = 1 : BDT.C.OutV(s, 1) = 1
        Next s
        ' S1 enters N1 from the environment; S2 and S3 leave it.
        BDT.SN1(1) = 0 : BDT.SN2(1) = 1 : BDT.SN1(2) = 1 : BDT.SN2(2) = 0 : BDT.SN1(3) = 1 : BDT.SN2(3) = 0
        BDT.Node.nInS(1) = 3
        BDT.Node.InS(1, 1) = 1 : BDT.Node.InS(1, 2) = -2 : BDT.Node.InS(1, 3) = -3
        SLV.BilSlo = 0 : SLV.BilTep = 0 : SLV.HydrVyp = 0 : SLV.UzivVyp = 0
        SLV.IterMax = 10 : SLV.QXB = 0.001 : SLV.QEB = 0.01 : SLV.QNH = 0.001
        BDT_Init = CloneObj(BDT)
        ' The task file must exist for RunBase; it is written by the program itself.
        Dim Dir As String = Path.Combine(Path.GetTempPath(), "solvertask")
        Directory.CreateDirectory(Dir)
        WRK.Path = Dir & "\" : WRK.JustName = "T3S" : WRK.Ext = ".BDT"
        DefResultFiles(WRK.Path, WRK.JustName)
        RF.LOG = Path.Combine(Dir, "RECON.LOG")
        File.WriteAllText(Path.Combine(Dir, "T3S.BDT"), "")
    End Sub

End Module
