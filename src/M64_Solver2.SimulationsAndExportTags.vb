' Exports simulation runs to Excel and prepares inputs for export tags, working on the shared BDT,
' SLV, WRK and G_Exc state. SimulationsToExcel turns the comma lists in SimConf into captioned
' columns and transposes SimData and SimRes so their first index runs over columns. It then writes
' either one combined sheet or two separate sheets through SaveExcelSheets. PrepareDates aligns a
' date range to whole days when the balance runs once per day. RetrieveETagParams collects every
' balance item that carries an export tag into parallel arrays, with values converted to the tag's
' unit. GetMinQ derives the minimum Q from the solver state.
Option Strict Off
Option Explicit On

Imports System.Diagnostics.CodeAnalysis
Imports System.Windows.Forms

Namespace Torlafen.Net
Partial Module M64_Solver2
    ''' <summary>
    ''' SimConf(0, 0) names the output file, SimConf(0, 2) lists the data fields and SimConf(0, 3)
    ''' lists the result fields. SimData and SimRes are indexed (simulation, field). When OneSheet
    ''' is True, both tables go side by side on one sheet; otherwise each gets its own sheet and
    ''' title.
    ''' </summary>
    Public Sub SimulationsToExcel(ByVal Frm As Form, ByVal strTitle As String, ByVal SimConf(,) As String, ByVal SimData(,) As String, ByVal SimRes(,) As String, Optional ByVal OneSheet As Boolean = True)
        Dim j As Integer
        Dim i As Integer
        Dim ClmArr() As String
        Dim HdrArr() As String

        Dim TagArr() As String
        Dim TitArr() As String
        Dim ssMatrix(,) As String
        Dim ssMatrix2(,) As String
        Dim ssMatrix3(,) As String

        Dim SheetTitle As String
        Dim ColMax As Integer
        Dim ColHdr As Integer

        CursorWait2Current()

        G_Exc.PathXLS = WRK.Path
        G_Exc.JustNameXLS = WRK.JustName & "@S" & SimConf(0, 0)
        G_Exc.NameXLS = G_Exc.JustNameXLS & ".XLS"

        Dim fld() As String = SimConf(0, 2).Split(CType(",", Char))
        ' Slot 0 is left unused and slot 1 takes the numbering caption, so data field k lands at
        ' index k + 2.
        ReDim ClmArr(UBound(fld) + 2)
        ReDim TagArr(UBound(ClmArr))
        ClmArr(1) = Msg(2250, -1)
        For j = 2 To UBound(TagArr)
            ClmArr(j) = fld(j - 2)
            Dim ut As String = "[" & fld(j - 2)
            Dim ub As String = "["
            Dim ue As String = "<"
            Dim p As Integer = 0
            Dim n As Integer = 0
            ' A "[" is put in front of the field so that GetSubstring can cut out the
            ' variable-type code that sits before the first "<".
            Dim VarTP As String = GetSubstring(ut, ub, ue, p, n)
            ' A stream-type field is resolved through ConvertReferences, and the number inside its
            ' "<...>" is turned into a stream symbol, so the unit is looked up for that stream's
            ' own type.
            If VarTP = M02_Declar.VarTP.s Then
                Dim stS As String = ConvertReferences("[" & fld(j - 2) & "]", True)
                Dim Stt As String = stS
                Dim ST1 As String = "<"
                Dim ST2 As String = ">"
                n = 0
                p = 0
                stS = GetSubstring(Stt, ST1, ST2, n, p)
                VarTP = GetStrmSymbol(Val(stS))
            End If
            Dim VarUnit As String = GetTaskUnit(VarTP, False)
            ' The caption becomes two lines: the field text, then its unit in square brackets.
            ClmArr(j) &= vbLf & "[ " & VarUnit & " ]"
        Next
        fld = SimConf(0, 3).Split(CType(",", Char))
        ' Two more slots than the data header are reserved, because the result header ends with
        ' two fixed captions after the listed fields.
        ReDim HdrArr(UBound(fld) + 4), TitArr(UBound(HdrArr))
        HdrArr(1) = Msg(2250, -1)

        ColHdr = UBound(fld) + 2
        For j = 2 To ColHdr
            HdrArr(j) = fld(j - 2)
            Dim wt As String = "[" & fld(j - 2)
            Dim wb As String = "["
            Dim we As String = "<"
            Dim p As Integer = 0
            Dim n As Integer = 0
            Dim VarTP As String = GetSubstring(wt, wb, we, p, n)
            If VarTP = M02_Declar.VarTP.s Then
                Dim stS As String = ConvertReferences("[" & fld(j - 2) & "]", True)
                Dim Stt As String = stS
                Dim ST1 As String = "<"
                Dim ST2 As String = ">"
                n = 0
                p = 0
                stS = GetSubstring(Stt, ST1, ST2, n, p)
                VarTP = GetStrmSymbol(Val(stS))
            End If
            Dim VarUnit As String = GetTaskUnit(VarTP, False)
            HdrArr(j) &= vbLf & "[ " & VarUnit & " ]"
        Next
        HdrArr(UBound(fld) + 3) = Msg(555, -1)
        HdrArr(UBound(fld) + 4) = Msg(1141, -1)

        ' This transposes SimData and shifts it down one row, so ssMatrix2(i, j) holds field i - 1
        ' of simulation j. Row 0 is kept free for the simulation numbers.
        ReDim ssMatrix2(UBound(SimData, 2) + 1, UBound(SimData, 1))
        For i = 1 To UBound(ssMatrix2, 1)
            For j = 0 To UBound(ssMatrix2, 2)
                ssMatrix2(i, j) = SimData(j, i - 1)
            Next
        Next
        ' Simulations are numbered from 1, so the first simulation is shown as "1".
        For j = 0 To UBound(SimData, 1)
            ssMatrix2(0, j) = Trim(Str(j + 1))
        Next
        ' SimRes is transposed without an offset, so ssMatrix3(i, j) is result field i of
        ' simulation j.
        ReDim ssMatrix3(UBound(SimRes, 2), UBound(SimRes, 1))
        For i = 0 To UBound(ssMatrix3, 1)
            For j = 0 To UBound(ssMatrix3, 2)
                ssMatrix3(i, j) = SimRes(j, i)
            Next
        Next
        If OneSheet Then
            SheetTitle = Msg(2249, -1)
            ColMax = UBound(ClmArr)
            ' The result captions are appended after the data captions. TagArr is grown in step so
            ' that it stays the same length as ClmArr.
            For j = 2 To UBound(HdrArr)
                ColMax += 1
                ReDim Preserve ClmArr(ColMax)
                ClmArr(ColMax) = HdrArr(j)
                ReDim Preserve TagArr(ColMax)
                TagArr(ColMax) = TitArr(j)
            Next
            ' The combined width is the data columns plus the result columns. Result row 0 is not
            ' counted. For example, ssMatrix2 bound 4 and ssMatrix3 bound 3 give ColMax 7, and
            ' columns 5 to 7 take result rows 1 to 3.
            ColMax = UBound(ssMatrix2, 1) + UBound(ssMatrix3, 1)
            ' The second index is shifted by 2 so that slots 0 and 1 stay free. Slot 0 of each
            ' column holds the group label written below.
            ReDim ssMatrix(ColMax, UBound(ssMatrix2, 2) + 2)
            ssMatrix(0, 0) = Msg(2251, -1)
            ' Each data column, including the numbering column, is labelled with the same group
            ' text. The numbering column's label is then cleared again.
            For i = 0 To UBound(ssMatrix2, 1)
                ssMatrix(i, 0) = ssMatrix(0, 0)
                For j = 0 To UBound(ssMatrix2, 2)
                    ssMatrix(i, j + 2) = ssMatrix2(i, j)
                Next
            Next
            ssMatrix(0, 0) = ""
            ssMatrix(ColMax, 0) = Msg(2252, -1)
            ' The result columns reuse the data loop's row count, so SimRes must have at least as
            ' many simulations as SimData.
            For i = UBound(ssMatrix2, 1) + 1 To ColMax
                ssMatrix(i, 0) = ssMatrix(ColMax, 0)
                For j = 0 To UBound(ssMatrix2, 2)
                    ssMatrix(i, j + 2) = ssMatrix3(i - UBound(ssMatrix2, 1), j)
                Next
            Next
            ssMatrix(ColMax, 0) = Msg(2252, -1)
            SaveExcelSheets(Frm, {strTitle}, {SheetTitle}, {ClmArr}, {TagArr}, {ssMatrix}, 7)

        Else
            ' In the two-sheet layout, each table is written with its own title, sheet name,
            ' captions and tags, in the same order across all five arrays.
            Dim Titles() As String = {strTitle & " - " & Msg(1133, -1), strTitle & " - " & Msg(1139, -1)}
            Dim Sheets() As String = {Msg(194, 0), Msg(195, 0)}
            Dim ssTables()(,) As String = {ssMatrix2, ssMatrix3}
            Dim arrClmArr()() As String = {ClmArr, HdrArr}
            Dim arrTagArr()() As String = {TagArr, TitArr}

            SaveExcelSheets(Frm, Titles, Sheets, arrClmArr, arrTagArr, ssTables, 7)
        End If

        CursorDefault2Current()
    End Sub

    ''' <summary>
    ''' The dates are passed ByRef and adjusted in place. OnceADay is returned to the caller.
    ''' </summary>
    Public Sub PrepareDates(ByVal StepMinutes As Integer, ByRef InitDate As Date, ByRef LastDate As Date,
                            ByRef OnceADay As Boolean)
        Dim OnceADayAllPeriod As Boolean
        Dim StrHour As Integer
        Dim NewDate As Date
        Dim DateIni_Plus_StrHour As Date
        Dim DateLst_Plus_StrHour As Date

        ' OnceADay needs a daily step (1440 minutes), a balance step under 120 minutes and streams
        ' as the balanced group.
        OnceADay = (StepMinutes = 1440) And (BDT.BalStep < 120) And (BDT.nStS = VarGRP.Stream)

        ' The whole-period daily case applies only when the balance step itself is one day and
        ' OnceADay is False.
        OnceADayAllPeriod = (Not OnceADay) And (BDT.BalStep = 1440)

        If OnceADayAllPeriod Then
            ' Both ends are cut to midnight. The end moves to the start of the following day, and
            ' then both ends are shifted by the configured day-start hour.
            InitDate = DateSerial(Year(InitDate), Month(InitDate), InitDate.Day)
            LastDate = GetBegDtm(DateAdd("d", 1.0#, DateSerial(Year(LastDate), Month(LastDate), LastDate.Day)))
            If BDT.BalStep > 60 Then
                InitDate = DateAdd("h", Val(BDT.DayHour1), InitDate)
                LastDate = DateAdd("h", Val(BDT.DayHour1), LastDate)
            End If
        ElseIf OnceADay Then
            ' The hour of the original start is kept, so every daily point falls on that hour. For
            ' example, a start at 14:30 becomes 14:00 on the same day.
            StrHour = Hour(InitDate)
            InitDate = DateSerial(Year(InitDate), Month(InitDate), InitDate.Day)
            DateIni_Plus_StrHour = DateAdd("h", StrHour, DateSerial(Year(InitDate), Month(InitDate), InitDate.Day))
            If InitDate > DateIni_Plus_StrHour Then
                NewDate = DateAdd("d", 1, DateIni_Plus_StrHour)
                InitDate = NewDate
            Else
                InitDate = DateIni_Plus_StrHour
            End If

            ' The end is first pushed to the start of the next day and then set to the kept hour.
            ' If GetEndDtm of that day falls before the kept hour, the end steps back one day.
            LastDate = GetBegDtm(DateAdd("d", 1, DateSerial(Year(LastDate), Month(LastDate), LastDate.Day)))
            DateLst_Plus_StrHour = DateAdd("h", StrHour, DateSerial(Year(LastDate), Month(LastDate), LastDate.Day))
            If GetEndDtm(LastDate) < DateLst_Plus_StrHour Then
                NewDate = DateAdd("d", -1, DateLst_Plus_StrHour)
                LastDate = NewDate
            Else
                LastDate = DateLst_Plus_StrHour
            End If

            ' When the adjusted start passes the adjusted end, the user hears a beep and the dates
            ' are left in their adjusted state.
            If InitDate > LastDate Then
                ErrBeep()
                Exit Sub
            End If
        Else
            InitDate = InitDate
            LastDate = LastDate
        End If
    End Sub

    ''' <summary>
    ''' The nine ByRef arrays are parallel, and one index describes one tagged item. RatePos holds
    ''' the item's position: a stream, T, P, X, Eps or A index, an exchanger index, or the node
    ''' number for reactions. ConcPos holds the component or reaction. MValue, RValue and EValue
    ''' hold the measured value, the result and the absolute error.
    ''' </summary>
    Public Function RetrieveETagParams(ByRef TagNm() As String, ByRef RatePos() As Integer, ByRef ConcPos() As Integer,
                                       ByRef VarTP() As String,
                                       ByRef Tp() As String, ByRef MValue() As Double, ByRef RValue() As Double,
                                       ByRef EValue() As Double, ByRef MUnit() As String) As Integer
        ' 0    - on exit correct
        ' Err  - error with error code number
        On Error GoTo ErrExit
        Dim VarUnit As String
        Dim j As Int32
        Dim ExpItems As Int32
        Dim i As Int32
        Dim STag As String
        Dim UTag As String

        ' Sizes the arrays for streams, one per stream-component pair, the T, P, X, Eps and A
        ' items, the reaction extents, the exchanger HTC and Q items and QMIN. Example: 10
        ' streams, 3 components, 5 others and no reactions or exchangers give 10 * 4 + 5 + 1 = 46,
        ' so the arrays run 0..46.
        ExpItems = BDT.Strm.n * (1 + BDT.C.n)
        ExpItems += (BDT.T.n + BDT.P.n + BDT.X.n + BDT.Eps.n +
                     BDT.A.n)
        For i = 1 To BDT.RNode.n
            ExpItems += BDT.RNode.NR(i)
        Next
        ExpItems += 2 * BDT.Exch.n + 1

        ReDim TagNm(ExpItems), RatePos(ExpItems), ConcPos(ExpItems)
        ReDim Tp(ExpItems), VarTP(ExpItems), MValue(ExpItems),
            RValue(ExpItems), EValue(ExpItems), MUnit(ExpItems)

        ' ExpItems = -1 no items saved at this point
        ' but possible from Rnode or other
        ExpItems = -1
        ' ExpItems is the last index filled. Each item whose tag name is not blank takes the next
        ' slot, so the order is: streams with their components, then T, P, X, Eps, A, reactions,
        ' exchanger HTC, exchanger Q and QMIN.
        For i = 1 To BDT.Strm.n
            VarUnit = GetVarUnit("S", i)
            EXP_Unpack(BDT.Strm.ExpTag(i), VarUnit, STag, UTag, True)
            If Trim(STag) <> "" Then
                ExpItems += 1
                TagNm(ExpItems) = STag
                RatePos(ExpItems) = i
                MValue(ExpItems) = BDT.Strm.InV(i)
                RValue(ExpItems) = BDT.Strm.OutV(i)
                EValue(ExpItems) = BDT.Strm.AbsErr(i)
                VarTP(ExpItems) = "S"
                ' Streams in the material group are marked "M"; all other streams are marked "S".
                If BDT.StS(i) = VarGRP.Material Then VarTP(ExpItems) = "M"
                Tp(ExpItems) = BDT.Strm.Tp(i)
                MUnit(ExpItems) = UTag

                ' All three values are converted from task units into the unit carried by the tag,
                ' using the stream's own symbol.
                MValue(ExpItems) = RecalcFromTaskUnits(GetStrmSymbol(i), MUnit(ExpItems),
                                                       MValue(ExpItems), i)
                RValue(ExpItems) = RecalcFromTaskUnits(GetStrmSymbol(i), MUnit(ExpItems),
                                                       RValue(ExpItems), i)
                EValue(ExpItems) = RecalcFromTaskUnits(GetStrmSymbol(i), MUnit(ExpItems),
                                                       EValue(ExpItems), i)
            End If
            ' Component tags are read only for streams whose components are balanced, so component
            ' tags on other streams are skipped.
            If AreCompsBalanced(i) Then
                For j = 1 To BDT.C.n
                    VarUnit = GetVarUnit("C", i)
                    EXP_Unpack(BDT.C.ExpTag(i, j), VarUnit, STag, UTag, True)
                    If Trim(STag) <> "" Then
                        ExpItems += 1
                        TagNm(ExpItems) = STag
                        RatePos(ExpItems) = i
                        ConcPos(ExpItems) = j
                        MValue(ExpItems) = BDT.C.InV(i, j)
                        RValue(ExpItems) = BDT.C.OutV(i, j)
                        EValue(ExpItems) = BDT.C.AbsErr(i, j)
                        'Units
                        VarTP(ExpItems) = "C"
                        Tp(ExpItems) = BDT.C.Tp(i, j)
                        MUnit(ExpItems) = UTag

                        MValue(ExpItems) = RecalcFromTaskUnits("C", MUnit(ExpItems), MValue(ExpItems), 0)
                        RValue(ExpItems) = RecalcFromTaskUnits("C", MUnit(ExpItems), RValue(ExpItems), 0)
                        EValue(ExpItems) = RecalcFromTaskUnits("C", MUnit(ExpItems), EValue(ExpItems), 0)
                    End If
                Next
            End If
        Next
        For i = 1 To BDT.T.n
            VarUnit = GetVarUnit("T", i)
            EXP_Unpack(BDT.T.ExpTag(i), VarUnit, STag, UTag, True)
            If Trim(STag) <> "" Then
                ExpItems += 1
                TagNm(ExpItems) = STag
                RatePos(ExpItems) = i
                MValue(ExpItems) = BDT.T.InV(i)
                RValue(ExpItems) = BDT.T.OutV(i)
                EValue(ExpItems) = BDT.T.AbsErr(i)
                VarTP(ExpItems) = "T"
                Tp(ExpItems) = BDT.T.Tp(i)
                MUnit(ExpItems) = UTag

                MValue(ExpItems) = RecalcFromTaskUnits("T", MUnit(ExpItems), MValue(ExpItems), 0)
                RValue(ExpItems) = RecalcFromTaskUnits("T", MUnit(ExpItems), RValue(ExpItems), 0)
                EValue(ExpItems) = RecalcFromTaskUnits("T", MUnit(ExpItems), EValue(ExpItems), 0)
            End If
        Next
        For i = 1 To BDT.P.n
            VarUnit = GetVarUnit("P", i)
            EXP_Unpack(BDT.P.ExpTag(i), VarUnit, STag, UTag, True)
            If Trim(STag) <> "" Then
                ExpItems += 1
                TagNm(ExpItems) = STag
                RatePos(ExpItems) = i
                MValue(ExpItems) = BDT.P.InV(i)
                RValue(ExpItems) = BDT.P.OutV(i)
                EValue(ExpItems) = BDT.P.AbsErr(i)
                VarTP(ExpItems) = "P"
                Tp(ExpItems) = BDT.P.Tp(i)
                MUnit(ExpItems) = UTag

                MValue(ExpItems) = RecalcFromTaskUnits("P", MUnit(ExpItems), MValue(ExpItems), 0)
                RValue(ExpItems) = RecalcFromTaskUnits("P", MUnit(ExpItems), RValue(ExpItems), 0)
                EValue(ExpItems) = RecalcFromTaskUnits("P", MUnit(ExpItems), EValue(ExpItems), 0)
            End If
        Next
        For i = 1 To BDT.X.n
            VarUnit = GetVarUnit("X", i)
            EXP_Unpack(BDT.X.ExpTag(i), VarUnit, STag, UTag, True)
            If Trim(STag) <> "" Then
                ExpItems += 1
                TagNm(ExpItems) = STag
                RatePos(ExpItems) = i
                MValue(ExpItems) = BDT.X.InV(i)
                RValue(ExpItems) = BDT.X.OutV(i)
                EValue(ExpItems) = BDT.X.AbsErr(i)
                VarTP(ExpItems) = "X"
                Tp(ExpItems) = BDT.X.Tp(i)
                MUnit(ExpItems) = UTag

                MValue(ExpItems) = RecalcFromTaskUnits("X", MUnit(ExpItems), MValue(ExpItems), 0)
                RValue(ExpItems) = RecalcFromTaskUnits("X", MUnit(ExpItems), RValue(ExpItems), 0)
                EValue(ExpItems) = RecalcFromTaskUnits("X", MUnit(ExpItems), EValue(ExpItems), 0)
            End If
        Next
        For i = 1 To BDT.Eps.n
            VarUnit = GetVarUnit("EPS", i)
            EXP_Unpack(BDT.Eps.ExpTag(i), VarUnit, STag, UTag, True)
            If Trim(STag) <> "" Then
                ExpItems += 1
                TagNm(ExpItems) = STag
                RatePos(ExpItems) = i
                MValue(ExpItems) = BDT.Eps.InV(i)
                RValue(ExpItems) = BDT.Eps.OutV(i)
                EValue(ExpItems) = BDT.Eps.AbsErr(i)
                VarTP(ExpItems) = "EPS"
                Tp(ExpItems) = BDT.Eps.Tp(i)
                MUnit(ExpItems) = UTag

                MValue(ExpItems) = RecalcFromTaskUnits("EPS", MUnit(ExpItems), MValue(ExpItems), 0)
                RValue(ExpItems) = RecalcFromTaskUnits("EPS", MUnit(ExpItems), RValue(ExpItems), 0)
                EValue(ExpItems) = RecalcFromTaskUnits("EPS", MUnit(ExpItems), EValue(ExpItems), 0)
            End If
        Next
        For i = 1 To BDT.A.n
            VarUnit = GetVarUnit("V", i)
            EXP_Unpack(BDT.A.ExpTag(i), VarUnit, STag, UTag, True)
            If Trim(STag) <> "" Then
                ExpItems += 1
                TagNm(ExpItems) = STag
                RatePos(ExpItems) = i
                MValue(ExpItems) = BDT.A.InV(i)
                RValue(ExpItems) = BDT.A.OutV(i)
                EValue(ExpItems) = BDT.A.AbsErr(i)
                VarTP(ExpItems) = "V"
                Tp(ExpItems) = BDT.A.Tp(i)
                MUnit(ExpItems) = UTag

                MValue(ExpItems) = RecalcFromTaskUnits("V", MUnit(ExpItems), MValue(ExpItems), 0)
                RValue(ExpItems) = RecalcFromTaskUnits("V", MUnit(ExpItems), RValue(ExpItems), 0)
                EValue(ExpItems) = RecalcFromTaskUnits("V", MUnit(ExpItems), EValue(ExpItems), 0)
            End If
        Next

        Dim iRatePos As Int32
        For i = 1 To BDT.RNode.n
            iRatePos = BDT.RNode.NR(i)
            For j = 1 To iRatePos
                VarUnit = GetRExtentUnit(BDT.U.Flow)
                EXP_Unpack(BDT.RNode.ExpTagRE(i, j), VarUnit, STag, UTag, True)

                If STag <> "" Then
                    ExpItems += 1
                    TagNm(ExpItems) = STag
                    ' rate position contains number of Rx Node!!!
                    RatePos(ExpItems) = BDT.RNode.Node(i)
                    ConcPos(ExpItems) = BDT.RNode.Reac(i, j)
                    ' Reaction extents have no measured value or error, so those two are stored as
                    ' 0 and only the extent itself is exported.
                    MValue(ExpItems) = 0
                    RValue(ExpItems) = BDT.RNode.RExt(i, j)
                    EValue(ExpItems) = 0
                    VarTP(ExpItems) = "RE"
                    Tp(ExpItems) = ValTP.n
                    MUnit(ExpItems) = UTag
                    MValue(ExpItems) = RecalcFromTaskUnits("RE", MUnit(ExpItems), MValue(ExpItems), 0)
                    RValue(ExpItems) = RecalcFromTaskUnits("RE", MUnit(ExpItems), RValue(ExpItems), 0)
                    EValue(ExpItems) = RecalcFromTaskUnits("RE", MUnit(ExpItems), EValue(ExpItems), 0)
                End If
            Next
        Next

        ' Exchangers are scanned twice, so all HTC tags come before all Q tags in the output.
        For i = 1 To BDT.Exch.n
            VarUnit = BDT.U.HTC
            EXP_Unpack(BDT.Exch.ExpTagHTC(i), VarUnit, STag, UTag, True)
            If STag <> "" Then
                ExpItems += 1
                TagNm(ExpItems) = STag
                RatePos(ExpItems) = i
                MValue(ExpItems) = 0.0#
                RValue(ExpItems) = BDT.Exch.HTC(i)
                EValue(ExpItems) = 0
                VarTP(ExpItems) = "HTC"
                Tp(ExpItems) = ValTP.n
                MUnit(ExpItems) = UTag
                MValue(ExpItems) = RecalcFromTaskUnits("HTC", MUnit(ExpItems),
                                                       MValue(ExpItems), 0)
                RValue(ExpItems) = RecalcFromTaskUnits("HTC", MUnit(ExpItems),
                                                       RValue(ExpItems), 0)
                EValue(ExpItems) = RecalcFromTaskUnits("HTC", MUnit(ExpItems),
                                                       EValue(ExpItems), 0)
            End If
        Next
        For i = 1 To BDT.Exch.n
            VarUnit = GetHFlowUnit(BDT.U.Flow, BDT.U.Heat)
            EXP_Unpack(BDT.Exch.ExpTagQ(i), VarUnit, STag, UTag, True)
            If STag <> "" Then
                ExpItems += 1
                TagNm(ExpItems) = STag
                RatePos(ExpItems) = i
                MValue(ExpItems) = 0.0#
                RValue(ExpItems) = BDT.Exch.Q(i)
                EValue(ExpItems) = 0
                VarTP(ExpItems) = "Q"
                Tp(ExpItems) = ValTP.n
                MUnit(ExpItems) = UTag
                MValue(ExpItems) = RecalcFromTaskUnits("Q", MUnit(ExpItems),
                                                       MValue(ExpItems), 0)
                RValue(ExpItems) = RecalcFromTaskUnits("Q", MUnit(ExpItems),
                                                       RValue(ExpItems), 0)
                EValue(ExpItems) = RecalcFromTaskUnits("Q", MUnit(ExpItems),
                                                       EValue(ExpItems), 0)
            End If
        Next

        ' QMIN is considered only when some item was already found or a QMIN tag is set. It takes
        ' RatePos 1, shares the type "Q" with exchanger heat, and its value from GetMinQ is stored
        ' without unit conversion.
        If ExpItems >= 0 Or BDT.ExpQmin <> "" Then
            VarUnit = GetVarUnit("QMIN", 0)
            EXP_Unpack(BDT.ExpQmin, VarUnit, STag, UTag, True)
            If STag <> "" Then
                ExpItems += 1
                TagNm(ExpItems) = STag
                RatePos(ExpItems) = 1
                MValue(ExpItems) = 0.0#
                RValue(ExpItems) = GetMinQ()
                EValue(ExpItems) = 0
                VarTP(ExpItems) = "Q"
                Tp(ExpItems) = ValTP.n
                MUnit(ExpItems) = UTag
            End If
        End If

        ' The arrays were sized for the largest possible count and are now trimmed to the items
        ' actually found.
        If ExpItems >= 0 Then
            ReDim Preserve TagNm(ExpItems), RatePos(ExpItems), ConcPos(ExpItems)
            ReDim Preserve Tp(ExpItems), VarTP(ExpItems), MValue(ExpItems), RValue(ExpItems),
                         EValue(ExpItems), MUnit(ExpItems)
        Else
            ' When nothing is tagged, every array shrinks to a single empty slot and code 13 is
            ' returned.
            ExpItems = 0
            ReDim TagNm(ExpItems), RatePos(ExpItems), ConcPos(ExpItems)
            ReDim Tp(ExpItems), VarTP(ExpItems), MValue(ExpItems), RValue(ExpItems), EValue(ExpItems),
                         MUnit(ExpItems)
            RetrieveETagParams = 13 'Ошибка - нет имён переменных
            Exit Function
        End If


        RetrieveETagParams = 0
        Exit Function
ErrExit:
        ' Any runtime error ends here with its number negated, so a negative result means an
        ' error. The arrays may be left partly filled.
        RetrieveETagParams = -Err.Number
    End Function

    Public Function IsTaskSolved() As Boolean
        IsTaskSolved = SLV.TaskSolved
    End Function

    Public Function GetMinQ() As Double
        ' The minimum Q is QMIN scaled by the critical value. For example, QMIN 12 and ChiKrit 4
        ' give 3, and a zero ChiKrit gives 0 instead of a division.
        If IsNonZero(SLV.ChiKrit) Then
            GetMinQ = SLV.QMIN / SLV.ChiKrit
        Else
            GetMinQ = 0
        End If
    End Function
End Module
End Namespace
