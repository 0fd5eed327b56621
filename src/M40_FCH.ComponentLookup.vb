Option Strict Off
Option Explicit On

Imports System.Data.OleDb

Namespace Torlafen.Net
Partial Module M40_FCH

    Public Sub CalcCompElems(ByRef cnn As OleDbConnection, ByVal strCName As String, ByVal CTp As Integer, ByVal NEC As Integer, ByVal CompPos As Integer, ByRef utpELM As TypeELM, ByRef ElemIdx(,) As String, ByRef MW() As Double)
        'Caution: Elements counter (index) correspond to components array position (index)

        Dim vaELM(,) As String
        Dim vaCX() As Double, vaAW() As Double
        Dim vaLoad() As Boolean
        Dim TelX As Double, ReScale As Double, sel As String
        Dim InpCompaX As Double, ConvCompaX As Double, TotXkg As Double
        Dim i As Integer, j As Integer
        Dim Ecol As Integer, Epos As Integer
        Dim bLoad As Boolean

        'localize data not corresponding to components (memory elements)
        vaELM = New String(,) {} 'memory-aid
        ' Sized to the current element width of ElemIdx, so every column index it already holds is
        ' valid here.
        ReDim vaCX(UBound(ElemIdx, 2))
        ReDim vaAW(UBound(ElemIdx, 2))
        ReDim vaLoad(UBound(ElemIdx, 2))

        vaELM = LookForCompElements(cnn, strCName)

        'Compositions by elements: Sum of composition for all the elements which compose a component must be the fraction of the component.
        InpCompaX = 0.0
        ConvCompaX = 0.0
        TotXkg = 0.0
        MW(CompPos) = 0.0

        For Ecol = 0 To UBound(vaELM, 1)  ' Loop Elements which compose this component

            ' The pseudo-ID row from LookForCompElements has counter "0" and composition "0". It
            ' lands at index 0, adds nothing to MW and stores the component's own MW in
            ' utpELM.AW(0).
            If Trim(vaELM(Ecol, 0)) <> "" Then

                ' The element counter is used directly as the index into vaCX, vaAW, vaLoad,
                ' ElemIdx and utpELM, so all of them must reach Epos before they are written.
                Epos = Val(vaELM(Ecol, 0)) 'should be the counter

                'memory-aid
                If Epos > UBound(ElemIdx, 2) Then
                    ' ReDim Preserve can only grow the last dimension. ElemIdx is ByRef, so the
                    ' caller gets the wider array.
                    ReDim Preserve ElemIdx(UBound(ElemIdx, 1), Epos)
                    ReDim Preserve vaLoad(Epos)
                    ReDim Preserve vaCX(Epos)
                    ReDim Preserve vaAW(Epos)
                End If

                sel = vaELM(Ecol, 1)
                If sel Is Nothing Then sel = ""

                TelX = Val(vaELM(Ecol, 2))
                vaAW(Epos) = Val(vaELM(Ecol, 3))

                ElemIdx(0, Epos) = Trim(Str(Epos))
                ' utpELM must be grown before Idx, ID, Atom and AW are written at Epos.
                If Epos > UBound(utpELM.Idx) Then RedimPresElems(UBound(MW), Epos, utpELM)

                vaCX(Epos) = TelX

                If CTp > 0 And NEC > 0 Then
                    vaCX(Epos) = GetCustomConc(TelX, strCName, sel, bLoad, i)
                    ' Only elements flagged by GetCustomConc are converted to % and marked in
                    ' vaLoad, which keeps them out of the normalization below.
                    If bLoad Then
                        vaLoad(Epos) = bLoad
                        Dim sty As String = AuxUnitFromDesc2(BDT.A.ID(i), "[%]", True)
                        vaCX(Epos) = RecalcC(sty, "%", vaCX(Epos))
                        InpCompaX = InpCompaX + TelX
                        ConvCompaX = ConvCompaX + vaCX(Epos)
                    End If
                    ' Raw values of all elements count toward TotXkg, loaded or not.
                    TotXkg = TotXkg + TelX
                End If

                utpELM.Idx(Epos) = Epos
                utpELM.ID(Epos) = sel
                utpELM.Atom(CompPos, Epos) = vaCX(Epos)
                utpELM.AW(Epos) = vaAW(Epos)
                MW(CompPos) = MW(CompPos) + utpELM.Atom(CompPos, Epos) * vaAW(Epos)
            End If

        Next Ecol

        ' Raw compositions are in percent, so TotXkg becomes the raw total as a fraction of 100. A
        ' raw total of 100 gives 1 and leaves values unchanged.
        TotXkg = TotXkg / 100.0

        'abort calculation of fractions
        If IsGTZero(TotXkg) = False Then
            Exit Sub
        End If

        For j = 0 To UBound(vaLoad)
            ' Unloaded values are scaled so the raw total becomes 100. Raw 20 and 30 give TotXkg
            ' 0.5, so they become 40 and 60. Loaded values are already in % and are left as they
            ' are.
            If (vaLoad(j) = False) Then vaCX(j) = vaCX(j) / TotXkg
        Next j

        ' Turns the loaded input into a fraction of the normalized total: loaded raw 10 with a raw
        ' total of 50 gives 10 / 0.5 = 20, then 0.2.
        InpCompaX = InpCompaX / TotXkg
        InpCompaX = InpCompaX / 100.0
        ConvCompaX = ConvCompaX / 100.0

        ReScale = 1.0
        If IsGTZero(1 - InpCompaX) And IsGTZero(1 - ConvCompaX) Then
        End If

        If IsGTZero(InpCompaX) Then
        End If

        MW(CompPos) = 0.0

        For j = 0 To UBound(vaLoad)
            'ignore custom elements so far
            If (vaLoad(j) = False) Then vaCX(j) = vaCX(j) * ReScale
        Next j

        'abort calculation of MW's
        If IsGTZero(ConvCompaX) = False Then
            ' If no element was loaded, MW(CompPos) stays at the 0 set above and utpELM.Atom keeps
            ' the values written in the first loop.
            GoTo ExitMWComps
        End If

        'recalculate MW
        MW(CompPos) = 0.0
        ' This loop covers every element index up to UBound(vaLoad), not only this component's
        ' elements. Indices the component lacks hold 0 in vaCX, so their Atom entries for CompPos
        ' are reset to 0.
        For j = 0 To UBound(vaLoad)
            utpELM.Atom(CompPos, j) = vaCX(j)
            MW(CompPos) = MW(CompPos) + utpELM.Atom(CompPos, j) * vaAW(j)
        Next j

ExitMWComps:

    End Sub

    Public Function GetElemAW(ByVal strECounter As String) As Double

        Dim RFch(,) As String = New String(0, 0) {}
        Dim sql As String = GetChemCompsSQL(1, strECounter, "CE.AW", "", False, "")

        LoadFCH(sql, RFch)

        Dim res As String = RFch(0, 0)

        Dim retVal As Double = 0.0
        ' An empty or non-numeric cell gives 0.
        If Not IsAppDbl(res, retVal) Then
            retVal = 0.0 'return value
        End If

        Return retVal

    End Function

    Public Function GetCompSumX(ByVal strCCounter As String) As Double

        Dim RFch(,) As String = New String(0, 0) {}
        Dim sql As String = GetCompSumXSQL(strCCounter)

        LoadFCH(sql, RFch)

        Dim res As String = RFch(0, 0)

        Dim retVal As Double
        If Not IsAppDbl(res, retVal) Then
            retVal = 0.0 'return value
        End If

        Return retVal

    End Function

    Public Function GetCompCAS(ByVal strCCounter As String) As String

        Dim RFch(,) As String = New String(0, 0) {}
        Dim sql As String = GetCompCasSQL(strCCounter)

        LoadFCH(sql, RFch)

        Dim res As String = RFch(0, 0)

        Return res

    End Function

    Public Function GetCompTabMW(ByVal strCCounter As String) As Double

        Dim res As String = ""
        Dim retVal As Double = 0.0

        ' With the database closed, res stays "" and 0 is returned.
        If IsFchOpen() Then
            Dim sql As String = GetCompMwSQL(strCCounter)
            ReadScalar(FCH.Dbs, sql, res, "")
        End If

        If Not IsAppDbl(res, retVal) Then
            retVal = 0.0 'return value
        End If

        Return retVal

    End Function

    Public Function GetTableMW(ByVal strCName As String, ByVal CTp As Integer, Optional ByVal strCCount As String = "") As Double
        'MW calculation based on contribution methods

        Dim pos As Integer
        Dim errApi As Integer

        Dim TeMpABP As Double, TeMpGr As Double, TeMpVis100 As Double, TeMpVis210 As Double, retVal As Double

        ' Without the reference database file every type returns 0.
        If Not FilePresent(PathTo.Data & "RFCH.ACCDB") Then Return 0.0

        Select Case CTp
            ' Covers mixtures (-1), pure (0) and pseudo (1). Types above 2 match no case and
            ' return 0.
            Case Is <= 1 '//Pure
                If strCCount = "" Then strCCount = Trim(Str(LookForCompCounter(strCName)))
                retVal = GetCompTabMW(strCCount)
            Case 2 '//petrol plus
                '//petrol composition in database
                pos = GetVectorIdx(1, strCName, BDT.C.DtbID)
                If pos > 0 Then
                    'get api properties from BDT.Api
                    ProvideApi(errApi)
                    If errApi <> 0 Then Return 0.0
                    TeMpABP = Api.MeABP(pos)
                    TeMpGr = Api.SpGr(pos)
                    TeMpVis100 = Api.KV100(pos)
                    TeMpVis210 = Api.KV210(pos)
                Else
                    ' For a petrol not in the BDT list, a one-entry TypeAPI is filled through its
                    ' own connection, which is disposed afterward. If the file check fails, the
                    ' four inputs stay 0.
                    Dim ruApi As TypeAPI = New TypeAPI()
                    RedimAPI(1, ruApi)
                    'Open DB
                    If FilePresent(PathTo.Data & "RFCH.ACCDB") Then
                        'Load composition
                        Dim cnnRApi As OleDbConnection = GetOleDbConnection("MDB", PathTo.Data & "RFCH.ACCDB", "", "", "", Nothing)
                        ProvideCompApi(strCName, 1, cnnRApi, ruApi)
                        'bring relevant info
                        TeMpABP = ruApi.MeABP(1)
                        TeMpGr = ruApi.SpGr(1)
                        TeMpVis100 = ruApi.KV100(1)
                        TeMpVis210 = ruApi.KV210(1)
                        'close db
                        cnnRApi.Dispose()
                    End If
                End If
                retVal = GetPetroMW(TeMpABP, TeMpGr, TeMpVis100, TeMpVis210)
        End Select

        If IsLEZero(retVal) Then retVal = 0.0

        Return retVal

    End Function

    Public Function CetCustomMW(ByVal strCName As String, ByVal CTp As Integer) As Double
        Dim MolFr As String(,) = New String(-1, -1) {}
        ReadMixComps(strCName, CTp, MolFr)

        ' A single blank row means no mix definition, so 0 is returned without computing.
        If UBound(MolFr) = 0 AndAlso MolFr(0, 0) = "" Then Return 0
        Dim retVal As Double = CetCustomMW2(strCName, CTp, MolFr)
        If IsLEZero(retVal) Then retVal = 0.0
        Return retVal
    End Function

    Public Function GetPetroMW(ByVal MeABP As Double, ByVal SpGr As Double, ByVal KV100 As Double, ByVal KV210 As Double) As Double

        Dim Api As Double
        Dim Err As Integer

        Api = 0.0
        Err = CalcPetroMW(2, MeABP, SpGr, 0.0, Api)

        ' A nonzero Err from the boiling point and gravity method switches to the viscosity route,
        ' which needs positive MeABP and SpGr.
        If Err Then
            If IsGTZero(MeABP) And IsGTZero(SpGr) Then

                Err = 0
                Api = 0.0
                ' Only missing (zero or negative) viscosities are estimated; given ones are used
                ' as they are.
                If IsLEZero(KV100) Then Err = CalcKViscPetro100(2, 2, MeABP, SpGr, KV100)
                If Err = 0 AndAlso IsLEZero(KV210) Then Err = CalcKViscPetro210(2, 2, MeABP, SpGr, KV210)
                If Err = 0 Then
                    Err = CalcMWeightHPetro(2, KV100, KV210, SpGr, 0.0, Api)
                    If Err Then Api = 0.0
                End If

            End If
        End If

        GetPetroMW = Api
        ' CE.ErrNum holds the code of the last step run; the return is 0 on failure.
        CE.ErrNum = (Err)

    End Function

    Public Function GetTableFHeat(ByVal strCCount As String) As Double
        'returns Enthalpy in BTU/lb
        'standard heat of formation of the element in its reference state
        'mixtures and hydrocarbons only
        'standard heat of formation of hydrocarbons and grouped hydrocarbons

        Dim sql As String
        Dim retVal As Double = 0.0
        Dim res As String = ""

        If IsFchOpen() Then
            sql = GetCompFHeatSQL(strCCount)
            ReadScalar(FCH.Dbs, sql, res, "")
        End If

        Dim CTp As Integer

        If Not IsAppDbl(res, retVal) Then
            Dim sel = LookForCompName(strCCount, CTp)
            ' Stays 8.0E+29 unless the component is type 0 and the tabulated value is found.
            retVal = 8.0E+29
            If CTp = 0 Then
                Dim MxH5_2 As Double = 0.0, Err As Integer
                Dim MxAux As Double = 0.0
                Dim Api As String = GetApiName(sel)
                Err = ReadTab7H1_2(CShort(2), Api, MxH5_2, MxAux)
                If Err = 0 Then
                    Dim MMolar As Double = GetTableMW(sel, CTp, strCCount)
                    retVal = MxH5_2 * MMolar
                End If
            End If
        Else
            ' Only database values are multiplied by 1000; the fallback below is not.
            retVal = retVal * 1000.0
        End If

        Return retVal

    End Function

    Public Function GetElemCounter(ByVal ElemID As String) As Integer

        Dim retVal As Integer = 0
        Dim RFch(,) As String = New String(0, 0) {}
        Dim sql As String = GetElemCounterSQL(ElemID)

        LoadFCH(sql, RFch)

        ' Val gives 0 for an empty cell, so 0 means not found.
        retVal = Val(RFch(0, 0))

        Return retVal

    End Function

    Public Function GetElemUserDef(ByVal strECounter As String) As Integer

        Dim retVal As Integer = 0
        Dim RFch(,) As String = New String(0, 0) {}
        Dim sql As String = GetElemUserDefSQL(strECounter)

        LoadFCH(sql, RFch)

        retVal = Val(RFch(0, 0))

        Return retVal

    End Function

Public Function GetCompCounter(ByVal CName As String,
                               Optional ByRef CTp As Integer = 0) As Integer

        Dim RFchC(0) As String
        Dim retVal = 0
        CTp = 0

        If CName <> "" Then

            If IsFchOpen() Then
                Dim sql = GetCompCounterSQL(CName)
                ReadSingleRow(FCH.Dbs, sql, RFchC, False)

            End If

            'sometimes col2 not returned:
            If RFchC.GetUpperBound(0) < 1 Then
                ' Padding leaves RFchC(1) as Nothing, which Val reads as 0, so a missing type
                ' column gives type 0. With the database closed both results are 0.
                ReDim Preserve RFchC(1)
            End If

            'CTP is the 2nd column
            CTp = Val(RFchC(1))

            'component counter is the value in 1st colum
            retVal = Val(RFchC(0))

        End If

        Return retVal

    End Function

Public Function GetCompName(ByVal CCounter As String,
                              Optional ByRef CTp As Integer = 0) As String

        Dim RFchC(0) As String
        Dim retVal = ""
        CTp = 0

        If CCounter <> "" Then

            If IsFchOpen() Then
                Dim sql = GetCompNameSQL(Val(CCounter))
                ReadSingleRow(FCH.Dbs, sql, RFchC, False)

            End If

            'sometimes col2 not returned:
            If RFchC.GetUpperBound(0) < 1 Then
                ReDim Preserve RFchC(1)
            End If

            'type is 2nd column
            CTp = Val(RFchC(1))

            'component name is 1st colum
            retVal = Trim(RFchC(0))

        End If

        Return retVal

    End Function

Public Function GetCompType(ByVal strCCounter As String,
                              Optional ByRef CName As String = "") As Integer

        Dim RFchC(0) As String
        Dim retVal = 0
        CName = ""

        'Only rFCH for RFCH data filled
        'Look up only data stored in array for custom components added
        'to minimise data base calls
        If strCCounter <> "" Then
            ' The database is only queried while FCH.Comp(0, 0) is 0 or blank. Otherwise the
            ' result is 0 and CName is "".
            If Val(FCH.Comp(0, 0)) = 0 Then

                'DB call
                If IsFchOpen() Then
                        Dim sql = GetCompTypeSQL(strCCounter)
                    ReadSingleRow(FCH.Dbs, sql, RFchC, False)

                End If

                'sometimes col2 not returned:
                If RFchC.GetUpperBound(0) < 1 Then
                    ReDim Preserve RFchC(1)
                End If


                'component type is 1st
                CName = Trim(RFchC(1))
                retVal = Val(RFchC(0))

            End If
        End If

        Return retVal

    End Function

    Public Function GetCompUserDef(ByVal strCCounter As String) As Integer

        Dim retVal As Integer = 0
        ' Nothing and whitespace both count as empty and return 0 without a query.
        strCCounter = If(strCCounter, "").Trim()

        If strCCounter <> "" Then
            Dim RFch(0, 0) As String
            Dim sql As String = GetCompUserDefSQL(strCCounter)
            LoadFCH(sql, RFch)
            retVal = Val(RFch(0, 0))
        End If

        Return retVal

    End Function

    Public Function LookForCompCounter(ByVal CName As String, Optional ByRef CTp As Integer = 0) As Integer
        'This function returns the index in RFCH arrays (not the CompCounter is used by BDT)

        'procedure variables
        Dim IdxLoc As Integer, sel As String
        Dim icm As Integer, idx As Integer, Rnum As Integer 'for symbols and iterations
        Dim res As String
        Dim Pos As Integer
        Dim NewMxMW As Double = 0.0

        If CName = "" Then
            CTp = 0
            Exit Function
        End If

        'Get type
        IdxLoc = GetItemPosition(1, CName, BDT.C.DtbID)

        ' When the name is absent IdxLoc is 0 and slot 0 is read, so Pos is only trusted together
        ' with IdxLoc > 0.
        Pos = BDT.C.DtbPos(IdxLoc)

        'If id is> 0  but position is 0, it is a comparison component
        If IdxLoc > 0 AndAlso Pos > 0 Then
            CTp = BDT.C.DtbTp(IdxLoc)
            Return Pos
        End If

        'Look at comp data base
        icm = GetMatrixRowIdx(1, CName, FCH.Comp, 1)
        idx = Val(FCH.Comp(icm, 0))
        If icm > 0 AndAlso idx > 0 Then
            CTp = Val(FCH.Comp(icm, 2))

            If IdxLoc > 0 Then
                BDT.C.DtbTp(IdxLoc) = CTp
                BDT.C.DtbPos(IdxLoc) = idx
                BDT.C.MW(IdxLoc) = Val(FCH.Comp(icm, 3))
                ' FHeat is reset to 8.0E+29 whenever an MW is stored here, the same value
                ' GetTableFHeat returns when no heat is found.
                BDT.C.FHeat(IdxLoc) = 8.0E+29
            End If
            Return idx
        Else
            'Finally, look into data refs

            idx = GetCompCounter(CName, CTp)

            If idx > 0 Then 'add comp data to list to avoid further searches
                If IdxLoc > 0 Then
                    BDT.C.DtbTp(IdxLoc) = CTp
                    BDT.C.DtbPos(IdxLoc) = idx
                    BDT.C.MW(IdxLoc) = 0.0 'this way it will be computed later (api = 0)
                    BDT.C.FHeat(IdxLoc) = 8.0E+29
                End If
                ' A new database hit is appended with MW "0" so later calls find it here. icm then
                ' points at the new row, so the updates below reach it.
                If icm = 0 Then
                    icm = UBound(FCH.Comp, 1) + 1
                    RedimPreserveStr2(FCH.Comp, icm, UBound(FCH.Comp, 2))
                    FCH.Comp(icm, 0) = Trim(Str(idx))
                    FCH.Comp(icm, 1) = CName
                    FCH.Comp(icm, 2) = Trim(Str(CTp))
                    FCH.Comp(icm, 3) = "0" 'this will be evaluated later.
                    FCH.Comp(icm, 4) = Str(8.0E+29)
                End If
            End If

        End If


        '///////////////////////////////////////////////////////

        'Evaluate MW and Enthalpy

        sel = ""
        res = ""
        Rnum = 0

        'If component is a mixture, calculate properties
        '->BDT.C.MW
        '->FCH.Comp: Counter;Name;CompInfo

        Dim vaELM(,) As String = New String(-1, -1) {}

        ' Only reached on the database path or when nothing was found; cache hits returned above.
        Select Case CTp
            Case -1 'mixture

                ReadMixComps(CName, CTp, vaELM)

                NewMxMW = CetCustomMW2(CName, CTp, vaELM)

                'update values
                If IdxLoc > 0 Then
                    BDT.C.MW(IdxLoc) = NewMxMW
                    BDT.C.FHeat(IdxLoc) = 8.0E+29
                End If
                If icm > 0 Then
                    'Update data base to avoid extra calls
                    FCH.Comp(icm, 3) = Trim(Str(NewMxMW))
                    FCH.Comp(icm, 4) = Str(8.0E+29)
                End If

            Case 0 '(pure component or group)

                'update values
                If IdxLoc > 0 Then
                    NewMxMW = GetTableMW(BDT.C.DtbID(IdxLoc), BDT.C.DtbTp(IdxLoc), BDT.C.DtbPos(IdxLoc).ToString)
                    BDT.C.MW(IdxLoc) = NewMxMW
                    BDT.C.FHeat(IdxLoc) = 8.0E+29
                End If
                If icm > 0 Then
                    ' Without a BDT entry NewMxMW is still 0 here, so the MW is taken from the
                    ' cached row's name, type and counter.
                    If IdxLoc = 0 Then
                        NewMxMW = GetTableMW(FCH.Comp(icm, 1), CInt(Val(FCH.Comp(icm, 2))), FCH.Comp(icm, 0))
                    End If
                    'Update data base to avoid extra calls
                    FCH.Comp(icm, 3) = Trim(Str(NewMxMW))
                    FCH.Comp(icm, 4) = Str(8.0E+29)
                End If

            Case 1 'pseudo component

                ReadMixComps(CName, CTp, vaELM)

                NewMxMW = CetCustomMW2(CName, CTp, vaELM)

                'update values
                If IdxLoc > 0 Then
                    BDT.C.MW(IdxLoc) = NewMxMW
                    BDT.C.FHeat(IdxLoc) = 8.0E+29
                End If
                If icm > 0 Then
                    'Update data base to avoid extra calls
                    FCH.Comp(icm, 3) = Trim(Str(NewMxMW))
                    FCH.Comp(icm, 4) = Str(8.0E+29)
                End If

            Case 2 'petroleum

                ReadMixComps(CName, CTp, vaELM)

                'recalculate MW in all cases.
                NewMxMW = CetCustomMW2(CName, CTp, vaELM)

                'update values
                If IdxLoc > 0 Then
                    BDT.C.MW(IdxLoc) = NewMxMW
                    BDT.C.FHeat(IdxLoc) = 8.0E+29
                End If
                If icm > 0 Then
                    'Update data base to avoid extra calls
                    FCH.Comp(icm, 3) = Trim(Str(NewMxMW))
                    FCH.Comp(icm, 4) = Str(8.0E+29)
                End If

        End Select

        Return idx

    End Function

    Public Function LookForCompType(ByVal CName As String) As Integer

        'This function returns the type classification for a given component.
        'FCH.Comp is assumed already loaded

        'procedure variables
        Dim IdxLoc As Integer
        Dim icm As Integer, idx As Integer
        Dim Pos As Integer

        'Look for data in component base list (avoid DB call)

        'Get type
        IdxLoc = GetItemPosition(1, CName, BDT.C.DtbID)

        Pos = BDT.C.DtbPos(IdxLoc)
        If IdxLoc > 0 Then
            If Pos > 0 Then 'found the name in the standard list
                LookForCompType = BDT.C.DtbTp(IdxLoc)
                Exit Function
            End If
        End If

        'Look at comp data base
        icm = GetArrayIdx(1, CName, FCH.Comp, 1)
        idx = Val(FCH.Comp(icm, 0))
        If icm > 0 Then
            If idx > 0 Then
                LookForCompType = Val(FCH.Comp(icm, 2))
                Exit Function
            End If
        End If

        '3rd go DB
        idx = GetCompCounter(CName, Pos)
        If idx > 0 Then
            LookForCompType = Pos
            Exit Function
        End If

        ' -2 means none of the three sources knows the name. Unlike LookForCompCounter, nothing is
        ' cached here.
        LookForCompType = -2

    End Function
    Public Function LookForCompName(ByVal CCounter As String, Optional ByRef CTp As Integer = 0) As String
        'This function gets the component name by its position in RFch

        Dim idx As Integer

        Dim Compx As Integer = Val(CCounter)

        If Compx = 0 Then
            CTp = 0
            Return ""
        End If

        'Get BDT info (type, name)
        idx = Array.IndexOf(BDT.C.DtbPos, Compx)

        'If array index is> 0  but position is 0, it is a comparison component
        If idx > 0 AndAlso BDT.C.DtbPos(idx) > 0 Then
            CTp = BDT.C.DtbTp(idx)
            Return BDT.C.DtbID(idx)
        End If

        CCounter = CCounter.Trim()

        'Look at comp data base
        idx = GetMatrixRowIdx(1, CCounter, FCH.Comp, 0)

        If idx > 0 Then
            If FCH.Comp(idx, 1) <> "" Then
                LookForCompName = FCH.Comp(idx, 1)
                CTp = Val(FCH.Comp(idx, 2))
                Exit Function
            End If
        End If

        'Finally, look into data refs
        LookForCompName = GetCompName(CCounter, CTp)

    End Function

    Public Function LookForCompElements(ByRef cnn As OleDbConnection, ByVal CName As String) As String(,)
        'This function is called to get an array of elements forming a component
        '(pure :RFCH, mixture & petrol: RFCH)
        'this array will be stored in memory in order to avoid DB calls.
        Dim pos As Integer
        Dim ElemList As String(,) = Nothing
        Dim sql As String
        Dim Ui As Integer, Uj As Integer
        Dim Tel As Integer 'last position (i)
        Dim ele As Integer

        ' Slots are indexed by BDT position, so the array must reach BDT.C.n.
        If IsArrayOK(FCH.vaElmC) = False OrElse UBound(FCH.vaElmC) < BDT.C.n Then
            ReDim Preserve FCH.vaElmC(BDT.C.n)
        End If

        If CName = "" Then Return Nothing

        'Look for the component
        pos = GetItemPosition(1, CName, BDT.C.DtbID)

        'component not found on list
        If pos = 0 Then Return Nothing

        'ElemsArray for the component position are in memory?
        ElemList = FCH.vaElmC(pos)

        'check for corruption & force reload if necessary
        If ElemList IsNot Nothing Then
            Tel = ElemList.GetUpperBound(0)
            ele = Val(ElemList(Tel, 0)) 'should be the counter (or 0 if not in dB)
            ' The last row must be the pseudo-ID row added below, with counter 0 and name CName. A
            ' positive counter there, or another name, means the slot holds a list not built for
            ' this component, so it is dropped and reloaded.
            If ele > 0 OrElse (ele = 0 AndAlso CName <> ElemList(Tel, 1)) Then FCH.vaElmC(pos) = Nothing
        End If


        'Otherwise load and return them
        If FCH.vaElmC(pos) Is Nothing Then

            sql = GetCompElemsSQL(CName)

            ReadArray(cnn, sql, ElemList, True)


            'add a record for the pseudo-ID component
            Ui = ElemList.GetUpperBound(0) + 1
            Uj = ElemList.GetUpperBound(1)
            RedimPreserveStr2(ElemList, Ui, Uj)

            ElemList(Ui, 0) = "0" 'element counter
            ElemList(Ui, 1) = CName  'element name
            ElemList(Ui, 2) = "0" 'element composition

            'the component MW should have been calculated before
            ElemList(Ui, 3) = Str(BDT.C.MW(pos)) 'MW

            FCH.vaElmC(pos) = ElemList

        End If

        Return ElemList

    End Function

    Public Function LookForMixElements(ByVal CName As String, CCount As String, ByVal CTp As Integer) As String(,)
        'Returns an array of components for a named mixture
        '(mixtures only : RFCH -> here: BDMIX)
        Dim pos As Integer
        Dim ElemList As String(,) = Nothing
        Dim sql As String

        If IsArrayOK(FCH.vaElmM) = False OrElse UBound(FCH.vaElmM) < BDT.C.n Then
            ReDim Preserve FCH.vaElmM(BDT.C.n)
        End If

        pos = GetItemPosition(1, CName, BDT.C.DtbID)

        If pos = 0 Then
            Return Nothing
        End If

        ElemList = FCH.vaElmM(pos)

        'load and return mix composition
        If FCH.vaElmM(pos) Is Nothing Then

            sql = ""
            Select Case CTp

                Case Is < 0 'mixture

                    'Load mix Definition
                    'results returned NAME, FRACT, MW; col(0) = CCount
                    sql = GetMixCompsSQL(CCount, "CC2.NAME,M.FRACT, CC2.MW", "CC2.NAME")

                Case Is >= 0

                    'Load comp. data
                    sql = GetChemCompsSQL(1, CCount, "CE.ID AS NAME,E.ATOMS AS FRACT,CE.AW AS MW", "CE.ID", True, "")

            End Select

            LoadFCH(sql, ElemList)

            FCH.vaElmM(pos) = ElemList

        End If

        Return ElemList

    End Function
    Public Function LookForCompMoles(ByVal StrmPos As Integer,
                                     ByVal InputVals As Boolean,
                                     ByVal ToBasicSI As Boolean, ByRef CError As Boolean) As Double()
        'this function provides the moles or mass for a stream or element
        'by correlation the equivalent value provided by Molar flows.
        'it uses the BDT data system
        'MODES: Inputvals
        '       - true: return input values before normalization
        '       - false : return normalized values
        'Units modes:
        'BasicSI = true: defaults to kmol or kg(SI units) (ideal gas)
        '        = false: force use of basic volumetrix flow. (common engineering units)
        '                 if BasicSI = false and Defvol=0-> value cannot be returned
        '                 (up to user to complete calc by other means).

        'Returns: an array of moles or mass fractions (index: component counter(global))

        CError = False

        If BDT.C.n = 1 Then 'pure component
            ' Index 0 is unused, as in the computed arrays. A single component has fraction 1.
            LookForCompMoles = New Double() {(0), (1.0)}
            Exit Function
        End If

        'initialize MolV if necessary
        If BDT.C.MolV Is Nothing OrElse BDT.C.MolV.Length = 1 Then
            'Compstreams are arranged by flows (not index in this case)
            ReDim BDT.C.MolV(BDT.Strm.n, BDT.C.n)
            For i As Integer = 1 To BDT.Strm.n
                'initialize to 1 = no value
                BDT.C.MolV(i, 0) = 1.0 'force
            Next i
        End If

        ' Column 0 of MolV is a per-stream flag: 1.0 means not yet computed, 0.0 means fractions
        ' are cached in columns 1..n.
        If BDT.C.MolV(StrmPos, 0) = 0.0 Then 'values are loaded
            'get comp fractions
            'Above 0, no need to recalc composition
            'n-values are returned here
            Dim LastMoles(BDT.C.n) As Double
            For j As Integer = 1 To BDT.C.n
                'by msf type
                LastMoles(j) = BDT.C.MolV(BDT.MS(StrmPos), j)
            Next
            LookForCompMoles = LastMoles
            Exit Function
        End If

        'Evaluate Ccomp
        Dim Moles() As Double = GetCompMoles(StrmPos, InputVals, ToBasicSI, CError)
        LookForCompMoles = Moles

        If CError Then
            ' Nothing is cached on error, so the next call recomputes.
            AppendError(RF.LOG, CError, Nothing)
        Else
            'At this point, flag moles as loaded
            BDT.C.MolV(BDT.MS(StrmPos), 0) = 0.0

            BDT.C.MolV(StrmPos, 0) = 0.0
            For j As Integer = 1 To BDT.C.n
                BDT.C.MolV(BDT.MS(StrmPos), j) = Moles(j)
                BDT.C.MolV(StrmPos, j) = Moles(j)
            Next
        End If

    End Function

End Module
End Namespace
