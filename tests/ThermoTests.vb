Imports System.Reflection
Imports System.Windows.Forms

Public Class ThermoTests

    ' The program's state these tests change, put back by Restore.
    Private Shared SavedBDT As TypeBDT, SavedData As String, SavedFch As TypeFCH

    ''' <summary>
    ''' A task of one stream of two components (by default AIR, 76.7 % nitrogen and 23.3 % oxygen by
    ''' mass) that the chemical database DATA/RFCH.ACCDB describes, as frmComp leaves it.
    ''' </summary>
    Private Shared Sub BuildTask(Optional ByVal Comp1 As String = "Nitrogen", Optional ByVal Comp2 As String = "Oxygen",
                                    Optional ByVal Share1 As Double = 76.7)
        TestApp.Start()
        SavedBDT = CloneObj(BDT) : SavedData = PathTo.Data : SavedFch = FCH
        PathTo.Data = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c, "\"c) & "\DATA\"
        InitReconVariables() : InitSolverVariables()
        BDT.U = New TypeU
        DefaultUnits()
        BDT.C.n = 2 : RedimPresComps(1, 2)
        BDT.C.ID(1) = "C1" : BDT.C.DtbID(1) = Comp1
        BDT.C.ID(2) = "C2" : BDT.C.DtbID(2) = Comp2
        BDT.Node.n = 0 : RedimPresNodes(0)
        BDT.Strm.n = 1 : RedimPresStrms(1) : RedimPresIncid(1, 0)
        BDT.Strm.ID(1) = "AIR" : BDT.MS(1) = 1
        BDT.FlowBas(1) = BDT.BalBas : BDT.ConcBas(1) = BDT.BalBas
        BDT.C.Tp(1, 1) = ValTP.f : BDT.C.InV(1, 1) = Share1 : BDT.C.OutV(1, 1) = Share1
        BDT.C.Tp(1, 2) = ValTP.f : BDT.C.InV(1, 2) = 100 - Share1 : BDT.C.OutV(1, 2) = 100 - Share1
        FCH.Dbs = Nothing
        InitFchVariables()
    End Sub

    Private Shared Sub Restore()
        InitFchVariables()
        FCH = SavedFch : FCH.Dbs = Nothing
        BDT = SavedBDT : PathTo.Data = SavedData
        InitFchVariables()
    End Sub

    ' IAPWS-IF97 verification points (the release's tables 5, 15, 33, 35, 42) as the program's
    ' water model functions give them, in Pa, K, J/kg, J/(kg K) and kg/m3.
    <Fact>
    Public Sub SteamProperties_MatchIF97TablePoints()
        TestApp.Start()
        Dim CErr As Boolean, X As Double, ErrNum As Integer
        ' Region 4: saturation pressure and temperature.
        Assert.Equal(3536.58941, GetSP(0, -2, 300, CErr), 3) : Assert.False(CErr)
        Assert.Equal(2638897.76, GetSP(0, -2, 500, CErr), 0)
        Assert.Equal(372.755919, GetST(0, -1, 100000, CErr), 5) : Assert.False(CErr)
        Assert.Equal(584.149488, GetST(0, -1, 10000000, CErr), 5)
        ' Region 1 at 3 MPa, 300 K.
        Assert.Equal(115331.273, GetEnthWater(-3, 300, 3000000, 0, 0, CErr), 1) : Assert.False(CErr)
        Assert.Equal(392.294792, GetEntroWater3(300, 3000000, X, ErrNum) * 1000, 4)
        Assert.Equal(1, X)
        Assert.Equal(1 / 0.00100215168, GetDensWater3(300, 3000000, X, ErrNum), 3)
        Assert.Equal(4.17301218, GetHCapacWater3(300, 3000000, X, ErrNum), 6)
        ' Region 1 backward T(p, s) (the release's table 9) at 80 MPa, 3 kJ/(kg K).
        Assert.Equal(565.899909, TPS1N(80000000, 3000), 5)
        ' Region 2 at 3500 Pa, 300 K and at 30 MPa, 700 K.
        Assert.Equal(2549911.45, GetEnthWater(-3, 300, 3500, 0, 0, CErr), 0)
        Assert.Equal(1 / 39.4913866, GetDensWater3(300, 3500, X, ErrNum), 8)
        Assert.Equal(0, X)
        Assert.Equal(2631494.74, GetEnthWater(-3, 700, 30000000, 0, 0, CErr), 0)
        Assert.Equal(10.3505092, GetHCapacWater3(700, 30000000, X, ErrNum), 5)
        ' Region 3: 650 K and the pressure of 500 kg/m3.
        Assert.Equal(500, GetDensWater3(650, 25583701.8, X, ErrNum), 4)
        Assert.Equal(1863430.19, GetEnthWater(-3, 650, 25583701.8, 0, 0, CErr), 0)
        ' Region 5 at 0.5 MPa, 1500 K.
        Assert.Equal(5219768.55, GetEnthWater(-3, 1500, 500000, 0, 0, CErr), 0)
        Assert.Equal(9654.08875, GetEntroWater3(1500, 500000, X, ErrNum) * 1000, 3)
        ' Saturated liquid and vapour at 1 MPa (IF97: 762.68 kJ/kg; steam tables: 2777.1 kJ/kg), and the
        ' viscosity of liquid water at 25 °C, 0.1 MPa (IAPWS 2008: 890.0 µPa s).
        Assert.Equal(762683, GetEnthWater(-1, 0, 1000000, 1, 0, CErr), 100.0)
        Assert.Equal(2777100, GetEnthWater(-1, 0, 1000000, 0, 0, CErr), 100.0)
        Dim XE As Double, Dens As Double
        Assert.Equal(0.00089, GetViscWater(-3, 298.15, 100000, 0, XE, Dens, CErr), 6)
        ' Model -5 keeps to the vapour side: liquid at 25 °C, 0.1 MPa gives saturated vapour values near 348 K
        ' (about 11 µPa s and 0.24 kg/m3).
        Assert.InRange(GetViscWater(-5, 298.15, 100000, 0, XE, Dens, CErr), 0.00001, 0.000012)
        Assert.InRange(Dens, 0.2, 0.3)
        ' Above the critical pressure there is no saturation line.
        GetST(0, -1, 25000000, CErr)
        Assert.True(CErr)
    End Sub

    ' Liquid water at 3 MPa, 500 K through the program's steam calls (IF97 table 5: h 975.542 kJ/kg,
    ' v 0.00120242 m3/kg, s 2.58042 kJ/(kg K), cp 4.65581 kJ/(kg K)); every region-1 term counts here.
    <Fact>
    Public Sub Steam_LiquidAt500K3MPa_MatchesIF97()
        TestApp.Start()
        Dim H, V, X, S, Visc, Cp As Double, Reg As Integer
        Assert.Equal(0, CalcSteam3(3000000, 500, H, V, X, Reg, S))
        Assert.Equal(975.542, H, 3)
        Assert.Equal(0.00120242, V, 8)
        Assert.Equal(2.58042, S, 5)
        Assert.Equal(0, CalcSteam3X(3000000, 500, V, X, Visc, Cp, Reg, S))
        Assert.Equal(4.65581, Cp, 5)
    End Sub

    ' Accessories > steam at saturation: in the mode that computes the temperature, a pressure
    ' and a wetness typed in give the saturation state; a negative pressure is incalculable.
    <Fact>
    Public Sub SteamAtSaturation_ShowsTheStateOfATypedPressure()
        TestApp.Start()
        Dim OldU As TypeU = BDT.U
        BDT.U.Temp = "C" : BDT.U.Pres = "KPA" : BDT.U.Wetn = "%" : BDT.U.Spen = "J/KG" : BDT.U.Dens = "KG/M^3"
        Dim F As New frmH2O
        Try
            F.Show()
            F.optF1.Checked = True
            TypeInto(F, "txtP", "1000")
            TypeInto(F, "txtX", "100")
            Assert.Equal("179.886", F.lblV3.Text)
            Assert.Equal(762683, Val(F.lblV7.Text), 0)
            Assert.Equal(2138.4, Val(F.lblV8.Text), 1)
            Assert.Equal(887.1, Val(F.lblV9.Text), 1)
            TypeInto(F, "txtX", "0")
            Assert.Equal(2777120, Val(F.lblV7.Text), 0)
            Assert.Equal(5.145, Val(F.lblV9.Text), 3)
            TypeInto(F, "txtP", "-5")
            Assert.Equal("incalculable", F.lblV3.Text)
            Assert.Equal("incalculable", F.lblV7.Text)
        Finally
            F.Close()
            BDT.U = OldU
        End Try
    End Sub

    ''' <summary>The text typed into one of frmH2O's boxes, ending with the key's release.</summary>
    Private Shared Sub TypeInto(ByVal F As frmH2O, ByVal Box As String, ByVal Text As String)
        Dim Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public
        DirectCast(GetType(frmH2O).GetProperty(Box, Flags).GetValue(F), TextBox).Text = Text
        GetType(frmH2O).GetMethod(Box & "_KeyUp", Flags).Invoke(F, {Nothing, New KeyEventArgs(Keys.D0)})
    End Sub

    ' A gas stream's density (ideal gas, -15) and enthalpy (ideal gas, -8) from its components'
    ' molecular weights and heat capacities in the database; a model that needs API2005.dll,
    ' absent here, ends in its error instead.
    <Fact>
    Public Sub GasStream_DensityAndEnthalpyComeFromTheDatabase()
        BuildTask()
        Try
            Dim CErr As Boolean, W As Double
            ' 101325 Pa · 28.851 kg/kmol / (8314.46 J/(kmol K) · 300 K)
            Assert.Equal(1.172, GetStrmDens(1, -15, 300, 101325, 0, W, CErr), 3)
            Assert.False(CErr)
            Assert.Equal(28.014, BDT.C.MW(1), 3) : Assert.Equal(31.998, BDT.C.MW(2), 3)
            ' Air takes about 1.01 kJ/(kg K) between 300 and 400 K.
            Dim H300 As Double = GetStrmEnth(1, -8, 300, 101325, 0, CErr)
            Assert.False(CErr)
            Dim H400 As Double = GetStrmEnth(1, -8, 400, 101325, 0, CErr)
            Assert.Equal(101600, H400 - H300, 100.0)
            ' Soave-Redlich-Kwong needs API2005.dll: an error, no exception.
            Assert.Equal(0, GetStrmDens(1, -13, 300, 101325, 0, W, CErr))
            Assert.True(CErr)
        Finally
            Restore()
        End Try
    End Sub

    ' An exchanger whose cold stream is AIR, on a molar balance: its molecular weight is AIR's.
    <Fact>
    Public Sub ExchangerStream_MolecularWeightIsItsStreams()
        BuildTask()
        Try
            BDT.Exch.n = 1 : RedimPresExchs(1) : BDT.Exch.CS(1) = 1
            BDT.BalBas = 1
            Dim MW, Dens As Double, CErr As Boolean
            PropsHE(1, "CI", MW, Dens, CErr)
            Assert.False(CErr)
            Assert.Equal(28.851, MW, 3)
        Finally
            Restore()
        End Try
    End Sub

    ' AIR (ideal gas, -15, at 300 K and 101325 Pa) with its concentrations by volume: its molecular
    ' weight weighs the components by those shares, 0.767 * 28.014 + 0.233 * 31.998, and on a mass
    ' balance nitrogen's correction to mass is its density over the mixture's at that state, 28.014 / 28.942.
    <Fact>
    Public Sub VolumeConcentrations_GiveTheStreamsMolecularWeightAndMassCorrection()
        BuildTask()
        Try
            BDT.T.n = 1 : BDT.P.n = 1 : UpdateArrays()
            BDT.T.OutV(1) = 300 : BDT.P.OutV(1) = 101325
            BDT.SModel(1).Var = 15 : BDT.sTemp(1).Var = 1 : BDT.SPres(1).Var = 1
            BDT.ConcBas(1) = 2
            Dim CErr As Boolean
            Assert.Equal(28.942, GetStrmMW(1, 300, 101325, CErr), 3)
            Assert.False(CErr)
            Dim Cor, Cor2 As Double
            CalcConcCor(1, 1, Cor, Cor2, CErr)
            Assert.False(CErr)
            Assert.Equal(28.014 / 28.942, Cor, 3)
        Finally
            Restore()
        End Try
    End Sub

    ' Natural gas viscosity (-14) of methane at 300 K and 1 atm: about 11.1 µPa s measured.
    <Fact>
    Public Sub NaturalGas_ViscosityOfMethane()
        BuildTask("Methane", "Nitrogen", 100)
        Try
            Dim CErr As Boolean, W, Dens As Double
            Assert.InRange(GetStrmVisc(1, -14, 300, 101325, 0, W, Dens, CErr), 0.0000106, 0.0000116)
        Finally
            Restore()
        End Try
    End Sub

    ' Cubics whose roots lie symmetric about b / 3 (R = 0): (x - 1)(x - 3)(x - 5) has its three
    ' real roots, (x - 2)^3 + (x - 2) the one root 2.
    <Fact>
    Public Sub CubicWithRootsSymmetricAboutTheShift()
        Dim X1, X2, X3 As Double
        SolveCubicEquation(-9, 23, -15, X1, X2, X3)
        Assert.Equal({1.0, 3.0, 5.0}, {X1, X2, X3}.OrderBy(Function(x) x).Select(Function(x) Math.Round(x, 6)))
        SolveCubicEquation(-6, 13, -10, X1, X2, X3)
        Assert.Equal({2.0, 2.0, 2.0}, {X1, X2, X3}.Select(Function(x) Math.Round(x, 6)))
    End Sub

    ' The conversions between mass, mole and volume fractions that the property models use.
    <Fact>
    Public Sub FractionConversions()
        Dim X() As Double = {0, 20, 30, 50}
        ReconcConc(X)
        Assert.Equal({0, 0.2, 0.3, 0.5}, X)
        BuildTask()
        Try
            Dim xMole() As Double = Nothing, MWm As Double, OK As Boolean, CErr As Boolean
            BDT.C.MW(1) = 28.014 : BDT.C.MW(2) = 31.998 : BDT.C.MwOK = True
            MasToMolFract({0, 0.767, 0.233}, xMole, MWm, OK)
            Assert.True(OK)
            Assert.Equal(0.789916, xMole(1), 6) : Assert.Equal(28.851, MWm, 3)
            ' Mass fractions of the stream itself (its concentrations in %), through mole fractions.
            Dim xMas() As Double = Nothing
            CalcMassFractions(1, xMas, CErr)
            Assert.False(CErr)
            Assert.Equal(0.767, xMas(1), 6)
            ' Ideal-gas volume fractions at one T and P are the mole fractions.
            VolToMolFract(1, -15, 300, 101325, 0, False, {0, 0.79, 0.21}, xMole, MWm, CErr)
            Assert.False(CErr)
            Assert.Equal(0.79, xMole(1), 6)
            ' A component without a molecular weight and a share of the mass: no conversion.
            BDT.C.MW(2) = 0
            MasToMolFract({0, 0.767, 0.233}, xMole, MWm, OK)
            Assert.False(OK)
        Finally
            Restore()
        End Try
    End Sub

    ' The stream phase check's data: Wilson pairs (T in C, P in mmHg in the workbook) and
    ' Chao-Seader parameters of the task's components, read from DATA/Wilson.XLS and ChaoSead.XLS
    ' through the Excel provider; the flash of an equimolar methanol-water feed at 1 atm then
    ' finds its bubble point below its dew point.
    <Fact>
    Public Sub PhaseCheck_ReadsItsWorkbooks()
        BuildTask("Methanol", "Water", 64)
        Try
            Dim W As TWilson, CS As TChaoSead
            ProvideWilsonForTask(W)
            Assert.Equal(2, W.n)
            Assert.Equal("Methanol", W.Nm1(1)) : Assert.Equal(0.37808, W.L12(1)) : Assert.Equal(1.12, W.L21(1))
            Assert.Equal(337.85, W.T(1), 6) : Assert.Equal(101325, W.P(1), 0.5)
            ProvideChaoSeadForTask(CS)
            Assert.Equal(2, CS.n)
            Dim T0, P0, X0, H0, TDew, TBubble As Double, ErrNum As Integer
            InitFeed(1, "H", 343.15, 101325, 101325, T0, P0, X0, H0, TDew, TBubble, ErrNum)
            Assert.Equal(0, ErrNum)
            Assert.InRange(TBubble, 330, 350) : Assert.InRange(TDew, TBubble, 373.15)
        Finally
            Restore()
        End Try
    End Sub

    ' Heats of combustion from heats of formation (frmFchC): the flue gases that App_Start lists
    ' (FG.ID) are looked up in the database; methane burns to 50.0 (lower) and 55.5 MJ/kg
    ' (higher), carbon monoxide, which forms no water, to 10.1 MJ/kg both.
    <Fact>
    Public Sub CombustionHeats_FromTheFormationHeatsOfTheFlueGases()
        BuildTask()
        Dim OldFG As Boolean = FG.Known
        Try
            FG.Known = False
            Dim FHeat, Lower, Higher As Double, ErrNum As Integer
            Assert.True(IsTableCHeatCalc("9", FHeat, Lower, Higher, ErrNum))
            Assert.Equal(-74870, FHeat)
            Assert.Equal(50008, Lower, 0) : Assert.Equal(55495, Higher, 0)
            Assert.True(IsTableCHeatCalc("7", FHeat, Lower, Higher, ErrNum))
            Assert.Equal(10103, Lower, 0) : Assert.Equal(Lower, Higher)
        Finally
            FG.Known = OldFG
            Restore()
        End Try
    End Sub

End Class
