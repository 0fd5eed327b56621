' Builds the column headers, column formats and data tables for three review grids: streams,
' database components and hydraulic data. Each function fills the ByRef ColDesc and ColForm arrays
' from index 1 upward (index 0 stays unused), mostly from M11_DESC2.Msg texts, then returns a
' two-dimensional string table or Nothing when there is nothing to show. The stream and hydraulic
' reviews only check counts in the shared BDT state and pass their column count to GetStrmVarArray
' or GetHydrVarArray. The component review collects component IDs, queries property providers that
' write into the shared Api, CRT, THP and BDT.C, and transposes the result.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.FileIO.FileSystem

Namespace Torlafen.Net
Partial Module M18_GUI

    Private Const DESKTOPVERTRES As Integer = 117

    ''' <summary>
    ''' Sets 15 headers, where columns 6 to 15 carry the VarTP.C prefix. Returns GetStrmVarArray(15)
    ''' unless one of the guards below finds no stream data, in which case the headers and formats
    ''' are still filled.
    ''' </summary>
    Public Function GetStrmReview(ByRef ColDesc() As String, ByRef ColForm() As String) As String(,)
        Dim iVar As Integer
        ReDim ColDesc(15)
        ReDim ColForm(15)
        ColDesc(1) = M11_DESC2.Msg(132)
        ColDesc(2) = M11_DESC2.Msg(124)
        ColDesc(3) = M11_DESC2.Msg(116)
        ColDesc(4) = M11_DESC2.Msg(117)
        ColDesc(5) = M11_DESC2.Msg(1695)
        ColDesc(6) = M11_DESC2.Msg(126) & "(" & M02_Declar.VarTP.C & ")"
        ColDesc(7) = M02_Declar.VarTP.C & "-" & M11_DESC2.Msg(124)
        ColDesc(8) = M02_Declar.VarTP.C & "-" & M11_DESC2.Msg(121)
        ColDesc(9) = M02_Declar.VarTP.C & "-" & M11_DESC2.Msg(1626)
        ColDesc(10) = M02_Declar.VarTP.C & "-" & M11_DESC2.Msg(1663)
        ColDesc(11) = M02_Declar.VarTP.C & "-" & M11_DESC2.Msg(998)
        ColDesc(12) = M02_Declar.VarTP.C & "-" & M11_DESC2.Msg(1665)
        ColDesc(13) = M02_Declar.VarTP.C & "-" & M11_DESC2.Msg(721)
        ColDesc(14) = M02_Declar.VarTP.C & "-" & M11_DESC2.Msg(1666)
        ColDesc(15) = M02_Declar.VarTP.C & "-" & M11_DESC2.Msg(1667)
        For iVar = 1 To UBound(ColForm)
            ColForm(iVar) = "@"
        Next iVar
        For iVar = 9 To 12
            ColForm(iVar) = ""
        Next iVar
        ' Columns 9 to 12 end with an empty format and every other column with "@". This gives the
        ' same result as the two loops above.
        For iVar = 1 To UBound(ColForm)
            Select Case iVar
                Case 9 To 12
                    ColForm(iVar) = ""
                Case Else
                    ColForm(iVar) = "@"
            End Select
        Next iVar
        ' A component count of exactly 1 yields no table.
        If M02_Declar.BDT.C.n = 1 Then
            Return Nothing
        End If
        If M02_Declar.BDT.Strm.n = 0 Then
            Return Nothing
        End If
        ' When every stream is counted in nEnS, no rows remain. For example, Strm.n = 4 and nEnS =
        ' 4 returns Nothing.
        If M02_Declar.BDT.Strm.n - M02_Declar.BDT.nEnS = 0 Then
            Return Nothing
        End If
        Return GetStrmVarArray(UBound(ColForm))
    End Function

    ''' <summary>
    ''' Returns one row per component, with row 0 holding the property labels. Components come from
    ''' BDT.C, and mixtures are expanded into their parts.
    ''' </summary>
    Public Function GetCompReview(ByRef ColDesc() As String, ByRef ColForm() As String) As String(,)
        Dim Propty As String = ""
        Dim FHeatvap As Double, FHeatliq As Double
        Dim iCC As Integer, eSt As Integer, iC As Integer, nC As Integer
        Dim ID As Integer
        Dim aPca As String()
        Dim aCounter As Integer()
        Dim aTp As Long()
        Dim RECONStr As String
        Dim APIStr As String
        Dim RECONAPIStr As String
        Dim APIRECONStr As String
        Dim Pone As String()
        Dim iCol As Integer, nCol As Integer
        Dim ColStrArray As String(,) = New String(-1, -1) {}
        Dim PtyArray As Object(,)
        Dim ReviewArray As String(,)

        ' On any runtime error, control jumps to Restore, which puts back the snapshots below; the
        ' function then returns Nothing. A normal return skips Restore, so Api, CRT, THP and slot
        ' 0 of BDT.C keep the values from the last component processed.
        On Error GoTo Restore

        ' These snapshots are taken before the loop overwrites Api, CRT, THP and BDT.C slot 0 for
        ' each component.
        Dim SApi As TypeAPI = CType(CloneObj(Api), TypeAPI)
        Dim SCrt As TypeCRT = CType(CloneObj(CRT), TypeCRT)
        Dim STHP As TypeTHP = CType(CloneObj(THP), TypeTHP)
        Dim SBDTC As TypeC = CType(CloneObj(BDT.C), TypeC)

        RECONStr = " (RECON)"
        APIStr = " (API)"
        RECONAPIStr = " (RECON/API)"
        APIRECONStr = " (API/RECON)"
        ' Rows 0 to 41 are properties and column 0 holds their labels. Rows that are never
        ' assigned (1, 6, 9, 14, 18, 21, 27, 29, 33, 36) stay empty as spacers.
        ReDim PtyArray(41, 0)
        iCC = 0
        ' Index 0 of aPca, aCounter and aTp is unused; iCC counts the filled entries.
        ReDim aPca(iCC)
        ReDim aCounter(iCC)
        ReDim aTp(iCC)
        ' First pass: a component with a database ID but no cached position gets its counter and
        ' type looked up and written back into BDT.C. Entries with a type of 0 or above are
        ' collected in BDT.C order, while negative types are left to the second pass.
        For iC = 1 To BDT.C.n
            If BDT.C.DtbID(iC) <> "" Then
                If BDT.C.DtbPos(iC) = 0 Then
                    BDT.C.DtbPos(iC) = GetCompCounter(BDT.C.DtbID(iC), BDT.C.DtbTp(iC))
                    BDT.C.DtbTp(iC) = GetCompType(CStr(BDT.C.DtbPos(iC)), "")
                End If
                If BDT.C.DtbTp(iC) >= 0 Then
                    iCC = iCC + 1
                    ReDim Preserve aPca(iCC)
                    ReDim Preserve aCounter(iCC)
                    ReDim Preserve aTp(iCC)
                    aPca(iCC) = BDT.C.DtbID(iC)
                    aCounter(iCC) = BDT.C.DtbPos(iC)
                    aTp(iCC) = BDT.C.DtbTp(iC)
                End If
            End If
        Next iC
        ' Second pass: for each negative-type entry, ReadMixComps lists its parts. A part is
        ' appended only when GetVectorIdx returns 0 for it in aPca, so a part shared by two
        ' mixtures is listed once.
        For iC = 1 To BDT.C.n
            If BDT.C.DtbTp(iC) < 0 Then
                ReadMixComps(BDT.C.DtbID(iC), -1, ColStrArray)
                nC = 0
                ' ColStrArray holds one part per row. A non-blank first cell means rows 0 to
                ' UBound are parts; for example, UBound 2 gives nC = 3.
                If Trim(ColStrArray(0, 0)) <> "" Then nC = UBound(ColStrArray) + 1
                For iCol = 1 To nC
                    ID = GetVectorIdx(1, ColStrArray(iCol - 1, 0), aPca)
                    If ID = 0 Then
                        iCC = iCC + 1
                        ReDim Preserve aPca(iCC)
                        ReDim Preserve aCounter(iCC)
                        ReDim Preserve aTp(iCC)
                        aPca(iCC) = ColStrArray(iCol - 1, 0)
                        aCounter(iCC) = GetCompCounter(aPca(iCC), 0)
                        aTp(iCC) = GetCompType(CStr(aCounter(iCC)), "")
                    End If
                Next iCol
            End If
        Next iC
        ' The arrays are shrunk to size 1 so that callers still receive arrays when no component
        ' is found.
        ReDim ColDesc(1)
        ReDim ColForm(1)
        If iCC = 0 Then
            Return Nothing
        End If
        ' aPca holds iCC + 1 entries, so nCol equals iCC.
        nCol = UBound(aPca)
        ReDim PtyArray(41, 0 + nCol)
        ReDim ColDesc(1 + nCol)
        ReDim ColForm(1 + nCol)
        ColDesc(1) = M11_DESC2.Msg(85)
        ColForm(1) = "@"
        PtyArray(0, 0) = M11_DESC2.Msg(879)
        PtyArray(2, 0) = "CAS"
        PtyArray(3, 0) = "MW"
        PtyArray(4, 0) = M11_DESC2.Msg(121)
        PtyArray(5, 0) = M11_DESC2.Msg(1837)
        PtyArray(7, 0) = M11_DESC2.Msg(957)
        PtyArray(8, 0) = "[ " & M11_DESC2.Msg(956) & " ]"
        PtyArray(10, 0) = "Sp.gravity" & RECONStr
        PtyArray(11, 0) = "MeABP" & RECONStr
        PtyArray(12, 0) = "KV100" & RECONStr
        PtyArray(13, 0) = "KV210" & RECONStr
        PtyArray(15, 0) = "OmegaSRK, 1" & APIStr
        PtyArray(16, 0) = "Zra, 1" & APIStr
        PtyArray(17, 0) = "V*, m3/kmol" & APIStr
        PtyArray(19, 0) = M11_DESC2.Msg(935) & RECONAPIStr
        PtyArray(20, 0) = "[ " & M11_DESC2.Msg(937) & " ]"
        PtyArray(22, 0) = "Tc"
        PtyArray(23, 0) = "Pc"
        PtyArray(24, 0) = "Zc"
        PtyArray(25, 0) = "Omega"
        PtyArray(26, 0) = "(=> Vc, m3/kmol)"
        PtyArray(28, 0) = M11_DESC2.Msg(1787) & RECONAPIStr
        PtyArray(30, 0) = M11_DESC2.Msg(1842) & " [ " & M11_DESC2.Msg(1988) & " ]"
        PtyArray(31, 0) = "(=> " & M11_DESC2.Msg(1989) & ", " & M11_DESC2.Msg(1855) & " )"
        PtyArray(32, 0) = "(=> " & M11_DESC2.Msg(1869) & ", " & M11_DESC2.Msg(1855) & " )"
        PtyArray(34, 0) = M11_DESC2.Msg(1838) & APIRECONStr
        PtyArray(35, 0) = "[ " & M11_DESC2.Msg(1841) & " ]"
        PtyArray(37, 0) = "A"
        PtyArray(38, 0) = "B"
        PtyArray(39, 0) = "C"
        PtyArray(40, 0) = "D"
        PtyArray(41, 0) = "E"
        Pone = {M11_DESC2.Msg(1843, 0), M11_DESC2.Msg(1844, 0), M11_DESC2.Msg(1845, 0), M11_DESC2.Msg(1846, 0)}

        For iCol = 1 To nCol
            ColDesc(1 + iCol) = M11_DESC2.Msg(445) & Str(iCol)
            PtyArray(0, 0 + iCol) = aPca(iCol)
            PtyArray(2, 0 + iCol) = GetCompCAS(CStr(aCounter(iCol)))
            ' BDT.C.MW(0) is used as a scratch slot for the current component. Its final value is
            ' the one passed to ProvideCompTHP below.
            BDT.C.MW(0) = GetCompTabMW(CStr(aCounter(iCol)))
            PtyArray(3, 0 + iCol) = RoundAdv(BDT.C.MW(0), 3)
            ' Types -1 to 2 map to the four Pone labels. Any other type raises an error and goes to
            ' Restore.
            PtyArray(4, 0 + iCol) = Pone(CInt(aTp(iCol)) + 1)
            ProvideCompFormula(CStr(aCounter(iCol)), CStr(aTp(iCol)), Propty)
            PtyArray(5, 0 + iCol) = Propty
            ProvideCompApi(aPca(iCol), 0, FCH.Dbs, Api)
            If Api.SpGr(0) > 0 Then PtyArray(10, 0 + iCol) = Api.SpGr(0)
            If Api.MeABP(0) > 0 Then PtyArray(11, 0 + iCol) = Api.MeABP(0)
            ' Viscosities are scaled by 1E6, so 2.5E-6 is shown as 2.5.
            If Api.KV100(0) > 0 Then PtyArray(12, 0 + iCol) = Api.KV100(0) * 1000000.0#
            If Api.KV210(0) > 0 Then PtyArray(13, 0 + iCol) = Api.KV210(0) * 1000000.0#
            ' For AFsrk the sentinel is -1. The other API values are shown only when they are
            ' positive.
            If Api.AFsrk(0) <> -1.0# Then PtyArray(15, 0 + iCol) = Api.AFsrk(0)
            If Api.Zra(0) > 0 Then PtyArray(16, 0 + iCol) = Api.Zra(0)
            If Api.Vol(0) > 0 Then PtyArray(17, 0 + iCol) = RoundAdv(Api.Vol(0), 3)
            ' For types above 1 that have both SpGr and MeABP, GetPetroMW replaces the table MW in
            ' row 3. This recomputed MW is also the one handed to ProvideCompTHP.
            If aTp(iCol) > 1 Then
                If Api.SpGr(0) > 0 And Api.MeABP(0) > 0 Then
                    BDT.C.MW(0) = GetPetroMW(Api.MeABP(0), Api.SpGr(0), Api.KV100(0), Api.KV210(0))
                    PtyArray(3, 0 + iCol) = RoundAdv(BDT.C.MW(0), 3)
                End If
            End If
            ' FHeat(0) is always overwritten by GetTableFHeat below.
            BDT.C.FHeat(0) = 8.0E+29
            BDT.C.DtbID(0) = aPca(iCol)
            BDT.C.DtbPos(0) = aCounter(iCol)
            ' eSt is reset for each component, so the check below always passes. IsTableCHeatCalc
            ' may then set it, and rows 31 and 32 are filled only when it is 0 or above 3.
            eSt = 0
            ProvideCompCRT(aPca(iCol), 0, FCH.Dbs, CRT)
            If CRT.TC(0) > 0 And CRT.PC(0) > 0 Then
                PtyArray(22, 0 + iCol) = RoundAdv(CRT.TC(0), 3)
                PtyArray(23, 0 + iCol) = RoundAdv(CRT.PC(0) / 1000000.0#, 3)
                PtyArray(24, 0 + iCol) = RoundAdv(CRT.ZC(0), 3)
                PtyArray(25, 0 + iCol) = RoundAdv(CRT.AF(0), 3)
                PtyArray(26, 0 + iCol) = RoundAdv(CRT.VC(0), 3)
            End If
            ' Steam takes its formation heat from the Water entry's counter.
            If aPca(iCol) <> "Steam" Then
                ID = aCounter(iCol)
            Else
                ID = GetCompCounter("Water", 0)
            End If
            BDT.C.FHeat(0) = GetTableFHeat(Str(ID))
            If eSt <> 2 Then
                ' The value is divided by 1000 and rounded to a whole number. For example, -241818
                ' becomes -242.
                PtyArray(30, 0 + iCol) = Round(BDT.C.FHeat(0) / 1000.0#)
                If IsTableCHeatCalc(CStr(aCounter(iCol)), 0, FHeatvap, FHeatliq, eSt) Then
                    If eSt = 0 Or eSt > 3 Then
                        PtyArray(31, 0 + iCol) = RoundAdv(FHeatvap / 1000.0#, 1)
                        PtyArray(32, 0 + iCol) = RoundAdv(FHeatliq / 1000.0#, 1)
                    End If
                End If
            End If

            ProvideCompTHP(aPca(iCol), 0, FCH.Dbs, BDT.C.MW(0), THP, 0)
            ' The five coefficients are shown only when both B and C are nonzero. Each is divided
            ' by 1000, and only A and B are rounded.
            If Math.Abs(THP.b(0)) > 0 And Math.Abs(THP.C(0)) > 0 Then
                PtyArray(37, 0 + iCol) = RoundAdv(THP.b(0) / 1000.0#, 3)
                PtyArray(38, 0 + iCol) = RoundAdv(THP.C(0) / 1000.0#, 6)
                PtyArray(39, 0 + iCol) = THP.D(0) / 1000.0#
                PtyArray(40, 0 + iCol) = THP.E(0) / 1000.0#
                PtyArray(41, 0 + iCol) = THP.f(0) / 1000.0#
            End If
        Next iCol

        ' Transposes PtyArray, so ReviewArray(component, property) results. For example, the MW of
        ' the second component moves from PtyArray(3, 2) to ReviewArray(2, 3), and the labels from
        ' column 0 become row 0.
        ReDim ReviewArray(UBound(PtyArray, 2), UBound(PtyArray, 1))
        For iC = 0 To UBound(PtyArray, 1)
            For iCol = 0 To UBound(PtyArray, 2)
                ReviewArray(iCol, iC) = PtyArray(iC, iCol)
            Next iCol
        Next iC
        Return ReviewArray

' Reached only through On Error; after restoring the state, the function falls out and returns
' Nothing.
Restore:
        Api = CType(CloneObj(SApi), TypeAPI)
        CRT = CType(CloneObj(SCrt), TypeCRT)
        THP = CType(CloneObj(STHP), TypeTHP)
        BDT.C = CType(CloneObj(SBDTC), TypeC)

    End Function

    ''' <summary>
    ''' Sets 39 headers, all formatted "@". Columns 21 to 30 use the VarTP.Eps prefix with the same
    ''' message numbers that the stream review uses with VarTP.C in columns 6 to 15. Returns Nothing
    ''' when nHyS or Node.nHyN is 0; otherwise it returns GetHydrVarArray(39).
    ''' </summary>
    Public Function GetHydrReview(ByRef ColDesc() As String, ByRef ColForm() As String) As String(,)
        Dim iVar As Integer
        ReDim ColDesc(39)
        ReDim ColForm(39)
        ColDesc(1) = M11_DESC2.Msg(132)
        ColDesc(2) = M11_DESC2.Msg(124)
        ColDesc(3) = M11_DESC2.Msg(116) & " (" & M11_DESC2.Msg(1696) & "1)"
        ColDesc(4) = M11_DESC2.Msg(1696) & "1-" & M11_DESC2.Msg(135)
        ColDesc(5) = M11_DESC2.Msg(1696) & "1-" & M11_DESC2.Msg(1698)
        ColDesc(6) = M11_DESC2.Msg(117) & " (" & M11_DESC2.Msg(1696) & "2)"
        ColDesc(7) = M11_DESC2.Msg(1696) & "2-" & M11_DESC2.Msg(135)
        ColDesc(8) = M11_DESC2.Msg(1696) & "2-" & M11_DESC2.Msg(1698)
        ColDesc(9) = M11_DESC2.Msg(1701)
        ColDesc(10) = M11_DESC2.Msg(1705)
        ColDesc(11) = M11_DESC2.Msg(1706)
        ColDesc(12) = M11_DESC2.Msg(1704)
        ColDesc(13) = M11_DESC2.Msg(1703)
        ColDesc(14) = M11_DESC2.Msg(1702)
        ColDesc(15) = M11_DESC2.Msg(1760)
        ColDesc(16) = M11_DESC2.Msg(1759)
        ColDesc(17) = M11_DESC2.Msg(1699)
        ColDesc(18) = M11_DESC2.Msg(1700)
        ColDesc(19) = M11_DESC2.Msg(1707)
        ColDesc(20) = M11_DESC2.Msg(1708)
        ColDesc(21) = M11_DESC2.Msg(191) & "(" & M02_Declar.VarTP.Eps & ")"
        ColDesc(22) = M02_Declar.VarTP.Eps & "-" & M11_DESC2.Msg(124)
        ColDesc(23) = M02_Declar.VarTP.Eps & "-" & M11_DESC2.Msg(121)
        ColDesc(24) = M02_Declar.VarTP.Eps & "-" & M11_DESC2.Msg(1626)
        ColDesc(25) = M02_Declar.VarTP.Eps & "-" & M11_DESC2.Msg(1663)
        ColDesc(26) = M02_Declar.VarTP.Eps & "-" & M11_DESC2.Msg(998)
        ColDesc(27) = M02_Declar.VarTP.Eps & "-" & M11_DESC2.Msg(1665)
        ColDesc(28) = M02_Declar.VarTP.Eps & "-" & M11_DESC2.Msg(721)
        ColDesc(29) = M02_Declar.VarTP.Eps & "-" & M11_DESC2.Msg(1666)
        ColDesc(30) = M02_Declar.VarTP.Eps & "-" & M11_DESC2.Msg(1667)
        ColDesc(31) = M11_DESC2.Msg(1709)
        ColDesc(32) = M11_DESC2.Msg(1710)
        ColDesc(33) = M11_DESC2.Msg(1711)
        ColDesc(34) = M11_DESC2.Msg(1712)
        ColDesc(35) = M11_DESC2.Msg(1713)
        ColDesc(36) = M11_DESC2.Msg(826, 0)
        ColDesc(37) = M11_DESC2.Msg(827, 0)
        ColDesc(38) = M11_DESC2.Msg(828, 0)
        ColDesc(39) = M11_DESC2.Msg(829, 0)
        For iVar = 1 To UBound(ColForm)
            ColForm(iVar) = "@"
        Next iVar
        If BDT.nHyS = 0 Then
            Return Nothing
        End If
        If BDT.Node.nHyN = 0 Then
            Return Nothing
        End If
        Return GetHydrVarArray(UBound(ColForm))
    End Function

End Module
End Namespace
