' Fills per-component property tables for the components listed in BDT.C: critical constants in
' CRT, seven coefficients with a temperature range in THP, and gravity, boiling point, viscosity
' and critical data in TypeAPI rows. CRTall, THPall and APIall act as shared caches of every
' component already resolved. Each lookup searches them by name before reading the database, and
' any newly computed row is appended at UBound + 1. Mixture entries (DtbTp = -1) are first built
' constituent by constituent in a working array and then combined into one row. ProvideCRT and
' ProvideTHP need ProvideFchs and ProvideMW to succeed first, and they return at once while their
' table's n is above zero.
Option Explicit On
Imports Microsoft.VisualBasic.ControlChars
Imports System.IO
Imports VB = Microsoft.VisualBasic
Imports Spire.Xls
Imports Spire.Xls.Charts
Imports System.DateTime
Imports Range = Spire.Xls.CellRange
Imports ExcelDA = Spire.Xls.Worksheet
Imports System.Data.OleDb

Namespace Torlafen.Net
Partial Module M40_FCH
    ''' <summary>
    ''' ErrNum is 1 when ProvideFchs fails; otherwise it is whatever ProvideMW returns. Components
    ''' whose constants stay unknown are reported through CE.ErrNum 207 and the log, not through
    ''' ErrNum.
    ''' </summary>
    Public Sub ProvideCRT(ByRef ErrNum As Integer)
        ErrNum = 0

        ' CRT.n counts rows that passed AreValuesCRTKnown, so a nonzero count means the table was
        ' already built and is reused as is.
        If CRT.n > 0 Then
            Exit Sub
        End If

        Dtm.DebugTime = Now

        ' Rows are used 1 to BDT.C.n, matching the BDT.C indexing in the loop below.
        RedimCRT(BDT.C.n, CRT)

        ' CRTall is created only when it does not exist yet, so components cached by earlier calls
        ' stay available across calls.
        If IsNothing(CRTall.CName) Then
            RedimCRT(0, CRTall)
        End If

        ' Each component gets an empty CRTmix slot. Only mixture entries are resized later, by
        ' ProvideMixCRT.
        ReDim CRTmix(BDT.C.n)

        For j As Integer = 1 To BDT.C.n
            RedimCRT(0, CRTmix(j))
        Next

        Dim BlnFchsProvided As Boolean
        Call ProvideFchs(BlnFchsProvided)

        If Not BlnFchsProvided Then
            ErrNum = 1
            Exit Sub
        Else

        End If

        ' The molar masses in BDT.C.MW are copied into CRT rows below, and AreValuesCRTKnown
        ' rejects any row whose MW is zero or negative.
        ProvideMW(ErrNum)
        If ErrNum <> 0 Then Exit Sub

        Dim cnnRF As OleDbConnection = Nothing
        ' One connection serves every component lookup in the loop and is disposed after it.
        cnnRF = GetOleDbConnection("MDB", PathTo.Data & "RFCH.ACCDB", "", "", "", Nothing)


        For j As Integer = 1 To BDT.C.n

            Dim ItemID As String = BDT.C.DtbID(j)

            ' A zero DtbPos means the position has not been resolved yet. It is looked up once
            ' here and then copied into CRT.cPos, which AreValuesCRTKnown requires to be nonzero.
            If BDT.C.DtbPos(j) = 0 Then
                BDT.C.DtbPos(j) = LookForCompCounter(BDT.C.DtbID(j), BDT.C.DtbTp(j))
            End If

            ' Types 0, 1 and 2 are handled as single components and -1 as a mixture. A row with
            ' any other type is left empty and is not counted.
            Select Case BDT.C.DtbTp(j)

                Case 0, 1, 2

                    ' k > 0 means the cache already holds this component's constants, so the
                    ' database is not read again.
                    Dim k As Integer = GetItemPosition(1, BDT.C.DtbID(j), CRTall.CName)            'Siempre debe buscar en los componentes y si existe copiar la curva

                    If k > 0 Then
                        CopyCompCRT(k, CRTall, j, CRT)
                    Else
                        'Esta opción ya prevee la not fecha 24-12-2013
                        ProvideCompCRT(BDT.C.DtbID(j), j, cnnRF, CRT)
                        ' ProvideCompCRT sets cPos and CTp to 0, so the identity fields must be
                        ' set after it. xMole = -1 marks a standalone component rather than a
                        ' fraction inside a mixture.
                        CRT.CName(j) = BDT.C.DtbID(j)
                        CRT.xMole(j) = -1.0#              'Y hay que dar una posición para el cName   24-12-2013
                        CRT.MW(j) = BDT.C.MW(j)
                        CRT.cPos(j) = BDT.C.DtbPos(j)
                        CRT.CTp(j) = BDT.C.DtbTp(j)

                        ' The new entry goes one past the cache's current upper bound; for
                        ' example, a cache ending at index 5 receives it at 6. The copy that
                        ' follows also stores CName, so the next lookup by name finds it.
                        k = UBound(CRTall.CName) + 1    'Acá se da la posición en la serie global    ENERO /2024

                        RedimPresCRT(k, CRTall)

                        CopyCompCRT(j, CRT, k, CRTall)    'AL copiar la calor ahí se almacena el cname  ENERO/2024

                    End If

                Case -1

                    ProvideMixCRT(j, cnnRF, CRT, CRTmix)

            End Select

            ' Only rows with usable constants are counted; for example, 3 components of which one
            ' lacks data leave CRT.n at 2.
            If AreValuesCRTKnown(j, CRT) Then
                CRT.n += 1
            End If

        Next

        ' CRT.n keeps the count actually found. If no row was usable it stays 0, and a later call
        ' rebuilds the whole table.
        If CRT.n < BDT.C.n Then
            CE.ErrNum = 207
            AppendError(RF.LOG, True, Nothing)
        End If

        cnnRF.Dispose()

    End Sub

    ''' <summary>
    ''' Same flow as ProvideCRT, applied to the THP coefficient table and its THPall cache.
    ''' Incomplete results are logged as CE.ErrNum 211.
    ''' </summary>
    Public Sub ProvideTHP(ByRef ErrNum As Integer)
        Dim BlnFchs As Boolean

        ErrNum = 0

        ' A nonzero THP.n means the table is already built; it also becomes nonzero after an
        ' incomplete run, because the count is then forced to BDT.C.n.
        If THP.n > 0 Then Exit Sub

        RedimTHP(BDT.C.n, THP)

        ' THPall persists between calls as the cache of component coefficients, so it is created
        ' only once.
        If IsNothing(THPall.CName) Then
            RedimTHP(0, THPall)
        End If

        ReDim THPmix(BDT.C.n)

        For j As Integer = 1 To BDT.C.n
            RedimTHP(0, THPmix(j))
        Next

        Call ProvideFchs(BlnFchs)

        If Not BlnFchs Then
            ErrNum = 1
            Exit Sub
        Else
        End If

        ' ProvideCompTHP scales its coefficients by BDT.C.MW, so molar masses must be in place
        ' before the loop.
        ProvideMW(ErrNum)
        If ErrNum <> 0 Then Exit Sub

        Dim cnn As OleDbConnection = Nothing
        cnn = GetOleDbConnection("MDB", PathTo.Data & "RFCH.ACCDB", "", "", "", Nothing)

        Dtm.DebugTime = Now

        For i As Integer = 1 To BDT.C.n

            Dim ItemID As String = BDT.C.DtbID(i)

            ' The position is resolved once and then stored in THP.cPos, which AreValuesTHPKnown
            ' requires to be nonzero.
            If BDT.C.DtbPos(i) = 0 Then
                BDT.C.DtbPos(i) = LookForCompCounter(BDT.C.DtbID(i), BDT.C.DtbTp(i))
            End If

            Select Case BDT.C.DtbTp(i)
                Case 0, 1, 2
                    ' When the component is cached, its row is copied whole, identity fields
                    ' included.
                    Dim k As Integer = GetItemPosition(1, BDT.C.DtbID(i), THPall.CName)

                    If k > 0 Then
                        CopyCompTHP(k, THPall, i, THP)
                    Else
                        ' MW debe estar presente todos los componentes puros
                        ProvideCompTHP(BDT.C.DtbID(i), i, cnn, BDT.C.MW(i), THP, 0)
                        ' ProvideCompTHP only writes coefficients and temperature limits, so name,
                        ' marker, MW, position and type are set here before the row is cached.
                        THP.CName(i) = BDT.C.DtbID(i)
                        THP.xMole(i) = -1.0#
                        THP.MW(i) = BDT.C.MW(i)
                        THP.cPos(i) = BDT.C.DtbPos(i)
                        THP.CTp(i) = BDT.C.DtbTp(i)

                        ' The row is appended one past the cache's upper bound and copied there
                        ' with its name, so later lookups by name find it.
                        k = UBound(THPall.CName) + 1

                        RedimPresTHP(k, THPall)

                        CopyCompTHP(i, THP, k, THPall)
                    End If
                Case -1
                    ' The mixture MW from BDT.C is passed on for the mixture calculation.
                    ProvideMixTHP(i, cnn, THP, THPmix, BDT.C.MW(i))
            End Select

            ' Only rows with nonzero coefficients and complete identity fields add to THP.n.
            If AreValuesTHPKnown(i, THP) Then
                THP.n += 1
            End If
        Next

        If THP.n < BDT.C.n Then
            CE.ErrNum = 211
            AppendError(RF.LOG, True, Nothing)
            ' After logging, the count is set to the full component count. This makes later calls
            ' return early instead of retrying the missing rows.
            THP.n = BDT.C.n
        End If

        cnn.Dispose()

    End Sub

    ''' <summary>
    ''' Returns True only when at least one of the eight values is nonzero and the row has a name.
    ''' ProvideCompApi zeroes the row before reading, so all zeros means nothing was found.
    ''' </summary>
    Public Function AreValuesAPIKnown(ByVal CompPos As Integer, ByRef utpAPI As TypeAPI) As Boolean

        Dim j As Integer = CompPos
        Dim a As Double = 0.0#

        a += Math.Abs(utpAPI.SpGr(j))
        a += Math.Abs(utpAPI.MeABP(j))
        a += Math.Abs(utpAPI.KV100(j))
        a += Math.Abs(utpAPI.KV210(j))
        a += Math.Abs(utpAPI.D60(j))
        a += Math.Abs(utpAPI.Vol(j))
        a += Math.Abs(utpAPI.Zra(j))
        a += Math.Abs(utpAPI.AFsrk(j))

        ' Comparing with vbNullString in VB also matches an empty string, so a blank name counts
        ' as unknown.
        If IsEQZero(a) Then
            Return False
        Else
            If utpAPI.CName(j) = vbNullString Then
                Return False
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Checks the whole mixture table at once, rows 1 to the upper bound, with row 0 skipped. It
    ''' returns True if any row has any nonzero value and any row has a non-blank name; it does not
    ''' test each row on its own.
    ''' </summary>
    Public Function AreValuesAPImixKnown(ByRef utpAPImix As TypeAPI) As Boolean

        Dim m As Integer = utpAPImix.CName.GetUpperBound(0)
        Dim Summ As Double = 0.0#
        Dim sCompName As String = ""

        For j As Integer = 1 To m
            Summ += Math.Abs(utpAPImix.SpGr(j))
            Summ += Math.Abs(utpAPImix.MeABP(j))
            Summ += Math.Abs(utpAPImix.KV100(j))
            Summ += Math.Abs(utpAPImix.KV210(j))
            Summ += Math.Abs(utpAPImix.D60(j))
            Summ += Math.Abs(utpAPImix.Vol(j))
            Summ += Math.Abs(utpAPImix.Zra(j))
            Summ += Math.Abs(utpAPImix.AFsrk(j))
            ' If(..., "") turns a Nothing name into an empty string so that Trim can be called on
            ' it.
            sCompName += If(utpAPImix.CName(j), "").Trim
        Next

        AreValuesAPImixKnown = IsGTZero(Summ) AndAlso (sCompName <> "")

    End Function

    ''' <summary>
    ''' A row is known when its five constants are not all zero, it has a name, its cPos is nonzero
    ''' and its MW is above zero. For example, valid constants with MW = 0 still return False.
    ''' </summary>
    Public Function AreValuesCRTKnown(ByVal CompPos As Integer, ByRef utpCRT As TypeCRT) As Boolean
        Dim j As Integer = CompPos
        Dim a As Double = 0.0#

        a += Math.Abs(utpCRT.TC(j))
        a += Math.Abs(utpCRT.PC(j))
        a += Math.Abs(utpCRT.VC(j))
        a += Math.Abs(utpCRT.ZC(j))
        a += Math.Abs(utpCRT.AF(j))

        If IsEQZero(a) Then
            Return False
        Else
            ' Crit. const. Arrangement
            If utpCRT.CName(j) = vbNullString Then
                Return False
            ElseIf utpCRT.cPos(j) = 0 Then
                ' Critical constant not dimensioned
                Return False
            ElseIf IsLEZero(utpCRT.MW(j)) Then
                Return False
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Uses the same rules as AreValuesCRTKnown, applied to the seven THP coefficients. Tmin and
    ''' Tmax are not checked.
    ''' </summary>
    Public Function AreValuesTHPKnown(ByVal CompPos As Integer, ByRef utpTHP As TypeTHP) As Boolean
        Dim j As Integer = CompPos
        Dim Summ As Double = 0.0#

        Summ += Math.Abs(utpTHP.A(j))
        Summ += Math.Abs(utpTHP.b(j))
        Summ += Math.Abs(utpTHP.C(j))
        Summ += Math.Abs(utpTHP.D(j))
        Summ += Math.Abs(utpTHP.E(j))
        Summ += Math.Abs(utpTHP.f(j))
        Summ += Math.Abs(utpTHP.G(j))

        If IsEQZero(Summ) Then
            Return False
        Else
            ' THP arrangement
            If utpTHP.CName(j) = vbNullString Then
                Return False
            ElseIf utpTHP.cPos(j) = 0 Then
                Return False
            ElseIf IsLEZero(utpTHP.MW(j)) Then
                Return False
            End If
        End If

        Return True

    End Function


    ''' <summary>
    ''' Zeroes row j first so that any failed step leaves zeros, which AreValuesAPIKnown reads as
    ''' unknown. Gravity, boiling point and viscosities come from ReadReconAPI. The three critical
    ''' values come from the table keyed by API name, with fallbacks after it. Any exception is only
    ''' signalled with ErrBeep.
    ''' </summary>
    Public Sub ProvideCompApi(ByVal strDtbName As String, ByVal j As Integer, ByVal cnn As OleDbConnection, ByRef utpAPI As TypeAPI)
        Try
            utpAPI.SpGr(j) = 0.0#
            utpAPI.D60(j) = 0.0#
            utpAPI.MeABP(j) = 0.0#
            utpAPI.KV100(j) = 0.0#
            utpAPI.KV210(j) = 0.0#
            utpAPI.AFsrk(j) = 0.0#
            utpAPI.Vol(j) = 0.0#
            utpAPI.Zra(j) = 0.0#

            Dim SpGr As Double, MeABP As Double, KV100 As Double, KV210 As Double
            Dim Zrk As Double, Vol As Double, AFsrk As Double

            Const ExtrapolSol As Byte = 2

            ' Obtain Specific gravity, Median Boiling Point "MeABP", kinematic viscosities at average pressure levels
            Dim StepErrNum As Integer = ReadReconAPI(cnn, strDtbName, SpGr, MeABP, KV100, KV210)

            If StepErrNum = 0 Then
                utpAPI.SpGr(j) = SpGr
                ' The 60-degree density is derived from the specific gravity just read, not read
                ' separately.
                utpAPI.D60(j) = GetDens60(ExtrapolSol, SpGr, 0)
                utpAPI.MeABP(j) = MeABP
                utpAPI.KV100(j) = KV100
                utpAPI.KV210(j) = KV210
            End If

            ' Calculate critical properties associated with this specific basic data file
            Dim ApiName As String = GetApiName(strDtbName)

            StepErrNum = ReadTab6A2_14(ExtrapolSol, ApiName, Zrk, AFsrk, Vol)
            ' A value of -1 from the table is treated as a missing entry; any one missing value
            ' triggers the fallbacks.
            Dim BlnEpsi As Boolean = IsEQZero(Vol + 1.0#) Or IsEQZero(Zrk + 1.0#) Or IsEQZero(AFsrk + 1.0#)

            If StepErrNum <> 0 Or BlnEpsi Then
                ' Calculate critical properties from API routines
                Dim VcE As Double, ZcE As Double, AFE As Double
                StepErrNum = ReadTabCrit(ExtrapolSol, ApiName, 0.0#, 0.0#, VcE, ZcE, AFE)
                If StepErrNum = 0 Then
                    ' Only values that are missing (-1) or zero are replaced, so values the first
                    ' table did supply are kept.
                    If IsEQZero(AFsrk + 1.0#) Or IsEQZero(AFsrk) Then AFsrk = AFE
                    If IsEQZero(Vol + 1.0#) Or IsEQZero(Vol) Then Vol = VcE
                    If IsEQZero(Zrk + 1.0#) Or IsEQZero(Zrk) Then Zrk = ZcE
                Else
                    Dim BVc As Double, BZc As Double, BAF As Double
                    ' This fallback reads through FCH.Dbs, not through the connection passed in.
                    StepErrNum = ReadReconCrit(FCH.Dbs, strDtbName, 0.0#, 0.0#, BVc, BZc, BAF)
                    If StepErrNum = 0 Then
                        If IsEQZero(AFsrk + 1.0#) Or IsEQZero(AFsrk) Then AFsrk = BAF
                        If IsEQZero(Vol + 1.0#) Or IsEQZero(Vol) Then Vol = BVc
                        If IsEQZero(Zrk + 1.0#) Or IsEQZero(Zrk) Then Zrk = BZc
                    End If
                End If
            End If

            ' The critical values are stored only when the last step that ran succeeded; otherwise
            ' they stay at zero.
            If StepErrNum = 0 Then
                utpAPI.AFsrk(j) = AFsrk
                utpAPI.Vol(j) = Vol
                utpAPI.Zra(j) = Zrk
            End If
        Catch ex As Exception
            ErrBeep()
        End Try
    End Sub

    ''' <summary>
    ''' Copies one TypeAPI row, name included, from index SrcCompPos to index TrgCompPos. It is used
    ''' both to fill a row from the cache and to store a new row in it.
    ''' </summary>
    Public Sub CopyCompAPI(ByVal SrcCompPos As Integer, ByRef SrcAPI As TypeAPI, ByVal TrgCompPos As Integer, ByRef TrgAPI As TypeAPI)
        Dim i As Integer = SrcCompPos, j As Integer = TrgCompPos   ' For all arrangement and increase speed
        TrgAPI.CName(j) = SrcAPI.CName(i)
        TrgAPI.SpGr(j) = SrcAPI.SpGr(i)
        TrgAPI.MeABP(j) = SrcAPI.MeABP(i)
        TrgAPI.KV100(j) = SrcAPI.KV100(i)
        TrgAPI.KV210(j) = SrcAPI.KV210(i)
        TrgAPI.D60(j) = SrcAPI.D60(i)
        TrgAPI.Vol(j) = SrcAPI.Vol(i)
        TrgAPI.Zra(j) = SrcAPI.Zra(i)
        TrgAPI.AFsrk(j) = SrcAPI.AFsrk(i)
    End Sub

    ''' <summary>
    ''' MixComps holds one row per constituent, with the name in column 0. A single-constituent
    ''' entry is filled directly in row j. Otherwise each constituent fills a row of utpAPImix(j),
    ''' and CalcMixtureApi combines them. In the mixture case only Zra, AFsrk and Vol of row j are
    ''' set. MWm returns the entry's molar mass.
    ''' </summary>
    Public Sub ProvideMixApi(ByVal j As Integer, ByVal cnn As OleDbConnection, ByRef utpAPI As TypeAPI, ByRef utpAPImix() As TypeAPI, Optional ByRef MWm As Double = 0.0#)
        Dim k As Integer, SelErrNum As Integer
        Dim MWrefpnt As Double, Zrarefpnt As Double, AFrefpnt As Double, Vrefpnt As Double
        MWm = 0.0#

        ' Pure component
        Dim MixComps(,) As String = {}
        ReadMixComps(BDT.C.DtbID(j), -1, MixComps)
        ' UBound on a two-dimensional array gives the upper bound of the first dimension, so 3
        ' constituent rows (0 to 2) give numKC = 3.
        Dim numKC As Integer = UBound(MixComps) + 1

        ' Single component arrangement
        If numKC = 1 Then
            k = GetVectorIdx(1, MixComps(0, 0), APIall.CName)
            If k > 0 Then
                CopyCompAPI(k, APIall, j, utpAPI)
            Else
                ProvideCompApi(MixComps(0, 0), j, cnn, utpAPI)
                ' The row is first named after the constituent so that the cache stores it under
                ' that name. It is then renamed to the BDT id for the caller's table.
                utpAPI.CName(j) = MixComps(0, 0)
                k = UBound(APIall.CName) + 1
                RedimPresAPI(k, APIall)
                CopyCompAPI(j, utpAPI, k, APIall)
                utpAPI.CName(j) = BDT.C.DtbID(j)
            End If
            MWm = GetTableMW(MixComps(0, 0), 0, "")
        Else
            ' resim working variables
            RedimAPI(numKC, utpAPImix(j))

            MWm = CetCustomMW2(BDT.C.DtbID(j), BDT.C.DtbTp(j), MixComps)

            ' adds all the necessary components to build the new Representative Set
            For i As Integer = 1 To numKC
                ' Constituent i occupies row i of the working table, taken from MixComps row i -
                ' 1.
                k = GetVectorIdx(1, MixComps(i - 1, 0), APIall.CName)
                If k > 0 Then
                    CopyCompAPI(k, APIall, i, utpAPImix(j))
                Else
                    ' Calculates the properties of the actual, perturbed and original representative set 
                    ProvideCompApi(MixComps(i - 1, 0), i, cnn, utpAPImix(j))
                    ' Put the new component in the last position of the array
                    k = UBound(APIall.CName) + 1
                    RedimPresAPI(k, APIall)
                    ' Add the new component to the current component database
                    utpAPImix(j).CName(i) = MixComps(i - 1, 0)
                    CopyCompAPI(i, utpAPImix(j), k, APIall)
                End If
            Next

            CalcMixtureApi(MixComps, utpAPImix(j), MWrefpnt, Zrarefpnt, AFrefpnt, Vrefpnt, SelErrNum)

            If BDT.C.DtbTp(j) = -1 Then
                ' Compares the relative difference between the tabulated and the combined MW; for
                ' example, 100 and 99 give 0.01. A mismatch only beeps, and the values are still
                ' stored.
                If IsNonZero((MWm - MWrefpnt) / MWm) Then
                    ErrBeep()
                End If
            End If

            If SelErrNum = 0 Then
                utpAPI.Zra(j) = Zrarefpnt
                utpAPI.AFsrk(j) = AFrefpnt
                utpAPI.Vol(j) = Vrefpnt
            End If
        End If
    End Sub

    ''' <summary>
    ''' Tries three sources in order: ReadReconCrit through cnn, then the critical table keyed by
    ''' API name, then, for component type 2 only, correlations from the boiling point and gravity
    ''' in the global Api table. VC is set to 0 in that last case. Row j is written only when some
    ''' source succeeds. cPos and CTp are always left at 0 for the caller to set.
    ''' </summary>
    Public Sub ProvideCompCRT(ByVal strDtbName As String, ByVal j As Integer, ByRef cnn As OleDbConnection, ByRef utpCRT As TypeCRT)
        Try
            utpCRT.TC(j) = 0.0#
            utpCRT.PC(j) = 0.0#
            utpCRT.VC(j) = 0.0#
            utpCRT.ZC(j) = 0.0#
            utpCRT.AF(j) = 0.0#
            utpCRT.CTp(j) = 0
            utpCRT.cPos(j) = 0

            Dim TC As Double, PC As Double, VC As Double, ZC As Double, AF As Double
            Dim StepErrNum As Integer = ReadReconCrit(cnn, strDtbName, TC, PC, VC, ZC, AF)

            If StepErrNum <> 0 Then
                Dim ApiName As String = GetApiName(strDtbName)
                StepErrNum = ReadTabCrit(2, ApiName, TC, PC, VC, ZC, AF)
            End If

            'Revision 24-12-2013
            If StepErrNum <> 0 Then

                Dim CompType As Integer
                Dim strTexto As String = LookForCompCounter(strDtbName, CompType).ToString

                ' Only type 2 gets the correlation fallback; other types keep the zeroed values.
                If CompType = 2 Then
                    ProvideApi(StepErrNum)
                    ' Each correlation runs only if every earlier step returned 0, so one failure
                    ' skips the rest and leaves the row zeroed.
                    If StepErrNum = 0 Then StepErrNum = CalcPCritTempPetro(2, 2, Api.MeABP(j), Api.SpGr(j), TC)
                    If StepErrNum = 0 Then StepErrNum = CalcPCritPresPetro(2, 2, Api.MeABP(j), Api.SpGr(j), PC)
                    If StepErrNum = 0 Then StepErrNum = CalcAFactPetro(2, Api.MeABP(j), Api.SpGr(j), 0.0#, AF)
                    VC = 0.0# 'Modificado 24-12-2013
                End If

            End If

            If StepErrNum = 0 Then

                utpCRT.TC(j) = TC
                utpCRT.PC(j) = PC
                utpCRT.VC(j) = VC
                utpCRT.ZC(j) = ZC
                utpCRT.AF(j) = AF

                Dim iPos As Integer = GetItemPosition(1, strDtbName, BDT.C.DtbID)

                If BDT.C.MW(iPos) > 1.9 And BDT.C.MW(iPos) < 2.1 Then
                End If

            End If

        Catch ex As Exception
            ErrBeep()
        End Try


    End Sub

    ''' <summary>
    ''' Copies one TypeCRT row, constants and identity fields together, between two tables. It works
    ''' in either direction, for cache reads and for cache writes.
    ''' </summary>
    Public Sub CopyCompCRT(ByVal SrcCompPos As Integer, ByRef SrcCRT As TypeCRT, ByVal TrgCompPos As Integer, ByRef TrgCRT As TypeCRT)

        Dim i As Integer = SrcCompPos, j As Integer = TrgCompPos   ' For all arrangement and increase speed

        TrgCRT.TC(j) = SrcCRT.TC(i)
        TrgCRT.PC(j) = SrcCRT.PC(i)
        TrgCRT.VC(j) = SrcCRT.VC(i)
        TrgCRT.ZC(j) = SrcCRT.ZC(i)
        TrgCRT.AF(j) = SrcCRT.AF(i)
        TrgCRT.CName(j) = SrcCRT.CName(i)
        TrgCRT.xMole(j) = SrcCRT.xMole(i)
        TrgCRT.MW(j) = SrcCRT.MW(i)
        TrgCRT.cPos(j) = SrcCRT.cPos(i)
        TrgCRT.CTp(j) = SrcCRT.CTp(i)

    End Sub
    ''' <summary>
    ''' Follows the same single-or-mixture split as ProvideMixApi. A mixture gets one working row
    ''' per constituent in utpCRTmix(j), each with its mole fraction from column 1 of MixComps.
    ''' CalcMixtureCrit then combines them. Row j of utpCRT is filled only when that calculation
    ''' returns StepErrNum = 0.
    ''' </summary>
    Public Sub ProvideMixCRT(ByVal j As Integer, ByRef cnn As OleDbConnection, ByRef utpCRT As TypeCRT, ByRef utpCRTmix() As TypeCRT, Optional ByRef MWm As Double = 0.0#)
        Dim k As Integer, StepErrNum As Integer
        Dim MWcalc As Double, TC As Double, PC As Double, VC As Double, ZC As Double, AF As Double
        MWm = 0.0#

        ' Pure component 

        Dim MixComps(,) As String = {}

        ReadMixComps(BDT.C.DtbID(j), -1, MixComps)
        Dim numKC As Integer = UBound(MixComps) + 1

        ' Single component arrangement
        If numKC = 1 Then
            k = GetVectorIdx(1, MixComps(0, 0), CRTall.CName)
            If k > 0 Then
                CopyCompCRT(k, CRTall, j, utpCRT)
            Else
                ProvideCompCRT(MixComps(0, 0), j, cnn, utpCRT)
                utpCRT.CName(j) = MixComps(0, 0)
                utpCRT.xMole(j) = -1.0#              'Y hay que dar una posición para el cName   24-12-2013
                utpCRT.MW(j) = BDT.C.MW(j)
                utpCRT.cPos(j) = BDT.C.DtbPos(j)
                utpCRT.CTp(j) = BDT.C.DtbTp(j)

                k = UBound(CRTall.CName) + 1

                RedimPresCRT(k, CRTall)

                CopyCompCRT(j, utpCRT, k, CRTall)

                utpCRT.CName(j) = BDT.C.DtbID(j)
            End If

            ' For a single constituent the MW comes from the row itself: either the cached value
            ' or BDT.C.MW set above.
            MWm = utpCRT.MW(j)

        Else
            RedimCRT(numKC, utpCRTmix(j))         'ARREGLO DE SUPER COMPONENTES
            ' Row 0 of the working table is not a constituent; its name is cleared so it never
            ' matches a lookup.
            utpCRTmix(j).CName(0) = ""

            ' Adds all the necessary components to build the new Representative Set
            MWm = CetCustomMW2(BDT.C.DtbID(j), -1, MixComps)

            ' Add all the necessary components to build the new Representative Set
            For i As Integer = 1 To numKC
                ' Obtain the critical constants of the actual i component (dCmpSCrit)
                ' Search the vector for other arrangement
                k = GetVectorIdx(1, MixComps(i - 1, 0), CRTall.CName)
                If k > 0 Then
                    CopyCompCRT(k, CRTall, i, utpCRTmix(j))
                    ' A cached row keeps its cached MW and position, but takes this mixture's mole
                    ' fraction. Val reads only a dot as the decimal separator, which is why the
                    ' text passes through PutDot first.
                    utpCRTmix(j).xMole(i) = Val(PutDot(MixComps(i - 1, 1)))
                Else
                    ProvideCompCRT(MixComps(i - 1, 0), i, cnn, utpCRTmix(j))
                    utpCRTmix(j).CName(i) = MixComps(i - 1, 0)
                    utpCRTmix(j).xMole(i) = Val(PutDot(MixComps(i - 1, 1)))
                    ' New constituents take their MW from column 2 of MixComps and their position
                    ' and type from LookForCompCounter.
                    utpCRTmix(j).MW(i) = Val(PutDot(MixComps(i - 1, 2)))
                    'revision 24-12-2013
                    utpCRTmix(j).cPos(i) = LookForCompCounter(MixComps(i - 1, 0), utpCRTmix(j).CTp(i))

                    ' Put the new component in the last position of the array 
                    k = UBound(CRTall.CName) + 1
                    RedimPresCRT(k, CRTall)
                    ' Add the new component to the current component database not arrangement dependant
                    CopyCompCRT(i, utpCRTmix(j), k, CRTall)
                    ' Cache rows must not depend on any one mixture, so the copied mole fraction
                    ' is replaced by the -1 standalone marker.
                    CRTall.xMole(k) = -1.0#
                End If
            Next

            CalcMixtureCrit(utpCRTmix(j).xMole, utpCRTmix(j).MW, utpCRTmix(j), MWcalc, TC, PC, VC, ZC, AF, StepErrNum)

            If StepErrNum = 0 Then

                If BDT.C.DtbTp(j) = -1 Then   'mix
                    ' A mismatch between the custom MW and the MW from CalcMixtureCrit only beeps;
                    ' the mixture values are still stored.
                    If IsNonZero((MWm - MWcalc) / MWm) Then
                        ErrBeep()
                    End If
                End If

                utpCRT.TC(j) = TC
                utpCRT.PC(j) = PC
                utpCRT.VC(j) = VC
                utpCRT.ZC(j) = ZC
                utpCRT.AF(j) = AF

                utpCRT.CName(j) = BDT.C.DtbID(j)
                utpCRT.xMole(j) = -1.0#
                ' The stored MW is the one from CetCustomMW2, not the one from CalcMixtureCrit.
                utpCRT.MW(j) = MWm
                utpCRT.cPos(j) = BDT.C.DtbPos(j)
                utpCRT.CTp(j) = BDT.C.DtbTp(j)
            End If


        End If
    End Sub
    ''' <summary>
    ''' Tries the coefficient table keyed by API name first and multiplies each coefficient by MW.
    ''' For example, A = 2 with MW = 16 stores 32. If the table fails, it reads through cnn instead
    ''' and stores B to F times 1000, each divided by 1 to 5. Tmin and Tmax are set to 0 in that
    ''' case. The row's identity fields are not touched.
    ''' </summary>
    Public Sub ProvideCompTHP(ByVal strDtbName As String, ByVal CompPos As Integer, ByVal cnn As OleDbConnection, ByVal MW As Double, ByRef utpTHP As TypeTHP, Optional ByVal MixPos As Integer = 0)
        Dim j As Integer = CompPos

        Try
            utpTHP.A(j) = 0.0#
            utpTHP.b(j) = 0.0#
            utpTHP.C(j) = 0.0#
            utpTHP.D(j) = 0.0#
            utpTHP.E(j) = 0.0#
            utpTHP.f(j) = 0.0#
            utpTHP.G(j) = 0.0#
            utpTHP.Tmin(j) = 0.0#
            utpTHP.Tmax(j) = 0.0#

            Dim THPa As Double, THPb As Double, THPc As Double, THPd As Double, THPe As Double
            Dim THPf As Double, THPg As Double, Tmin As Double, Tmax As Double

            Dim ApiName As String = GetApiName(strDtbName)

            Dim StepErrNum As Integer = ReadTab7A1_2(2, ApiName, THPa, THPb, THPc, THPd, THPe, THPf, THPg, Tmin, Tmax)     '25-03-2011

            If StepErrNum = 0 Then
                ' Despite its name, MolVol holds the molar mass passed in.
                Dim MolVol As Double = MW

                utpTHP.A(j) = THPa * MolVol
                utpTHP.b(j) = THPb * MolVol
                utpTHP.C(j) = THPc * MolVol
                utpTHP.D(j) = THPd * MolVol
                utpTHP.E(j) = THPe * MolVol
                utpTHP.f(j) = THPf * MolVol
                utpTHP.G(j) = THPg * MolVol
                utpTHP.Tmin(j) = Tmin
                utpTHP.Tmax(j) = Tmax
            Else

                Dim BlnReProvideTHP As Boolean = False
                StepErrNum = ReadReconTHP(cnn, strDtbName, THPa, THPb, THPc, THPd, THPe, THPf, THPg, BlnReProvideTHP, MixPos)
                If StepErrNum = 0 Then
                    Dim MolVol As Double = 1000.0#


                    ' In this source A and G are stored as zero. C to F are divided by 2, 3, 4 and
                    ' 5; for example, THPc = 0.004 gives 0.004 × 1000 / 2 = 2.
                    utpTHP.A(j) = 0.0#
                    utpTHP.b(j) = THPb * MolVol
                    utpTHP.C(j) = THPc * MolVol / 2.0#
                    utpTHP.D(j) = THPd * MolVol / 3.0#
                    utpTHP.E(j) = THPe * MolVol / 4.0#
                    utpTHP.f(j) = THPf * MolVol / 5.0#
                    utpTHP.G(j) = 0.0#
                    utpTHP.Tmin(j) = 0.0#
                    utpTHP.Tmax(j) = 0.0#
                End If
            End If

        Catch ex As Exception
            ErrBeep()
        End Try

    End Sub

    ''' <summary>
    ''' Copies one TypeTHP row, including MW, temperature limits and identity fields, so a cached
    ''' row can stand in for a fresh database read.
    ''' </summary>
    Public Sub CopyCompTHP(ByVal SrcCompPos As Integer, ByRef SrcTHP As TypeTHP, ByVal TrgCompPos As Integer, ByRef TrgTHP As TypeTHP)

        Dim i As Integer = SrcCompPos, j As Integer = TrgCompPos   ' For all arrangement and increase speed

        TrgTHP.A(j) = SrcTHP.A(i)
        TrgTHP.b(j) = SrcTHP.b(i)
        TrgTHP.C(j) = SrcTHP.C(i)
        TrgTHP.D(j) = SrcTHP.D(i)
        TrgTHP.E(j) = SrcTHP.E(i)
        TrgTHP.f(j) = SrcTHP.f(i)
        TrgTHP.G(j) = SrcTHP.G(i)
        TrgTHP.MW(j) = SrcTHP.MW(i)
        TrgTHP.Tmin(j) = SrcTHP.Tmin(i)
        TrgTHP.Tmax(j) = SrcTHP.Tmax(i)

        TrgTHP.CName(j) = SrcTHP.CName(i)
        TrgTHP.xMole(j) = SrcTHP.xMole(i)
        TrgTHP.cPos(j) = SrcTHP.cPos(i)
        TrgTHP.CTp(j) = SrcTHP.CTp(i)

    End Sub


End Module

End Namespace
