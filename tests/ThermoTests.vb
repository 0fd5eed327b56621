Imports System.Windows.Forms

Public Class ThermoTests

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
        ' Saturated liquid and vapour at 1 MPa (steam tables: 762.5 and 2777.1 kJ/kg), and the
        ' viscosity of liquid water at 25 °C, 0.1 MPa (IAPWS 2008: 890.0 µPa s).
        Assert.Equal(762510, GetEnthWater(-1, 0, 1000000, 1, 0, CErr), 100.0)
        Assert.Equal(2777100, GetEnthWater(-1, 0, 1000000, 0, 0, CErr), 100.0)
        Dim XE As Double, Dens As Double
        Assert.Equal(0.00089, GetViscWater(-3, 298.15, 100000, 0, XE, Dens, CErr), 6)
    End Sub

End Class
