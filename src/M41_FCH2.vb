Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Namespace Torlafen.Net
Partial Module M41_FCH2
    '=================================================================================================
    Sub ReadMixComps_old(ByVal strCName As String, ByVal CTp As Integer, ByRef Comp2D(,) As String)

        ' nastaveni komponent v "Comp2D" pokud jeji nazev studie byl definovan jako "CName"
        '   0 - prazdne
        '   1 - ctyrsloupcove tabulky s nazvy a frakcemi pro smesi
        '   2 - vektory MW a BP od specialistu pro carbon numbers

        Dim BaseID As String
        Dim CCounter As String
        Dim CCount As Integer
        Dim TabMW As Double
        Dim SQL As String
        Dim a As Integer, ua As Integer, cr As Integer

        ' Comp2D is reset to one empty cell before any early exit, so callers always get that
        ' empty state when nothing is found.
        ReDim Comp2D(0, 0)
        strCName = Trim(strCName)
        If strCName = "" Then Exit Sub

        cr = GetVectorIdx(1, strCName, BDT.C.DtbID)
        BaseID = Trim(Str(BDT.C.DtbPos(cr)))
        If BaseID = Trim(Str(0)) Then Exit Sub
        ' CTp is passed ByVal, so the type read here steers only this routine and does not reach
        ' the caller.
        CTp = BDT.C.DtbTp(cr)

        Select Case CTp
            ' Negative types are mixtures and read their member components. All other types read
            ' their element rows.
            Case Is < 0 ' smesi
                SQL = GetMixCompsSQL(BaseID, "CC2.NAME,M.FRACT, CC2.MW", "CC2.NAME")
            Case Is >= 0 ' jine komponenty, vymenna formou tabulky v RFCH.MDB
                SQL = GetChemCompsSQL(1, BaseID, "CE.ID AS NAME,E.ATOMS AS FRACT,CE.AW AS MW", "CE.ID", True, "")
        End Select

        LoadFCH(SQL, Comp2D)

        ' LoadFCH leaves a single empty cell when the query returns no rows.
        If UBound(Comp2D) = 0 And Comp2D(0, 0) = "" Then Exit Sub

        Select Case CTp
            Case Is < 0
                For a = 0 To UBound(Comp2D)
                    ' GetCompCounter_old also writes the component type into CCount through its
                    ' ByRef argument. That type is then passed as CTp to GetTableMW_old.
                    CCounter = Str(GetCompCounter_old(Comp2D(a, 0), CCount))
                    TabMW = GetTableMW_old(Comp2D(a, 0), CCount, CCounter)  ' pokud je MW = 0, je vraceno MollWc
                    Comp2D(a, 1) = PutDot(Comp2D(a, 1)) ' change of decimal sign
                    ' The table MW replaces the MW column from the query only when it is positive.
                    ' Otherwise the queried value is kept.
                    If IsGTZero(TabMW) Then Comp2D(a, 2) = Trim(Str(TabMW))  ' temporarily stored MW value
                Next a
            Case Is >= 0 ' one component, no mixture
        End Select

    End Sub

    '=================================================================================================
    Function GetElemAW_old(ByVal strECounter As String) As Double

        Dim x As String
        Dim AW As String
        Dim eVal(0, 0) As String

        x = GetChemCompsSQL(1, strECounter, "CE.AW", "", False, "")
        LoadFCH(x, eVal)
        AW = eVal(0, 0)
        ' IsAppDbl writes straight into the function result. A non-numeric AW returns 0.
        If Not IsAppDbl(AW, GetElemAW_old) Then GetElemAW_old = 0

    End Function

    '---------------------------------------------------------------------------------------------------------
    Sub ProvideCompFormula_old(ByVal strCCount As String, ByVal CTp As String, ByRef Formula As String)

        ' Vytvori text (vzorec) chemicke latky pro interni komponentu
        ' "strCCount" pro cas i interni komponentu

        Dim a As Integer, b As Integer
        Dim Sql As String
        Dim Res(,) As String

        Formula = ""

        ' CTp must be a numeric string, because CInt fails on anything else. Mixtures (CTp < 0)
        ' leave Formula empty.
        Select Case CInt(CTp)
            Case Is < 0 ' smes
                Sql = GetMixCompsSQL(strCCount, "CC2.NAME,M.FRACT, CC2.MW", "CC2.NAME")
            Case Is >= 0 ' jiny typ
                Sql = GetChemCompsSQL(1, strCCount, "CE.ID AS NAME,E.ATOMS AS FRACT,CE.AW AS MW", "CE.ID", True, "")

                LoadFCH(Sql, Res)
                b = UBound(Res)
                If b = 0 And Res(0, 0) = "" Then Exit Sub

                For a = 0 To b
                    ' The counts are compared as text against "0" and "1", so the decimal
                    ' separator must be normalised first.
                    Res(a, 1) = ReplaceCode(Res(a, 1), GetDelim, ".")  ' nahrada symbolu oddelovace za symbol tecky v pripade cislicoveho retezce
                    If Res(a, 1) <> "0" Then
                        Formula = Formula & Res(a, 0)
                        ' A count of "0" drops the element and a count of "1" writes only the
                        ' symbol. When CTp > 0, each written count is followed by a space. Rows
                        ' (C,2), (H,6), (O,1) give "C2 H6 O" for CTp > 0 and "C2H6O" for CTp = 0.
                        If Res(a, 1) <> "1" Then
                            Formula = Formula & Res(a, 1)
                            If CInt(CTp) > 0 Then Formula = Formula & " "
                        End If
                    End If
                Next

                Formula = Trim(Formula)
        End Select

    End Sub

    Function GetCompSumX_old(ByVal strCCounter As String) As Double

        'vraci hodnotu atributu "SumX"  pro dany radek

        Dim Sql As String
        Dim xData(0, 0) As String
        Dim xrData As String

        Sql = GetCompSumXSQL(strCCounter)
        LoadFCH(Sql, xData)
        xrData = xData(0, 0)
        If Not IsAppDbl(xrData, GetCompSumX_old) Then GetCompSumX_old = 0

    End Function

    Function GetCompCAS_old(ByVal strCCounter As String) As String

        'vraci hodnotu atributu "CAS"  pro dany radek

        Dim Sql As String
        Dim cData(0, 0) As String
        Dim casNum As String

        Sql = GetCompCasSQL(strCCounter)
        LoadFCH(Sql, cData)
        casNum = cData(0, 0)
        GetCompCAS_old = casNum

    End Function

    '-------------------------------------------------------------------------------------------------
    Function GetCompTabMW_old(ByVal strCCounter As String) As Double

        'vraci "MW"  pro dany radek

        Dim Sql As String
        Dim MWData(0, 0) As String
        Dim MW As String

        Sql = GetCompMwSQL(strCCounter)
        LoadFCH(Sql, MWData)
        MW = MWData(0, 0)
        If Not IsAppDbl(MW, GetCompTabMW_old) Then GetCompTabMW_old = 0

    End Function

    '-------------------------------------------------------------------------------------------------
    Function GetTableFHeat_old(ByVal strCCount As String) As Double

        ' vraci entalpii sloucenin pro interni komponentu

        Dim CName As String, MW As Double
        Dim FHeat As Double, FHtStr As String, x As String, CTp As Integer
        Dim hData(0, 0) As String, HtSqlTxt As String
        Dim Sp As Double
        Dim er As Integer

        ' A zero in FCH.Arr(0, 0) selects reading from the database. Any other value makes the
        ' lookup use the in-memory array through IsCompInArray. The other lookups in this module
        ' that test this cell follow the same rule.
        If Val(FCH.Arr(0, 0)) = 0 Then

            ReDim hData(0, 0)
            HtSqlTxt = GetCompFHeatSQL(strCCount)
            LoadFCH(HtSqlTxt, hData)
            FHtStr = hData(0, 0)
            If Not IsAppDbl(FHtStr, FHeat) Then
                ' This value is the result when the stored heat is not numeric. It changes only
                ' when the component type is 0 and the table lookup succeeds.
                FHeat = 8.0E+29
                CTp = GetCompType(strCCount, x)
                If CTp = 0 Then
                    CName = GetApiName(x)
                    er = ReadTab7H1_2(2, CName, Sp, 0)
                    If er = 0 Then
                        MW = GetTableMW_old(x, CTp, strCCount) ' pokud je MW = 0, je vraceno MollWc
                        ' GetTableMW_old returns 0 for a missing or non-positive MW, so a missing
                        ' MW yields FHeat = 0 here rather than the value set above.
                        FHeat = Sp * MW ' vypocet molarni entalpie sloucenin
                    End If
                End If
            Else
                FHeat = FHeat * 1000  ' prevod J/MOL na J/KMOL
            End If

        Else

            If Not IsCompInArray(strCCount, 0, 0, "", 0, 0, FHeat) Then ErrBeep()

        End If

        GetTableFHeat_old = FHeat

    End Function

    '=================================================================================================
    Function GetElemCounter_old(ByVal ElemID As String) As Integer

        'vraci citac daneho elementu

        Dim Sql As String
        Dim eCount(0, 0) As String
        Dim eCountStr As String

        Sql = GetElemCounterSQL(ElemID)  ' sql
        LoadFCH(Sql, eCount)
        eCountStr = eCount(0, 0)
        ' A missing element gives Val("") = 0.
        GetElemCounter_old = Val(eCountStr)

    End Function

    Function GetElemUserDef_old(ByVal strECounter As String) As Integer

        ' Vrati 1 pokud je element definovan/registrovan uzivatelem "UserDef"
        ' K uzivatelskemu definovanemu elementu "ECounter" lze nastavit jeho atomovou
        ' hmotnost v dialoge na zaklade pozadavku uzivatele.

        Dim Sql As String
        Dim eCount(0, 0) As String
        Dim eCountStr As String

        Sql = GetElemUserDefSQL(strECounter)  ' sql
        LoadFCH(Sql, eCount)
        eCountStr = eCount(0, 0)
        GetElemUserDef_old = Val(eCountStr)

    End Function

    '-------------------------------------------------------------------------------------------------
    Function GetCompCounter_old(ByVal CName As String, Optional ByRef CTp As Integer = 0) As Integer

        Dim Sql As String
        Dim CCount As Integer
        Dim msArr(0, 0) As String

        InitSolverVariables()

        If Val(FCH.Arr(0, 0)) = 0 Then

            CTp = 0
            CCount = 0
            If CName <> "" Then
                Sql = GetCompCounterSQL(CName)
                ReDim msArr(0, 0)
                LoadFCH(Sql, msArr)
                ' The type is read only when the query returned a second column. Otherwise CTp
                ' stays 0.
                If UBound(msArr, 2) > 0 Then CTp = Val(msArr(0, 1))
                ' Val turns a missing or non-numeric counter into 0, so 0 means "not found".
                CCount = Val(msArr(0, 0))
            End If

        Else

            If Not IsCompInArray(CName, 1, CCount, "", CTp, 0, 0) Then
            End If

        End If

        Return CCount

    End Function

    '------------------------------------------------------------------------------------------------------------------------------
    Function GetCompName_old(ByVal CCounter As String, Optional ByRef CTp As Integer = 0) As String

        'vraci nazev a typ pro komponentu "Counter"
        'Pro OLD na druhu radku matice msArr se scita cislo v binarnim zapisu
        ' dec                                   bin                             hex
        '   0   0                               0000 0000 0000 0000 0000 0000   x000 0000
        '   1   CT_CLASS_UNDEFINED            0000 0000 0000 0000 0000 0001   &H0 0 0 1
        '   2   CT_CLASS_CATALYST            0000 0000 0000 0000 0000 0010   x0 0 0 2
        '   8   CT_CLASS_IMPORTED_SOLVENT     0000 0000 0000 0000 0000 1000   &H0 0 0 8
        '   16  CT_CLASS_USER_DEFINED         0000 0000 0000 0000 0001 0000   &H0 0 1 0
        '   32  CT_CLASS_SOLVENT              0000 0000 0000 0000 0010 0000   &H0 0 2 0
        '   64  CT_CLASS_CHEMICAL_NAME        0000 0000 0000 0000 0100 0000   &H0 0 4 0
        '   128 CT_CLASS_OIL_NAME             0000 0000 0000 0000 1000 0000   &H0 0 8 0
        '                                     0000 0000 0000 0000 1111 1111
        '                                              CT_CLASS_COMP_NAMES
        '                                     0000 0000 0000 0111 0000 0000
        '256  CT_MIXTURES_TYPE_KNOWN_COMPS  0000 0000 0000 0001 0000 0000    &H0 1 0 0
        '512  CT_MIXTURES_TYPE_UNKNOWN      0000 0000 0000 0010 0000 0000    &H0 2 0 0
        '1024 CT_LUMPS_TYPE_CARBON_CHAIN    0000 0000 0000 0100 0000 0000    &H0 4 0 0
        '2048 CT_LUMPS_TYPE_LUMP            0000 0000 0000 1000 0000 0000    &H0 8 0 0

        Dim Sql As String
        Dim CName As String
        Dim CnmArr(0, 0) As String

        If Val(FCH.Arr(0, 0)) = 0 Then
            Sql = GetCompNameSQL(CCounter)
            LoadFCH(Sql, CnmArr)
            If UBound(CnmArr, 2) > 0 Then CTp = Val(CnmArr(0, 1)) Else CTp = 0
            CName = Trim(CnmArr(0, 0))
        Else
            If Not IsCompInArray(CCounter, 0, 0, CName, CTp, 0, 0) Then ErrBeep()
        End If

        Return CName

    End Function

    '================================================================================================/
    Function GetCompType_old(ByVal strCCounter As String, Optional ByRef CName As String = "") As Integer

        Dim x As String
        Dim CTypeData(0, 0) As String

        ' Vyhledani charakteru sloucenin podle "CCounter" ( 0 = comp, <>0 = faze )
        '                                                 ( 1 = latka, 2 = chem. skupina )

        If Val(FCH.Arr(0, 0)) = 0 Then
            x = GetCompTypeSQL(strCCounter)
            LoadFCH(x, CTypeData)
            If UBound(CTypeData, 2) > 0 Then CName = Trim(CTypeData(0, 1)) Else CName = ""
            GetCompType_old = Val(CTypeData(0, 0))
        Else
            If Not IsCompInArray(strCCounter, 0, 0, CName, GetCompType_old, 0, 0) Then
            End If
        End If

    End Function

    Function GetCompUserDef_old(ByVal strCCounter As String) As Integer

        Dim Sql As String
        Dim cData(0, 0) As String
        Dim cDataStr As String

        Sql = GetCompUserDefSQL(strCCounter)
        LoadFCH(Sql, cData)
        cDataStr = cData(0, 0)
        GetCompUserDef_old = Val(cDataStr)

    End Function

    '-------------------------------------------------------------------------------------------------------------------/
    Function GetTableMW_old(ByVal strCName As String, ByVal CTp As Integer, Optional ByVal strCCount As String = "") As Double

        'pri vstupu "Ctp" <= 1 - vraci MW jednoduche slouceniny,

        'pri vstupu "Ctp" > 1 - vraci MW ropne frakce.
        ' Pro frakce, ktere nejsou v tabulce BDT, se MW spocte z API parametru nactenych z RFCH.ACCDB.


        Dim PetrRFC As TypeAPI
        Dim er As Integer
        Dim cnn As OleDbConnection

        Dim MeABP As Double, SpGr As Double, KV100 As Double, KV210 As Double
        Dim RowPosition As Integer, MW As Double

        If Val(FCH.Arr(0, 0)) = 0 Then  ' False - klasicke cteni z FCH.MDB

            ' Without RFCH.MDB the result is 0, even for petroleum fractions whose API data comes
            ' from RFCH.ACCDB.
            If Not FilePresent(PathTo.Data & "RFCH.MDB") Then
                GetTableMW_old = 0 : Exit Function
            End If

            '_______________________________________________________________________________________________________
            Select Case CTp ' nacteni molekularni hmot. pro jednoduche slouceniny
                Case Is <= 1 ' sloucenina
                    If Trim(strCCount) = "" Then
                        ' The counter is looked up by name only when the caller gave none.
                        strCCount = Trim(Str(GetCompCounter_old(strCName)))
                    End If
                    MW = GetCompTabMW(strCCount)

                Case Else
                    RowPosition = GetVectorIdx(1, strCName, BDT.C.DtbID)
                    ' When the name has a row in BDT, its tabulated API values are used. Otherwise
                    ' they are read from RFCH.ACCDB. If that file is absent, all four stay 0.
                    If RowPosition > 0 Then ' nacteni tabulkovych hodnot

                        ProvideApi(er)
                        ' Leaving here returns the default of 0.
                        If er <> 0 Then Exit Function

                        MeABP = Api.MeABP(RowPosition)   ' Nacteni tabulkovych hodnot :
                        SpGr = Api.SpGr(RowPosition)     ' Mean Average Boiling Point .. MeABP
                        KV100 = Api.KV100(RowPosition)   ' Specificka tihova ....... SpGr
                        KV210 = Api.KV210(RowPosition)   ' Kinematicka vazkost 100F  KV100
                        ' .................................. Kinematicka vazkost 210F. KV210

                    Else  ' vypocet pro mezistupne....
                        RedimAPI(1, PetrRFC)

                        If FilePresent(PathTo.Data & "RFCH.ACCDB") Then
                            cnn = M98_ADONET.GetOleDbConnection("MDB", PathTo.Data & "RFCH.ACCDB", "", "", "", Nothing)
                            ProvideCompApi(strCName, 1, cnn, PetrRFC)
                            MeABP = PetrRFC.MeABP(1)
                            SpGr = PetrRFC.SpGr(1)
                            KV100 = PetrRFC.KV100(1)
                            KV210 = PetrRFC.KV210(1)
                            cnn.Dispose()
                        End If
                    End If
                    MW = GetPetroMW(MeABP, SpGr, KV100, KV210)
            End Select

        Else  ' array
            If Not IsCompInArray(strCName, 1, 0, "", 0, MW, 0) Then ErrBeep()


        End If

        ' A zero or negative MW, including one computed from all-zero API values, is returned as
        ' 0. Callers read 0 as "no MW".
        If IsLEZero(MW) Then MW = 0

        GetTableMW_old = MW

    End Function

    '-------------------------------------------------------------------------------------------------------------------------
    Function ReadReconAPI_old(ByVal cnn As OleDbConnection, ByVal strDtbName As String,
                          ByRef SpGr As Double, ByRef MeABP As Double, ByRef KV100 As Double, ByRef KV210 As Double) As Integer

        ' ctenim RFCH.MDB z tabulky "CONSTANTS" parametrickych veliciu API techto slozkovych nazvu:
        ' PetrChar (Spec.tiha), MeABP (ABP), KV100 (kinematicka vazkost), KV210 (kinematicka vazkost),

        Dim CCount As Integer, CCounter As String, SqlTxt As String
        Dim RFCH(-1) As String, strError As String

        On Error GoTo ErrorHandl

        ' The outputs are zeroed and the result set to 1 before the read, so every early path
        ' leaves a known state. The error handler replaces the result with the non-zero error
        ' number.
        SpGr = 0 : MeABP = 0 : KV100 = 0 : KV210 = 0
        ReadReconAPI_old = 1

        ''''''''''''''''''''''''''''''''''''''''''''''
        'hodnotou "API" rozumime ve vyjimecnych pripadech hodnoty parametru pro konzistenci RFCH i "POUZE" hlavni veliciny:
        'Spec.tiha - specifikovana tiha kapaliny
        'MeABP  - Mean average Boiling Point
        'KV100  - Kinematicka vazkost pri 100F
        'KV210  - Kinematicka vazkost pri 210F

        'zbyle parametrove velicina/hodnoty   jako:
        'MWarm, MWxarm, MWtab, PetrSk, Freeze, Pour atd..

        'jsou nacitane standardni funkci "ReadRfchConst"
        ''''''''''''''''''''''''''''''''''''''''''''''''''

        CCounter = CStr(GetCompCounter_old(strDtbName))
        SqlTxt = GetChemCompsSQL(6, CCounter, "", "", True, "")
        ' soucasna sada pro chyby ve ctenich vazkosti v RFCH.MDB nacitane podtabulky pro konstanty "CONSTANTS"

        ReadSingleRow(cnn, SqlTxt, RFCH, False)
        ' Any one field that parses is enough to set the result to 0. Fields that fail to parse
        ' stay at the 0 they were given above.
        If RFCH.Length = 4 Then
            If IsAppDbl(RFCH(0), SpGr) Then ReadReconAPI_old = 0
            If IsAppDbl(RFCH(1), MeABP) Then ReadReconAPI_old = 0
            ' Viscosities are stored in cSt and returned in m2/s. For example, 1 cSt is 1.0E-6
            ' m2/s.
            If IsAppDbl(RFCH(2), KV100) Then KV100 = RecalcKV("CST", "M^2/S", KV100) : ReadReconAPI_old = 0
            If IsAppDbl(RFCH(3), KV210) Then KV210 = RecalcKV("CST", "M^2/S", KV210) : ReadReconAPI_old = 0
        End If

        Exit Function
ErrorHandl:
        If Err.Number <> 0 Then ReadReconAPI_old = Err.Number
        strError = "ERROR " & Err.Number & vbNewLine & Err.Description & vbNewLine & _
            "--------------------------------------------------------------------" & vbNewLine & _
            "Existical error in function [ReadRfchAPI] " & vbNewLine & _
            "in comp data base file: " & PathTo.Data & "RFCH.MDB "
        MsgErrBeep(strError)

    End Function

    Function ReadReconCrit_old(ByVal cnn As OleDbConnection, ByVal strDtbName As String,
                           ByRef TC As Double, ByRef PC As Double, ByRef VC As Double, ByRef ZC As Double, ByRef AF As Double) As Integer

        ' nacte list tabulky "CONSTANTS" parametrickych veliciu kritickych hodnot techto slozkovych nazvu:
        ' TC (Teplota Kr.), PC (Kr. Tlak), ZC (Zc), AF (acentricky faktor); VC se dopocte.

        Dim CCount As Integer, CCounter As String, SqlTxt As String
        Dim RFCH(-1) As String, fErr As Boolean
        Dim strError As String

        On Error GoTo ErrorHandl

        CCounter = CStr(GetCompCounter(strDtbName))
        SqlTxt = GetChemCompsSQL(4, CCounter, "", "", True, "")
        ' soucasna sada pro odecteni chyb ve ctenich konstantach v RFCH.MDB pri nacteni tabulky "CONSTANTS"
        ReadReconCrit_old = 1
        TC = 0 : PC = 0 : VC = 0 : ZC = 0 : AF = 0


        ReadSingleRow(cnn, SqlTxt, RFCH, False)

        ' Only a row of exactly four fields (TC, PC, ZC, AF) is used. Any other shape leaves every
        ' output at 0 and the result at 1. The result is 0 only when all four fields parse.
        If RFCH.GetUpperBound(0) = 3 Then
            If Not IsAppDbl(RFCH(0), TC) Then fErr = True
            ' PC is read in MPa and scaled to Pa here. This must happen before the VC formula
            ' below, which expects Pa.
            If IsAppDbl(RFCH(1), PC) Then PC = 1000000 * PC Else fErr = True ' MPa
            If Not IsAppDbl(RFCH(2), ZC) Then fErr = True
            ' Vc = Zc * R * Tc / Pc
            If IsGTZero(TC) And IsGTZero(PC) And IsGTZero(ZC) Then
                ' Vc = Zc * R * Tc / Pc with R = 8314.5 J/(kmol K) and PC already in Pa, so VC is
                ' in m3/kmol. For example, TC = 500 K, ZC = 0.27 and PC = 4 MPa (4.0E+6 Pa) give
                ' VC = 8314.5 * 500 * 0.27 / 4.0E+6 = 0.281. If any of the three is not positive,
                ' VC stays 0.
                VC = 8314.5 * TC * ZC / PC
            End If
            If Not IsAppDbl(RFCH(3), AF) Then fErr = True
            If Not fErr Then ReadReconCrit_old = 0
        End If

        Exit Function
ErrorHandl:
        If Err.Number <> 0 Then ReadReconCrit_old = Err.Number
        strError = "ERROR " & Err.Number & vbNewLine & Err.Description & vbNewLine & _
            "--------------------------------------------------------------------------" & vbNewLine & _
            "Existical error in function [ReadReconCrit] " & vbNewLine & _
            "in comp data base file: RFCH.MDB  " & vbNewLine & _
            "in component: " & strDtbName & "  " & vbNewLine
        MsgErrBeep(strError)

    End Function

    Sub TestujRychlostCteni(ByVal CName As String)
        Dim n As Integer, f As Integer
        f = 1000
        Dim rfch(-1, -1) As String
        Dim startTime As Date, cnn As OleDbConnection, SqlTxt As String
        startTime = Now
        ' Emptying FCH.Arr makes its first cell read as 0, so the helpers that test that cell take
        ' the database path.
        ReDim FCH.Arr(0, 0)
        cnn = M98_ADONET.GetOleDbConnection("MDB", PathTo.Data & "RFCH.ACCDB", "", "", "", Nothing)
        SqlTxt = GetCompElemsSQL(CName)
        ' The timer restarts here so that opening the connection and building the SQL are not
        ' measured.
        startTime = Now
        ' The loop runs f + 1 times, which is 1001 reads.
        For n = 0 To f
            M98_ADONET.ReadArray(cnn, SqlTxt, rfch, True)
        Next n
        ViewElapsedTime(CName, startTime)
        cnn.Dispose()
    End Sub

    Sub TestujRychlostCteni2(ByVal CName As String)
        Dim n As Integer, f As Integer
        f = 10000
        Dim rfch(-1, -1) As String
        Dim startTime As Date, cnn As OleDbConnection
        cnn = M98_ADONET.GetOleDbConnection("MDB", PathTo.Data & "RFCH.ACCDB", "", "", "", Nothing)
        startTime = Now
        ' The loop runs 10001 times. Opening the connection happens before the timer starts.
        For n = 0 To f
            rfch = LookForCompElements(cnn, CName)
        Next n
        ViewElapsedTime(CName, startTime)
        cnn.Dispose()
    End Sub

End Module

End Namespace
