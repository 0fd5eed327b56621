' Turns a stream's per-component values into component-level data by splitting each mixture entry
' (negative bdt.c.DtbTp) into its constituents, weighted by each constituent's listed fraction.
' DissolveMixtures builds a mole-fraction vector from bdt.c.InV or OutV after a basis conversion
' chosen by bdt.ConcBas. WettingStream may then fold a water share into that vector, and
' ChemCompoundsOnly runs the two in that order once it has checked for component types 1 and 2.
' DissolveMixtureC writes dissolved, normalized values back into InV or OutV. DissolveMixtureAPI
' and DissolveMixtureCRT build property lists from the Api/CRT tables, adding each mixture
' constituent only once. Several routines fill missing DtbPos/DtbTp entries in the shared bdt.c
' arrays as a side effect.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Namespace Torlafen.Net
Partial Module M40_FCH

    ''' <summary>
    ''' Returns xMole sized to bdt.c.n with index 0 unused. Each mixture's share is spread over its
    ''' constituents and the mixture slot is zeroed. For example, a mixture with xMole 0.4 and
    ''' constituents A 0.25 and B 0.75 adds 0.1 to A and 0.3 to B.
    ''' </summary>
    Public Sub DissolveMixtures(ByVal StrmPos As Integer, ByVal InputVals As Boolean, ByRef xMole() As Double)
        Dim i As Integer, v As Integer, c As Integer, idx As Integer
        Dim idx1 As Integer, D1 As Double, D2 As Double, D3 As Double
        Dim v2 As Double, haveSoln As Boolean
        Dim VolMix(,) As String = New String(-1, -1) {}
        Dim VolFractCompNZ() As Double = New Double(-1) {}
        Dim xCompoundNZ() As Double = New Double(-1) {}
        Dim vCompoundNZ As Double = Nothing, SumxCompNZ As Double = Nothing
        Dim VfEducts() As Double, SumVol As Double = Nothing
        Dim CompMW As Double

        ' The counter lookup uses the type value held before the type is refreshed on the next
        ' line, so swapping these two lines changes which type is passed in.
        For i = 1 To bdt.c.n
            If bdt.c.DtbPos(i) = 0 Then
                bdt.c.DtbPos(i) = LookForCompCounter(bdt.c.DtbID(i), bdt.c.DtbTp(i))
                bdt.c.DtbTp(i) = LookForCompType(bdt.c.DtbID(i))
            End If
        Next i
        ReDim VfEducts(bdt.c.n)
        ReDim xMole(bdt.c.n)

        ' The raw values go into both arrays: VfEducts is the source for the basis conversion, and
        ' xMole receives its result.
        For c = 1 To bdt.c.n
            If InputVals Then
                vCompoundNZ = bdt.c.InV(bdt.MS(StrmPos), c)
            Else
                vCompoundNZ = bdt.c.OutV(bdt.MS(StrmPos), c)
            End If
            VfEducts(c) = vCompoundNZ
            xMole(c) = vCompoundNZ
        Next c

        ' Codes 0 and 10 go through MasToMolFract, and codes 2 and 12 through ParamsS and then
        ' VolToMolFract. Codes 1 and 11, and any other code, keep the copied values unchanged.
        Select Case bdt.ConcBas(bdt.MS(StrmPos))
            Case 0, 10
                Call MasToMolFract(VfEducts, xMole, 0#, haveSoln)
            Case 1, 11
            Case 2, 12
                Call ParamsS(StrmPos, idx, D1, D2, D3, InputVals, Not bdt.BasicSI)
                Call VolToMolFract(StrmPos, idx, D1, D2, D3, InputVals, VfEducts, xMole, 0#, haveSoln)
        End Select

        ReDim VolFractCompNZ(bdt.c.n)
        ReDim xCompoundNZ(bdt.c.n)

        ' Splits the converted values into plain components (DtbTp >= 0) and mixtures (DtbTp < 0).
        ' Only the mixture total decides whether any dissolving happens.
        For c = 1 To bdt.c.n
            If bdt.c.DtbTp(c) >= 0 Then
                VolFractCompNZ(c) = xMole(c)
                SumVol = SumVol + VolFractCompNZ(c)

            Else
                xCompoundNZ(c) = xMole(c)
                SumxCompNZ = SumxCompNZ + xCompoundNZ(c)
            End If
        Next c

        ' With no mixture amount, xMole is returned after conversion only, still holding the plain
        ' components.
        If IsEQZero(SumxCompNZ) Then Exit Sub

        For c = 1 To bdt.c.n
            If IsNonZero(xCompoundNZ(c)) Then

                ' Each VolMix row holds a constituent ID in column 0 and its fraction as text in
                ' column 1. The text is read with Val, so unparseable text counts as 0.
                Call ReadMixComps(bdt.c.DtbID(c), -1, VolMix)

                'Calc. mixture composition-weighted MW
                CompMW = CetCustomMW2(bdt.c.DtbID(c), bdt.c.DtbTp(c), VolMix)

                'Calc. mole fraction of components in the mixture
                For v = 0 To VB.UBound(VolMix, 1)
                    ' The mixture's fraction times the constituent's fraction, e.g. 0.4 * 0.25 =
                    ' 0.1.
                    v2 = xCompoundNZ(c) * Val(VolMix(v, 1))
                    ' The constituent is found by ID among bdt.c.DtbID, so it must also appear in
                    ' the stream's component list to receive its share.
                    idx1 = GetVectorIdx(1, VolMix(v, 0), bdt.c.DtbID)
                    xMole(idx1) = xMole(idx1) + v2
                Next v

                'Re-initializes mixture fraction
                xMole(c) = 0
            End If
        Next c
    End Sub

    ''' <summary>
    ''' Acts only for ConcBas codes 10, 11 and 12. For any other code the outputs keep their reset
    ''' values (H2OPos 0, xMoleSC 0, CError False) and xMole is left as passed.
    ''' </summary>
    Public Sub WettingStream(ByVal StrmPos As Integer, ByVal InputVals As Boolean, ByVal ToBasicSI As Boolean, ByRef H2OPos As Integer, ByRef xMoleSC As Double, ByRef CError As Boolean, ByRef xMole() As Double)
        Dim i As Integer, j As Integer, H2OFract As Double, H2ONr As Integer, FractConc As Boolean
        Dim j2 As Integer, MolW As Double, xM() As Double = New Double(-1) {}

        H2OPos = 0
        xMoleSC = 0
        CError = False

        Select Case bdt.ConcBas(bdt.MS(StrmPos))
            Case 10, 11, 12

                'Determine MolFractTot exists?
                j2 = 0
                ' After ReconcConc, j2 records the first component whose fraction equals 1, i.e. a
                ' single-component stream. It stays 0 otherwise.
                ReconcConc(xMole)
                For j = 1 To bdt.c.n
                    If IsEQZero(xMole(j) - 1) Then
                        j2 = j
                        Exit For
                    End If
                Next j

                ' Supplies the water fraction H2OFract, the water index H2ONr and the FractConc
                ' flag that chooses how water is blended in below.
                CalcFractH2O(StrmPos, InputVals, ToBasicSI, H2OFract, H2ONr, FractConc, CError)

                H2OPos = H2ONr

                ' A stream that already holds water keeps its fractions unchanged. H2OPos is set,
                ' but xMoleSC stays 0 on this path.
                If IsNonZero(xMole(H2ONr)) Then Exit Sub    'Provide Mol Fractions of mixture

                ' Scales every component by (1 - H2OFract) and then sets water. With H2OFract 0.2,
                ' a component at 0.5 becomes 0.4, so fractions that summed to 1 without water
                ' still sum to 1.
                If FractConc Then
                    For i = 1 To bdt.c.n
                        xMole(i) = xMole(i) * (1 - H2OFract)
                    Next i
                    xMole(H2ONr) = H2OFract
                Else
                    ' For a single-component stream the scaled vector is passed to
                    ' CalcMoleFractions, which writes its result back into xMole.
                    If j2 > 0 Then
                        ReDim xM(bdt.c.n)
                        For i = 1 To bdt.c.n
                            xM(i) = xMole(i) * (1 - H2OFract)
                        Next i
                        xM(H2ONr) = H2OFract
                        Call CalcMoleFractions(xM, xMole, 0, CError)
                    Else
                        'Calc. Mix MW
                        MolW = 0
                        For i = 1 To bdt.c.n
                            MolW = MolW + xMole(i) * bdt.c.MW(i)
                        Next i

                        ReDim xM(bdt.c.n)
                        For i = 1 To bdt.c.n
                            ' Each mass fraction is shrunk by (1 - H2OFract) so that water can
                            ' take H2OFract of the total mass before CalcMoleFractions converts
                            ' back.
                            xM(i) = xMole(i) * bdt.c.MW(i) / MolW * (1 - H2OFract)
                        Next i

                        xM(H2ONr) = H2OFract
                        Call CalcMoleFractions(xM, xMole, 0, CError)
                    End If
                End If

                ' Reports water's mole fraction after blending, so the caller sees the converted
                ' value rather than H2OFract.
                xMoleSC = xMole(H2ONr)

        End Select
    End Sub

    ''' <summary>
    ''' Moves the water and steam amounts into SumWetX, zeroes those two slots and renormalizes the
    ''' rest. With water 0.2, steam 0.1 and the rest 0.7, SumWetX = 0.3, SumDryX = 0.7, and each
    ''' remaining value is divided by 0.7.
    ''' </summary>
    Public Sub DryingStream(ByVal StrmPos As Integer, ByRef xMole() As Double, ByRef SumWetX As Double, ByRef SumDryX As Double, ByRef CError As Boolean)
        Dim c As Integer, Wpos As Integer, Spos As Integer

        SumWetX = 0

        Wpos = GetWaterPos()
        SumWetX = SumWetX + xMole(Wpos)
        Spos = GetSteamPos()
        SumWetX = SumWetX + xMole(Spos)

        xMole(Wpos) = 0
        xMole(Spos) = 0

        SumDryX = 0
        ' Index 0 is skipped, matching the 1-based vectors built elsewhere in this module.
        For c = 1 To UBound(xMole)
            SumDryX = SumDryX + xMole(c)
        Next c

        ' When nothing remains after drying, the values stay unscaled (all zero) instead of being
        ' divided by zero.
        If IsGTZero(SumDryX) Then
            For c = 1 To UBound(xMole)
                xMole(c) = xMole(c) / SumDryX
            Next c
        End If
    End Sub

    ''' <summary>
    ''' Gives utpCRT one entry taken from CRT row CompPos, with mole fraction 1. The arrays are
    ''' first reset to size 0, so a ProvideCRT failure leaves the caller with empty arrays.
    ''' </summary>
    Public Sub TakeCompoundCRT(ByVal StrmPos As Integer, ByVal CompPos As Integer, ByRef utpCRT As TypeCRT) 'used in equal temp mixer FCH_TE

        Dim idx As Integer, ExErSt As Integer

        ReDim utpCRT.CName(0)
        ReDim utpCRT.TC(0)
        ReDim utpCRT.PC(0)
        ReDim utpCRT.ZC(0)
        ReDim utpCRT.AF(0)
        ReDim utpCRT.xMole(0)

        ProvideCRT(ExErSt)
        If ExErSt <> 0 Then Exit Sub

        ReDim utpCRT.CName(1)
        ReDim utpCRT.TC(1)
        ReDim utpCRT.PC(1)
        ReDim utpCRT.ZC(1)
        ReDim utpCRT.AF(1)
        ReDim utpCRT.xMole(1)

        idx = CompPos
        utpCRT.CName(1) = CRT.CName(idx)
        utpCRT.TC(1) = CRT.TC(idx)
        utpCRT.PC(1) = CRT.PC(idx)
        utpCRT.ZC(1) = CRT.ZC(idx)
        utpCRT.AF(1) = CRT.AF(idx)
        utpCRT.xMole(1) = 1

    End Sub
    Public Sub DissolveMixtureC(ByVal StrmPos As Integer, _
                            Optional ByVal InputVals As Boolean = False, _
                            Optional ByRef blnDissolved As Boolean = False) 'used in FCH_ML

        'Reloads bdt.c.InV() and bdt.c.OutV() with the mixture composition divided by the mixture flow rate
        'InputVals as an option permits to operate with bdt.c.InV() instead of bdt.c.OutV()

        Dim idx As Integer, v As Integer, vCompoundNZ As Double, D1 As Double, D2 As Double
        Dim VolMix(,) As String = New String(-1, -1) {}, SumV As Double
        Dim Tp1 As String, Tp2 As String, AbsErr2 As Double, CError As Boolean
        Dim VFcomp() As Double = New Double(bdt.c.n) {}, vc As Integer
        Dim blnMixPresent As Boolean = False

        ' blnDissolved becomes True only after the write-back at the end. Every early exit leaves
        ' it False.
        blnDissolved = False
        SumV = 0

        For idx = 1 To bdt.c.n
            ' Plain components add their value straight into VFcomp. Mixtures are only flagged
            ' here and are split in the next loop.
            If bdt.c.DtbPos(idx) = 0 Then bdt.c.DtbPos(idx) = LookForCompCounter(bdt.c.DtbID(idx), bdt.c.DtbTp(idx))  'First converts vector ID in Type ID
            vc = idx
            If bdt.c.DtbTp(idx) < 0 Then
                blnMixPresent = True
            Else
                If InputVals Then
                    vCompoundNZ = bdt.c.InV(bdt.MS(StrmPos), vc)
                Else
                    vCompoundNZ = bdt.c.OutV(bdt.MS(StrmPos), vc)
                End If
                VFcomp(vc) = VFcomp(vc) + vCompoundNZ
            End If
        Next idx

        For idx = 1 To bdt.c.n
            If blnMixPresent = False Then Exit For
            If bdt.c.DtbTp(idx) < 0 Then
                ' An empty first constituent ID means no stored composition, so that mixture's
                ' amount is skipped and drops out of the total.
                CopyMatr(FCH.vaMixC(idx), VolMix)
                If VolMix(0, 0) = "" Then Continue For
                D1 = CetCustomMW2(bdt.c.DtbID(idx), bdt.c.DtbTp(idx), VolMix)
                Call RecalcMixFractions(VolMix, CError)
                For v = 0 To VB.UBound(VolMix, 1)
                    If InputVals Then
                        vCompoundNZ = bdt.c.InV(bdt.MS(StrmPos), idx) * Val(VolMix(v, 1))
                    Else
                        vCompoundNZ = bdt.c.OutV(bdt.MS(StrmPos), idx) * Val(VolMix(v, 1))
                    End If
                    vc = GetVectorIdx(1, VolMix(v, 0), bdt.c.DtbID)
                    ' A constituent missing from the component list stops the routine before any
                    ' write-back, so InV/OutV keep their old values.
                    If vc = 0 Then Exit Sub
                    VFcomp(vc) = VFcomp(vc) + vCompoundNZ

                    ' Passes the Tp and AbsErr entries of the mixture and of the receiving
                    ' constituent to UpdateClassification, once per constituent.
                    Tp1 = bdt.c.Tp(bdt.MS(StrmPos), idx)
                    D2 = bdt.c.AbsErr(bdt.MS(StrmPos), idx)
                    Tp2 = bdt.c.Tp(bdt.MS(StrmPos), vc)
                    AbsErr2 = bdt.c.AbsErr(bdt.MS(StrmPos), vc)
                    UpdateClassification(Tp1, D2, Tp2, AbsErr2)
                Next v
            End If
        Next idx

        For idx = 1 To bdt.c.n
            SumV = SumV + VFcomp(idx)
        Next idx

        ' A zero total is replaced by 1 so the division below writes zeros instead of failing.
        If IsEQZero(SumV) Then SumV = 1

        ' Normalizes to a sum of 1. VFcomp 2 and 6 become 0.25 and 0.75. Mixture slots never
        ' receive anything in VFcomp, so they are written as 0.
        For idx = 1 To bdt.c.n
            If InputVals Then
                bdt.c.InV(bdt.MS(StrmPos), idx) = VFcomp(idx) / SumV
            Else
                bdt.c.OutV(bdt.MS(StrmPos), idx) = VFcomp(idx) / SumV
            End If
        Next idx

        blnDissolved = True

    End Sub

    ''' <summary>
    ''' Returns True only when GetMixTypeNum yields code 1, 3, 5 or 6 with a nonzero Fpos. If type 1
    ''' or 2 is present, it instead sets intMixType to 4 or 2 for one such component, or 7 for
    ''' several, and returns False with xMole zeroed.
    ''' </summary>
    Public Function ChemCompoundsOnly(ByVal StrmPos As Integer, ByVal InputVals As Boolean, ByVal ToBasicSI As Boolean, ByRef xMole() As Double, ByRef CError As Boolean, Optional ByRef intMixType As Integer = 0, Optional ByRef FirstPos As Integer = 0) As Boolean

        Dim intCount As Integer, Fpos As Integer

        'Check existence of crude oils
        ChemCompoundsOnly = False
        ' CError stays True unless the WettingStream call resets it, so both type 1/2 exits report
        ' True.
        CError = True

        intMixType = 0
        FirstPos = 0

        ReDim xMole(bdt.c.n)

        ' The type 1 check comes first, so a stream holding both types is classified by type 1
        ' alone.
        If IsCompTypePresent(StrmPos, 1, intCount, FirstPos) Then
            intMixType = IIf(intCount = 1, 4, 7)
            GoTo Exit_CCO
        ElseIf IsCompTypePresent(StrmPos, 2, intCount, FirstPos) Then
            intMixType = IIf(intCount = 1, 2, 7)
            GoTo Exit_CCO
        Else

            'Dissolve Mixtures
            DissolveMixtures(StrmPos, InputVals, xMole)

            'Examines BDT.ConcBas for decision of conc. basis for InV and OutV (from Aspen and IPM or EXCEL)
            'Considers existence of H2O in the stream
            WettingStream(StrmPos, InputVals, ToBasicSI, 0, 0, CError, xMole)

        End If

        Fpos = 0

        ' GetMixTypeNum replaces any code set above, and a zero Fpos returns False.
        intMixType = GetMixTypeNum(StrmPos, xMole, Fpos)

        If Fpos = 0 Then GoTo Exit_CCO

        ' The empty cases make codes 1, 5, 3 and 6 fall through to the True result.
        Select Case intMixType
            Case 1
            Case 5
            Case 3
            Case 6
            Case Else
                GoTo Exit_CCO
        End Select

        ChemCompoundsOnly = True

Exit_CCO:


    End Function

    ''' <summary>
    ''' Counts components of type CompType that have a nonzero InV or OutV, and sets FirstPos to the
    ''' lowest such index. With matches at 3 and 7, Count = 2 and FirstPos = 3.
    ''' </summary>
    Public Function IsCompTypePresent(ByVal StrmPos As Integer, _
                                      ByVal CompType As Integer, _
                                      ByRef Count As Integer, _
                                      ByRef FirstPos As Integer) As Boolean 'used in FCH_ML

        Dim NzPresent As Boolean, c As Integer
        Dim vInCompND As Double = Nothing, vCompoundND As Double = Nothing


        IsCompTypePresent = False
        Count = 0
        FirstPos = 0

        For c = 1 To bdt.c.n
            ' Unlike DissolveMixtures, this also refreshes a zero type when the position is
            ' already known.
            If bdt.c.DtbPos(c) = 0 Then         'first check the vector ID in type id
                bdt.c.DtbPos(c) = LookForCompCounter(bdt.c.DtbID(c), bdt.c.DtbTp(c))
                bdt.c.DtbTp(c) = LookForCompType(bdt.c.DtbID(c))
            ElseIf bdt.c.DtbTp(c) = 0 Then
                bdt.c.DtbTp(c) = LookForCompType(bdt.c.DtbID(c))
            End If

            vInCompND = bdt.c.InV(bdt.MS(StrmPos), c)
            vCompoundND = bdt.c.OutV(bdt.MS(StrmPos), c)

            NzPresent = IsNonZero(vInCompND) Or IsNonZero(vCompoundND)

            If NzPresent Then

                If bdt.c.DtbTp(c) = CompType Then
                    Count = Count + 1

                    If FirstPos < 1 Then FirstPos = c

                End If
            End If
        Next c

        If Count > 0 Then IsCompTypePresent = True

    End Function

    ''' <summary>
    ''' Lists property values with index 0 left empty. Plain components with nonzero OutV come from
    ''' Api by stream index. Constituents of mixtures come from APImix and are added only if their
    ''' name is not listed yet. If ProvideApi or ProvideCRT report a nonzero status, the arrays stay
    ''' at size 0.
    ''' </summary>
    Public Sub DissolveMixtureAPI(ByVal StrmPos As Integer, ByRef utpAPI As TypeAPI)

        Dim i As Integer, j As Integer, idx As Integer, m As Integer
        Dim Ncp As Integer, ExErSt As Integer
        Dim CName() As String

        ReDim CName(0)
        ReDim utpAPI.SpGr(0)
        ReDim utpAPI.MeABP(0)
        ReDim utpAPI.KV100(0)
        ReDim utpAPI.KV210(0)
        ReDim utpAPI.D60(0)
        ReDim utpAPI.AFsrk(0)
        ReDim utpAPI.Vol(0)
        ReDim utpAPI.Zra(0)


        ProvideApi(ExErSt)
        If ExErSt <> 0 Then Exit Sub

        ProvideCRT(ExErSt)
        If ExErSt <> 0 Then Exit Sub

        i = 0
        For idx = 1 To bdt.c.n
            If bdt.c.DtbTp(idx) < 0 Then Continue For
            If IsNonZero(bdt.c.OutV(bdt.MS(StrmPos), idx)) Then 'mass fraction
                i = i + 1
                ReDim Preserve CName(i)
                ReDim Preserve utpAPI.SpGr(i)
                ReDim Preserve utpAPI.MeABP(i)
                ReDim Preserve utpAPI.KV100(i)
                ReDim Preserve utpAPI.KV210(i)
                ReDim Preserve utpAPI.D60(i)
                ReDim Preserve utpAPI.AFsrk(i)
                ReDim Preserve utpAPI.Vol(i)
                ReDim Preserve utpAPI.Zra(i)
                CName(i) = bdt.c.DtbID(idx)
                utpAPI.SpGr(i) = Api.SpGr(idx)
                utpAPI.MeABP(i) = Api.MeABP(idx)
                utpAPI.KV100(i) = Api.KV100(idx)
                utpAPI.KV210(i) = Api.KV210(idx)
                utpAPI.D60(i) = Api.D60(idx)
                utpAPI.AFsrk(i) = Api.AFsrk(idx)
                utpAPI.Vol(i) = Api.Vol(idx)
                utpAPI.Zra(i) = Api.Zra(idx)
            End If

        Next idx

        For idx = 1 To bdt.c.n
            If bdt.c.DtbTp(idx) < 0 Then
                ' The constituents of each mixture are read from positions 1 to Ncp of CRTmix.
                Ncp = UBound(CRTmix(idx).CName)
                For j = 1 To Ncp
                    If IsNonZero(CRTmix(idx).xMole(j)) Then 'mole fraction

                        ' A name already present, whether a plain component or an earlier
                        ' constituent, keeps its first properties. No amounts are gathered here.
                        m = GetVectorIdx(1, CRTmix(idx).CName(j), CName)

                        If m = 0 Then

                            i = i + 1
                            ReDim Preserve CName(i)
                            ReDim Preserve utpAPI.SpGr(i)
                            ReDim Preserve utpAPI.MeABP(i)
                            ReDim Preserve utpAPI.KV100(i)
                            ReDim Preserve utpAPI.KV210(i)
                            ReDim Preserve utpAPI.D60(i)
                            ReDim Preserve utpAPI.AFsrk(i)
                            ReDim Preserve utpAPI.Vol(i)
                            ReDim Preserve utpAPI.Zra(i)

                            CName(i) = CRTmix(idx).CName(j)
                            utpAPI.SpGr(i) = APImix(idx).SpGr(j)
                            utpAPI.MeABP(i) = APImix(idx).MeABP(j)
                            utpAPI.KV100(i) = APImix(idx).KV100(j)
                            utpAPI.KV210(i) = APImix(idx).KV210(j)
                            utpAPI.D60(i) = APImix(idx).D60(j)
                            utpAPI.AFsrk(i) = APImix(idx).AFsrk(j)
                            utpAPI.Vol(i) = APImix(idx).Vol(j)
                            utpAPI.Zra(i) = APImix(idx).Zra(j)
                        End If
                    End If
                Next j
            End If
        Next idx
    End Sub

    ''' <summary>
    ''' Like DissolveMixtureAPI, but it also builds xMole: plain components take OutV, and each
    ''' constituent adds the mixture's OutV times its fraction. With plain A 0.3 and a mixture 0.7
    ''' holding A at 0.5, A ends at 0.3 + 0.35 = 0.65. AllowZeros keeps zero entries in the list.
    ''' </summary>
    Public Sub DissolveMixtureCRT(ByVal StrmPos As Integer, ByRef utpCRT As TypeCRT, Optional ByVal AllowZeros As Boolean = False) 'used in FCH_P, FCH_ML completely

        Dim idx As Integer, j As Integer, n As Integer, idx1 As Integer, r As Integer
        Dim ExErSt As Integer

        Dim vCompNz As Boolean


        ReDim utpCRT.CName(0)
        ReDim utpCRT.TC(0)
        ReDim utpCRT.PC(0)
        ReDim utpCRT.ZC(0)
        ReDim utpCRT.AF(0)
        ReDim utpCRT.MW(0)
        ReDim utpCRT.xMole(0)
        ReDim utpCRT.VC(0)
        ReDim utpCRT.CTp(0)
        ReDim utpCRT.cPos(0)

        ProvideCRT(ExErSt)
        If ExErSt <> 0 Then Exit Sub
        n = 0
        For idx = 1 To bdt.c.n
            If bdt.c.DtbTp(idx) < 0 Then Continue For
            vCompNz = IsNonZero(bdt.c.OutV(bdt.MS(StrmPos), idx))
            If vCompNz Or AllowZeros Then

                n = n + 1
                ReDim Preserve utpCRT.CName(n)
                ReDim Preserve utpCRT.TC(n)
                ReDim Preserve utpCRT.PC(n)
                ReDim Preserve utpCRT.ZC(n)
                ReDim Preserve utpCRT.AF(n)
                ReDim Preserve utpCRT.MW(n)
                ReDim Preserve utpCRT.xMole(n)
                ReDim Preserve utpCRT.VC(n)
                ReDim Preserve utpCRT.CTp(n)
                ReDim Preserve utpCRT.cPos(n)
                utpCRT.CName(n) = bdt.c.DtbID(idx)
                utpCRT.MW(n) = bdt.c.MW(idx)
                utpCRT.TC(n) = CRT.TC(idx)
                utpCRT.PC(n) = CRT.PC(idx)
                utpCRT.ZC(n) = CRT.ZC(idx)
                utpCRT.AF(n) = CRT.AF(idx)
                utpCRT.VC(n) = CRT.VC(idx)
                utpCRT.CTp(n) = CRT.CTp(idx)
                utpCRT.cPos(n) = CRT.cPos(idx)
                utpCRT.xMole(n) = bdt.c.OutV(bdt.MS(StrmPos), idx)
            End If
        Next idx

        For idx = 1 To bdt.c.n
            If bdt.c.DtbTp(idx) < 0 Then
                r = UBound(CRTmix(idx).CName)
                For j = 1 To r
                    vCompNz = IsNonZero(CRTmix(idx).xMole(j))
                    If vCompNz Or AllowZeros Then
                        ' The lookup searches only the entries built so far, so a repeated name
                        ' accumulates into one slot instead of being added twice.
                        idx1 = GetVectorIdx(1, CRTmix(idx).CName(j), utpCRT.CName)
                        If idx1 = 0 Then
                            n = n + 1
                            ReDim Preserve utpCRT.CName(n)
                            ReDim Preserve utpCRT.TC(n)
                            ReDim Preserve utpCRT.PC(n)
                            ReDim Preserve utpCRT.ZC(n)
                            ReDim Preserve utpCRT.AF(n)
                            ReDim Preserve utpCRT.MW(n)
                            ReDim Preserve utpCRT.xMole(n)
                            ReDim Preserve utpCRT.VC(n)
                            ReDim Preserve utpCRT.CTp(n)
                            ReDim Preserve utpCRT.cPos(n)
                            utpCRT.CName(n) = CRTmix(idx).CName(j)
                            utpCRT.MW(n) = CRTmix(idx).MW(j)
                            utpCRT.TC(n) = CRTmix(idx).TC(j)
                            utpCRT.PC(n) = CRTmix(idx).PC(j)
                            utpCRT.ZC(n) = CRTmix(idx).ZC(j)
                            utpCRT.AF(n) = CRTmix(idx).AF(j)
                            utpCRT.VC(n) = CRTmix(idx).VC(j)
                            utpCRT.CTp(n) = CRTmix(idx).CTp(j)
                            utpCRT.cPos(n) = CRTmix(idx).cPos(j)
                            utpCRT.xMole(n) = bdt.c.OutV(bdt.MS(StrmPos), idx) * CRTmix(idx).xMole(j)
                        Else
                            utpCRT.xMole(idx1) = utpCRT.xMole(idx1) + bdt.c.OutV(bdt.MS(StrmPos), idx) * CRTmix(idx).xMole(j)
                        End If
                    End If
                Next j
            End If
        Next idx
    End Sub

End Module
End Namespace
