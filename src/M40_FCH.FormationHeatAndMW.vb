Imports System.Data.OleDb

Imports VB = Microsoft.VisualBasic
Imports SF = Torlafen.Net.M91_File
Imports VC = Torlafen.Net.M95_VBasic
Imports DB = Torlafen.Net.M97_DAO
Imports CT = Torlafen.Net.M09_Const
Imports SX = Torlafen.Net.M98_ADONET
Imports SB = Torlafen.Net.M23_Combo
Imports TF = Torlafen.Net.M21_Class
Imports IX = Torlafen.Net.M54_Import
Imports PB = Torlafen.Net.M24_Base
Imports DL = Torlafen.Net.M11_DESC2

Namespace Torlafen.Net
Partial Module M40_FCH
    ''' <summary>
    ''' Steam formation heat cached for GetFHeatH2O; zero means not yet read.
    ''' </summary>
    Private cu As Double

    'COMPOSITION DATA
    'CNAME=Component name converted to Acces name
    'CTP<0 ->Aspen MIXCINP name
    'CTP=0 ->Aspen CCID
    'CTP>0 ->chemical formula
    'CTP>1 ->chemical formula
    Public Function LookForCompFHeat(ByVal CName As String,
    Optional ByRef CTp As Integer = 0) As Double
        Dim DtbPos As Integer, iBase As Integer, CPos As Integer
        Dim FHeat As Double

        DtbPos = GetItemPosition(1, CName, BDT.C.DtbID)
        CPos = GetMatrixRowIdx(1, CName, FCH.Comp, 1)
        ' When neither cache knows the name, only "Water" gets a second lookup after
        ' LookForCompCounter. Any other name beeps and returns 0.
        If DtbPos = 0 And CPos = 0 Then
            If CName = "Water" Then
                iBase = LookForCompCounter(CName, CTp)
                CPos = GetArrayIdx(1, CName, FCH.Comp, 1)
            End If
            If CPos = 0 Then
                ErrBeep()
                Return 0.0
            End If
        End If

        ' In FCH.Comp, column 4 holds the cached formation heat as text, column 2 the type, column
        ' 3 the MW, column 0 the counter and column 1 the name.
        FHeat = Val(FCH.Comp(CPos, 4))
        ' A hit in FCH.Comp is copied into the BDT.C slot so the next lookup is served from there.
        If CPos > 0 Then
            If Not IsValMissing(FHeat) Then
                CTp = Val(FCH.Comp(CPos, 2))
                If DtbPos > 0 Then
                    BDT.C.DtbTp(DtbPos) = CTp
                    BDT.C.FHeat(DtbPos) = FHeat
                End If
                Return FHeat
            End If
        End If
        ' Second cache level: the value already held in BDT.C.
        FHeat = BDT.C.FHeat(DtbPos)
        If DtbPos > 0 Then
            If Not IsValMissing(FHeat) Then
                CTp = BDT.C.DtbTp(DtbPos)
                Return FHeat
            End If
        End If

        ' The Select below dispatches on CTp as it stands after this call.
        iBase = LookForCompCounter(CName, CTp)

        Dim CCount As String

        CCount = ""
        Dim CMass As String
        CMass = ""
        Dim Arr34(,) As String = New String(-1, -1) {} '2-dim
        Dim PName As String
        Dim nn As Integer
        Dim xdFHeat As Double

        Select Case CTp
            Case Is = -1
                ' Each constituent is looked up with its type reset to 0. The heat kept for the
                ' mixture itself comes from GetCustomFHeat below.
                ReadMixComps(CName, -1, Arr34)
                For ii As Integer = 0 To VB.UBound(Arr34)
                    CCount = Arr34(ii, 0)
                    CMass = Arr34(ii, 1)

                    nn = 0
                    FHeat = LookForCompFHeat(CCount, nn)
                Next ii

                xdFHeat = 0.0
                If DtbPos > 0 Then
                    xdFHeat = GetCustomFHeat(BDT.C.DtbID(DtbPos), BDT.C.DtbPos(DtbPos))
                ElseIf CPos > 0 Then
                    xdFHeat = GetCustomFHeat(FCH.Comp(CPos, 1), Val(FCH.Comp(CPos, 0)))
                End If
                ' A missing heat is stored as 0 rather than left missing, so the cache checks
                ' above return it on the next call without a new query.
                If IsValMissing(xdFHeat) Then xdFHeat = 0.0
                If DtbPos > 0 Then BDT.C.FHeat(DtbPos) = xdFHeat
                ' Str writes a "." decimal and a leading space for non-negative values, and Trim
                ' removes the space. Val reads the text back the same way, e.g. 5.5 becomes "5.5".
                If CPos > 0 Then FCH.Comp(CPos, 4) = Trim(Str(xdFHeat))
                FHeat = xdFHeat

            Case Is = 0
                If DtbPos > 0 Then
                    FHeat = GetCustomFHeat(BDT.C.DtbID(DtbPos), BDT.C.DtbPos(DtbPos))
                ElseIf CPos > 0 Then
                    FHeat = GetCustomFHeat(CName, iBase)
                End If
                If DtbPos > 0 Then
                    BDT.C.FHeat(DtbPos) = FHeat
                    ' The Steam slot takes Water's table heat, while FCH.Comp keeps the custom
                    ' value written below.
                    If BDT.C.DtbID(DtbPos) = "Steam" Then
                        Dim xName As String = "Water"
                        Dim nsn As Integer, nsCTp As Integer = 0
                        nsn = GetCompCounter(xName, nsCTp)
                        BDT.C.FHeat(DtbPos) = GetTableFHeat(Str(nsn))
                    End If
                End If
                If CPos > 0 Then FCH.Comp(CPos, 4) = Trim(Str(FHeat))

            Case Is = 1 'org 0 or 1
                If DtbPos > 0 Then
                    FHeat = GetCustomFHeat(BDT.C.DtbID(DtbPos), BDT.C.DtbPos(DtbPos))
                ElseIf CPos > 0 Then
                    FHeat = GetCustomFHeat(FCH.Comp(CPos, 1), Val(FCH.Comp(CPos, 0)))
                End If
                If IsValMissing(FHeat) Then FHeat = 0.0
                If DtbPos > 0 Then BDT.C.FHeat(DtbPos) = FHeat
                If CPos > 0 Then FCH.Comp(CPos, 4) = Trim(Str(FHeat))

            Case Is = 2
                If DtbPos > 0 Then
                    FHeat = GetCustomFHeat(BDT.C.DtbID(DtbPos), BDT.C.DtbPos(DtbPos))
                ElseIf CPos > 0 Then
                    FHeat = GetCustomFHeat(FCH.Comp(CPos, 1), Val(FCH.Comp(CPos, 0)))
                End If
                If IsValMissing(FHeat) Then FHeat = 0.0
                If DtbPos > 0 Then BDT.C.FHeat(DtbPos) = FHeat
                If CPos > 0 Then FCH.Comp(CPos, 4) = Trim(Str(FHeat))
        End Select
        Return FHeat
    End Function

    'CNAME=Comp name in Access version
    Public Function LookForCompMW(ByVal CName As String, ByVal CCounter As String, ByVal CTp As Integer) As Double
        Dim aa As Double, CPos As Integer
        LookForCompMW = 0.0
        If CName = "" Then
            CTp = 0
            Exit Function
        End If

        CPos = Val(CCounter)
        Dim DtbPos As Integer
        ' BDT.C.DtbPos holds component counters, so this finds the slot with that counter. Not
        ' found (-1) and slot 0 both fall through.
        DtbPos = Array.IndexOf(BDT.C.DtbPos, CPos)
        If DtbPos > 0 AndAlso IsGTZero(BDT.C.MW(DtbPos)) Then Return BDT.C.MW(DtbPos)

        CCounter = CCounter.Trim
        ' The counter is matched as trimmed text against column 0 of FCH.Comp.
        CPos = GetArrayIdx(1, CCounter, FCH.Comp, 0)
        aa = Val(FCH.Comp(CPos, 3))
        If CPos > 0 AndAlso IsGTZero(aa) Then
            If DtbPos > 0 Then BDT.C.MW(DtbPos) = aa
            Return aa
        End If

        Dim iBase As Integer
        iBase = LookForCompCounter(CName, 0)

        If iBase > 0 Then
            CPos = GetArrayIdx(1, CCounter, FCH.Comp, 0)
            aa = 0.0
            If CPos > 0 Then aa = Val(FCH.Comp(CPos, 3))
        End If
        Return aa
    End Function

    ''' <summary>
    ''' Retrieves and caches the MDB SQL data 
    ''' </summary>
    ''' <remarks> 
    ''' FCH.vvCRT is cleared in order NOT to be filled in M40.NewDatabase 
    ''' </remarks>
    Public Function LookForReconCRT(ByRef cnn As OleDbConnection, ByVal DtbName As String) As String()
        Dim retVal As String() = Nothing

        ' One cached row per component slot 1..n. ReDim Preserve grows the array when components
        ' were added and keeps rows already read.
        If (Not IsArrayOK(FCH.vvCRT)) Then
            ReDim FCH.vvCRT(BDT.C.n)
        Else
            If (FCH.vvCRT.GetUpperBound(0) < BDT.C.n) Then
                ReDim Preserve FCH.vvCRT(BDT.C.n)
            End If
        End If
        Dim DtbPos As Integer = GetItemPosition(1, DtbName, BDT.C.DtbID)
        If DtbPos = 0 Then Return Nothing
        retVal = FCH.vvCRT(DtbPos)

        ' Nothing marks a slot not yet read, so a read that leaves retVal Nothing is repeated on
        ' the next call.
        If (FCH.vvCRT(DtbPos) Is Nothing) Then
            Dim iBase As Integer = LookForCompCounter(DtbName, 0)
            Dim CName As String = iBase.ToString
            Dim sql As String = GetCritSQL(DtbName)
            SX.ReadSingleRow(cnn, sql, retVal, False)
            FCH.vvCRT(DtbPos) = retVal
        End If

        Return retVal
    End Function

    ''' <summary>
    ''' Retrieves and caches the MDB SQL data 
    ''' </summary>
    ''' <remarks> 
    ''' FCH.vvTHP is cleared in order NOT to be filled in M40.NewDatabase 
    ''' </remarks>
    Public Function LookForReconTHP(ByRef cnn As OleDbConnection, ByVal DtbName As String, ByVal MixPos As Integer) As String()
        Dim retVal As String() = Nothing

        If (Not IsArrayOK(FCH.vvTHP)) Then
            ReDim FCH.vvTHP(BDT.C.n)
        Else
            If (FCH.vvTHP.GetUpperBound(0) < BDT.C.n) Then
                ReDim Preserve FCH.vvTHP(BDT.C.n)
            End If
        End If
        Dim DtbPos As Integer = GetItemPosition(1, DtbName, BDT.C.DtbID)
        ' An unknown name falls back to MixPos, which must lie within 0..BDT.C.n after the resize
        ' above.
        If DtbPos = 0 Then DtbPos = MixPos
        retVal = FCH.vvTHP(DtbPos)
        If (FCH.vvTHP(DtbPos) Is Nothing) Then
            Dim iBase As Integer = LookForCompCounter(DtbName, 0)
            Dim CName As String = iBase.ToString
            Dim sql As String = GetChemCompsSQL(3, CName, "A,B,C,D,E", "", True, "")
            SX.ReadSingleRow(cnn, sql, retVal, False)
            FCH.vvTHP(DtbPos) = retVal
        End If
        Return retVal
    End Function

    Public Sub ProvideMW(ByRef ErrNum As Integer)
        ErrNum = 0
        ' An upper bound of 0 means FCH.Comp holds no rows, so the MwOK flag is discarded.
        If UBound(FCH.Comp) = 0 Then BDT.C.MwOK = False
        If BDT.C.MwOK Then Exit Sub
        Dim ii As Integer
        With BDT.C
            For ii = 1 To .n
                ' The first zero MW triggers a single ProvideFchs call. If it fails, ErrNum is set
                ' to 1.
                If IsEQZero(.MW(ii)) Then
                    Dim BlnFchs As Boolean
                    ProvideFchs(BlnFchs)
                    If Not BlnFchs Then
                        ErrNum = 1
                    End If
                    Exit For
                End If
            Next ii
        End With
        If ErrNum > 0 Then Exit Sub

        Dtm.DebugTime = Now
        With BDT.C
            For ii = 1 To .n
                ProvideCompMW(ii, ErrNum)
            Next ii
            .MwOK = True
        End With
    End Sub
    Public Sub ProvideCompMW(ByVal CompPos As Integer, ByRef ErrNum As Integer)
        Dim ii As Integer
        With BDT.C
            ii = CompPos 'ii runs here
            ' Only a zero MW is looked up. DtbPos is then overwritten with the component counter.
            If IsEQZero(.MW(ii)) Then
                If .DtbID(ii) <> "" Then
                    .DtbPos(ii) = LookForCompCounter(.DtbID(ii), .DtbTp(ii))
                    If IsLEZero(.MW(ii)) Then .MW(ii) = CetCustomMW(.DtbID(ii), .DtbTp(ii)) 'also from table
                End If
                If IsEQZero(.MW(ii)) Then ErrNum = 2
            End If
        End With
    End Sub
    ''' <summary>
    ''' Retrieves and stores scattered (not step) Formation Heats ONLY!
    ''' </summary>
    ''' <param name="ErrNum">Output: Error Number</param>
    ''' <param name="CompPos">INPUT: If CompPos is present then only this CompPos is retrieved</param>
    ''' <remarks>Only BDT.C.FHeats retrieval, does not happen again if .FHeatOK</remarks>
    Public Sub ProvideFHeat(ByRef ErrNum As Integer, Optional ByVal CompPos As Integer = 0)
        ' CompPos is clamped into 0..n, where 0 means all components.
        If (CompPos < 0) Then CompPos = 0
        If (CompPos > BDT.C.n) Then CompPos = BDT.C.n
        If UBound(FCH.Comp) = 0 Then BDT.C.FHeatOK = False
        ' FHeatOK skips only a full pass. In that case ErrNum is left untouched, so callers must
        ' start it at 0.
        If (BDT.C.FHeatOK AndAlso CompPos = 0) Then Exit Sub
        ErrNum = 0

        Call ProvideMW(ErrNum) : If ErrNum <> 0 Then Exit Sub

        Dtm.DebugTime = Now
        Dim ii As Integer, i1 As Integer = 1, i2 As Integer = BDT.C.n
        If CompPos <> 0 Then i1 = CompPos : i2 = CompPos

        For ii = i1 To i2
            Call ProvideCompFHeat(ii, ErrNum)
        Next
        If CompPos = 0 Then BDT.C.FHeatOK = True

    End Sub
    Public Sub ProvideCompFHeat(ByVal j As Integer, ByRef ErrNum As Integer)
        ' Only missing heats are looked up, and only when the MW is positive. Steam is taken as
        ' Water.
        If IsValMissing(BDT.C.FHeat(j)) Then
            If IsGTZero(BDT.C.MW(j)) Then
                If BDT.C.DtbID(j) <> "Steam" Then
                    BDT.C.FHeat(j) = LookForCompFHeat(BDT.C.DtbID(j))
                Else
                    BDT.C.FHeat(j) = LookForCompFHeat("Water")
                End If
            Else
                ErrNum = 2
            End If
        End If
        ' A heat still missing is set to 0 and flagged with ErrNum 2, so no slot is left missing
        ' after this call.
        If IsValMissing(BDT.C.FHeat(j)) Then
            BDT.C.FHeat(j) = 0.0
            ErrNum = 2
        End If
    End Sub

    '## Component Chemical Formula
    Public Sub ProvideCompFormula(ByVal strCCount As String, ByVal CTp As String, ByRef Formula As String)
        Dim Arr01(,) As String = New String(-1, -1) {} '2-dim
        Dim ic As Integer, ir As Integer, CSql As String = ""
        Formula = ""
        Select Case CLng(CTp)
            Case Is < 0
                CSql = GetMixCompsSQL(strCCount, "CC2.NAME,M.FRACT, CC2.MW", "CC2.NAME")
                ' Mixtures yield no formula, because the routine leaves before loading anything.
                Exit Sub
            Case Is >= 0
                CSql = GetChemCompsSQL(1, strCCount, "CE.ID AS NAME,E.ATOMS AS FRACT,CE.AW AS MW", "CE.ID", True, "")
        End Select
        LoadFCH(CSql, Arr01)
        ir = UBound(Arr01)
        ' A single row with an empty first cell means the query returned nothing.
        If ir = 0 And Arr01(0, 0) = "" Then Exit Sub
        For ic = 0 To ir
            Arr01(ic, 1) = ReplaceCode(Arr01(ic, 1), GetDelim(), ".")
            ' A count of "0" drops the element, and a count of "1" writes the symbol alone. For
            ' CTp > 0 a space follows each count: C 2, H 6, O 1 gives "C2H6O" for type 0 and "C2
            ' H6 O" for type 1.
            If Arr01(ic, 1) <> "0" Then
                Formula = Formula & Arr01(ic, 0)
                If Arr01(ic, 1) <> "1" Then
                    Formula = Formula & Arr01(ic, 1)
                    If CLng(CTp) > 0 Then Formula = Formula & " "
                End If
            End If
        Next
        Formula = Trim(Formula)
    End Sub

    ''' <summary>
    ''' Looks for missing a chemical component OR element OR vaporcp in FCH.MDB
    ''' </summary>
    Public Function IsChemMissing(ByVal strTab As String, Optional ByVal ShowInfo As Boolean = True) As Boolean
        'CComps | CElems | VaporCp |
        Dim strNum As String, cnAcc As OleDb.OleDbConnection, sql As String
        Dim pp As String = "", RetVal As Boolean = True

        ' On a failure OKDt stays False and Err.Number is set, which shows message 2016 and
        ' returns True. OKDt False without an error returns False.
        On Error GoTo RetPos
        Dim OKDt As Boolean

        cnAcc = SX.GetOleDbConnection("MDB", PathTo.Data & "RFCH.ACCDB", "", "", "", Nothing)

        sql = "SELECT Count(*) FROM " & strTab & " WHERE TYPE>=0 "
        strNum = PB.RetrieveStrValue(cnAcc, sql, False, OKDt)
RetPos:
        If Not OKDt Then
            If Err.Number > 0 Then
                pp = DL.Msg(2016, -1)
            Else
                RetVal = False
            End If
        Else
            ' An empty table counts as missing. A message exists only for CHEMCOMP and CHEMELEM;
            ' other tables return True silently.
            If Val(strNum) = 0 Then
                If strTab = "CHEMCOMP" Then
                    pp = "Define some compounds first!"
                ElseIf strTab = "CHEMELEM" Then
                    pp = "Define some elements first!"
                End If
            Else
                RetVal = False
            End If
        End If
        If ShowInfo And pp <> "" Then
            ErrBeep()
            MsgBox(pp, MsgBoxStyle.Critical)
        End If
        Return RetVal
    End Function

    Public Function IsPropertyMissing(ByVal strTab As String, ByVal strCCounter As String, Optional ByVal ShowInfo As Boolean = True) As Boolean
        '.. IDX=StrCCounter ..
        Dim i1 As Integer, strNum As String, cnAcc As OleDb.OleDbConnection, sql As String
        Dim pp As String = "", RetVal As Boolean = True

        On Error GoTo RetPos
        Dim OKDt As Boolean

        cnAcc = SX.GetOleDbConnection("MDB", PathTo.Data & "RFCH.ACCDB", "", "", "", Nothing)

        strCCounter = Trim(strCCounter)
        ' An empty counter counts the whole table.
        If strCCounter = "" Then
            sql = "SELECT Count(*) FROM " & strTab & " "
        Else
            ' The counter passes through Val and Str, so only its leading number reaches the
            ' query, e.g. " 12abc" becomes "12".
            sql = "SELECT Count(*) FROM " & strTab & " WHERE IDX=" & Trim(Str(Val(strCCounter))) & " "
        End If
        strNum = PB.RetrieveStrValue(cnAcc, sql, False, OKDt)
RetPos:
        If Not OKDt Then
            If Err.Number = 0 Then
                pp = ""
                RetVal = False
            Else
                pp = DL.Msg(2016, -1)
            End If
        Else
            If Val(strNum) = 0 Then
                Select Case strTab
                    Case "FHEAT"
                        pp = "No formation heat defined!"
                    Case "VAPORCP"
                        pp = "No CP-parameters defined!"
                End Select
            Else
                RetVal = False
            End If
        End If
        If ShowInfo And pp <> "" Then
            ErrBeep()
            MsgBox(pp, MsgBoxStyle.Critical)
        End If
        Return RetVal
    End Function

    'Con: Kilomole basis
    'Kg formation heats! No generic formation heats!
    'Generic formation heats are defined with respect to symbolized atomic species
    'Negative sign with reactants!
    'There are three other kind of formation heats: 
    'AreaFormulas, CokeYields and DistCurves
    'DEPARTMENTS -1 +0 -1 =Reactants only =Products only =reactants & products
    '
    'Gets reaction delta Enthalpy in CalorBase
    Public Function GetRHeat(ByVal RNodePos As Integer, ByVal NReacPos As Integer, ByRef CError As Boolean) As Double
        CError = False : If RNodePos = 0 OrElse NReacPos = 0 Then Return 0.0
        ' CError stays True until a BalBas case below matches, so a basis other than 0 or 1
        ' returns 0 flagged as an error. Zero positions above return 0 without an error.
        CError = True
        Dim ReacPos As Integer = BDT.RNode.Reac(RNodePos, NReacPos) : If ReacPos = 0 Then Return 0.0
        Dim CompPos As Integer, ErrNum As Integer
        Dim HV As Double '12 06 2020 For Water
        Dim RMoleCoef As Double, RMasCoef As Double, FHeatMoleBase As Double, FHeatMasBase As Double
        FHeatMoleBase = 0.0 : FHeatMasBase = 0.0

        ' ReH = 0 takes the reaction's own heat for both bases and skips the component sum and all
        ' MW and FHeat provisioning.
        If BDT.RNode.ReH(RNodePos) = 0 Then
            RMasCoef = GetRHeat2(ReacPos)
            FHeatMasBase = RMasCoef
            FHeatMoleBase = RMasCoef
        Else
            '21.12.17 Sometimes BDT.C.FHeatOK = True, despite condition solved!
            ProvideFHeat(ErrNum) : If ErrNum <> 0 Then Return 0.0 'There Is Not possible solution
            ' In a single-line If every statement after Then belongs to it, so ErrNum is checked
            ' here only when MW(1) was zero and ProvideMW ran.
            If IsEQZero(BDT.C.MW(1)) Then ProvideMW(ErrNum) : If ErrNum <> 0 Then Return 0.0
            '  this is a matrix operation!
            FHeatMasBase = 0.0 : FHeatMoleBase = 0.0
            For CompPos = 1 To BDT.C.n
                RMoleCoef = GetRCoef(ReacPos, CompPos, False)
                RMasCoef = RMoleCoef
                Dim FHeat = GetFHeatH2O(CompPos, HV)
                ' The mass basis divides each coefficient by its MW, so every component needs a
                ' nonzero MW. For example, coefficient -1, FHeat -241800 and MW 18 give +13433 on
                ' mass basis and +241800 on mole basis.
                FHeatMasBase = FHeatMasBase + FHeat * (RMasCoef / BDT.C.MW(CompPos))
                FHeatMoleBase = FHeatMoleBase + FHeat * RMoleCoef
            Next
        End If

        'CalorBase: mass (1) or kilo - mole basis
        Select Case BDT.BalBas
            Case 0
                'KG formation heats! No generic formation heats!
                GetRHeat = FHeatMasBase
                CError = False
            Case 1
                'KLb formation heats! No generic formation heats!
                GetRHeat = FHeatMoleBase
                CError = False
        End Select

    End Function
    Public Function GetRHeat2(ByVal ReacPos As Integer) As Double
        Dim RxPos As Integer
        ' A positive HeatA index replaces the stored reaction heat with BDT.A.OutV at that
        ' position.
        GetRHeat2 = BDT.Reac.Heat(ReacPos)
        RxPos = BDT.Reac.HeatA(ReacPos)
        If RxPos > 0 Then GetRHeat2 = BDT.A.OutV(RxPos)
    End Function

    'Con: Generic basis
    'Gets FHeat in CalorBase of "steam" components only!
    Public Function GetFHeat(ByVal StrmPos As Integer, ByVal ConcPos As Integer, ByRef CError As Boolean,
    Optional ByVal CustomizeIt As Boolean = False) As Double
        Dim ErrNum As Integer
        Dim FHeatMoleBase As Double, FHeatMasBase As Double

        CError = False
        ' EnS = 1 yields 0 without an error. Zero positions below yield 0 flagged as an error.
        If BDT.EnS(StrmPos) = 1 Then Return 0.0

        CError = True
        If ConcPos = 0 Then Return 0.0   'on empty pools?
        If StrmPos = 0 Then Return 0.0

        ' CustomizeIt provides only this component's heat instead of a full pass.
        If CustomizeIt Then ProvideFHeat(ErrNum, ConcPos) Else ProvideFHeat(ErrNum)
        If ErrNum <> 0 Then Return 0.0

        ProvideTHP(ErrNum)
        If THP.n = 0 Then Return 0.0

        ProvideMW(ErrNum) : If ErrNum <> 0 Then Return 0.0
        '  this is a matrix operation were ALL formation heats must be available
        '  For compatibility with oil compounds it is better to perform a Vector Operation

        FHeatMoleBase = GetFHeatH2O(ConcPos)

        'NOT PURE OIL
        '  Mass base = J/gr     Mole Base = kJ/kgmol
        'CalorBase! generic formation heats
        GetFHeat = FHeatMoleBase
        Select Case BDT.BalBas
            Case 0 'org #KG formation heats
                If IsEQZero(BDT.C.MW(ConcPos)) Then Return 0.0
                ' kJ/kgmol divided by kg/kgmol gives J/g, e.g. -241800 / 18 = -13433.
                GetFHeat = FHeatMoleBase / BDT.C.MW(ConcPos)
                CError = False
            Case 1
                'KLb formation heats
                GetFHeat = FHeatMoleBase
                CError = False

            Case 2
                'M, Nm3 =KG formation heats
                GetFHeat = FHeatMoleBase
                CError = False

            ' Basis 4 returns 0 with CError still True. Any unlisted basis returns the mole value,
            ' also with CError True.
            Case 4
                'M, Vol =KG formation heats
                GetFHeat = 0.0
        End Select
    End Function
    Public Function GetFHeatH2O(ByVal CompPos As Integer, Optional ByRef HV As Double = Nothing) As Double
        Dim SteamPos As Integer

        GetFHeatH2O = BDT.C.FHeat(CompPos)

        SteamPos = 0
        ' SteamPos is 0, so this branch runs only for CompPos 0. The steam heat is kept in cu and
        ' is read from the table again only while cu is zero.
        If CompPos = SteamPos Then
            If IsEQZero(cu) Then cu = GetSteamFHeat()
            GetFHeatH2O = cu
        End If
    End Function
    Public Function GetSteamFHeat() As Double
        'CN=Steam, not Water!
        Dim CName As String = "Steam"
        Dim iBase As Long, CTp As Integer = 0
        iBase = GetCompCounter(CName, CTp)
        GetSteamFHeat = GetTableFHeat(Str(iBase))
    End Function

    Public Function GetApiName(ByVal strDtbName As String) As String
        Dim i1 As Integer, i2 As Integer, i3 As Integer
        strDtbName = Trim(strDtbName)
        GetApiName = strDtbName
        If VB.Right(strDtbName, 1) = ")" Then
            'Bullets waterFree(db)    waterFreeDB()
            i3 = Len(strDtbName)
            ' The loop does not stop at a match, so the leftmost "(" is used. For example,
            ' "waterFree(db)" becomes "dbwaterFree", and a name without "(" comes back trimmed.
            For i1 = i3 - 1 To 1 Step -1
                If Mid(strDtbName, i1, 1) = "(" Then
                    i2 = i1
                    GetApiName = Trim(Mid(strDtbName, i2 + 1, i3 - i2 - 1)) & Trim(VB.Left(strDtbName, i2 - 1))
                End If
            Next
        End If
    End Function

    '## The operator select 4 types of mixture. 
    '(1) mixture, (2) chem = mix, (3) chem. (4) Empirical & mix, (5) Petro. & mix, (6) empirical, (7) petro
    'Find max fractions mixture, chemical, empirical and petro. and assigns position in xMole array
    'There is one TP property, and F compound, for each Strm:
    '(Strm, F, TP, Phase, T,P,V,H,S,MW, QL, QG, Comp#1, Comp#2, ... , Comp#n, Oil#1, Oil#2, ... Oil#n, Iter#1, ... Iter#n)
    'BDT.C.DtbPos() vector postions for Calor packages! 
    'DtbPos points on component database, dissolving the OLD customization implicit on component position
    Public Function GetMixTypeNum(ByVal StrmPos As Integer, ByRef xMole() As Double, ByRef MaxCompPos As Integer) As Integer
        Dim CountComp As Integer, MixPos As Integer, ChemPos As Integer, EmpirPos As Integer, PetroPos As Integer
        Dim HavMix As Boolean, HavChem As Boolean, HavEmir As Boolean, HavPetro As Boolean

        MaxCompPos = 0
        Call CheckMixType(StrmPos, xMole, CountComp, MixPos, ChemPos, EmpirPos, PetroPos)
        HavMix = MixPos > 0 : HavChem = ChemPos > 0 : HavEmir = EmpirPos > 0 : HavPetro = PetroPos > 0
        '## ONE Component Solution
        GetMixTypeNum = -1 : If CountComp = 0 Then ErrBeep() : Exit Function
        ' Single component, in priority order: chemical 1, petro 2, mixture 3, empirical 4.
        If CountComp = 1 Then
            If HavChem Then
                GetMixTypeNum = 1
                MaxCompPos = ChemPos
            ElseIf HavPetro Then
                GetMixTypeNum = 2
                MaxCompPos = PetroPos
            ElseIf HavMix Then
                GetMixTypeNum = 3
                MaxCompPos = MixPos
            ElseIf HavEmir Then
                GetMixTypeNum = 4
                MaxCompPos = EmpirPos
            End If
            Exit Function
        End If

        '## Mixture solution (M07_Tables new code 08Aug2013)
        If HavChem AndAlso Not HavMix AndAlso Not HavEmir AndAlso Not HavPetro Then
            GetMixTypeNum = 5
            MaxCompPos = ChemPos
        ElseIf HavChem AndAlso HavMix AndAlso Not HavEmir AndAlso Not HavPetro = True Then
            GetMixTypeNum = 6
            MaxCompPos = ChemPos
        Else
            GetMixTypeNum = 7
            MaxCompPos = Math.Max(GetMaxInt(ChemPos, PetroPos, MixPos), EmpirPos)
        End If

    End Function

    '## New function 08Aug2013
    'Obtains six indicators IN THE ORDER as they are presented
    'Can not obtain different CP
    'Quantification should be done with O-Methanoates in mind
    Public Sub CheckMixType(ByVal StrmPos As Integer, ByRef xMole() As Double,
            ByRef Count As Integer, ByRef MixPos As Integer, ByRef ChemPos As Integer, ByRef EmpirPos As Integer, ByRef PetroPos As Integer)

        Dim ComMole As Double, ChemMole As Double, EmpirMole As Double, PetroMole As Double
        Dim TpNum As Integer, TPName As String, iBase As Integer, C1 As Integer
        Dim TpNr As Integer
        C1 = BDT.MS(StrmPos)

        Count = 0 : MixPos = 0 : ChemPos = 0 : EmpirPos = 0 : PetroPos = 0
        ' Starting at -1 lets any positive fraction win. An equal later fraction does not replace
        ' the first, so ties keep the lowest slot.
        ComMole = -1.0 : ChemMole = -1.0 : EmpirMole = -1.0 : PetroMole = -1.0
        'Counts number of original Components (C type) different from Conventional Cp
        With BDT.C
            For ii As Integer = 1 To .n
                If IsGTZero(xMole(ii)) Then
                    Count = Count + 1
                    If LookForCompCounter(.DtbID(ii), .DtbTp(ii)) = 0 Then ErrBeep()

                    'loosely transferring
                    Select Case .DtbTp(ii)
                        Case Is < 0
                            If IsGTZero(xMole(ii) - ComMole) Then ComMole = xMole(ii) : MixPos = ii
                        Case 0
                            If IsGTZero(xMole(ii) - ChemMole) Then ChemMole = xMole(ii) : ChemPos = ii
                        Case 1
                            If IsGTZero(xMole(ii) - EmpirMole) Then EmpirMole = xMole(ii) : EmpirPos = ii
                        Case Is > 1
                            If IsGTZero(xMole(ii) - PetroMole) Then PetroMole = xMole(ii) : PetroPos = ii
                    End Select

                    ' A component whose Tp is ValTP.f at mole fraction 1 ends the scan, so later
                    ' slots are not counted.
                    If .Tp(C1, ii) = ValTP.f AndAlso IsEQZero(xMole(ii) - 1.0) Then Exit Sub
                End If
            Next ii
        End With

    End Sub

    'Case msg
    ' 83644 msglineNotValidFluxSol
    ' 83681 msglineAllreadyVapFract
    'CC#FCH
    ''' <summary>
    ''' Calculates the Density of a pure hydrocarbon component, given its thermophysical conditions
    ''' </summary>
    ''' <param name="StrmPos">StrmPos</param>
    ''' <param name="ConcPos">CConcPos</param>
    ''' <param name="FuncPos">Density calculation method [code] customized from pick list</param>
    ''' <param name="T">Temperature (K) from C type, not cumulated!</param>
    ''' <param name="P">Pressure (Pa) from C type, not cumulated!</param>
    ''' <param name="utpCRT">Oil critical properties component</param>
    ''' <param name="utpAPI">Oil APi properties component</param>
    ''' <returns>True if a positive density was calculated</returns>
    ''' <remarks>
    ''' New critical terms handling (03-Nov-2014)
    ''' </remarks>
    Public Function IsMDensPureHC(ByVal StrmPos As Integer, ByVal ConcPos As Integer, ByVal FuncPos As Integer,
    ByVal T As Double, ByVal P As Double, ByRef utpCRT As TypeCRT, ByRef utpAPI As TypeAPI,
    ByRef Dens As Double) As Boolean
        'Cum Mass liquid fraction (unitless)
        Dim QL As Double, DensSkr As Double, CError As Boolean
        Dim TC As Double, PC As Double, AF As Double
        Dim MeABP As Double, SpGr As Double, Zra As Double, Vol As Double, AFsrk As Double
        Dim ErrNum As Integer, PvSrk As Double

        'CC#FCH use correctlyZC V2.2
        Dens = 0.0
        If StrmPos = 0 Then Return False
        If ConcPos = 0 Then Return False

        'Dens as well as FCH.CRT variables are updated if exist
        TC = utpCRT.TC(ConcPos) : PC = utpCRT.PC(ConcPos) : AF = utpCRT.AF(ConcPos)
        MeABP = utpAPI.MeABP(ConcPos) : SpGr = utpAPI.SpGr(ConcPos)  'MW is not the same for some databases
        Zra = utpAPI.Zra(ConcPos)
        Vol = utpAPI.Vol(ConcPos)
        ' A zero AFsrk falls back to the critical acentric factor AF.
        AFsrk = utpAPI.AFsrk(ConcPos) : If IsEQZero(AFsrk) Then AFsrk = utpCRT.AF(ConcPos) 'When Tm blank existent impure hcs

        Select Case FuncPos
            ' Codes above -8 return False with Dens 0.
            Case Is > -8 'Obsolete methods old API2009-1995
                Return False
            Case -8 'NOT NewMet (API2009-2005)
                ErrNum = M45_Api2005.CalcSatLiquidDensR(2, 2, T, TC, PC, Zra, Dens)
                ' If the first saturated density call fails, the form using Vol and AFsrk is
                ' tried.
                If ErrNum <> 0 Then ErrNum = M45_Api2005.CalcSatLiquidDensC(2, 2, T, TC, Vol, AFsrk, Dens)
            Case -9 'NewMet

                ErrNum = M45_Api2005.CalcSatLiquidDensR(2, 2, T, TC, PC, Zra, DensSkr)
                If ErrNum <> 0 Then ErrNum = M45_Api2005.CalcSatLiquidDensC(2, 2, T, TC, Vol, AFsrk, DensSkr)
                ErrNum = M45_Api2005.CalcVaporPresPureHC(2, 2, T, TC, PC, AF, PvSrk) ' 09Apr2014
                If ErrNum <> 0 Then ErrNum = M45_Api2005.CalcVaporPresPureHC2(2, 2, T, MeABP, SpGr, PvSrk)

                ' CalcCompLiquidDens takes the saturated density and vapor pressure found above.
                ErrNum = M45_Api2005.CalcCompLiquidDens(2, 2, T, TC, P, PC, AFsrk, PvSrk, DensSkr, Dens)
            Case -10 'Vapor Pure Density
                ' Here: current P must be used as AbsL pressure Not PR       
                ' FCH#xx3c Two PVs. are reported including the whole range
                ErrNum = M45_Api2005.CalcVaporPresPureHC(2, 2, T, TC, PC, AF, PvSrk)
                If ErrNum <> 0 Then ErrNum = M45_Api2005.CalcVaporPresPureHC2(2, 2, T, MeABP, SpGr, PvSrk)
                ErrNum = M45_Api2005.CalcDensNonpolarGas(2, 2, T, P, TC, PC, AF, Dens)

            Case -11, -12  'Vapor Pure Density
                ' Here: current P must be used as AbsL pressure Not PR       
                ' FCH#xx3c Two PVs. are reported including the whole range
                ErrNum = M45_Api2005.CalcVaporPresPureHC(2, 2, T, TC, PC, AF, PvSrk)
                If ErrNum <> 0 Then ErrNum = M45_Api2005.CalcVaporPresPureHC2(2, 2, T, MeABP, SpGr, PvSrk)
                ' P is ByVal, so capping it at the vapor pressure affects only this call. Method
                ' -10 uses the pressure as given.
                If IsGTZero(PvSrk) And P > PvSrk Then P = PvSrk
                ErrNum = M45_Api2005.CalcDensNonpolarGas(2, 2, T, P, TC, PC, AF, Dens)

            Case -13
                QL = 0.0
                ' A position beyond n is accepted only when there is a single component, which is
                ' then used.
                If ConcPos > BDT.C.n Then
                    If BDT.C.n > 1 Then Return False
                    ConcPos = 1
                End If

                Dens = GetCompDens(StrmPos, ConcPos, FuncPos, False, T, P, QL, CError)
                ' Dividing by MW puts the density on a mole basis, so MW must be nonzero.
                Dens = Dens / BDT.C.MW(ConcPos)
            Case Else
                Return False
        End Select
        ' CE.ErrNum holds only the last call's code. The result depends solely on Dens being
        ' positive.
        CE.ErrNum = ErrNum
        Return IsGTZero(Dens)

    End Function

End Module
End Namespace
