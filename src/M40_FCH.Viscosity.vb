' Builds flattened component property sets and computes dynamic viscosity for water or steam and
' for other stream types. DissolveMixtureTHP merges a stream's pure components and the
' sub-components of its mixture entries into one TypeTHP. GetViscNonWater gets density from
' GetDensNonWater, checks mole fractions, then dispatches on a negative ModelPos to the petroleum,
' hydrocarbon, natural gas or brine routines. GetViscWater handles ModelPos -1 to -5 through the
' steam routines. ProvideApi fills the shared Api and APImix tables, caching database reads in
' APIall. Failures surface as a zero result, a True CError flag, CE.ErrNum and AppendError entries
' in RF.LOG.
Namespace Torlafen.Net
Partial Module M40_FCH

    ''' <summary>
    ''' Calls ProvideTHP first and exits if it reports a gap. The output arrays are 1-based, with
    ''' slot 0 unused and V counting rows. For example, a mixture entry at stream fraction 0.4 whose
    ''' two sub-components are 0.5 each adds two rows at 0.2, or adds 0.2 to a row already holding
    ''' that name.
    ''' </summary>
    Public Sub DissolveMixtureTHP(ByVal StrmPos As Integer, ByRef utpTHP As TypeTHP, Optional AllowZeros As Boolean = False)
        Dim IsMissingTHP As Integer : Call ProvideTHP(IsMissingTHP) : If IsMissingTHP Then Exit Sub
        Dim V As Integer = 0
        ReDim utpTHP.CName(V) : ReDim utpTHP.MW(V) : ReDim utpTHP.A(V) : ReDim utpTHP.b(V) : ReDim utpTHP.C(V)
        ReDim utpTHP.D(V) : ReDim utpTHP.E(V) : ReDim utpTHP.f(V) : ReDim utpTHP.G(V) : ReDim utpTHP.MW(V)
        ReDim utpTHP.Tmin(V) : ReDim utpTHP.Tmax(V) : ReDim utpTHP.cPos(V) : ReDim utpTHP.CTp(V) : ReDim utpTHP.xMole(V)

        For i = 1 To BDT.C.n
            ' Entries with negative DtbTp are expanded from THPmix by the second loop.
            If BDT.C.DtbTp(i) < 0 Then Continue For
            ' AllowZeros keeps zero-fraction components, so the row layout does not depend on the
            ' current composition.
            If IsNonZero(BDT.C.OutV(BDT.MS(StrmPos), i)) Or AllowZeros Then
                V += 1
                ' Every parallel array grows together. They must stay the same length as CName
                ' because rows are later located by searching CName.
                ReDim Preserve utpTHP.CName(V) : ReDim Preserve utpTHP.MW(V) : ReDim Preserve utpTHP.A(V) : ReDim Preserve utpTHP.b(V) : ReDim Preserve utpTHP.C(V)
                ReDim Preserve utpTHP.D(V) : ReDim Preserve utpTHP.E(V) : ReDim Preserve utpTHP.f(V) : ReDim Preserve utpTHP.G(V)
                ReDim Preserve utpTHP.Tmin(V) : ReDim Preserve utpTHP.Tmax(V) : ReDim Preserve utpTHP.cPos(V) : ReDim Preserve utpTHP.CTp(V) : ReDim Preserve utpTHP.xMole(V)
                utpTHP.CName(V) = BDT.C.DtbID(i)
                utpTHP.MW(V) = BDT.C.MW(i)
                utpTHP.A(V) = THP.A(i) : utpTHP.b(V) = THP.b(i) : utpTHP.C(V) = THP.C(i) : utpTHP.D(V) = THP.D(i) : utpTHP.E(V) = THP.E(i) : utpTHP.f(V) = THP.f(i)
                utpTHP.G(V) = THP.G(i) : utpTHP.Tmin(V) = THP.Tmin(i) : utpTHP.Tmax(V) = THP.Tmax(i) : utpTHP.CTp(V) = THP.CTp(i) : utpTHP.cPos(V) = THP.cPos(i)
                utpTHP.xMole(V) = BDT.C.OutV(BDT.MS(StrmPos), i)
            End If
        Next

        For i = 1 To BDT.C.n
            If BDT.C.DtbTp(i) >= 0 Then Continue For
            ' THPmix(i) arrays are read from index 1, matching the 1-based layout built above.
            Dim uBounds As Integer : uBounds = UBound(THPmix(i).CName) : Dim vPos As Integer
            For j = 1 To uBounds
                If IsNonZero(THPmix(i).xMole(j)) Or AllowZeros Then
                    ' A zero index is treated as "name not yet present", so a sub-component
                    ' already added as a pure component or by another mixture is merged.
                    vPos = GetVectorIdx(1, THPmix(i).CName(j), utpTHP.CName)
                    If vPos = 0 Then
                        V += 1
                        ReDim Preserve utpTHP.CName(V) : ReDim Preserve utpTHP.MW(V) : ReDim Preserve utpTHP.A(V) : ReDim Preserve utpTHP.b(V) : ReDim Preserve utpTHP.C(V)
                        ReDim Preserve utpTHP.D(V) : ReDim Preserve utpTHP.E(V) : ReDim Preserve utpTHP.f(V) : ReDim Preserve utpTHP.G(V)
                        ReDim Preserve utpTHP.Tmin(V) : ReDim Preserve utpTHP.Tmax(V) : ReDim Preserve utpTHP.cPos(V) : ReDim Preserve utpTHP.CTp(V) : ReDim Preserve utpTHP.xMole(V)
                        utpTHP.CName(V) = THPmix(i).CName(j)
                        utpTHP.MW(V) = THPmix(i).MW(j)
                        utpTHP.A(V) = THPmix(i).A(j) : utpTHP.b(V) = THPmix(i).b(j) : utpTHP.C(V) = THPmix(i).C(j) : utpTHP.D(V) = THPmix(i).D(j)
                        utpTHP.E(V) = THPmix(i).E(j) : utpTHP.f(V) = THPmix(i).f(j) : utpTHP.G(V) = THPmix(i).G(j) : utpTHP.Tmin(V) = THPmix(i).Tmin(j)
                        utpTHP.Tmax(V) = THPmix(i).Tmax(j) : utpTHP.CTp(V) = THPmix(i).CTp(j) : utpTHP.cPos(V) = THPmix(i).cPos(j)
                        ' The stream's fraction of the mixture is scaled by the sub-component's
                        ' fraction inside it, so 0.4 × 0.25 gives 0.1.
                        utpTHP.xMole(V) = BDT.C.OutV(BDT.MS(StrmPos), i) * THPmix(i).xMole(j)
                    Else
                        ' Only the fraction is summed for a duplicate name, for example 0.1 + 0.4
                        ' × 0.5 = 0.3. MW, coefficients and limits stay as first written.
                        utpTHP.xMole(vPos) = utpTHP.xMole(vPos) + BDT.C.OutV(BDT.MS(StrmPos), i) * THPmix(i).xMole(j)
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' CompTp is cut to its first character and uppercased before matching. A CompTp matching none
    ''' of the cases keeps that letter, and CompErr is left unchanged. ValTP.f and ValTP.n clear the
    ''' error. For ValTP.M the result depends on MixFlowTp, and an unmatched MixFlowTp leaves both
    ''' outputs as they were.
    ''' </summary>
    Public Sub UpdateClassification(ByVal MixFlowTp As String, ByVal MixFlowErr As Double, ByRef CompTp As String, ByRef CompErr As Double)
        CompTp = Left(UCase(CompTp), 1)
        Select Case CompTp
            Case ValTP.f
                Mid(CompTp, 1) = ValTP.f : CompErr = 0.0#
            Case ValTP.n
                Mid(CompTp, 1) = ValTP.n : CompErr = 0.0#
            Case ValTP.M
                Select Case MixFlowTp
                    Case ValTP.f
                        Mid(CompTp, 1) = ValTP.M : CompErr = CompErr
                    Case ValTP.n
                        ' A mixture flow of type n turns an M component into n and drops its
                        ' error.
                        Mid(CompTp, 1) = ValTP.n : CompErr = 0.0#
                    Case ValTP.M
                        ' Errors add, so a MixFlowErr of 2 with a CompErr of 3 gives 5.
                        Mid(CompTp, 1) = ValTP.M : CompErr = MixFlowErr + CompErr
                End Select
        End Select
    End Sub


    ''' <summary>
    ''' ModelPos -1 and -2 blend saturated values at P or at T by the quality X. Model -3 takes
    ''' viscosity, Rho and XE straight from CalcSteam3X. Models -4 and -5 start like -3, then
    ''' replace the result with geometric means of saturated values when XE falls on the unwanted
    ''' side of 0.5. Dens is returned as the reciprocal of Rho.
    ''' </summary>
    Public Function GetViscWater(ByVal ModelPos As Integer, ByVal T As Double, ByVal P As Double, ByVal X As Double,
                                 ByRef XE As Double, ByRef Dens As Double, ByRef CError As Boolean) As Double
        Dim Phase As Integer
        Dim RhoVPT, RhoWPT, RhoP, RhoT, ViscV, ViscW, ViscP, ViscT As Double
        Dim Rho As Double
        Dim ErrNum As Integer

        CError = False : Dens = 0.0# : XE = 0.0# : ErrNum = 0 : GetViscWater = 0.0#
        Select Case ModelPos
            Case -1
                ErrNum = CalcSteam1X(P, Nothing, RhoVPT, RhoWPT, ViscV, ViscW, Nothing, Nothing, Nothing, Nothing)
                CError = IsLEZero(ViscV) Or IsLEZero(ViscW) Or ErrNum > 0
                ' The blend is linear in X. With X = 0.2, ViscV = 1e-5 and ViscW = 3e-4, the
                ' result is 0.2·1e-5 + 0.8·3e-4 = 2.42e-4.
                Rho = X * RhoVPT + (1.0# - X) * RhoWPT
                GetViscWater = X * ViscV + (1.0# - X) * ViscW
                XE = X
            Case -2
                ErrNum = CalcSteam2X(T, Nothing, RhoVPT, RhoWPT, ViscV, ViscW, Nothing, Nothing, Nothing, Nothing)
                CError = IsLEZero(ViscV) Or IsLEZero(ViscW) Or ErrNum > 0
                Rho = X * RhoVPT + (1.0# - X) * RhoWPT
                GetViscWater = X * ViscV + (1.0# - X) * ViscW
                XE = X
            Case -3
                ErrNum = CalcSteam3X(P, T, Rho, XE, GetViscWater, Nothing, Phase, Nothing)
                CError = IsLEZero(GetViscWater) Or ErrNum > 0
            Case -4
                ErrNum = CalcSteam3X(P, T, Rho, XE, GetViscWater, Nothing, Phase, Nothing)
                CError = IsLEZero(GetViscWater) Or ErrNum > 0
                ' Each fallback step runs only while every earlier step has succeeded, so one
                ' failure leaves the case -3 values in place.
                If XE < 0.5 And CError = False Then
                    Call FindNearestEquiPoint(1, T, P, ErrNum) : CError = ErrNum > 0
                    If CError = False Then
                        ErrNum = CalcSteam1X(P, Nothing, RhoP, Nothing, ViscP, Nothing, Nothing, Nothing, Nothing, Nothing)
                        CError = IsLEZero(ViscP) Or ErrNum > 0
                        If CError = False Then
                            ErrNum = CalcSteam2X(T, Nothing, RhoT, Nothing, ViscT, Nothing, Nothing, Nothing, Nothing, Nothing)
                            CError = IsLEZero(ViscT) Or ErrNum > 0
                            If CError = False Then
                                ' A geometric mean of ViscP = 1e-5 and ViscT = 4e-5 gives 2e-5. XE
                                ' is then forced to 1.
                                Rho = Math.Sqrt(RhoP * RhoT) : GetViscWater = Math.Sqrt(ViscP * ViscT) : XE = 1.0#
                            End If
                        End If
                    End If
                End If
            Case -5
                ErrNum = CalcSteam3X(P, T, Rho, XE, GetViscWater, Nothing, Phase, Nothing)
                CError = IsLEZero(GetViscWater) Or ErrNum > 0
                If XE > 0.5 And CError = False Then
                    Call FindNearestEquiPoint(2, T, P, ErrNum) : CError = ErrNum > 0
                    If CError = False Then
                        ErrNum = CalcSteam1X(P, Nothing, Nothing, RhoP, Nothing, ViscP, Nothing, Nothing, Nothing, Nothing)
                        CError = IsLEZero(ViscP) Or ErrNum > 0
                        If CError = False Then
                            ErrNum = CalcSteam2X(T, Nothing, Nothing, RhoT, Nothing, ViscT, Nothing, Nothing, Nothing, Nothing)
                            CError = IsLEZero(ViscT) Or ErrNum > 0
                            If CError = False Then
                                ' This mirrors case -4, but it uses the second output slots of the
                                ' saturation calls and forces XE to 0.
                                Rho = Math.Sqrt(RhoP * RhoT) : GetViscWater = Math.Sqrt(ViscP * ViscT) : XE = 0.0#
                            End If
                        End If
                    End If
                End If
            Case Else
                Call ErrBeep()
        End Select
        ' A Rho that is zero or negative leaves Dens at 0.
        If IsGTZero(Rho) Then Dens = 1.0# / Rho
        ' Only the final viscosity decides CError, so flags set by a case above are overwritten; a
        ' case -4 or -5 fallback that fails midway still reports success if the earlier case -3
        ' viscosity is positive. CE.ErrNum gets the last error code returned.
        CError = IsLEZero(GetViscWater) : CE.ErrNum = ErrNum
        ' On failure, viscosity, density and quality are all zeroed together.
        If CError Then Dens = 0.0# : GetViscWater = 0.0# : XE = 0.0#
    End Function


    ''' <summary>
    ''' Density is computed before the mole-fraction check, and the viscosity routines receive it.
    ''' CError is set True before the dispatch, so each callee must clear it on success.
    ''' </summary>
    Public Function GetViscNonWater(ByVal StrmPos As Integer, ByVal ModelPos As Integer, ByVal T As Double, ByVal P As Double, ByRef Dens As Double, ByRef CError As Boolean,
                                    Optional InputVals As Boolean = False, Optional ToBasicSI As Boolean = False) As Double
        CError = False
        Dens = 0.0#

        Dim Quality As Integer = 0
        Dens = GetDensNonWater(StrmPos, ModelPos, T, P, CError, False, False)
        If CError Then AppendError(RF.LOG, CError, Nothing) : Return 0.0#

        Dim xMole() As Double = {}
        If Not IsMoleFractOK(StrmPos, InputVals, ToBasicSI, T, P, Nothing, xMole, CError) Then Return 0.0#
        CError = True : Dim Visc As Double = 0.0#

        Select Case ModelPos
            ' Ranges are tested from the top, so Is >= -7 only catches -6 and -7 because -5 and
            ' above have already matched. ModelPos -9, for example, reaches the Is >= -12 branch.
            Case Is >= 0
                Return 0.0#
            Case Is >= -5
                ' Models -1 to -5 are the range that GetViscWater serves.
                Call ErrBeep() : Return 0.0#
            Case Is >= -7
                Visc = GetViscPetro(StrmPos, ModelPos, xMole, T, P, Dens, CError)
            Case Is >= -12
                Visc = GetViscHC(StrmPos, ModelPos, xMole, T, P, Dens, CError, InputVals)
            Case -13
                Visc = GetViscHC(StrmPos, ModelPos, xMole, T, P, Dens, CError, InputVals)
            Case -14
                Visc = GetViscNG(StrmPos, xMole, T, P, Dens, CError)
            Case -15
                Visc = 0.0#
            Case -16
                Visc = GetViscBrine(StrmPos, T, P, CError, InputVals)
            Case Else
                Call ErrBeep() : Return 0.0#
        End Select
        ' Any callee failure clears Dens as well as the viscosity.
        If CError Then AppendError(RF.LOG, CError, Nothing) : Dens = 0.0# : Visc = 0.0#
        Return Visc
    End Function

    ''' <summary>
    ''' Loads the CRT and API tables, then lets GetMixTypeNum classify the stream and return
    ''' CompApi. A CompApi of 0 aborts the call. Form 3 uses the CRTmix and APImix entries at
    ''' CompApi with that entry's own fractions. Form 5 uses the global tables with the stream's
    ''' xMole. Form 6 first flattens the stream through DissolveMixtureCRT and DissolveMixtureAPI.
    ''' </summary>
    Public Function GetViscHC(ByVal StrmPos As Integer, ByVal ModelPos As Integer, ByRef xMole() As Double, ByVal T As Double, ByVal P As Double, ByVal Dens As Double, ByRef CError As Boolean, Optional InputVals As Boolean = False) As Double
        CError = True

        Dim ErrNum As Integer = 0 : Call ProvideCRT(ErrNum) : If ErrNum Then Return 0.0#
        Call ProvideApi(ErrNum) : If ErrNum Then Return 0.0#
        Dim CompApi As Integer
        Dim MixFormCell As Integer = GetMixTypeNum(StrmPos, xMole, CompApi)
        If CompApi = 0 Then Return 0.0#
        Dim Visc As Double = Nothing

        Select Case MixFormCell
            Case 1
                If Not IsViscPureHC(StrmPos, CompApi, ModelPos, T, P, Dens, CRT, Visc) Then Return 0.0#
            Case 3
                If Not IsViscMixHC(StrmPos, ModelPos, CRTmix(CompApi).xMole, T, P, Dens, CRTmix(CompApi), APImix(CompApi), Visc) Then Return 0.0#
            Case 5
                If Not IsViscMixHC(StrmPos, ModelPos, xMole, T, P, Dens, CRT, Api, Visc) Then Return 0.0#
            Case 6
                Dim utpCRT As New TypeCRT : Dim utpApi As New TypeAPI
                DissolveMixtureCRT(StrmPos, utpCRT, False) : DissolveMixtureAPI(StrmPos, utpApi)
                If Not IsViscMixHC(StrmPos, ModelPos, utpCRT.xMole, T, P, Dens, utpCRT, utpApi, Visc) Then Return 0.0#
            Case Else
                Return 0.0#
        End Select

        ' Success requires a positive viscosity. Every early return leaves CError True.
        CError = IsLEZero(Visc)
        If CError Then AppendError(RF.LOG, CError, Nothing)
        Return Visc
    End Function

    ''' <summary>
    ''' Only form 2 streams are handled. Kinematic viscosity comes from KV100 and KV210 when both
    ''' are positive, and from KV100 alone otherwise. Multiplying by Dens gives the dynamic value.
    ''' </summary>
    Public Function GetViscPetro(ByVal StrmPos As Integer, ByVal ModelPos As Integer, ByRef xMole() As Double, ByVal T As Double, ByVal P As Double, ByVal Dens As Double, ByRef CError As Boolean) As Double
        Dim CompApi As Integer
        CError = True
        Dim ErrNum As Integer = 0 : Call ProvideApi(ErrNum) : If ErrNum Then Return 0.0#
        Dim Form As Integer = GetMixTypeNum(StrmPos, xMole, CompApi) : If CompApi = 0 Then Return 0.0#

        If Form <> 2 Then Return 0.0#
        Dim MeABP As Double = Api.MeABP(CompApi) : Dim SG15 As Double = Api.SpGr(CompApi) : Dim KV100 As Double = Api.KV100(CompApi) : Dim KV210 As Double = Api.KV210(CompApi)
        Dim CalcVisc As Double : ErrNum = 0

        If IsGTZero(KV100) And IsGTZero(KV210) Then ErrNum = CalcKViscPetroLowP3(2, 2, KV100, KV210, T, CalcVisc) Else ErrNum = CalcKViscPetroLowP(2, 2, T, KV100, CalcVisc)
        ' A nonzero error from the first correlation triggers a second attempt from MeABP and
        ' SG15, which overwrites ErrNum.
        If ErrNum Then ErrNum = CalcKViscPetroLowP2(2, 2, MeABP, SG15, T, CalcVisc)
        Select Case ModelPos
            Case -7
                If ErrNum = 0 Then
                    Dim Mu As Double = CalcVisc * Dens
                    GetViscPetro = Mu
                    ' Model -7 adds a pressure correction, applied only when P exceeds 101325.
                    If P > 101325.0# Then ErrNum = GetLiquidViscHeighP2(2, 2, Mu, P, GetViscPetro)
                End If
            Case -6
                If ErrNum = 0 Then GetViscPetro = CalcVisc * Dens
            Case Else
                Call ErrBeep() : Return 0.0#
        End Select

        ' If every correlation failed, the result stays 0, so CError becomes True and the last
        ' ErrNum is kept in CE.ErrNum.
        CError = IsLEZero(GetViscPetro) : CE.ErrNum = ErrNum
        If CError Then AppendError(RF.LOG, CError, Nothing)
        Return GetViscPetro
    End Function

    'Natural Gas
    Public Function GetViscNG(ByVal StrmPos As Integer, ByRef xMole() As Double, ByVal T As Double, ByVal P As Double, ByVal Dens As Double, ByRef CError As Boolean) As Double
        CError = True : Dim ErrNum As Integer = 0 : Call ProvideCRT(ErrNum) : If ErrNum Then Return 0.0#

        Dim MWm As Double = Nothing
        ' Only the mixture molar mass from xMole and BDT.C.MW is used, and a value that is not
        ' positive aborts the call.
        Call CalcMixtureCrit(xMole, BDT.C.MW, CRT, MWm, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        If IsLEZero(MWm) Then Return 0.0#

        ' T must be nonzero, because it divides here. The correlation takes T in degrees Rankine
        ' (1.8 * T).
        Dim A1 As Double = 2.12574 + 2063.71 / (1.8 * T) + 0.0011926 * MWm
        ' At T = 300 (540 after ×1.8) and MWm = 18, A1 = 2.12574 + 3.82169 + 0.02147 = 5.96890.
        ' That gives b = 1.09809 + 0.0392851·5.9689 = 1.33258.
        Dim b As Double = 1.09809 - (-0.0392851 * A1)
        Dim C As Double = (16.7175 + 0.0419188 * MWm) * Math.Pow(1.8 * T, 1.40256) / (212.209 + 18.1349 * MWm + 1.8 * T)
        ' Dens is scaled by 1/1000 inside the power, and the two divisions scale the result by
        ' 1e-7 overall.
        GetViscNG = C * Math.Exp(A1 * Math.Pow(Dens / 1000.0#, b)) / 10000.0#
        GetViscNG = GetViscNG / 1000.0#

        ' The value is returned through the function name, so a failure still returns the computed
        ' value with CError set.
        CError = IsLEZero(GetViscNG)
        If CError Then AppendError(RF.LOG, CError, Nothing)
    End Function

    ''' <summary>
    ''' Api.n counts components whose API values are known, and the early exit skips all work once
    ''' it is positive. If no component gets known values, Api.n stays 0 and the next call reloads
    ''' everything. APIall persists across loads as a cache keyed by CName.
    ''' </summary>
    Public Sub ProvideApi(ByRef ErrNum As Integer)
        Dtm.DebugTime = Now : ErrNum = Nothing : If Api.n > 0 Then Exit Sub
        If IsNothing(APIall.CName) Then RedimAPI(Nothing, APIall)
        RedimAPI(BDT.C.n, Api) : ReDim APImix(BDT.C.n) : Dim i As Integer
        For i = 1 To BDT.C.n : RedimAPI(Nothing, APImix(i)) : Next
        ' On failure here the tables have already been resized and no connection has been opened.
        Dim Flag_Read As Boolean : Call ProvideFchs(Flag_Read) : If Flag_Read = False Then ErrNum = 1 : Exit Sub

        Dim oleDbConnT As System.Data.OleDb.OleDbConnection = Nothing
        oleDbConnT = GetOleDbConnection("MDB", PathTo.Data & "RFCH.ACCDB", "", "", "", Nothing)
        For i = 1 To BDT.C.n
            Dim CompID As String = BDT.C.DtbID(i)
            ' DtbPos is filled lazily, only when it is still zero.
            If BDT.C.DtbPos(i) = Nothing Then BDT.C.DtbPos(i) = LookForCompCounter(BDT.C.DtbID(i), BDT.C.DtbTp(i))
            Select Case BDT.C.DtbTp(i)
                Case 0, 1, 2
                    Dim CompPosAPIall As Integer = GetVectorIdx(1, BDT.C.DtbID(i), APIall.CName)
                    If CompPosAPIall > 0 Then
                        CopyCompAPI(CompPosAPIall, APIall, i, Api)
                    Else
                        ProvideCompApi(BDT.C.DtbID(i), i, oleDbConnT, Api)
                        ' A component missing from the cache is read from the database into Api,
                        ' then appended as a new last slot of APIall. CName is set first so the
                        ' cached copy carries the name.
                        CompPosAPIall = UBound(APIall.CName) + 1 : RedimPresAPI(CompPosAPIall, APIall) : Api.CName(i) = BDT.C.DtbID(i)
                        CopyCompAPI(i, Api, CompPosAPIall, APIall)
                    End If
                    If AreValuesAPIKnown(i, Api) Then Api.n += 1
                Case -1
                    ProvideMixApi((i), oleDbConnT, Api, APImix, Nothing)
                    ' A DtbTp other than 0, 1, 2 or -1 matches no case, is never counted and
                    ' therefore triggers the shortfall error below.
                    If AreValuesAPImixKnown(APImix(i)) Then Api.n += 1
            End Select
        Next
        ' Error 209 is raised whenever at least one component lacks known values. The connection
        ' is still disposed afterwards.
        If Api.n < BDT.C.n Then CE.ErrNum = 209 : AppendError(RF.LOG, True, Nothing)
        oleDbConnT.Dispose()
    End Sub

End Module
End Namespace
