' Builds the option lists that feed selection controls, mostly as two-column string arrays with a
' code in column 0 and a localized description from Msg in column 1. The lists cover units,
' functions, user functions, error tolerances, solver variables, targets, sources, import tags,
' servers, history tasks, printers and variable types. Each builder reads shared state such as
' BDT, IHF, IHF2, src, TRG, G_ImpTag and HDB, and several first call a loader (ReadTargets,
' ReadSources, RetrieveITagParams, CalculatedVars) that refreshes that state. Most builders reset
' the caller's array to a single blank row before any early exit, so callers get an allocated
' array even when nothing is listed. DelDescription is the one routine that changes task data: it
' removes an objective-function description and then calls UpdateArrays.
Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports System.Runtime.Remoting.Channels
Imports System.Data.OleDb
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports DocumentFormat.OpenXml
Imports System.Drawing.Printing
Imports System.Xml.Linq
Imports System.Reflection.Emit
Imports Spire.Xls

Namespace Torlafen.Net
Partial Module M05_Common


    ''' <summary>
    ''' Lists the import types that can be chosen besides the current one, in column 0 with its
    ''' message in column 1. The current type's own row is left out, except S: GetAnyForImport gives
    ''' S whenever the task has streams, and S is then listed. Six rows (S, T, P, X, EPS, V) is the
    ''' most it can hold.
    ''' </summary>
    Public Sub IType_Array(ByRef Array2D As String(,))
        '**************************************************
        ' 2010-07 Routine created
        '**************************************************
        Dim TheType As String
        ' Ind is the index of the last filled row, so -1 means no row has been written yet.
        Dim Ind As Integer

        ' If no import type is current, the caller gets one blank row.
        ReDim Array2D(0, 1)
        TheType = GetAnyForImport()
        If TheType = "" Then Exit Sub
        ' Room for all six candidates; the RedimPreserveStr2 call at the end trims this to the
        ' rows actually used.
        ReDim Array2D(5, 1)
        Ind = -1

        If TheType = "S" Then
            Ind = Ind + 1
            Array2D(Ind, 0) = "S"
            Array2D(Ind, 1) = Msg(132, -1) ' = "Solids (B1-H1-F1-Sm-Xs)"
        End If

        ' Each remaining type is offered only when its data block has entries and it is not the
        ' current type. For example, with T current and BDT.P.n = 2, P is listed and T is not.
        If BDT.T.n > 0 And TheType <> "T" Then
            Ind = Ind + 1
            Array2D(Ind, 0) = "T"
            Array2D(Ind, 1) = Msg(134, -1) '        = "Temperatures"
        End If

        If BDT.P.n > 0 And TheType <> "P" Then
            Ind = Ind + 1
            Array2D(Ind, 0) = "P"
            Array2D(Ind, 1) = Msg(135, -1) '          = "Pressures"
        End If
        If BDT.X.n > 0 And TheType <> "X" Then
            Ind = Ind + 1
            Array2D(Ind, 0) = "X"
            Array2D(Ind, 1) = Msg(136, -1) '          = "Concentration profiles"
        End If
        If BDT.Eps.n > 0 And TheType <> "EPS" Then
            Ind = Ind + 1
            Array2D(Ind, 0) = "EPS"
            Array2D(Ind, 1) = Msg(191, -1) '        = "Epsilon Phases"
        End If
        If BDT.A.n > 0 And TheType <> "V" Then
            Ind = Ind + 1
            Array2D(Ind, 0) = "V"
            Array2D(Ind, 1) = Msg(223, -1) '        = "Virtual Auxiliaries (TM-Dens-Vm-GFE-H-S-Bx)"
        End If
        RedimPreserveStr2(Array2D, Ind, 1)

    End Sub


    ''' <summary>
    ''' Pairs every balance-basis unit with every TM unit, writing codes as "base/time" and
    ''' descriptions as "base desc / time desc".
    ''' </summary>
    Public Sub Units_Array2(TheType As String, intBalBas As Integer, ByRef Array2D As String(,))
        Dim I As Integer
        Dim J As Integer
        Dim IJ As Integer
        Dim BArr As String(,)
        Dim TArr As String(,)
        ReDim Array2D(0, 1)
        ReDim BArr(-1, -1)
        ' H and HF use the H unit list from Units_Array4. Every other type uses the list chosen by
        ' intBalBas in Units_Array3.
        If TheType = "H" OrElse TheType = "HF" Then
            Units_Array4(BArr)
        Else
            Units_Array3(intBalBas, BArr, False)
        End If
        ReDim TArr(-1, -1)
        UnitsArray("TM", TArr)

        ' Row count is the product of the two list lengths. With 3 base units and 2 time units, IJ
        ' = 3*2-1 = 5, which gives rows 0..5.
        IJ = (UBound(BArr, 1) + 1) * (UBound(TArr, 1) + 1) - 1
        ReDim Array2D(IJ, 1)

        IJ = -1
        For I = 0 To UBound(BArr, 1)
            For J = 0 To UBound(TArr, 1)
                IJ = IJ + 1
                Array2D(IJ, 0) = BArr(I, 0) + "/" + TArr(J, 0)
                ' When a base unit has an empty description, column 1 of that row is left unset
                ' and is not written as " / time".
                If BArr(I, 1) <> "" Then Array2D(IJ, 1) = BArr(I, 1) + " / " + TArr(J, 1)
            Next
        Next


        BArr = Nothing
        TArr = Nothing


    End Sub


    ''' <summary>
    ''' Asks GetOneUnit for units 1, 2, 3 and so on until it returns an empty string, growing the
    ''' array one row per unit. If the first unit is empty, the result stays as one unset row.
    ''' </summary>
    Public Sub UnitsArray(TheType As String, ByRef Array2D As String(,))
        '*******************************************************
        ' 2005-05-04 Spaces around the unit removed.
        '*******************************************************
        Dim Cnt As Integer
        Dim i As Integer
        Dim UNIT As String
        Dim DumFlag As Boolean
        ReDim Array2D(0, 1)
        Cnt = 0
        i = -1
        Do
            Cnt = Cnt + 1
            UNIT = GetOneUnit(TheType, Cnt, DumFlag)
            If UNIT = "" Then Exit Do
            i = i + 1
            ' Passing the current column bound keeps the two columns while only the row count
            ' grows.
            RedimPreserveStr2(Array2D, i, Array2D.GetUpperBound(1))
            Array2D(i, 0) = UNIT
            ' The description is fetched separately from the unit list, per unit code.
            Array2D(i, 1) = GetOneDesc(TheType, UNIT, False)
        Loop


    End Sub


    ''' <summary>
    ''' Picks a unit family from the balance basis (0 M, 1 ML, 2 VL, 4 CT). RExtent overrides
    ''' intBalBas and forces ML.
    ''' </summary>
    Public Sub Units_Array3(intBalBas As Integer, ByRef Array2D As String(,), Optional RExtent As Boolean = False)
        '*************************************************************************
        '2019-05-15: Call to ReadUnits disconnected (no longer implemented).
        '2010-10-30: 'IType' eliminated; 'TP' used instead
        '*************************************************************************
        Dim I As Integer
        Dim UB As Integer
        Dim TheTitle As String = ""
        Dim DumDesc As String = ""
        Dim TP As String = ""
        Dim DumArr1 As String(,) = New String(-1, -1) {}

        ReDim Array2D(0, 1)
        ' On the RExtent path TP stays empty, so the descriptions at the loop below are requested
        ' with an empty type.
        If RExtent Then
            UnitsArray("ML", DumArr1)
            TheTitle = Msg(2019, -1)
        Else
            ' Values of intBalBas with no Case, such as 3, leave DumArr1 empty, and the IsArrayOK
            ' check then ends the routine with one blank row.
            Select Case intBalBas
                Case 0
                    UnitsArray("M", DumArr1)
                    TheTitle = Msg(1780, -1)
                    TP = "M"
                Case 1
                    UnitsArray("ML", DumArr1)
                    TheTitle = Msg(1715, -1)
                    TP = "ML"
                Case 2
                    UnitsArray("VL", DumArr1)
                    TheTitle = Msg(1781, -1)
                    TP = "VL"
                Case 4
                    UnitsArray("CT", DumArr1)
                    TheTitle = Msg(1858, -1)
                    TP = "CT"
            End Select
        End If

        If Not IsArrayOK(DumArr1) Then Exit Sub

        UB = UBound(DumArr1, 1)
        ReDim Array2D(UB, 1)
        UB = -1
        ' UB is recounted from -1 and always equals I. The description is looked up again by TP
        ' rather than taken from column 1 of DumArr1.
        For I = 0 To UBound(DumArr1, 1)
            UB = UB + 1
            Array2D(UB, 0) = DumArr1(I, 0)
            DumDesc = GetOneDesc(TP, DumArr1(I, 0), False)
            Array2D(UB, 1) = DumDesc
        Next
        DumArr1 = Nothing

    End Sub


    Public Sub FillFuncArray(ByRef Arr2D As String(,))
        Univ_Array("F", Arr2D)
    End Sub


    ''' <summary>
    ''' Lists the functions sorted, followed by the IHF entries. This relies on Univ_Array returning
    ''' exactly BDT.F.n rows, because the IHF rows are placed from index BDT.F.n on.
    ''' </summary>
    Public Sub FillFuncArray2(ByRef Arr2D As String(,))
        Dim I As Integer
        Univ_Array("F", Arr2D)
        SortAndOrderArray(0, Arr2D, 0)
        ' DefIHF fills IHF when it is still empty, before its count is used to size the array.
        If IHF.n = 0 Then DefIHF()
        RedimPreserveStr2(Arr2D, BDT.F.n + IHF.n - 1, 1)
        ' IHF is 1-based, so with BDT.F.n = 4 and IHF.n = 3, entries 1..3 go to rows 4..6 of a
        ' 7-row array.
        For I = 1 To IHF.n
            Arr2D(BDT.F.n + I - 1, 0) = IHF.ID(I)
            Arr2D(BDT.F.n + I - 1, 1) = IHF.Desc(I)
        Next
    End Sub


    ''' <summary>
    ''' Same layout as FillFuncArray2, but appends the IHF2 entries. DefIHF is still triggered by
    ''' IHF being empty.
    ''' </summary>
    Public Sub FillFuncArray3(ByRef Arr2D As String(,))
        Dim I As Integer
        Univ_Array("F", Arr2D)
        SortAndOrderArray(0, Arr2D, 0)
        If IHF.n = 0 Then DefIHF()
        RedimPreserveStr2(Arr2D, BDT.F.n + IHF2.n - 1, 1)
        For I = 1 To IHF2.n
            Arr2D(BDT.F.n + I - 1, 0) = IHF2.ID(I)
            Arr2D(BDT.F.n + I - 1, 1) = IHF2.Desc(I)
        Next
    End Sub


    ''' <summary>
    ''' User functions that a variable can take its input from (PrepX.UDE): the user equations
    ''' with Used = 0, which RunPreprocess evaluates instead of the solver. UF2 and UF3 pick from the
    ''' same list (UF3 for auxiliaries).
    ''' </summary>
    Public Sub UF_Array(ByRef Arr2D As String(,))
        ' n is the last kept row. The array is first sized for every user equation, then cut back
        ' to the kept ones.
        Dim i As Integer, n As Integer = -1
        ReDim Arr2D(0, 1)
        If BDT.UDE.n > 0 Then ReDim Arr2D(BDT.UDE.n - 1, 1)
        For i = 1 To BDT.UDE.n
            If BDT.UDE.Used(i) = 0 Then
                n += 1
                Arr2D(n, 0) = BDT.UDE.ID(i)
                Arr2D(n, 1) = BDT.UDE.Desc(i)
            End If
        Next i
        ' With 5 equations of which 2 have Used = 0, n ends at 1 and two rows remain. With none,
        ' one blank row is returned.
        If n >= 0 Then RedimPreserveStr2(Arr2D, n, 1) Else ReDim Arr2D(0, 1)
    End Sub

    Public Sub UF2_Array(ByRef Arr2D As String(,))
        UF_Array(Arr2D)
    End Sub

    Public Sub UF3_Array(ByRef Arr2D As String(,))
        UF_Array(Arr2D)
    End Sub

    ''' <summary>
    ''' Only the IHF entries, shifted from IHF's 1-based indices to 0-based rows.
    ''' </summary>
    Public Sub FillFuncArray4(ByRef Arr2D As String(,))
        Dim I As Integer
        ReDim Arr2D(0, 1)
        If IHF.n = 0 Then DefIHF()
        RedimPreserveStr2(Arr2D, IHF.n - 1, 1)
        For I = 1 To IHF.n
            Arr2D(I - 1, 0) = IHF.ID(I)
            Arr2D(I - 1, 1) = IHF.Desc(I)
        Next
    End Sub


    ''' <summary>
    ''' Fixed list of four relative error tolerances, given as strings in ascending order from 0.001
    ''' to 0.1.
    ''' </summary>
    Public Sub GErr_Array(ByRef Array2D As String(,))
        ReDim Array2D(3, 1)
        Array2D(0, 0) = "0.001"
        Array2D(0, 1) = Msg(1726, -1) ' = "1/1000 - very precise work, hard to satisfy)"
        Array2D(1, 0) = "0.01"
        Array2D(1, 1) = Msg(1727, -1) '        = "1/100 - reasonable level of precision"
        Array2D(2, 0) = "0.05"
        Array2D(2, 1) = Msg(2295, -1) '        = "5/100 - reasonable level of precision"
        Array2D(3, 0) = "0.1"
        Array2D(3, 1) = Msg(1728, -1) ' = "1/10 - roughh work - easy to satisfy"
    End Sub


    ''' <summary>
    ''' Returns without touching the caller's array unless the task is solved and the result file
    ''' RF.Res exists. The result has three columns filled by CalculatedVars.
    ''' </summary>
    Public Sub Solver_VarArray(ByRef NamePar As String(,))
        Dim NN As Integer
        If Not BDT.Solved Then Exit Sub
        If Not FilePresent(RF.Res) Then Exit Sub
        ReDim NamePar(0, 2)
        CalculatedVars(NN, NamePar)
        If NN = 0 Then Exit Sub
        ' Sorting is skipped when CalculatedVars reports no variables.
        SortAndOrderArray(1, NamePar, 0)
    End Sub

    ''' <summary>
    ''' Unlike Solver_VarArray, this needs no solved task. VarList fills a two-column list for the
    ''' given value type.
    ''' </summary>
    Public Sub Solver_VarArray2(ValueTP As String, ByRef NamePar As String(,))
        Dim NN As Integer
        ReDim NamePar(0, 1)
        VarList(ValueTP, NN, NamePar)
        If NN > 0 Then SortAndOrderArray(1, NamePar, 0)
    End Sub


    ''' <summary>
    ''' Removes rows from a three-column list in place. The first pass blanks rows whose column-0
    ''' text contains a "[..&lt;" or "&lt;..&gt;]" part. The second pass blanks rows that match a
    ''' virtual auxiliary's description. The last pass closes the gaps while keeping order.
    ''' </summary>
    Public Sub ClearVirtAuxs(ByRef Arr2D As String(,))
        Dim r As Integer
        Dim iO As Integer
        Dim iI As Integer
        Dim Aux_OptionID As Integer
        Dim St1 As String
        Dim St2 As String
        For r = LBound(Arr2D, 1) To UBound(Arr2D, 1)
            St1 = GetSubstring(Arr2D(r, 0), "[", "<", 0, 0)
            St2 = GetSubstring(Arr2D(r, 0), "<", ">]", 0, 0)
            If St1 = "" And St2 = "" Then Continue For
            Arr2D(r, 0) = ""
        Next

        ' Virtual auxiliaries are stored after the BDT.A.n ordinary ones, in slots BDT.A.n+1 to
        ' BDT.A.n+BDT.nViA, and only those whose type starts with ValTP.M are matched.
        For iO = BDT.A.n + 1 To BDT.A.n + BDT.nViA
            If Left(BDT.A.Tp(iO), 1) <> ValTP.M Then Continue For
            AnalVirtAux(BDT.A.ID(iO), iI, Aux_OptionID)
            Dim Desc As String
            ' AnalVirtAux yields an item index and an option. Option 0 takes the description from
            ' the "S" items, and any other option from the "C" items.
            If Aux_OptionID = 0 Then
                Desc = GetItemDesc("S", iI, Aux_OptionID)
            Else
                Desc = GetItemDesc("C", iI, Aux_OptionID)
            End If
            ' The lookup is done with one space on each side of the description, and a negative
            ' index means no row matched.
            Dim RR As Integer = GetArrayIdx(0, Space(1) & Desc & Space(1), Arr2D, 0)
            If RR < 0 Then Continue For
            Arr2D(RR, 0) = ""
        Next

        ' L is the last kept row. For rows A, blank, B it ends at LBound+1, so the result holds A
        ' then B.
        Dim L As Integer = LBound(Arr2D, 1) - 1
        For r = LBound(Arr2D, 1) To UBound(Arr2D, 1)
            If Arr2D(r, 0) = "" Then Continue For
            L = L + 1
            Arr2D(L, 0) = Arr2D(r, 0)
            Arr2D(L, 1) = Arr2D(r, 1)
            Arr2D(L, 2) = Arr2D(r, 2)
        Next
        ' If every row was blanked, one blank row with the same column count is returned.
        If L < LBound(Arr2D, 1) Then
            ReDim Arr2D(0, UBound(Arr2D, 2))
        Else
            RedimPreserveStr2(Arr2D, L, UBound(Arr2D, 2))
        End If
    End Sub


    ''' <summary>
    ''' Reloads the targets through ReadTargets and lists each target ID with its storage type plus
    ''' a note in parentheses.
    ''' </summary>
    Public Sub Targets_Array(ByRef NamePar As String(,))
        Dim I As Integer
        ReDim NamePar(0, 0)
        ReadTargets("")
        If TRG.n = 0 Then Exit Sub
        ReDim NamePar(TRG.n - 1, 1)
        For I = 1 To TRG.n
            NamePar(I - 1, 0) = TRG.ID(I)
            NamePar(I - 1, 1) = GetStorageType(TRG.TRG(I))
            ' FMT = 0 gives the position-only note. Otherwise a target that is not TGF.Litems gets
            ' the position-and-time note followed by its basis wording, and a TGF.Litems target
            ' gets the general-variable note.
            If TRG.FMT(I) = 0 Then
                NamePar(I - 1, 1) = NamePar(I - 1, 1) & "    (" & Msg(700, -1) & ")" '   = "Function of position only"
            Else
                If TRG.TRG(I) <> TGF.Litems Then
                    NamePar(I - 1, 1) = NamePar(I - 1, 1) & "    (" & Msg(701, -1) & ", "   ' = "Function of position and time"
                    ' A BASIS outside the listed cases adds no wording, so the note ends as
                    ' "(text, )".
                    Select Case TRG.BASIS(I)
                        Case RA.Masses
                            NamePar(I - 1, 1) = NamePar(I - 1, 1) & Msg(1294, -1) ' = "Total molar amount"
                        Case RA.Grams
                            NamePar(I - 1, 1) = NamePar(I - 1, 1) & Msg(1295, -1) ' = "Total mass"
                        Case RA.MolVol
                            ' For the MolVol basis, Vm and Dens targets get different wording from
                            ' all other targets.
                            If (TRG.TRG(I) = RTF.Vm Or TRG.TRG(I) = RTF.Dens) Then
                                NamePar(I - 1, 1) = NamePar(I - 1, 1) & Msg(1297, -1) ' = "Molar volume or density"
                            Else
                                NamePar(I - 1, 1) = NamePar(I - 1, 1) & Msg(1296, -1) ' = "Volume of solid or liquid phases"
                            End If
                        Case RA.MassVol
                            NamePar(I - 1, 1) = NamePar(I - 1, 1) & Msg(1298, -1) ' = "Mass per volume"
                        Case RA.MolMass
                            NamePar(I - 1, 1) = NamePar(I - 1, 1) & Msg(1299, -1) 'Fraction (Moles or Mass)"
                    End Select
                    NamePar(I - 1, 1) = NamePar(I - 1, 1) & ")"
                Else
                    NamePar(I - 1, 1) = NamePar(I - 1, 1) & "    (" & Msg(994, -1) & ")" '   = "General GEM variable"
                End If
            End If
        Next
    End Sub


    ''' <summary>
    ''' Builds the same annotated list as Targets_Array, but for the sources in src. It loads the
    ''' sources only when none are loaded yet.
    ''' </summary>
    Public Sub SourceList(ByRef NamePar As String(,))
        '******************************************************************
        ' 2020-05 differs from 'Sources_List' by indications of the nature
        ' and dimensionality of each source.
        '******************************************************************
        Dim I As Integer
        ReDim NamePar(0, 0)
        If src.n = 0 Then ReadSources("", "")
        ' Still empty after loading means there are no sources, and the single blank row is kept.
        If src.n = 0 Then Exit Sub
        ReDim NamePar(src.n - 1, 1)
        For I = 1 To src.n
            NamePar(I - 1, 0) = src.ID(I)
            NamePar(I - 1, 1) = GetStorageType(src.src(I))
            If src.FMT(I) = 0 Then
                NamePar(I - 1, 1) = NamePar(I - 1, 1) & "    (" & Msg(700, -1) & ")" '   = "Function of position only"
            Else
                If src.src(I) <> TGF.Litems Then ' The source is a complex thing, not a general GEMix item.
                    NamePar(I - 1, 1) = NamePar(I - 1, 1) & "    (" & Msg(701, -1) & ", "   ' = "Function of position and time"
                    Select Case src.BASIS(I)
                        Case RA.Masses
                            NamePar(I - 1, 1) = NamePar(I - 1, 1) & Msg(1294, -1) ' = "Total molar amount"
                        Case RA.Grams
                            NamePar(I - 1, 1) = NamePar(I - 1, 1) & Msg(1295, -1) ' = "Total mass"
                        Case RA.MolVol
                            If (src.src(I) = RTF.Vm Or src.src(I) = RTF.Dens) Then
                                NamePar(I - 1, 1) = NamePar(I - 1, 1) & Msg(1297, -1) ' = "Molar volume or density"
                            Else
                                NamePar(I - 1, 1) = NamePar(I - 1, 1) & Msg(1296, -1) ' = "Volume of solid or liquid phases"
                            End If
                        Case RA.MassVol
                            NamePar(I - 1, 1) = NamePar(I - 1, 1) & Msg(1298, -1) ' = "Mass per volume"
                        Case RA.MolMass
                            NamePar(I - 1, 1) = NamePar(I - 1, 1) & Msg(1299, -1) 'Fraction (Moles or Mass)"
                    End Select
                    NamePar(I - 1, 1) = NamePar(I - 1, 1) & ")"
                Else ' The source is a general GEMix item
                    NamePar(I - 1, 1) = NamePar(I - 1, 1) & "    (" & Msg(994, -1) & ")" '   = "General GEM variable"
                End If
            End If
        Next
    End Sub


    ''' <summary>
    ''' IDs only, in one column. ReadSources is called every time, even when sources are already
    ''' loaded.
    ''' </summary>
    Public Sub Sources_List(ByRef NamePar As String(,))
        '******************************************************************
        ' 2020-05 'SourceList' derived from Sources_List by adding names
        ' of Type and dimensionality for each ID.
        '******************************************************************
        Dim I As Integer
        ReDim NamePar(0, 0)
        ReadSources("", "")
        If src.n = 0 Then Exit Sub
        ReDim NamePar(src.n - 1, 0)
        For I = 1 To src.n
            NamePar(I - 1, 0) = src.ID(I)
        Next
    End Sub


    ''' <summary>
    ''' Lists the source IDs tied to the current task's import tags. RetrieveITagParams fills
    ''' parallel arrays indexed alike, and only ITCSRC is used here.
    ''' </summary>
    Public Sub TaskSources_List(ByRef NamePar As String(,))
        '*****************************************************
        ' 2021-02-20 'Sources_List' replaced by this one
        ' using source IDs from a specific scenario
        '*****************************************************
        Dim r As Integer
        Dim NTP As Integer

        Dim ITCSRC As String() = {}
        Dim TSTR As String() = {}
        Dim ADR As Integer() = {}
        Dim NDC As Integer() = {}
        Dim ITCSRV As String() = {}
        Dim TUNT As String() = {}

        Dim TMST As Double() = {}
        Dim COMIT As Double() = {}
        Dim COEPS As Double() = {}

        Dim ITCIOC As String() = {}

        Dim T_SNames As String()

        ReDim NamePar(0, 0)

        NTP = RetrieveITagParams(ITCSRC, TSTR, ADR, NDC, ITCSRV, TUNT, TMST, COMIT, COEPS, ITCIOC, False, Nothing, Nothing, Nothing)
        ' ITCSRC(0) is read directly, so RetrieveITagParams must return at least one element. A
        ' blank first entry or a return value of 5 leaves one blank row.
        If Trim(ITCSRC(0)) = "" Or NTP = 5 Then
            Exit Sub
        End If

        ' The names are gathered through EnhanceVectorU, starting from a one-element vector, and
        ' the output row count is UBound(T_SNames)+1.
        ReDim T_SNames(0)
        For r = 0 To UBound(ITCSRC)
            EnhanceVectorU(T_SNames, ITCSRC(r))
        Next r

        ReDim NamePar(UBound(T_SNames), 0)
        For r = 0 To UBound(T_SNames)
            NamePar(r, 0) = T_SNames(r)
        Next
    End Sub


    ''' <summary>
    ''' Same retrieval as TaskSources_List, but collects the ITCIOC entries. ITCIOC is indexed over
    ''' ITCSRC's range, so the two arrays must have the same length.
    ''' </summary>
    Public Sub TaskImportUnits_List(ByRef NamePar As String(,), Optional NoAnonymUnits As Boolean = True)
        '*****************************************************
        '2023-11-09 added optional 'NoAnonymUniys', which is
        ' 'TRUE' by default - otherwise 'conc*' are retrieved
        ' in the 'UnitNames' vector (not needed in GemixSQL)
        '********************************************************
        Dim r As Integer
        Dim NTP As Integer

        Dim ITCSRC As String() = {}
        Dim TSTR As String() = {}
        Dim ADR As Integer() = {}
        Dim NDC As Integer() = {}
        Dim ITCSRV As String() = {}
        Dim TUNT As String() = {}

        Dim TMST As Double() = {}
        Dim COMIT As Double() = {}
        Dim COEPS As Double() = {}

        Dim ITCIOC As String() = {}

        Dim UnitNames As String()

        ReDim NamePar(0, 0)

        NTP = RetrieveITagParams(ITCSRC, TSTR, ADR, NDC, ITCSRV, TUNT, TMST, COMIT, COEPS, ITCIOC, False, Nothing, Nothing, Nothing)
        If Trim(ITCSRC(0)) = "" Or NTP = 5 Then
            Exit Sub
        End If

        ReDim UnitNames(0)
        For r = 0 To UBound(ITCSRC)
            If NoAnonymUnits = False Then
                EnhanceVectorU(UnitNames, ITCIOC(r))
            Else
                ' With NoAnonymUnits left at its default, entries equal to "1" or "1000" are not
                ' collected.
                If (Not ITCIOC(r) = "1") AndAlso (Not ITCIOC(r) = "1000") Then
                    EnhanceVectorU(UnitNames, ITCIOC(r))
                End If
            End If

        Next r

        ReDim NamePar(UBound(UnitNames), 0)
        For r = 0 To UBound(UnitNames)
            NamePar(r, 0) = UnitNames(r)
        Next
    End Sub


    ''' <summary>
    ''' Copies only column 0 of G_ImpTag.XTAG, and only when G_ImpTag.Known is set. Otherwise one
    ''' blank row is returned.
    ''' </summary>
    Public Sub TagList_Array(ByRef Tag As String(,))
        '************************************************
        ' 2020-02-19 - option G_ImpTAG.Known was added
        '************************************************
        Dim I As Integer
        ReDim Tag(0, 0)
        If Not G_ImpTag.Known Then Exit Sub
        ReDim Tag(G_ImpTag.XTAG.GetUpperBound(0), 0)
        For I = 0 To G_ImpTag.XTAG.GetUpperBound(0)
            Tag(I, 0) = G_ImpTag.XTAG(I, 0)
        Next
    End Sub


    Public Sub Server_Array(ByRef SvrType As String, ByRef Arr2D As String(,))
        Dim I As Integer
        ' A Nothing server type is turned into an empty string before ReadSources. Because SvrType
        ' is ByRef, the caller's variable changes too.
        SvrType = If(SvrType, "")
        ReadSources(SvrType, "")
        ReDim Arr2D(0, 0)
        ' This early exit skips the CloseSources call at the end.
        If src.n = 0 Then Exit Sub
        ReDim Arr2D(src.n - 1, 1)
        For I = 1 To src.n
            Arr2D(I - 1, 0) = src.ID(I)
            Arr2D(I - 1, 1) = src.SRV(I)
        Next
        CloseSources()  ' here - just closing a file
    End Sub


    ''' <summary>
    ''' Lists history tasks by name and description. It returns one empty row when neither
    ''' CFG.HServer nor SQL.HServer names a server.
    ''' </summary>
    Public Sub History_Array(ByRef Arr2D As String(,))
        Dim RetCnt As Integer
        Dim strSQL As String
        ReDim Arr2D(0, 1)
        Arr2D(0, 0) = ""
        If CFG.HServer = "" And SQL.HServer = "" Then Exit Sub

        ' HDB.TaskIdx is set from the work file name and task description before the query is
        ' built, and the snapshot is kept in the shared HDB.Dst.
        HDB.TaskIdx = GetHistTaskCounter(WRK.JustName, BDT.Desc, "", False)
        strSQL = GetHist1TasksSQL("TASKNM,TASKDSC")

        HDB.Dst = GetHistSnap(strSQL, RetCnt)

        If RetCnt = 0 Then Exit Sub
        ReadAllCols(HDB.Dst, Arr2D)

    End Sub


    ''' <summary>
    ''' One row per installed printer, in the order PrinterSettings.InstalledPrinters gives. With no
    ''' printers, a single unset row is returned.
    ''' </summary>
    Public Sub PrinterArray(ByRef Arr2D As String(,))
        Dim col As PrinterSettings.StringCollection =
            PrinterSettings.InstalledPrinters
        Dim lPrnt As Integer = col.Count
        If lPrnt = 0 Then
            ReDim Arr2D(0, 0)
        Else
            ReDim Arr2D(lPrnt - 1, 0)
            For y As Integer = 0 To lPrnt - 1
                Arr2D(y, 0) = col(y)
            Next
        End If
    End Sub


    Public Sub ListOfPrinters(ByRef printerList As List(Of String))
        Dim col As PrinterSettings.StringCollection =
            PrinterSettings.InstalledPrinters
        Dim lPrnt As Integer = col.Count
        If lPrnt = 0 Then
            ' No printers yields Nothing rather than an empty list, so callers must test for
            ' Nothing.
            printerList = Nothing
        Else
            Dim PL As New List(Of String)
            For y As Integer = 0 To lPrnt - 1
                PL.Add(col(y))
            Next
            printerList = PL
        End If
    End Sub


    ''' <summary>
    ''' Lists the H units with their descriptions. Unlike Units_Array3, there is no emptiness check,
    ''' so a missing H list still produces the one row that UnitsArray leaves behind.
    ''' </summary>
    Public Sub Units_Array4(ByRef Array2D As String(,))
        Dim I As Integer
        Dim UB As Integer
        Dim DumArr1 As String(,) = New String(-1, -1) {}
        Dim TheTitle As String = ""
        Dim DumDesc As String

        ReDim Array2D(0, 1)

        UnitsArray("H", DumArr1)
        TheTitle = Msg(1763, -1)

        UB = UBound(DumArr1, 1)
        ReDim Array2D(UB, 1)
        UB = -1
        For I = 0 To UBound(DumArr1, 1)
            UB = UB + 1
            Array2D(UB, 0) = DumArr1(I, 0)
            DumDesc = GetOneDesc("H", DumArr1(I, 0), False)
            Array2D(UB, 1) = DumDesc
        Next

        DumArr1 = Nothing

    End Sub


    ''' <summary>
    ''' Offers only the variable types present in the task, with at most 8 rows, trimmed at the end.
    ''' </summary>
    Public Sub TaskVars_TypeArray(ByRef Array2D As String(,))
        '*****************************************************
        ' 2013-04-16 - checks amount of variables for choices
        '*****************************************************
        Dim J As Integer

        ReDim Array2D(7, 1)
        J = -1

        ' MF is offered only when streams remain after removing the nEnS and nStS ones. For
        ' example, Strm.n = 5, nEnS = 2 and nStS = 1 leave 2, so MF is listed.
        If (BDT.Strm.n - BDT.nEnS - BDT.nStS) > 0 Then
            J = J + 1
            Array2D(J, 0) = "MF"
            Array2D(J, 1) = Msg(1575, -1) ' = "Mass Transfer Function (TF, VF)

        End If
        If BDT.nEnS > 0 Then
            J = J + 1
            Array2D(J, 0) = "HF"
            Array2D(J, 1) = Msg(71, -1) ' = "Rate of Heat Transfer Function
        End If


        If BDT.C.n > 0 Then
            J = J + 1
            Array2D(J, 0) = "C"
            Array2D(J, 1) = Msg(824, -1) ' = "Concentration Realization (INC, PEC)"
        End If
        If BDT.T.n > 0 Then
            J = J + 1
            Array2D(J, 0) = "T"
            Array2D(J, 1) = Msg(243, -1) ' = "Temperature Variables"
        End If
        If BDT.P.n > 0 Then
            J = J + 1
            Array2D(J, 0) = "P"
            Array2D(J, 1) = Msg(866, -1) ' = "Pressure Variables"
        End If
        If BDT.X.n > 0 Then
            J = J + 1
            Array2D(J, 0) = "X"
            Array2D(J, 1) = Msg(872, -1) '"Concentration Profile Variables
        End If
        If BDT.Eps.n > 0 Then
            J = J + 1
            Array2D(J, 0) = "EPS"
            Array2D(J, 1) = Msg(868, -1) ' = "Term Used for Epsilon Phase"
        End If
        If BDT.A.n > 0 Then
            J = J + 1
            Array2D(J, 0) = "V"
            Array2D(J, 1) = Msg(261, -1) ' = "Auxiliary Variables"
        End If

        ' When the task has nothing of any type, one blank row is returned.
        If J < 0 Then
            ReDim Array2D(0, 1)
        Else
            RedimPreserveStr2(Array2D, J, 1)
        End If
    End Sub


    ''' <summary>
    ''' Fixed list that needs no task data and includes H. It gives 7 rows, or 8 when InclEps adds
    ''' EPS before V.
    ''' </summary>
    Public Sub StrapVars_TypeArray(ByRef Array2D As String(,), Optional InclEps As Boolean = False)
        '******************************************************
        'Tasks: TF (Mass Transfer Function, VF)
        '       HF (Rate of Heat Transfer Function
        'Strap: H  (Rate-of-Enthalpy Balance Function)
        Dim J As Integer

        ReDim Array2D(7, 1)
        J = -1

        J = J + 1
        Array2D(J, 0) = "MF"
        Array2D(J, 1) = Msg(1575, -1) ' = "Mass Transfer Function (TF, VF)

        J = J + 1
        Array2D(J, 0) = "HF"
        Array2D(J, 1) = Msg(71, -1) ' = "Rate of Heat Transfer Function

        J = J + 1
        Array2D(J, 0) = "H"
        Array2D(J, 1) = Msg(1787, -1) '= "Rate of Enthalpy Balance (H1,2 or H1,2,F1)"

        J = J + 1
        Array2D(J, 0) = "T"
        Array2D(J, 1) = Msg(243, -1) ' = "Temperature Variables"

        J = J + 1
        Array2D(J, 0) = "P"
        Array2D(J, 1) = Msg(866, -1) ' = "Pressure Variables

        J = J + 1
        Array2D(J, 0) = "X"
        Array2D(J, 1) = Msg(872, -1) '"Concentration Profile Variables

        If InclEps Then
            J = J + 1
            Array2D(J, 0) = "EPS"
            Array2D(J, 1) = Msg(868, -1) ' = "Epsilon Phases"
        End If

        J = J + 1
        Array2D(J, 0) = "V"
        Array2D(J, 1) = Msg(261, -1) ' = "Auxiliary Variables"

        If J < 0 Then
            ReDim Array2D(0, 1)
        Else
            RedimPreserveStr2(Array2D, J, 1)
        End If

    End Sub


    ''' <summary>
    ''' DescPos is a 1-based index into BDT.Com. The text and both GUI coordinate arrays shift down
    ''' together, so their entries stay aligned.
    ''' </summary>
    Public Sub DelDescription(DescPos As Integer)
        '*****************************************************************
        '2019-03-11 deletion of obj. fnc. description from the GUI.X,XD..
        '*****************************************************************
        Dim I As Integer

        ' With n = 4 and DescPos = 2, entries 3 and 4 move to slots 2 and 3 and n becomes 3. The
        ' old slot 4 keeps a copy, and DescPos = n only lowers the count.
        For I = DescPos + 1 To BDT.Com.n
            BDT.Com.Txt(I - 1) = BDT.Com.Txt(I)
            GUI.X1D(I - 1) = GUI.X1D(I)
            GUI.Y1D(I - 1) = GUI.Y1D(I)
        Next
        BDT.Com.n = BDT.Com.n - 1

        ' UpdateArrays runs after the count changes, so it sees the reduced list.
        UpdateArrays()

    End Sub


End Module
End Namespace
