' Loads component parameters from the FCH database and checks element balances at nodes.
' ReadAllCompParams runs three queries on FCH.Dbs: names to counters and types, counters to heats,
' and counters to molecular weights. It fills parallel arrays indexed like the name array,
' overrides some values with custom or table lookups, and copies each found component into the
' FCH_Arr text matrix. AnalyzeDtbName drives that load into the BDT.C arrays and FCH.Comp, reads
' mixture members, and sorts components into OK, wrong and empty index lists. CheckElemImbalance
' and CheckEBalance both return 1-based message and error-flag arrays, share ELM, and temporarily
' switch PAR.VarTP.
Namespace Torlafen.Net
Partial Module M40_FCH

#Region "Ctable"

    ''' <summary>
    ''' Fills Counters, Types, MWs and FHeats in parallel with DtbID and records each found
    ''' component in FCH_Arr. Index 0 is used only when DtbID(0) is non-empty; otherwise the arrays
    ''' start at 1. Example: DtbID = {"", "Water", "CO2"} gives i0 = 1 and imax = 2, and all four
    ''' arrays are resized to 0..2 with element 0 left at 0. A database error is swallowed after
    ''' ErrBeep, and the later override and FCH_Arr steps still run on whatever was filled.
    ''' </summary>
    Public Sub ReadAllCompParams(
                ByVal DtbID() As String,
                ByRef Counters() As Integer,
                ByRef Types() As Integer,
                ByRef MWs() As Double,
                ByRef FHeats() As Double,
                ByRef FCH_Arr(,) As String)

        Dim t1 As Date = Now
        If IsFchOpen() = False Then ErrBeep() : Exit Sub
        Dim i0 As Integer = 1
        If String.IsNullOrEmpty(DtbID(0)) = False Then i0 = 0
        Dim imax As Integer = DtbID.GetUpperBound(0)
        ' ReDim clears the ByRef arrays, so values from an earlier call are never kept. A name
        ' missing from the database keeps counter 0 and type 0.
        ReDim Counters(imax)           '11.2.2003
        ReDim Types(imax)
        ReDim FHeats(imax)
        ReDim MWs(imax)
        ' Nothing is queried when the joined names are empty, but the arrays have already been
        ' resized and zeroed.
        Dim txID As String = JoinStrings(i0, "", DtbID) : If txID = "" Then Exit Sub
        ' Builds a quoted SQL list with each single quote doubled, so that Water and CO2 become
        ' 'Water','CO2'.
        txID = "'" & JoinStrings(i0, "','", Array.ConvertAll(Of String, String)(DtbID, Function(s) Replace(s, "'", "''") & "")) & "'"
        With FCH.Dbs
            Dim vaSQL As String
            Dim strErr As String = ""
            Try
                ' The connection is opened only if needed and is closed after all steps, including
                ' after a swallowed error.
                If .State <> ConnectionState.Open Then .Open()
                vaSQL = GetAllCompCountersSQL(txID)
                Dim cmd As New OleDb.OleDbCommand(vaSQL, FCH.Dbs)
                t1 = Now
                Using da As New OleDb.OleDbDataAdapter()
                    da.SelectCommand = cmd
                    Using ds As New DataSet()
                        da.Fill(ds)
                        da.Dispose()
                        If IsNothing(ds.Tables(0)) = False Then
                            For i As Integer = i0 To imax
                                ' Result column 0 is the counter and column 2 is the type. A name
                                ' with no row keeps 0 in both.
                                Dim dr As DataRow = NajdiRadekTabulky(ds.Tables(0), "name", DtbID(i), "")
                                If dr IsNot Nothing Then
                                    Counters(i) = dr.ItemArray(0)
                                    Types(i) = dr.ItemArray(2)
                                End If
                            Next i
                        End If
                    End Using
                End Using
                ' The counters gathered above, including zeros for unmatched names, key both the
                ' heat query and the weight query.
                Dim txCounters As String = JoinStrings(i0, ",", Counters)
                vaSQL = GetAllCompFHeatsSQL(txCounters)
                Dim cmd2 As New OleDb.OleDbCommand(vaSQL, FCH.Dbs)
                Using da2 As New OleDb.OleDbDataAdapter()
                    da2.SelectCommand = cmd2
                    Using ds2 As New DataSet()
                        da2.Fill(ds2)
                        da2.Dispose()
                        If IsNothing(ds2.Tables(0)) = False Then
                            For i As Integer = i0 To imax
                                ' Column 1 of the matching heat row is scaled by 1000. With no
                                ' matching row, the fixed value 8.0E+29 is stored, and that value
                                ' is later passed to IsValMissing.
                                Dim dr2 As DataRow = NajdiRadekTabulky(ds2.Tables(0), "CCOUNT", Counters(i).ToString, "")
                                If dr2 IsNot Nothing Then
                                    FHeats(i) = CDbl(dr2.ItemArray(1)) * 1000
                                Else
                                    FHeats(i) = 8.0E+29
                                End If
                            Next i
                        End If
                    End Using
                End Using
                vaSQL = GetAllCompMWsSQL(txCounters)
                Dim cmd3 As New OleDb.OleDbCommand(vaSQL, FCH.Dbs)
                Using da3 As New OleDb.OleDbDataAdapter()
                    da3.SelectCommand = cmd3
                    Using ds3 As New DataSet()
                        da3.Fill(ds3)
                        da3.Dispose()
                        If IsNothing(ds3.Tables(0)) = False Then
                            For i As Integer = i0 To imax
                                ' A counter without a weight row gets MW 0.
                                Dim dr3 As DataRow = NajdiRadekTabulky(ds3.Tables(0), "CCOUNT", Counters(i).ToString, "")
                                If dr3 IsNot Nothing Then
                                    MWs(i) = dr3.ItemArray(1) 'MolekulovaHmotnostSlozky
                                Else
                                    MWs(i) = 0
                                End If
                            Next i
                        End If
                    End Using
                End Using

            Catch ex As Exception
                strErr = ex.Message
                ErrBeep()
            End Try
            ' This loop runs outside the Try, so type 2 components get their weight from
            ' GetTableMW even when a query failed, replacing the database value.
            For i As Integer = i0 To imax
                If Types(i) = 2 Then
                    MWs(i) = GetTableMW(DtbID(i), Types(i), Counters(i).ToString)
                End If
            Next i

            For i As Integer = i0 To imax
                ' The Steam entry takes the heat of Water via LookForCompFHeat. A nonzero type
                ' below then overrides it again.
                If DtbID(i) = "Steam" Then FHeats(i) = LookForCompFHeat("Water", 0) '2006.04.14 - hack to initialize Steam
                ' Any nonzero type, including -1 and 2, replaces the heat with GetCustomFHeat.
                ' PAR.VarTP is switched to "HNODE" only while BDT.Solved is False, and it is
                ' restored right after the call.
                If Types(i) Then
                    Dim iSS As String = PAR.VarTP
                    If BDT.Solved = False Then PAR.VarTP = "HNODE"
                    FHeats(i) = GetCustomFHeat(DtbID(i), Counters(i))
                    PAR.VarTP = iSS
                End If
                ' A missing heat clears the shared BDT.C.FHeatOK flag; it is never set back to
                ' True here.
                If IsValMissing(FHeats(i)) Then BDT.C.FHeatOK = False '10.12.2004
                ' Unmatched entries and empty names are not written to FCH_Arr.
                If Counters(i) = 0 Then Continue For
                If DtbID(i) = "" Then Continue For             '25.8.2006
                ' Looks up the row by the lowercased name in column 1. A result of 0 means not
                ' found, so a new row is appended at UBound + 1 with the column count kept; row 0
                ' is therefore never written here.
                Dim Index As Integer = GetMatrixRowIdx(1, DtbID(i).ToLower, FCH_Arr, 1)   '28.5.2005
                If Index = 0 Then
                    Index = UBound(FCH_Arr) + 1
                    RedimPreserveStr2(FCH_Arr, Index, UBound(FCH_Arr, 2))
                End If
                ' The columns are 0 counter, 1 name, 2 type, 3 weight and 4 heat. Str writes
                ' numbers with a period and a leading space for non-negative values, which Trim
                ' removes, so 18.015 becomes "18.015".
                FCH_Arr(Index, 0) = Trim(Str(Counters(i))) '4.12.2002
                FCH_Arr(Index, 1) = DtbID(i)               'JmenoKomponenty
                FCH_Arr(Index, 2) = Trim(Str(Types(i)))
                FCH_Arr(Index, 3) = Trim(Str(MWs(i)))
                FCH_Arr(Index, 4) = Trim(Str(FHeats(i)))
            Next i
            .Close()
        End With
    End Sub

    ''' <summary>
    ''' Same contract and steps as ReadAllCompParams, except that rows are found with
    ''' DataTable.Select filter expressions instead of NajdiRadekTabulky.
    ''' </summary>
    Public Sub ReadAllCompParamsOrig(
                ByVal DtbID() As String,
                ByRef Counters() As Integer,
                ByRef Types() As Integer,
                ByRef MWs() As Double,
                ByRef FHeats() As Double,
                ByRef FCH_Arr(,) As String)

        If IsFchOpen() = False Then ErrBeep() : Exit Sub
        Dim i0 As Integer = 1
        If String.IsNullOrEmpty(DtbID(0)) = False Then i0 = 0
        Dim imax As Integer = DtbID.GetUpperBound(0)
        ReDim Counters(imax)           '11.2.2003
        ReDim Types(imax)
        ReDim FHeats(imax)
        ReDim MWs(imax)
        Dim txID As String = JoinStrings(i0, "", DtbID) : If txID = "" Then Exit Sub
        txID = "'" & JoinStrings(i0, "','", Array.ConvertAll(Of String, String)(DtbID, Function(s) Replace(s, "'", "''") & "")) & "'"
        With FCH.Dbs
            Dim vaSQL As String
            Dim strErr As String = ""
            Dim str As String, sr() As DataRow, Nr As Integer
            Try
                If .State <> ConnectionState.Open Then .Open()
                vaSQL = GetAllCompCountersSQL(txID)
                Dim cmd As New OleDb.OleDbCommand(vaSQL, FCH.Dbs)
                Using da As New OleDb.OleDbDataAdapter()
                    da.SelectCommand = cmd
                    Using ds As New DataSet()
                        da.Fill(ds)
                        da.Dispose()
                        If IsNothing(ds.Tables(0)) = False Then
                            For i As Integer = i0 To imax
                                ' The filter doubles single quotes the same way as the SQL list,
                                ' so names containing quotes still match. When several rows match,
                                ' the first selected row wins.
                                str = "NAME='" & Replace(DtbID(i), "'", "''") & "'"
                                sr = ds.Tables(0).Select(str)
                                Nr = sr.Length
                                If Nr > 0 Then
                                    Counters(i) = sr(0).ItemArray(0)
                                    Types(i) = sr(0).ItemArray(2)
                                End If
                            Next i
                        End If
                    End Using
                End Using
                Dim txCounters As String = JoinStrings(i0, ",", Counters)
                vaSQL = GetAllCompFHeatsSQL(txCounters)
                Dim cmd2 As New OleDb.OleDbCommand(vaSQL, FCH.Dbs)
                Using da2 As New OleDb.OleDbDataAdapter()
                    da2.SelectCommand = cmd2
                    Using ds2 As New DataSet()
                        da2.Fill(ds2)
                        da2.Dispose()
                        If IsNothing(ds2.Tables(0)) = False Then
                            For i As Integer = i0 To imax
                                str = "CCOUNT=" & CStr(Counters(i)) : If str = "" Then Continue For
                                sr = ds2.Tables(0).Select(str)
                                Nr = sr.Length
                                If Nr > 0 Then
                                    ' Heat scaling and the fallback value of 8.0E+29 follow the
                                    ' same rules as in ReadAllCompParams.
                                    FHeats(i) = CDbl(sr(0).ItemArray(1)) * 1000
                                Else
                                    FHeats(i) = 8.0E+29
                                End If
                            Next i
                        End If
                    End Using
                End Using
                vaSQL = GetAllCompMWsSQL(txCounters)
                Dim cmd3 As New OleDb.OleDbCommand(vaSQL, FCH.Dbs)
                Using da3 As New OleDb.OleDbDataAdapter()
                    da3.SelectCommand = cmd3
                    Using ds3 As New DataSet()
                        da3.Fill(ds3)
                        da3.Dispose()
                        If IsNothing(ds3.Tables(0)) = False Then
                            For i As Integer = i0 To imax
                                str = "CCOUNT=" & CStr(Counters(i)) : If str = "" Then Continue For
                                sr = ds3.Tables(0).Select(str)
                                Nr = sr.Length
                                If Nr > 0 Then
                                    MWs(i) = sr(0).ItemArray(1) 'MolekulovaHmotnostSlozky
                                Else
                                    MWs(i) = 0
                                End If
                            Next i
                        End If
                    End Using
                End Using

            Catch ex As Exception
                strErr = ex.Message
                ErrBeep()
            End Try
            For i As Integer = i0 To imax
                If Types(i) = 2 Then
                    MWs(i) = GetTableMW(DtbID(i), Types(i), Counters(i).ToString)
                End If
            Next i

            ' The override and FCH_Arr copy steps are the same as in ReadAllCompParams, including
            ' restoring PAR.VarTP around GetCustomFHeat.
            For i As Integer = i0 To imax
                If DtbID(i) = "Steam" Then FHeats(i) = LookForCompFHeat("Water", 0) '2006.04.14 - hack to initialize Steam
                If Types(i) Then
                    Dim iSS As String = PAR.VarTP
                    If BDT.Solved = False Then PAR.VarTP = "HNODE"
                    FHeats(i) = GetCustomFHeat(DtbID(i), Counters(i))
                    PAR.VarTP = iSS
                End If
                If IsValMissing(FHeats(i)) Then BDT.C.FHeatOK = False '10.12.2004
                If Counters(i) = 0 Then Continue For
                If DtbID(i) = "" Then Continue For             '25.8.2006
                Dim Index As Integer = GetMatrixRowIdx(1, DtbID(i).ToLower, FCH_Arr, 1)   '28.5.2005
                If Index = 0 Then
                    Index = UBound(FCH_Arr) + 1
                    RedimPreserveStr2(FCH_Arr, Index, UBound(FCH_Arr, 2))
                End If
                FCH_Arr(Index, 0) = Trim(Str(Counters(i))) '4.12.2002
                FCH_Arr(Index, 1) = DtbID(i)               'JmenoKomponenty
                FCH_Arr(Index, 2) = Trim(Str(Types(i)))
                FCH_Arr(Index, 3) = Trim(Str(MWs(i)))
                FCH_Arr(Index, 4) = Trim(Str(FHeats(i)))
            Next i
            .Close()
        End With
    End Sub

#End Region  'Recon
#Region "Ctables"

    ''' <summary>
    ''' For each component 1..BDT.C.n whose database type is -1, 1 or 2, replaces FCH_MixC(i) with
    ''' the member table from ReadMixComps. Other types leave their entry as it was, so FCH_MixC
    ''' must already span 1..n.
    ''' </summary>
    Public Sub ReadAllCompAndComp2(ByRef FCH_MixC()(,) As String)
        Dim DtbTp As Integer, DtbID As String
        For i As Integer = 1 To BDT.C.n
            DtbTp = BDT.C.DtbTp(i) : DtbID = BDT.C.DtbID(i)
            Select Case DtbTp
                Case 0 : Continue For
                Case -1 '2004/08/30
                Case 1 '2004/10/10
                Case 2 'gases mixture '2004/05/22
                Case Else : Continue For
            End Select
            ' A fresh empty array on each pass keeps one component's member table from being
            ' shared with the next.
            Dim array2D(-1, -1) As String
            ReadMixComps(BDT.C.DtbID(i), BDT.C.DtbTp(i), array2D) 'Komponenty ze smesi
            FCH_MixC(i) = array2D
        Next i
    End Sub

#End Region  'Recon

#Region "Controlling"  'Recon!

    ''' <summary>
    ''' Loads parameters, then sorts component indices 1..n into three 1-based lists; element 0 of
    ''' each list stays 0. Example: components Water (found), "" and Foo (not in the database) give
    ''' intOK = {0,1}, intEmpty = {0,2} and intWrong = {0,3}.
    ''' </summary>
    Public Sub AnalyzeDtbName(ByRef intOK() As Integer, ByRef intWrong() As Integer, ByRef intEmpty() As Integer)
        ReDim intOK(0)
        ReDim intWrong(0)
        ReDim intEmpty(0)
        Dim iPos As Integer, iID As String, iOK As Integer = 0, iWrong As Integer = 0, iEmpty As Integer = 0
        With FCH
            ' When FCH.Comp holds only row 0, every component is read; otherwise
            ' ReadMissCompParams is called with the same arguments. ReadAllCompParams resizes its
            ' ByRef arrays, so BDT.C.DtbPos and the others are rebuilt there.
            If .Comp.GetUpperBound(0) = 0 Then
                ReadAllCompParams(BDT.C.DtbID, BDT.C.DtbPos,
                                BDT.C.DtbTp, BDT.C.MW, BDT.C.FHeat, .Comp)
            Else
                ReadMissCompParams(BDT.C.DtbID, BDT.C.DtbPos,
                                BDT.C.DtbTp, BDT.C.MW, BDT.C.FHeat, .Comp)
            End If
            ReadAllCompAndComp2(.vaMixC)   'analyza slozek smesi
        End With
        For i As Integer = 1 To BDT.C.n
            iPos = BDT.C.DtbPos(i)
            iID = BDT.C.DtbID(i)
            ' An empty name is counted before the position test, so it never lands in the wrong
            ' list. A zero position means the name got no database counter.
            If iID = "" Then
                iEmpty += 1
                ReDim Preserve intEmpty(iEmpty)
                intEmpty(iEmpty) = i
            ElseIf iPos = 0 Then
                iWrong += 1
                ReDim Preserve intWrong(iWrong)
                intWrong(iWrong) = i
            Else
                iOK += 1
                ReDim Preserve intOK(iOK)
                intOK(iOK) = i
            End If
        Next i
    End Sub

#End Region

#Region "Element Balance Check"  'Recon!

    ''' <summary>
    ''' For each node marked for balance checking, compares per-element input and output totals from
    ''' NodeEBal and reports elements present on only one side. Results are 1-based, and element 0
    ''' of both arrays is unused. The method exits with empty results when there is one component,
    ''' no nodes, or an empty node list.
    ''' </summary>
    Public Sub CheckElemImbalance(ByRef strMissingE() As String, ByRef blnErrorE() As Boolean)
        ReDim blnErrorE(0), strMissingE(0)
        If BDT.C.n = 1 Then Exit Sub
        If BDT.Node.n = 0 Then Exit Sub
        Dim vaN(-1, -1) As String : Univ_Array("N", vaN)
        If vaN(0, 0) = "" Then Exit Sub '2003/10/31
        ' ELM.n is reset below, so a later CheckEBalance, which calls ProvideELM only while ELM.n
        ' is 0, reloads the element data.
        ProvideELM(0)
        Dim eimax As Integer = UBound(ELM.ID), ieb As Integer = 0, intErrorPos As Integer, intReacPos As Integer
        Dim blnNodeHasReac As Boolean, blnNodeHasReac2 As Boolean
        Dim imax As Integer = UBound(vaN), iELM As Integer, iNod As Integer, v1 As Double, v2 As Double, dif As Double, sTP As String = PAR.VarTP
        ELM.n = 0
        For i As Integer = 0 To imax
            Dim NdID As String = vaN(i, 0) : iNod = GetVarPos("N", NdID, "")
            If BDT.Node.BaN(iNod) <> 1 Then Continue For 'Ck.Bilance '28.12.2004
            Dim InStrms(,) As String, OutStrms(,) As String, RestStrms(,) As String, BalIn() As Double, BalOut() As Double
            ' NodeEBal runs with PAR.VarTP forced to "HNODE", and the caller's value is put back
            ' at once.
            PAR.VarTP = "HNODE"
            NodeEBal(iNod, InStrms, OutStrms, RestStrms, BalIn, BalOut, True)
            PAR.VarTP = sTP
            v1 = BalIn(0) : v2 = BalOut(0)
            ' Index 0 of the balances holds overall totals; a node is checked only if both sides
            ' are nonzero.
            If IsNonZero(v1) And IsNonZero(v2) Then Else Continue For '21.12.2004
            For iELM = 1 To eimax
                Dim Elm2Name As String = ELM.ID(iELM)
                v1 = BalIn(iELM) : v2 = BalOut(iELM) : dif = v1 - v2
                Dim Elm2Err As String = "", ConcUnits As String = ""
                Dim NonZeroDry As Boolean = False
                ' Worked case: H in = 5 and out = 0 gives Elm2Err "<Msg 2220>: 5; <Msg 2221>: ",
                ' and the message later ends with " 0". When both sides are zero, the element is
                ' skipped.
                If IsNonZero(v1) And IsNonZero(v2) Then
                Else
                    If IsEQZero(v1) And IsEQZero(v2) Then Continue For
                    If IsEQZero(v1) Then
                        Elm2Err = Msg(2221, -1) & ": " & Str(CSng(v2)) & "; "
                        Elm2Err &= Msg(2220, -1) & ": "
                        ' For H and O, the streams on the zero side are scanned by DryConcPresent.
                        ' If one uses basis 10 or 11, its units text replaces the error or Info
                        ' suffix.
                        If Elm2Name = "H" Or Elm2Name = "O" Then DryConcPresent(iNod, InStrms, NonZeroDry, ConcUnits)
                    Else
                        Elm2Err = Msg(2220, -1) & ": " & Str(CSng(v1)) & "; "
                        Elm2Err &= Msg(2221, -1) & ": "
                        If Elm2Name = "H" Or Elm2Name = "O" Then DryConcPresent(iNod, OutStrms, NonZeroDry, ConcUnits)
                    End If
                End If '"Matching Input Streams with Masic Concentration on dry basis, just in case "
                If Elm2Err <> "" Then
                    ieb += 1
                    ReDim Preserve strMissingE(ieb), blnErrorE(ieb)
                    blnNodeHasReac = IsReacNode(iNod, intReacPos)
                    blnNodeHasReac2 = IsReacNode2(iNod, intErrorPos)
                    Dim message As String = Msg(50, -1) & " """ & NdID & """; "
                    ' A node found by either reaction test gets the Msg 2022 label instead of Msg
                    ' 50.
                    If intReacPos > 0 Or intErrorPos > 0 Then message = Msg(2022, -1) & " """ & NdID & """; "
                    message &= Msg(1859, -1) & " """ & Elm2Name & """; "
                    message &= Elm2Err & " 0"
                    Dim error2 As Boolean = False
                    ' Only a positive position from IsReacNode2 marks the entry as an error. A
                    ' dry-basis note takes precedence and leaves the flag False.
                    If NonZeroDry Then
                        message &= " ... " & ConcUnits
                    ElseIf intErrorPos > 0 Then
                        message &= " ... " & Msg(2003, -1) & " !!"
                        error2 = True
                    Else
                        message &= " ... Info" '2015/09/27
                    End If
                    strMissingE(ieb) = message : blnErrorE(ieb) = error2
                End If
            Next iELM
        Next i
    End Sub

#End Region  'Recon

#Region "Element Balance Check-Streams"  'Recon!

    ''' <summary>
    ''' For each balanced node, reports elements whose inlet and outlet sums differ in sign. The
    ''' sums come from which components each stream carries, not from NodeEBal totals.
    ''' </summary>
    Public Sub CheckEBalance(ByRef strMissingE() As String, ByRef blnErrorE() As Boolean)
        ReDim blnErrorE(0), strMissingE(0)
        If BDT.C.n = 1 Then Exit Sub
        If BDT.Node.n = 0 Then Exit Sub
        If BDT.Strm.n = 0 Then Exit Sub
        Dim vaN(-1, -1) As String : Univ_Array("N", vaN)
        If vaN(0, 0) = "" Then Exit Sub '2003/10/31
        Dim eriX As Integer
        ' ProvideELM is called only when no element data is loaded, and a nonzero error code ends
        ' the check with empty results.
        If ELM.n = 0 Then ProvideELM(eriX) : If eriX Then Exit Sub
        Dim vaIN(-1) As Double
        Dim eimax As Integer = UBound(ELM.ID)
        ' The matrix has one row per stream and one column per element; row 0 and column 0 stay
        ' unused.
        Dim MtxOut(BDT.Strm.n, eimax) As Double
        For i As Integer = 1 To BDT.Strm.n
            ' Only streams with EnS 0 and a nonzero flow input contribute. A stream whose wetting
            ' reports CError keeps a zero row.
            If BDT.EnS(i) = 0 Then
                Dim sFlow As Double = GetVarInpValue("S", i, 0)
                If IsNonZero(sFlow) Then
                    Dim DryStream As Boolean, H2OPos As Integer, xMoleSC As Double, CError As Boolean
                    DissolveMixtures(i, True, vaIN)
                    WettingStream(i, True, True, H2OPos, xMoleSC, CError, vaIN)
                    If CError Then Continue For
                    Dim intBasPos As Integer = BDT.ConcBas(BDT.MS(i))
                    DryStream = (intBasPos >= 10)
                    For icomp As Integer = 1 To BDT.C.n
                        Dim dValue As Double = vaIN(icomp)
                        If IsNonZero(dValue) Then
                            For ie As Integer = 1 To eimax
                                ' ELM.Atom values are added once per present component, whatever
                                ' its amount, so quantities do not affect the sums.
                                MtxOut(i, ie) += ELM.Atom(icomp, ie)
                            Next ie
                        End If
                    Next
                End If
            End If
        Next i
        Dim InSt1(-1) As String
        Dim OutSt1(-1) As String
        Dim imax As Integer = UBound(vaN), iP As Integer, ieb As Integer = 0, NdID As String
        For i As Integer = 0 To imax
            Dim NoOrigInput As Boolean = True
            Dim NoOrigOutput As Boolean = True
            NdID = vaN(i, 0) : iP = GetVarPos("N", NdID, "")
            If BDT.Node.BaN(iP) <> 1 Then Continue For 'Ck.Bilance '28.12.2004
            Dim Inl(eimax) As Double, Outl(eimax) As Double 'TMPmatice
            FindInlets(iP, InSt1, Nothing)
            Dim MaxInl As Integer = UBound(InSt1), Pos As Integer, Nd As Integer, intErrorPos As Integer
            For ii As Integer = 0 To UBound(InSt1) 'jednotlive inlet streams
                Pos = GetItemPosition(1, InSt1(ii), BDT.Strm.ID)
                For ie As Integer = 1 To eimax
                    Inl(ie) += MtxOut(Pos, ie)
                Next ie
                ' Streams with the HF symbol add to the sums but do not set the direction flags.
                If GetStrmSymbol(Pos) = VarTP.HF Then Continue For '28.12.2004
                ' On an inlet, positive InV marks a real input and negative InV a real output. For
                ' outlets below, the signs are read the other way round.
                If IsGTZero(BDT.Strm.InV(Pos)) Then NoOrigInput = False : Continue For
                If IsLTZero(BDT.Strm.InV(Pos)) Then NoOrigOutput = False : Continue For
            Next
            FindOutlets(iP, OutSt1, Nothing)
            Dim MaxOutl As Integer = UBound(OutSt1)
            For ii As Integer = 0 To UBound(OutSt1) 'jednotlive outlet stream
                Pos = GetItemPosition(1, OutSt1(ii), BDT.Strm.ID)
                For ie As Integer = 1 To eimax
                    Outl(ie) += MtxOut(Pos, ie)
                Next ie
                If GetStrmSymbol(Pos) = VarTP.HF Then Continue For '28.12.2004
                If IsGTZero(BDT.Strm.InV(Pos)) Then NoOrigOutput = False : Continue For
                If IsLTZero(BDT.Strm.InV(Pos)) Then NoOrigInput = False : Continue For
            Next
            For ie As Integer = 1 To eimax
                ' Unless the node has both a real input and a real output, it produces no
                ' messages.
                If NoOrigInput = True Or NoOrigOutput = True Then Exit For
                ' Equal signs, including both sides zero, pass. On a mismatch, the side whose sum
                ' is zero is labelled with its value.
                If Math.Sign(Inl(ie)) = Math.Sign(Outl(ie)) Then Continue For
                Dim Elm2Err As String
                If Math.Sign(Inl(ie)) = 0 Then Elm2Err = Msg(2220, -1) & ": " & Str(CSng(Inl(ie))) & "; "
                If Math.Sign(Outl(ie)) = 0 Then Elm2Err = Msg(2221, -1) & ": " & Str(CSng(Outl(ie))) & "; "
                ieb += 1
                ReDim Preserve strMissingE(ieb), blnErrorE(ieb)
                ' Labelling and the error/Info rule match CheckElemImbalance, without the
                ' dry-basis note.
                Dim blnNodeHasReac As Boolean = IsReacNode(iP, Nd), blnNodeHasReac2 As Boolean = IsReacNode2(iP, intErrorPos)
                Dim message As String = Msg(50, -1) & " """ & NdID & """; "
                If Nd > 0 Or intErrorPos > 0 Then message = Msg(2022, -1) & " """ & NdID & """; "
                message &= Msg(1859, -1) & " """ & ELM.ID(ie) & """; "
                message &= Elm2Err
                Dim error2 As Boolean = False
                If intErrorPos > 0 Then
                    message &= " ... " & Msg(2003, -1) & " !!"
                    error2 = True
                Else
                    message &= " ... Info" '2015/09/27
                End If
                strMissingE(ieb) = message : blnErrorE(ieb) = error2
            Next ie
        Next
    End Sub

#End Region

#Region "Dry-basis Concentration"  'Recon!

    ''' <summary>
    ''' Scans the streams listed in column 0 of Strm2D and stops at the first whose concentration
    ''' basis is 10 or 11. CUnits then gets that basis's description; otherwise the outputs stay
    ''' False and "".
    ''' </summary>
    Public Sub DryConcPresent(ByVal NodePos As Integer, ByVal Strm2D(,) As String, ByRef DryStreams As Boolean, ByRef CUnits As String)
        DryStreams = False : CUnits = ""
        Dim intUnitsPos As Integer, strStrmID As String, intStrmPos As Integer
        Dim imax As Integer = UBound(Strm2D)
        For i As Integer = 0 To imax
            strStrmID = Strm2D(i, 0)
            intStrmPos = GetVarPos("S", strStrmID, "")
            intUnitsPos = BDT.ConcBas(BDT.MS(intStrmPos))
            If intUnitsPos = 10 Then DryStreams = True : Exit For
            If intUnitsPos = 11 Then DryStreams = True : Exit For
        Next                                                                '11.12.2002
        If DryStreams Then CUnits = GetConcUnitsDesc(intUnitsPos)
    End Sub

#End Region  'Recon

End Module
End Namespace
