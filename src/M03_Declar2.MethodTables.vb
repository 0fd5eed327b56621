' Builds the method tables IHF, IHF2, IHF3 and IHF4, and resizes every per-stream array to a
' shared size. Each table row has an ID string, an optional caption in Desc and five numbers in
' Coef(row, 0 To 4). IHF holds five base rows. IHF2 and IHF3 start from IHF's contents and add
' their own rows after them. IHF4 starts from the finished IHF2 and changes a few rows. The order
' of steps matters: IHF must be filled before it is cloned, and IHF2 must be complete before IHF4
' is taken from it. RedimPresStrms is separate: it sets the upper bound of all stream arrays in
' BDT, GUI and DCS to one value.
Namespace Torlafen.Net
Partial Module M03_Declar2

    ''' <summary>
    ''' Fills all four tables in one pass and sets their captions through M11_DESC2.Msg, but only
    ''' when neither TSK.AutoMode nor TSK.DLLMode is set.
    ''' </summary>
    Public Sub DefIHF()

        Dim V As Integer

        'Preset values

        IHF.n = 5
        IHF.n_Old = IHF.n
        ' ReDim with upper bound n gives indexes 0 to n; only rows 1 to n are filled, so row 0
        ' keeps its default values.
        ReDim IHF.ID(IHF.n)
        ReDim IHF.Desc(IHF.n)
        ' The second dimension 4 gives five columns, 0 to 4, for each row.
        ReDim IHF.Coef(IHF.n, 4)

        '***Con densidad específica

        'Standar H2O
        IHF.ID(1) = "H2O(P,X)" '___________________________________________________
        ' In every table, column 0 of row r holds -r (row 7 of IHF3 holds -7). Columns 1, 2 and 3
        ' are 1 exactly when the ID's parameter list names T, P and X respectively: "(P,X)" gives
        ' 0, 1, 1 and "(T,P)" gives 1, 1, 0.
        IHF.Coef(1, 0) = -1
        IHF.Coef(1, 1) = 0
        IHF.Coef(1, 2) = 1
        IHF.Coef(1, 3) = 1
        IHF.Coef(1, 4) = 0

        'Standar H2O
        IHF.ID(2) = "H2O(T,X)" '___________________________________________________
        IHF.Coef(2, 0) = -2
        IHF.Coef(2, 1) = 1
        IHF.Coef(2, 2) = 0
        IHF.Coef(2, 3) = 1
        IHF.Coef(2, 4) = 0

        'IAPWS-IF97 (P,T) H2O
        IHF.ID(3) = "H2O(T,P)" '____________________________________________________
        IHF.Coef(3, 0) = -3
        IHF.Coef(3, 1) = 1
        IHF.Coef(3, 2) = 1
        IHF.Coef(3, 3) = 0
        IHF.Coef(3, 4) = 0

        ' The later assignment wins, so row 3 ends with column 4 equal to 1. It is the only row in
        ' any table where column 4 is not 0.
        IHF.Coef(3, 4) = 1

        'IAPWS-IF97 (P,T) H2O / Liquid
        IHF.ID(4) = "H2OL(T,P)" '____________________________________________________
        IHF.Coef(4, 0) = -4
        IHF.Coef(4, 1) = 1
        IHF.Coef(4, 2) = 1
        IHF.Coef(4, 3) = 0
        IHF.Coef(4, 4) = 0

        'IAPWS-IF97 (P,T) H2O / Vapor 
        IHF.ID(5) = "H2OV(T,P)" '____________________________________________________
        IHF.Coef(5, 0) = -5
        IHF.Coef(5, 1) = 1
        IHF.Coef(5, 2) = 1
        IHF.Coef(5, 3) = 0
        IHF.Coef(5, 4) = 0

        'Assign captions
        If Not TSK.AutoMode AndAlso Not TSK.DLLMode Then

            ' In AutoMode or DLLMode these Desc entries are never assigned and stay Nothing, so
            ' any reader of Desc must allow for that.
            IHF.Desc(1) = M11_DESC2.Msg(508, -1)
            IHF.Desc(2) = M11_DESC2.Msg(509, -1)
            IHF.Desc(3) = M11_DESC2.Msg(507, -1)
            IHF.Desc(4) = M11_DESC2.Msg(1235, -1)
            IHF.Desc(5) = M11_DESC2.Msg(1236, -1)

        End If

        '***Con densidad fija

        IHF2 = CType(CloneObj(IHF), TypeHF)
        ' Gives IHF2 ten rows: the five copied from IHF plus five new ones at 6 to 10.
        IHF2.n = IHF.n + 5
        ReDim Preserve IHF2.ID(IHF2.n)
        ReDim Preserve IHF2.Desc(IHF2.n)
        ' ReDim Preserve can change only the last dimension of an array, so the row dimension of
        ' the 2-D Coef array is grown through this helper. The column count is kept from UBound(…,
        ' 2).
        M82_Libra.RedimPreserveDbl2(IHF2.Coef, IHF2.n, UBound(IHF2.Coef, 2))

        'Standar H2OL @ 25 C and 1 atm 
        V = IHF.n + 1
        ' Rows are placed at IHF.n + k, so they follow the base rows even if the base count
        ' changes. With n = 5, this row is 6.
        IHF2.ID(V) = "PF(T,P)" '_______________________________________________________________
        IHF2.Coef(V, 0) = -6
        IHF2.Coef(V, 1) = 1
        IHF2.Coef(V, 2) = 1
        IHF2.Coef(V, 3) = 0
        IHF2.Coef(V, 4) = 0

        'Fired Heater HC (FireProp)
        V = IHF.n + 2
        IHF2.ID(V) = "HC(T,P)" '________________________________________________________
        IHF2.Coef(V, 0) = -7
        IHF2.Coef(V, 1) = 1
        IHF2.Coef(V, 2) = 1
        IHF2.Coef(V, 3) = 0
        IHF2.Coef(V, 4) = 0

        'IG : Ideal Gas (full equation)
        V = IHF.n + 3
        IHF2.ID(V) = "IG(T)" '__________________________________________________________
        IHF2.Coef(V, 0) = -8
        IHF2.Coef(V, 1) = 1
        IHF2.Coef(V, 2) = 0
        IHF2.Coef(V, 3) = 0
        IHF2.Coef(V, 4) = 0

        'EoS: Soave-Redlich-Kwong cubic EoS
        V = IHF.n + 4
        IHF2.ID(V) = "SRK(T,P)" '_____________________________________________
        IHF2.Coef(V, 0) = -9
        IHF2.Coef(V, 1) = 1
        IHF2.Coef(V, 2) = 1
        IHF2.Coef(V, 3) = 0
        IHF2.Coef(V, 4) = 0

        V = IHF.n + 5
        IHF2.ID(V) = "BRINE(T)"
        IHF2.Coef(V, 0) = -10
        IHF2.Coef(V, 1) = 1
        IHF2.Coef(V, 2) = 0
        IHF2.Coef(V, 3) = 0
        IHF2.Coef(V, 4) = 0

        'Assign captions
        If Not TSK.AutoMode AndAlso Not TSK.DLLMode Then

            'Standard H2O @ 25 C and 1 atm 
            IHF2.Desc(IHF.n + 1) = M11_DESC2.Msg(2223, -1)
            IHF2.Desc(IHF.n + 2) = M11_DESC2.Msg(2224, -1)
            IHF2.Desc(IHF.n + 3) = M11_DESC2.Msg(2225, -1)
            IHF2.Desc(IHF.n + 4) = M11_DESC2.Msg(2226, -1)
            IHF2.Desc(IHF.n + 5) = M11_DESC2.Msg(2293, -1)

        End If

        '***Con densidad fija - Brine version

        IHF4 = CType(CloneObj(IHF2), TypeHF)

        ' These literal indexes 6 to 10 match IHF2's IHF.n + 1 to + 5 only while IHF.n is 5. The
        ' cleared rows keep their Coef values and IHF2's captions; only the ID becomes empty.
        IHF4.ID(6) = "" '_______________________________________________________
        IHF4.ID(7) = "" '_______________________________________________________

        'IG : Ideal Gas (full equation)
        IHF4.ID(8) = "IG(T,P)"
        ' Turning the ID from "IG(T)" into "IG(T,P)" goes with setting the P column to 1, which
        ' keeps the flag pattern of column 2.
        IHF4.Coef(8, 2) = 1

        IHF4.ID(9) = "" '_______________________________________________________

        'BRINE-W 
        IHF4.ID(10) = "BRINE(T,P)"
        ' The same P-flag change as row 8 applies here, turning "BRINE(T)" into "BRINE(T,P)".
        IHF4.Coef(10, 2) = 1

        ' IHF3 is taken from IHF, not from IHF2, so rows 6 onward are defined only by the code
        ' below. n becomes 16.
        IHF3 = CType(CloneObj(IHF), TypeHF)
        IHF3.n = IHF.n + 11
        ReDim Preserve IHF3.ID(IHF3.n)
        ReDim Preserve IHF3.Desc(IHF3.n)
        M82_Libra.RedimPreserveDbl2(IHF3.Coef, IHF3.n, UBound(IHF3.Coef, 2))
        V = IHF.n + 1
        IHF3.ID(V) = "PF-S(T,P)" '____________________________________________________
        IHF3.Coef(V, 0) = -6
        IHF3.Coef(V, 1) = 1
        IHF3.Coef(V, 2) = 1
        IHF3.Coef(V, 3) = 0
        IHF3.Coef(V, 4) = 0

        V = IHF.n + 2
        IHF3.ID(V) = "PF-C(T,P)" '____________________________________________________
        IHF3.Coef(V, 0) = -7
        IHF3.Coef(V, 1) = 1
        IHF3.Coef(V, 2) = 1
        IHF3.Coef(V, 3) = 0
        IHF3.Coef(V, 4) = 0

        V = IHF.n + 3
        IHF3.ID(V) = "HC-S(T,P)" '____________________________________________________
        IHF3.Coef(V, 0) = -8
        IHF3.Coef(V, 1) = 1
        IHF3.Coef(V, 2) = 1
        IHF3.Coef(V, 3) = 0
        IHF3.Coef(V, 4) = 0

        V = IHF.n + 4
        IHF3.ID(V) = "HC-C(T,P)" '____________________________________________________
        IHF3.Coef(V, 0) = -9
        IHF3.Coef(V, 1) = 1
        IHF3.Coef(V, 2) = 1
        IHF3.Coef(V, 3) = 0
        IHF3.Coef(V, 4) = 0

        V = IHF.n + 5
        IHF3.ID(V) = "HC-V(T,P)" '____________________________________________________
        IHF3.Coef(V, 0) = -10
        IHF3.Coef(V, 1) = 1
        IHF3.Coef(V, 2) = 1
        IHF3.Coef(V, 3) = 0
        IHF3.Coef(V, 4) = 0

        V = IHF.n + 6
        IHF3.ID(V) = "HC-G(T,P)" '____________________________________________________
        IHF3.Coef(V, 0) = -11
        IHF3.Coef(V, 1) = 1
        IHF3.Coef(V, 2) = 1
        IHF3.Coef(V, 3) = 0
        IHF3.Coef(V, 4) = 0

        V = IHF.n + 7
        IHF3.ID(V) = "NP-G(T,P)" '____________________________________________________
        IHF3.Coef(V, 0) = -12
        IHF3.Coef(V, 1) = 1
        IHF3.Coef(V, 2) = 1
        IHF3.Coef(V, 3) = 0
        IHF3.Coef(V, 4) = 0

        V = IHF.n + 8
        IHF3.ID(V) = "SRK/API(T,P)" '____________________________________________________
        IHF3.Coef(V, 0) = -13
        IHF3.Coef(V, 1) = 1
        IHF3.Coef(V, 2) = 1
        IHF3.Coef(V, 3) = 0
        IHF3.Coef(V, 4) = 0

        V = IHF.n + 9
        IHF3.ID(V) = "NG(T,P)" '____________________________________________________
        IHF3.Coef(V, 0) = -14
        IHF3.Coef(V, 1) = 1
        IHF3.Coef(V, 2) = 1
        IHF3.Coef(V, 3) = 0
        IHF3.Coef(V, 4) = 0

        V = IHF.n + 10
        IHF3.ID(V) = "IG(T,P)" '____________________________________________________
        IHF3.Coef(V, 0) = -15
        IHF3.Coef(V, 1) = 1
        IHF3.Coef(V, 2) = 1
        IHF3.Coef(V, 3) = 0
        IHF3.Coef(V, 4) = 0

        V = IHF.n + 11
        IHF3.ID(V) = "BRINE(T)"
        ' This is the last row, 16, so column 0 holds -16. Like IHF2's "BRINE(T)", only the T flag
        ' is set.
        IHF3.Coef(V, 0) = -16
        IHF3.Coef(V, 1) = 1
        IHF3.Coef(V, 2) = 0
        IHF3.Coef(V, 3) = 0
        IHF3.Coef(V, 4) = 0

        'Assign captions
        If Not TSK.AutoMode AndAlso Not TSK.DLLMode Then

            'Standard H2O @ 25 C and 1 atm (Liq)
            IHF3.Desc(IHF.n + 1) = M11_DESC2.Msg(1753, -1) & " - " & M11_DESC2.Msg(1754, -1)
            'Standard H2O @ 25 C and 1 atm (Vap)
            IHF3.Desc(IHF.n + 2) = M11_DESC2.Msg(1753, -1) & " - " & M11_DESC2.Msg(1755, -1)
            'Fired Heater HC (Stability) (Liq)
            IHF3.Desc(IHF.n + 3) = M11_DESC2.Msg(1756, -1) & " - " & M11_DESC2.Msg(1754, -1)
            'Fired Heater HC (Stability) (Vap)
            IHF3.Desc(IHF.n + 4) = M11_DESC2.Msg(1756, -1) & " - " & M11_DESC2.Msg(1755, -1)
            'Fired Heater HC (Stability) (Solid)
            IHF3.Desc(IHF.n + 5) = M11_DESC2.Msg(1756, -1) & " - " & M11_DESC2.Msg(1757, -1)
            'Fired Heater HC (Clapeyron Coexistence Line)
            IHF3.Desc(IHF.n + 6) = M11_DESC2.Msg(1756, -1) & " - " & M11_DESC2.Msg(1758, -1)
            'Fired Heater HC/HC (Clapeyron Coexistence Line)
            IHF3.Desc(IHF.n + 7) = M11_DESC2.Msg(1756, -1) & "/" & M11_DESC2.Msg(1761, -1) & " - " & M11_DESC2.Msg(1758, -1)
            ' Rows 13 and 14 take single messages, unlike the combined "A - B" captions above.
            IHF3.Desc(IHF.n + 8) = M11_DESC2.Msg(504, -1)
            IHF3.Desc(IHF.n + 9) = M11_DESC2.Msg(503, -1)
            'Standard IG = Ideal Gas
            IHF3.Desc(IHF.n + 10) = M11_DESC2.Msg(2225, -1)
            ' These reuse message 2225 and message 2293, which also caption IHF2's rows 8 and 10.
            IHF3.Desc(IHF.n + 11) = M11_DESC2.Msg(2293, -1)

        End If

    End Sub

    ''' <summary>
    ''' Sets every per-stream array to the upper bound nStreams while keeping the elements that fit.
    ''' Growing adds default elements at the end; shrinking drops those above nStreams. All arrays
    ''' must stay the same length so that a stream index is valid across them.
    ''' </summary>
    Public Sub RedimPresStrms(ByVal nStreams As Integer)

        ReDim Preserve BDT.Strm.ID(nStreams)
        ReDim Preserve BDT.Strm.Desc(nStreams)
        ReDim Preserve BDT.Strm.Tp(nStreams)
        ReDim Preserve BDT.Strm.InV(nStreams)
        ReDim Preserve BDT.Strm.OutV(nStreams)
        ReDim Preserve BDT.Strm.MErr(nStreams)
        ReDim Preserve BDT.Strm.AbsErr(nStreams)
        ReDim Preserve BDT.Strm.ImpRef(nStreams)
        ReDim Preserve BDT.Strm.ExpTag(nStreams)
        ReDim Preserve BDT.Strm.OrigSet(nStreams)
        ReDim Preserve BDT.Strm.Comm(nStreams)
        ReDim Preserve BDT.SN1(nStreams)
        ReDim Preserve BDT.SN2(nStreams)
        ' Only for MS, when nStreams is 0, the array is first rebuilt without Preserve. Element 0
        ' is therefore reset to its default instead of being kept.
        If nStreams = 0 Then ReDim BDT.MS(nStreams)
        ReDim Preserve BDT.MS(nStreams)
        ReDim Preserve BDT.NDS(nStreams)
        ReDim Preserve BDT.SModel(nStreams)
        ReDim Preserve BDT.sTemp(nStreams)
        ReDim Preserve BDT.SPres(nStreams)
        ReDim Preserve BDT.SWetn(nStreams)
        ReDim Preserve BDT.AsWater(nStreams)
        ReDim Preserve BDT.SWater(nStreams)
        ReDim Preserve BDT.SSteam(nStreams)
        ReDim Preserve BDT.SDiam(nStreams)
        ReDim Preserve BDT.SDens(nStreams)
        ReDim Preserve BDT.SVisc(nStreams)
        ReDim Preserve BDT.PrepS(nStreams)
        ReDim Preserve BDT.ConcBas(nStreams)
        ReDim Preserve BDT.FlowBas(nStreams)
        ReDim Preserve BDT.EnS(nStreams)
        ReDim Preserve BDT.StS(nStreams)
        ReDim Preserve BDT.HyS(nStreams)
        ReDim Preserve BDT.NPump(nStreams)
        ' PPump is two-dimensional, with five columns 0 to 4 per stream, so its row dimension is
        ' resized through the helper.
        M82_Libra.RedimPreserveDbl2(BDT.PPump, nStreams, 4)
        ReDim Preserve BDT.LPipe(nStreams)
        ReDim Preserve BDT.DPipe(nStreams)
        ReDim Preserve BDT.PRPipe(nStreams)
        ReDim Preserve BDT.EpsPipe(nStreams)
        ReDim Preserve BDT.T1Pipe(nStreams)
        ReDim Preserve BDT.T2Pipe(nStreams)
        ReDim Preserve BDT.SColor(nStreams)
        ' Stream arrays in the GUI and DCS structures are resized here too, so they stay
        ' index-aligned with BDT.
        ReDim Preserve M02_Declar.GUI.X1S(nStreams)
        ReDim Preserve M02_Declar.GUI.Y1S(nStreams)
        ReDim Preserve M02_Declar.GUI.SDir(nStreams)
        ReDim Preserve M02_Declar.GUI.PPL(nStreams)
        ReDim Preserve M02_Declar.DCS.MVal(nStreams)
        ReDim Preserve M02_Declar.DCS.MTp(nStreams)
        ReDim Preserve M02_Declar.DCS.MErr(nStreams)

    End Sub

End Module

End Namespace
