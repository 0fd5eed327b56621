' Creates opening-stock ("&PZ") streams for every stream flagged with StS = 1 and fills in their
' mass values, component concentrations and temperature, pressure, wetness and auxiliary values,
' and lists which variables are tied to a post-processing UDE entry. StreamsAdded appends the new
' streams after the existing ones and calls DefOpeningStock, DefOpeningConc, DefOpeningStream and
' DefOpeningHNode for each one. In Mode 0 or 1 it gathers tag, unit and value triples in matching
' order; in Mode 2 it reads the values back from vntMVal in that same order. Values that cannot be
' found are collected as rows in Grid2D, which drives an automatic import, and then
' EnterOpeningStocks. If EnterOpeningStocks fails, BDT is restored from a snapshot taken before
' any stream was appended.
Namespace Torlafen.Net
Partial Module M33_Tests

    ''' <summary>
    ''' Checks each variable family in a fixed order (S, T, P, X, EPS, V) and appends every entry
    ''' whose Prep*.UDE equals ii. The four ByRef arrays are parallel and record the family code,
    ''' the ID, the 1-based position within that family and Tp. Example: if stream 4 and temperature
    ''' 2 match, index 0 is ("S", ID 4, 4, Tp 4) and index 1 is ("T", ID 2, 2, Tp 2).
    ''' </summary>
    Function FindPostUDF(ii As Integer,
                     ByRef VarType() As String, ByRef VarID() As String, ByRef VarPos() As Integer, ByRef ValueTP() As String) As Boolean
        ' The arrays are reset before the Used check, so no contents from a previous call survive
        ' even when the result is False; with no match they keep one empty slot at index 0.
        ReDim VarType(0 To 0)
        ReDim VarID(0 To 0)
        ReDim VarPos(0 To 0)
        ReDim ValueTP(0 To 0)

        Dim nn As Integer
        ' ntst is the last filled index, so starting at -1 puts the first match at 0.
        Dim ntst As Integer = -1

        ' Only a UDE entry whose Used flag is 3 is collected; any other value returns False.
        If BDT.UDE.Used(ii) <> 3 Then Return False '=========>>>

        nn = BDT.Strm.n
        For i = 1 To nn
            If BDT.PrepS(i).UDE = ii Then
                ntst += 1
                ' All four arrays grow together by one element per match, so k matches leave each
                ' array bounded 0 To k-1.
                ReDim Preserve VarType(0 To ntst)
                ReDim Preserve VarID(0 To ntst)
                ReDim Preserve VarPos(0 To ntst)
                ReDim Preserve ValueTP(0 To ntst)
                VarType(ntst) = "S"
                VarID(ntst) = BDT.Strm.ID(i)
                VarPos(ntst) = i
                ValueTP(ntst) = BDT.Strm.Tp(i)
            End If
        Next i

        nn = BDT.T.n
        For i = 1 To nn
            If BDT.PrepT(i).UDE = ii Then
                ntst += 1
                ReDim Preserve VarType(0 To ntst)
                ReDim Preserve VarID(0 To ntst)
                ReDim Preserve VarPos(0 To ntst)
                ReDim Preserve ValueTP(0 To ntst)
                VarType(ntst) = "T"
                VarID(ntst) = BDT.T.ID(i)
                VarPos(ntst) = i
                ValueTP(ntst) = BDT.T.Tp(i)
            End If
        Next i

        nn = BDT.P.n
        For i = 1 To nn
            If BDT.PrepP(i).UDE = ii Then
                ntst += 1
                ReDim Preserve VarType(0 To ntst)
                ReDim Preserve VarID(0 To ntst)
                ReDim Preserve VarPos(0 To ntst)
                ReDim Preserve ValueTP(0 To ntst)
                VarType(ntst) = "P"
                VarID(ntst) = BDT.P.ID(i)
                VarPos(ntst) = i
                ValueTP(ntst) = BDT.P.Tp(i)
            End If
        Next i

        nn = BDT.X.n
        For i = 1 To nn
            If BDT.PrepX(i).UDE = ii Then
                ntst += 1
                ReDim Preserve VarType(0 To ntst)
                ReDim Preserve VarID(0 To ntst)
                ReDim Preserve VarPos(0 To ntst)
                ReDim Preserve ValueTP(0 To ntst)
                VarType(ntst) = "X"
                VarID(ntst) = BDT.X.ID(i)
                VarPos(ntst) = i
                ValueTP(ntst) = BDT.X.Tp(i)
            End If
        Next i

        nn = BDT.Eps.n
        For i = 1 To nn
            If BDT.PrepEps(i).UDE = ii Then
                ntst += 1
                ReDim Preserve VarType(0 To ntst)
                ReDim Preserve VarID(0 To ntst)
                ReDim Preserve VarPos(0 To ntst)
                ReDim Preserve ValueTP(0 To ntst)
                VarType(ntst) = "EPS"
                VarID(ntst) = BDT.Eps.ID(i)
                VarPos(ntst) = i
                ValueTP(ntst) = BDT.Eps.Tp(i)
            End If
        Next i

        ' The auxiliary family is read from BDT.A and PrepAux but tagged with the code "V".
        nn = BDT.A.n
        For i = 1 To nn
            If BDT.PrepAux(i).UDE = ii Then
                ntst += 1
                ReDim Preserve VarType(0 To ntst)
                ReDim Preserve VarID(0 To ntst)
                ReDim Preserve VarPos(0 To ntst)
                ReDim Preserve ValueTP(0 To ntst)
                VarType(ntst) = "V"
                VarID(ntst) = BDT.A.ID(i)
                VarPos(ntst) = i
                ValueTP(ntst) = BDT.A.Tp(i)
            End If
        Next i

        ' True when at least one entry in any family matched.
        Return (ntst > -1)

    End Function        'FindPostUDF

    ''' <summary>
    ''' Applies the same test as FindPostUDF to one auxiliary entry: it must be linked to a UDE
    ''' index above zero whose Used flag is 3.
    ''' </summary>
    Public Function IsAuxPostprocessed(AuxPos As Integer) As Boolean
        Dim Res As Boolean = False
        Dim ck As Integer = 0

        ck = BDT.PrepAux(AuxPos).UDE
        ' A link of zero or less gives False without indexing UDE.Used.
        If ck > 0 Then Res = (BDT.UDE.Used(ck) = 3)

        Return Res

    End Function        'IsAuxPostprocessed

    ''' <summary>
    ''' Returns True unless EnterOpeningStocks is reached and fails. The order in which kg advances
    ''' must be the same in every mode, because Mode 2 matches values to variables purely by
    ''' position in vntMVal.
    ''' </summary>
    Function StreamsAdded(Mode As Integer, ByRef vntTagNm() As String, ByRef vntMUnit() As String, ByRef vntMVal() As String) As Boolean
        Dim jc, Ke, ip, jj, jx As Integer
        Dim kg As Integer
        Dim jt, ju As Boolean
        Dim LastTSK, istm, vntIV As String
        Dim vntTr As String = "", vntPr As String = ""
        Dim vntWt As String = "", vntAV As String = ""
        Dim vntTagNm2 As String
        Dim ValCurr As Double
        Dim Res, ToBeCalc As Boolean
        Dim BDTT As TypeBDT = Nothing
        Dim BDTT0 As TypeBDT = Nothing
        Dim Grid As String(,) = {}
        Dim StrLst() As String = {}

        ' In Mode 2 the three arrays are inputs and must keep their contents.
        If Mode < 2 Then
            ReDim vntTagNm(0 To 0)
            ReDim vntMUnit(0 To 0)
            ReDim vntMVal(0 To 0)
        End If
        ' Grid2D is cleared on each call; the DefOpening routines append a row for every value
        ' they could not resolve, and Grid2D(0, 0) being non-empty later signals that at least one
        ' row exists.
        ReDim Grid2D(0 To 0, 0 To 8)

        If BDT.nStS = 0 Then Return True   '=========>> 
        ' Snapshot of the data before any stream is appended, restored if EnterOpeningStocks
        ' fails.
        BDTT0 = CloneObj(BDT)

        ' After the count grows, the loop bound BDT.Strm.n - BDT.nStS is the original count, and
        ' ip numbers the new slots after it. Example: 10 streams with 3 flagged gives n = 13; jc
        ' runs 1 to 10 and the new streams take 11, 12 and 13.
        BDT.Strm.n += BDT.nStS
        UpdateArrays()

        ToBeCalc = False
        ip = BDTT0.Strm.n
        kg = -1
        For jc = 1 To BDT.Strm.n - BDT.nStS
            If BDT.StS(jc) = 1 Then
                ip += 1
                kg += 1
                ' ju becomes ValNeeded, meaning the value is looked up instead of copied from the
                ' source stream; it holds only in Mode 0 with the source node's BaN equal to 1.
                ju = (BDT.Node.BaN(BDT.SN1(jc)) = 1 And Mode = 0)
                If Mode < 2 Then
                    DefOpeningStock(Mode, jc, ip, ju, Nothing, ToBeCalc)
                    ' By this point DefOpeningStock has already given the new stream its "&PZ" ID.
                    vntIV = VarTP.M & "&" & BDT.Strm.ID(ip)
                    ReDim Preserve vntTagNm(0 To kg)
                    ReDim Preserve vntMUnit(0 To kg)
                    ReDim Preserve vntMVal(0 To kg)
                    vntTagNm(kg) = vntIV
                    vntMUnit(kg) = GetStreamUnit("M", BDT.FlowBas(ip), False)
                    vntMVal(kg) = BDT.Strm.InV(ip).ToString
                Else
                    DefOpeningStock(2, jc, ip, ju, vntMVal(kg), ToBeCalc)
                End If

                ' Concentrations are handled only when there is more than one component; ju here
                ' additionally requires SLV.BilSlo = 1.
                If BDT.C.n > 1 Then
                    For Ke = 1 To BDT.C.n
                        kg += 1
                        ju = (BDT.Node.BaN(BDT.SN1(jc)) = 1 And SLV.BilSlo = 1 And Mode = 0)
                        If Mode < 2 Then
                            DefOpeningConc(Mode, jc, ip, Ke, ju, Nothing, ToBeCalc)
                            ' The stream part of the tag sits between angle brackets, for example
                            ' VarTP.C & "&A<S1&PZ>" for component A on stream S1; the import step
                            ' below takes the text between < and > to find the stream.
                            vntIV = VarTP.C & "&" & BDT.C.ID(Ke) & "<" & BDT.Strm.ID(jc) & "&PZ>"
                            ReDim Preserve vntTagNm(0 To kg)
                            ReDim Preserve vntMUnit(0 To kg)
                            ReDim Preserve vntMVal(0 To kg)
                            vntTagNm(kg) = vntIV
                            vntMUnit(kg) = BDT.U.Conc
                            vntMVal(kg) = BDT.C.InV(ip, Ke).ToString
                        Else
                            DefOpeningConc(2, jc, ip, Ke, ju, vntMVal(kg), ToBeCalc)
                        End If
                    Next Ke
                    ' The new stream initially shares its source's MS entry; it is now pointed at
                    ' itself, with the balance basis, so it owns its concentration set.
                    BDT.MS(ip) = ip
                    BDT.ConcBas(BDT.MS(ip)) = BDT.BalBas
                End If

                ' Pass 1 sets the new stream's own values; pass 2 sets node-side values, which
                ' additionally require SLV.BilTep = 1. Each call returns in vntTr, vntPr, vntWt
                ' and (for streams) vntAV the IDs it created.
                For jx = 1 To 2
                    If jx = 1 Then
                        ju = (BDT.Node.BaN(BDT.SN1(jc)) = 1 And Mode = 0)
                    Else
                        ju = (BDT.Node.BaN(BDT.SN1(jc)) = 1 And SLV.BilTep = 1 And Mode = 0)
                    End If

                    If Mode < 2 Then
                        If jx = 1 Then
                            DefOpeningStream(Mode, ip, ju, Nothing, 0, ToBeCalc, vntTr, vntPr, vntWt, vntAV)
                        Else
                            DefOpeningHNode(Mode, jc, BDT.SN1(jc), ju, Nothing, 0, ToBeCalc, vntTr, vntPr, vntWt)
                        End If
                        ' Each returned ID adds one entry whose value is read from the last
                        ' element of its family, for example BDT.T.InV(BDT.T.n).
                        If vntTr <> "" Then
                            kg += 1
                            vntIV = VarTP.T & "&" & vntTr
                            ReDim Preserve vntTagNm(0 To kg)
                            ReDim Preserve vntMUnit(0 To kg)
                            ReDim Preserve vntMVal(0 To kg)
                            vntTagNm(kg) = vntIV
                            vntMUnit(kg) = BDT.U.Temp
                            vntMVal(kg) = BDT.T.InV(BDT.T.n).ToString
                        End If
                        If vntPr <> "" Then
                            kg += 1
                            vntIV = VarTP.P & "&" & vntPr
                            ReDim Preserve vntTagNm(0 To kg)
                            ReDim Preserve vntMUnit(0 To kg)
                            ReDim Preserve vntMVal(0 To kg)
                            vntTagNm(kg) = vntIV
                            vntMUnit(kg) = BDT.U.Pres
                            vntMVal(kg) = BDT.P.InV(BDT.P.n).ToString
                        End If
                        If vntWt <> "" Then
                            kg += 1
                            vntIV = VarTP.X & "&" & vntWt
                            ReDim Preserve vntTagNm(0 To kg)
                            ReDim Preserve vntMUnit(0 To kg)
                            ReDim Preserve vntMVal(0 To kg)
                            vntTagNm(kg) = vntIV
                            vntMUnit(kg) = BDT.U.Wetn
                            vntMVal(kg) = BDT.X.InV(BDT.X.n).ToString
                        End If
                        If vntAV <> "" Then
                            kg += 1
                            vntIV = VarTP.V & "&" & vntAV
                            ReDim Preserve vntTagNm(0 To kg)
                            ReDim Preserve vntMUnit(0 To kg)
                            ReDim Preserve vntMVal(0 To kg)
                            vntTagNm(kg) = vntIV
                            vntMUnit(kg) = BDT.U.Wetn
                            vntMVal(kg) = BDT.A.InV(BDT.A.n).ToString
                        End If

                    Else
                        If jx = 1 Then
                            DefOpeningStream(2, ip, ju, vntMVal, kg, ToBeCalc, "", "", "", "")
                        Else
                            DefOpeningHNode(2, jc, BDT.SN1(jc), ju, vntMVal, kg, ToBeCalc, "", "", "")
                        End If
                    End If
                Next jx
            End If
        Next jc

        ' Runs only when at least one missing value was recorded.
        If Mode < 2 Then
            If CStr(Grid2D(0, 0) & "").Trim <> "" Then            '=========>>>

                ' The grid and tag list are copied as working versions, and found values are
                ' written into the clone BDTT, because the import and preprocessing run against
                ' BDT.
                CopyMatr(Grid2D, Grid)
                CopyVect(vntTagNm, StrLst)
                BDTT = CloneObj(BDT)
                ' Auto mode and AutoTime2 are saved and forced to the balance time for the import,
                ' then restored below whichever branch ran.
                jt = TSK.AutoMode
                LastTSK = TSK.AutoTime2
                TSK.AutoMode = True
                TSK.AutoTime2 = BDT.BalTime1
                If IsImportOK(Nothing, 0, 0, False, "", True, False) Then
                    If RunPreprocess() Then
                        ' Grid columns used: 0 the tag, 6 the variable type, 7 the position, 8 the
                        ' component index; 2 and 4 receive the message text and the value found.
                        For jc = 0 To UBound(Grid, 1)
                            vntTagNm2 = Grid(jc, 6)
                            ip = Val(Grid(jc, 7))
                            Ke = Val(Grid(jc, 8))

                            ' A concentration row is matched by its full tag, and its stream is
                            ' resolved as a VarTP.MF position. Other rows match their tag with
                            ' "&PZ" appended.
                            If vntTagNm2 = VarTP.C Then
                                kg = GetVectorIdx(0, vntTagNm2 & "&" & Grid(jc, 0), StrLst)
                                istm = GetSubstring(Grid(jc, 0), "<", ">", 0, 0)
                                jj = GetVarPos(VarTP.MF, istm, "")
                            Else
                                kg = GetVectorIdx(0, vntTagNm2 & "&" & Grid(jc, 0) & "&PZ", StrLst)
                                jj = GetVarPos(vntTagNm2, Grid(jc, 0), "")
                            End If

                            If kg > -1 And jj > 0 Then
                                ValCurr = GetVarInpValue(vntTagNm2, jj, Ke)
                                ' Only a non-missing value updates vntMVal, the grid and BDTT;
                                ' types "M", "S" and "MF" all write stream InV.
                                If Not IsValMissing(ValCurr) Then
                                    vntMVal(kg) = ValCurr.ToString
                                    Grid(jc, 2) = Msg(1801, -1) & "  [" & vntMUnit(kg) & "]"
                                    Grid(jc, 4) = Trim(Str(ValCurr))
                                    Select Case vntTagNm2
                                        Case "M", "S", "MF"
                                            BDTT.Strm.InV(ip) = ValCurr
                                        Case "C"
                                            BDTT.C.InV(ip, Ke) = ValCurr
                                        Case "T"
                                            BDTT.T.InV(ip) = ValCurr
                                        Case "P"
                                            BDTT.P.InV(ip) = ValCurr
                                        Case "X"
                                            BDTT.X.InV(ip) = ValCurr
                                        Case "V"
                                            BDTT.A.InV(ip) = ValCurr
                                    End Select
                                End If
                            End If
                        Next jc
                    End If
                End If

                ' BDT takes the filled copy, and the updated grid is written back to Grid2D.
                BDT = CloneObj(BDTT)
                BDTT = CloneObj(BDT_Init)
                CopyMatr(Grid, Grid2D)
                TSK.AutoMode = jt
                TSK.AutoTime2 = LastTSK

            End If
        End If

        ' The stock-stream count and stream incidences are recomputed now that the new streams
        ' exist.
        BDT.nStS = StockStreamsCount(False)
        IncidStreams()
        StreamsAdded = True

        ' ToBeCalc is set when a lookup flagged a value. These exits leave the result True and
        ' skip EnterOpeningStocks: an empty grid, DLL mode, or auto mode with no stock streams or
        ' with an AutoTime2 different from G_AutoTime2.
        If ToBeCalc Then
            If Grid2D(0, 0) = "" Then Exit Function     '=========>>>
            If TSK.DLLMode Then Exit Function     '=========>>>
            If TSK.AutoMode Then
                If BDT.nStS = 0 Then Exit Function     '=========>>>
                If G_AutoTime2 <> TSK.AutoTime2 Then Exit Function     '=========>>>
            End If

            EnterOpeningStocks(Res)
            ' On success a log line carrying the user ID is written and the form is refreshed; on
            ' failure BDT reverts to the pre-append snapshot and the function returns False.
            If Res Then
                AppendToFile(RF.LOG, "", Msg(402, -1) & " " & USR.ID, " ")
                If G_CurForm IsNot Nothing Then G_CurForm.Refresh()
            Else
                BDT = CloneObj(BDTT0)
            End If
            BDTT0 = CloneObj(BDT_Init)
            StreamsAdded = Res
        End If
        '===========================
    End Function        'StreamsAdded

    ''' <summary>
    ''' Builds the new stream at StrmPosPZ from source StrmPos. It copies the parameters, reverses
    ''' the node ends, clears the tags and makes the stream type ValTP.f with zero errors and OutV
    ''' 0. InV comes from vntVal in Mode 2, from GetOpeningValue when ValNeeded, and otherwise from
    ''' the source's InV.
    ''' </summary>
    Sub DefOpeningStock(ByVal Mode As Integer,
                        ByVal StrmPos As Integer, ByVal StrmPosPZ As Integer, ByVal ValNeeded As Boolean,
                        ByVal vntVal As String, ByRef ToConfirm As Boolean)
        Dim App As Integer
        Dim App2 As Integer
        Dim Imp2 As Boolean
        Dim MissVar As String = ""
        Dim Val1 As Double

        BDT.MS(StrmPosPZ) = StrmPosPZ
        ' Overrides the previous line, so the new stream shares the source's MS entry until
        ' StreamsAdded repoints it.
        BDT.MS(StrmPosPZ) = BDT.MS(StrmPos)
        TakeStrmParams(StrmPos, StrmPosPZ)

        App = StrmPos : App2 = StrmPosPZ
        BDT.Strm.ID(App2) = BDT.Strm.ID(App)
        BDT.Strm.ExpTag(App2) = "" : BDT.Strm.OrigSet(App2) = "" : BDT.Strm.Comm(App2) = ""
        ' The new stream runs from the source's SN2 to its SN1 and keeps its SDir.
        BDT.SN1(App2) = BDT.SN2(App) : BDT.SN2(App2) = BDT.SN1(App) : GUI.SDir(App2) = GUI.SDir(App)
        If Mode = 2 Then
            ' An empty or missing string is replaced before the implicit conversion to Double,
            ' which would otherwise throw on "".
            If IsNothing(vntVal) OrElse Trim(vntVal & "") = "" Then vntVal = (8.0E+29).ToString
            Val1 = vntVal
        ElseIf ValNeeded Then
            ' Imp2 returned True marks the value for confirmation and adds a Grid2D row below.
            Val1 = GetOpeningValue("M", App, 0, BDT.BalTime1, MissVar, BDT.Strm.Tp(App2), BDT.Strm.MErr(App2), Imp2, BDT.FlowBas(App2))
            If Imp2 Then ToConfirm = True
        Else
            Val1 = BDT.Strm.InV(App)
            Imp2 = False
        End If
        BDT.Strm.Tp(App2) = ValTP.f : BDT.Strm.MErr(App2) = 0 : BDT.Strm.AbsErr(App2) = 0
        BDT.Strm.InV(App2) = Val1 : BDT.Strm.OutV(App2) = 0
        If Imp2 Then
            AppendMissValue("M", App2, 0, Grid2D)
            ' The new last row receives the MissVar text in column 2.
            Grid2D(UBound(Grid2D, 1), 2) = MissVar
        End If
        ' The ID is finalised with the "&PZ" suffix; this is the ID StreamsAdded puts into the
        ' mass tag.
        BDT.Strm.ID(App2) = BDT.Strm.ID(App) & "&PZ"
        BDT.Strm.ImpRef(App2) = BDT.Strm.ImpRef(App)
    End Sub         'DefOpeningStock

    ''' <summary>
    ''' Mirrors DefOpeningStock for component CompPos on the new stream. Unlike it, OutV is set
    ''' equal to the value, and the type and error from the lookup are not stored.
    ''' </summary>
    Sub DefOpeningConc(ByVal Mode As Integer,
                       ByVal StrmPos As Integer, ByVal StrmPosPZ As Integer, ByVal CompPos As Integer, ByVal ValNeeded As Boolean,
                       ByVal vntVal As Object, ByRef ToConfirm As Boolean)
        Dim App As Integer
        Dim App2 As Integer
        Dim App4 As Integer
        Dim Imp2 As Boolean
        Dim MissVar As String = ""
        Dim Val1 As Double
        Dim CTp As String
        Dim CErr As Double

        TakeStrmCParams(StrmPos, StrmPosPZ, CompPos)

        ' Source values are read through the source's MS row, while all writes go directly to row
        ' StrmPosPZ.
        App = BDT.MS(StrmPos) : App2 = BDT.MS(StrmPosPZ) : App4 = CompPos
        BDT.C.Comm(StrmPosPZ, App4) = ""
        BDT.C.ExpTag(StrmPosPZ, App4) = "" : BDT.C.OrigSet(StrmPosPZ, App4) = ""
        If Mode = 2 Then
            ' Same empty-input guard as DefOpeningStock, applied to an Object argument.
            If IsNothing(vntVal) OrElse Trim(vntVal.ToString & "") = "" Then vntVal = 8.0E+29
            Val1 = vntVal
        ElseIf ValNeeded Then
            Val1 = GetOpeningValue("C", StrmPos, App4, BDT.BalTime1, MissVar, CTp, CErr, Imp2, 0)
            If Imp2 Then ToConfirm = True
        Else
            Val1 = BDT.C.InV(App, App4)
            Imp2 = False
        End If
        BDT.C.Tp(StrmPosPZ, App4) = ValTP.f : BDT.C.MErr(StrmPosPZ, App4) = 0 : BDT.C.AbsErr(StrmPosPZ, App4) = 0
        BDT.C.InV(StrmPosPZ, App4) = Val1 : BDT.C.OutV(StrmPosPZ, App4) = 0 + Val1
        If Imp2 Then
            AppendMissValue("C", StrmPosPZ, App4, Grid2D)
            Grid2D(UBound(Grid2D, 1), 2) = MissVar
        End If
        ' ImpRef comes from the source's MS row for this component.
        BDT.C.ImpRef(StrmPosPZ, App4) = BDT.C.ImpRef(App, App4)
    End Sub         'DefOpeningConc

End Module
End Namespace
