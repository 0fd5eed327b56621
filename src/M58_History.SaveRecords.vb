' Writes the results of a balance calculation into a history database, one value row per quantity
' and time step. SaveHistRec is the entry point: with no history server it hands off to
' SaveHistRecEnBlock, otherwise it walks streams, compositions, temperatures, pressures, X values,
' roughnesses and auxiliary variables, then, for full saves, exchangers, reactions, solver
' statuses and node imbalances. Each per-kind writer reads the import file name, turns output
' values into history form with PrepareResultsForHistory and passes one row to SaveHistRec2, which
' registers the variable if needed and inserts or updates the value. ProvideImbals computes node
' imbalances into an array from a temporary copy of BDT_Anal and restores BDT afterwards.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports Microsoft.VisualBasic.ControlChars
Imports System.Math
Imports Microsoft.VisualBasic.Strings
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Data.OleDb

Namespace Torlafen.Net
Partial Module M58_History

    ''' <summary>
    ''' With ImportsOnly set, only quantities linked to an import file are written, with blank
    ''' result columns, and the routine stops after the variables section; a full save also needs a
    ''' solved balance.
    ''' </summary>
    Public Sub SaveHistRec(ByVal ImportsOnly As Boolean)
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim L As Integer
        Dim m As Integer
        Dim n As Integer
        Dim r As Double
        Dim rv As Integer
        Dim AbsImbal1 As Double
        Dim RelImbal1 As Double
        Dim AbsImbal2 As Double
        Dim RelImbal2 As Double
            Dim DTM2 As Date 'ending datetime
            Dim DTM1 As Date 'beginning datetime
        Dim qut As String
        Dim qut2 As String
        Dim qut3 As String
        Dim win As String
        Dim htcunit As String
        Dim rextentunit As String
        Dim varnm As String
        Dim RecName As String
        Dim ErrMsg As String
        Dim vals() As Object
        Dim Sum2D(-1, -1) As String
        Dim In2d(-1, -1) As String
        Dim Out2D(-1, -1) As String

        ' An empty history server name sends the whole save to SaveHistRecEnBlock and nothing
        ' below runs.
        If SQL.HServer = "" Then
            SaveHistRecEnBlock(ImportsOnly)
            Exit Sub
        End If

        If Not BDT.Solved And Not ImportsOnly Then Exit Sub

        ErrMsg = ""
        Try 'Global
            Dim slvng As Boolean
            Dim QMin As Double
            ' Only the first 16 characters of the end time are parsed; the derived DTM1 is the
            ' timestamp key of every row written by this save.
            DTM2 = GetWinDateTime(Left(BDT.BalTime2, 16), True)
            DTM1 = GetBegDtm(DTM2)
            qut2 = GetHFlowUnit(BDT.U.Flow, BDT.U.Heat)
            ' ErrMsg names the running section so the catch message shows where the failure
            ' happened.
            ErrMsg = "Streams" & vbCrLf

            For i = 1 To BDT.Strm.n
                SaveHistSRec(ImportsOnly, DTM1, i, qut2)
            Next i

            ' Composition rows are written only for streams with EnS equal to 0, since enthalpy
            ' streams carry no concentrations.
            For i = 1 To BDT.Strm.n
                If BDT.EnS(i) = 0 Then
                    For j = 1 To BDT.C.n
                        SaveHistCRec(ImportsOnly, DTM1, i, j)
                    Next j
                End If
            Next i

            ErrMsg = "Variables"
            For i = 1 To BDT.T.n
                SaveHistTRec(ImportsOnly, DTM1, i)
            Next i
            For i = 1 To BDT.P.n
                SaveHistPRec(ImportsOnly, DTM1, i)
            Next i
            For i = 1 To BDT.X.n
                SaveHistXRec(ImportsOnly, DTM1, i)
            Next i
            For i = 1 To BDT.Eps.n
                SaveHistEpsRec(ImportsOnly, DTM1, i)
            Next i
            For i = 1 To BDT.A.n
                SaveHistVRec(ImportsOnly, DTM1, i)
            Next i

            ' An imports-only run ends here, because everything below is solver output.
            If ImportsOnly Then Exit Sub

            ' Above 999 the minimum status is capped and the save counts as solving; a positive
            ' StatusMax reached by QMin also counts. Example: QMin 1003 is stored as 999 with
            ' slvng True; QMin 5 with StatusMax 4 stays 5 with slvng True. While solving,
            ' exchangers and reactions are skipped and imbalance results are left blank.
            QMin = GetMinQ()
            slvng = False
            If QMin > 999 Then '1001 not yet set / 1003 creating partial solutions
                QMin = 999
                slvng = True
            End If
            If SLV.StatusMax > 0 Then If QMin >= SLV.StatusMax Then slvng = True

            ErrMsg = "Exchangers"

            htcunit = GetHtcUnit(BDT.U.Heat, BDT.U.Flow, BDT.U.Leng, BDT.U.Temp)
            For i = 1 To BDT.Exch.n
                ' slvng never changes inside the loop, so this skips the whole exchanger section.
                If slvng Then Exit For
                SaveHistRec2(DTM1, "HTC", i, BDT.Exch.ID(i), 0, "", htcunit, ValTP.n, "", "", BDT.Exch.HTC(i), "")
            Next

            For i = 1 To BDT.Exch.n
                If slvng Then Exit For
                SaveHistRec2(DTM1, "Q", i, BDT.Exch.ID(i), 0, "", qut2, ValTP.n, "", "", BDT.Exch.Q(i), "")
            Next
            ErrMsg = "Reactions"

            rextentunit = GetRExtentUnit(BDT.U.Flow)
            For k = 1 To BDT.RNode.n
                If slvng Then Exit For
                j = BDT.RNode.Node(k)
                m = BDT.RNode.NR(k)
                For n = 1 To m
                    ' A reaction node with InvR equal to 1 leaves the inner loop at its first
                    ' reaction, so none of its extents are written.
                    If BDT.RNode.InvR(k) = 1 Then Exit For
                    i = BDT.RNode.Reac(k, n)
                    ' Extent rows are keyed by node position and use the reaction position as the
                    ' component.
                    SaveHistRec2(DTM1, tabRExtent, j, BDT.Node.ID(j), i, BDT.Reac.ID(i), rextentunit, ValTP.n, "", "", BDT.RNode.RExt(k, n), "")
                Next n
            Next k

            ErrMsg = "Statuses"
            varnm = ""
            Dim Counter As Integer = 0

                rv = GetStatVal(0, 0)
                ' The Counter-th status name pairs with vals(Counter-1), so this order must match
                ' the names GetQminName returns; the first entry is the possibly capped local
                ' QMin.
                vals = {QMin, SLV.ChiKrit, SLV.it, rv, SLV.NY - SLV.HMY, SLV.IterX, SLV.NY - SLV.nSP, BDT.Vari.ID, SLV.QMin, SLV.hmy + SLV.iterx}

                ' The loop stops at the first of three limits: the status count, the 10 entries in
                ' vals, or an empty name. Example: a count of 12 writes 10 rows.
                For Counter = 1 To GetQminCount()
                    If Counter > (1 + UBound(vals)) Then Exit For
                    varnm = GetQminName(Counter, 0)
                    If varnm = "" Then Exit For
                    i = GetVarPos(tabQMin, varnm, "")
                    qut = GetVarUnit(tabQMin, 0)
                    r = vals(Counter - 1)
                    SaveHistRec2(DTM1, tabQMin, i, varnm, 0, "", qut, ValTP.n, "", "", r, "")
                Next Counter
            ErrMsg = "Imbalances"

            For n = 1 To BDT.Node.n
                ' Only nodes with at least one non-enthalpy stream get imbalance rows.
                If FirstNonEnStrm(n, 0) > 0 Then
                    ' The NodeBal call with True fills the input-value column; the call with False
                    ' fills the result column and is skipped while solving.
                    NodeBal(n, True, In2d, Out2D, Sum2D, AbsImbal1, RelImbal1)
                    If Not slvng Then
                        NodeBal(n, False, In2d, Out2D, Sum2D, AbsImbal2, RelImbal2)
                    End If
                    ' Position 1 holds the absolute imbalance in the flow unit; while solving its
                    ' result is an empty string and the position 2 percentage row is not written
                    ' at all.
                    SaveHistRec2(DTM1, tabImbal, n, BDT.Node.ID(n), 1, "", BDT.U.Flow, ValTP.M, "", AbsImbal1, IIf(slvng, "", AbsImbal2), "")
                    If Not slvng Then SaveHistRec2(DTM1, tabImbal, n, BDT.Node.ID(n), 2, "", "%", ValTP.M, "", RelImbal1, RelImbal2, "")
                End If
            Next n
        Catch ex As Exception
            ' An exception stops the remaining sections; rows already written stay in the
            ' database.
            ErrBeep()
                MsgBox(ErrMsg & vbCrLf & ex.Message, vbCritical, "SaveHistRec")
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Looks up the history variable id by type, position and component, and if none exists inserts
    ''' a definition row and reads the id back. It then inserts the value row for DTM1; when the
    ''' insert is refused, the same values are written as an update. With no id or both writes
    ''' failing, a line naming time, type and positions goes to the log file. Runtime errors go to
    ''' ShowErrorVBW and end the call.
    ''' </summary>
    Public Sub SaveHistRec2(ByVal DTM1 As Date, ByVal QTP As String, ByVal QID As Integer, _
            ByVal QNM As String, ByVal CID As Integer, ByVal CNM As String, ByVal QUT As String, ByVal MTp As String, _
            ByVal MTag As String, ByVal MVal As Object, ByVal rval As Object, ByVal AErr As Object)

        On Error GoTo Err_Renamed
        Dim iid As Integer
        Dim SQL, LogMsg As String

        iid = GetHistVarCounter(QTP, QID, CID)
        If iid < 1 Then
            SQL = GetInsertHistSQL(QTP, QID, QNM, CID, CNM)
            If ExecuteDML(HDB.Ole, SQL, False) Then
                iid = GetHistVarCounter(QTP, QID, CID)
            End If
        End If

        If iid > 0 Then
            ' Only the first character of the value type is stored; an empty MTp raises an error
            ' that lands in Err_Renamed.
            MTp = MTp.Substring(0, 1)
            SQL = GetInsertHist2SQL(iid, DTM1, QUT, MTp, MTag, MVal, rval, AErr)
            If ExecuteDML(HDB.Ole, SQL, False) Then
                Exit Sub
            Else
                SQL = GetUpdateHist2SQL(iid, DTM1, QUT, MTp, MTag, MVal, rval, AErr)
                If ExecuteDML(HDB.Ole, SQL, False) Then
                    Exit Sub
                End If
            End If
        End If

        ' Reached only when no id was found or both the insert and the update failed.
        LogMsg = Msg(MsgNum.NoAdd, -1) & ": " & "DTM=" & DTM1 & "," & "QTP=" & QTP & "," & "QID=" & Trim(QID.ToString) & "," & "CID=" & Trim(CID.ToString) & " "
        AppendToFile(RF.LOG, LogMsg)

Exit_:
        Exit Sub
Err_Renamed:
        ShowErrorVBW("SaveHistRec2", "")
        Resume Exit_
    End Sub

    Public Sub EnhanceH2()
    End Sub

    ''' <summary>
    ''' Streams without an import file are skipped in imports-only runs. Enthalpy streams are stored
    ''' with the heat-flow unit, splitter outlets with type "M", and other streams with tabMFlows;
    ''' the flow unit follows each stream's FlowBas.
    ''' </summary>
    Public Sub SaveHistSRec(ByVal ImportsOnly As Boolean, ByVal DTM1 As Date, ByVal i As Integer, ByVal HFUnit As String)
            Dim ifn As String
            Dim flowunit As String
            Dim AbsErr As Object
            Dim ValOut As Object
            ifn = ""
            flowunit = ""
            AbsErr = Nothing
            ValOut = Nothing
            IMP_Unpack(BDT.Strm.ImpRef(i), "", "", ifn, "", "", "", "", False)
            If ImportsOnly And ifn = "" Then Exit Sub
            PrepareResultsForHistory(ImportsOnly, BDT.Strm.OutV(i), BDT.Strm.AbsErr(i), ValOut, AbsErr)
            If BDT.EnS(i) = 1 Then 'Enthalpy stream
                SaveHistRec2(DTM1, tabHFlows, i, BDT.Strm.ID(i), 0, "", HFUnit, BDT.Strm.Tp(i), ifn, BDT.Strm.InV(i), ValOut, AbsErr)
            ElseIf BDT.StS(i) = 1 Then 'An outlet strm of splitter
                ' IDs containing "&PZ" (case-sensitive compare) are not written; the temperature,
                ' pressure and X writers apply the same test.
                If InStr(BDT.Strm.ID(i), "&PZ", vbBinaryCompare) < 1 Then
                    flowunit = GetStreamUnit("M", BDT.FlowBas(i), False)
                    SaveHistRec2(DTM1, "M", i, BDT.Strm.ID(i), 0, "", flowunit, BDT.Strm.Tp(i), ifn, BDT.Strm.InV(i), ValOut, AbsErr)
                Else
                End If
            Else
                flowunit = GetStreamUnit(tabMFlows, BDT.FlowBas(i), False)
                SaveHistRec2(DTM1, tabMFlows, i, BDT.Strm.ID(i), 0, "", flowunit, BDT.Strm.Tp(i), ifn, BDT.Strm.InV(i), ValOut, AbsErr)
            End If
    End Sub

    ''' <summary>
    ''' BDT.MS maps the stream position to its row in the composition arrays, while rows are keyed
    ''' by stream position and component index. Enthalpy streams and "&amp;PZ" splitter outlets
    ''' write nothing.
    ''' </summary>
    Public Sub SaveHistCRec(ByVal ImportsOnly As Boolean, ByVal DTM1 As Date, ByVal StrmPos As Integer, ByVal CompPos As Integer)
        Dim j As Integer
        Dim k As Integer
        Dim VarIFN As String
        Dim VarTP As String
        Dim VarValImp As Double
        Dim AbsErr As Object
        Dim ValOut As Object

        VarIFN = ""
        VarTP = ""
        VarValImp = 0
        AbsErr = Nothing
        ValOut = Nothing

        j = BDT.MS(StrmPos)
        k = CompPos
        IMP_Unpack(BDT.C.ImpRef(j, k), "", "", VarIFN, "", "", "", "", False)
        If ImportsOnly And VarIFN = "" Then Exit Sub
        'BeginDTM not necessary because no import begin of
        If BDT.C.n = 1 Then
            VarTP = ValTP.f
            ' With a single component the stored value is 100 given in "%" and passed through
            ' RecalcC with the current concentration unit, typed as ValTP.f.
            VarValImp = RecalcC("%", BDT.U.Conc, 100)
            ' Passing an error of 0 means the fatal-error test in PrepareResultsForHistory never
            ' blanks this result; only the solver status can.
            PrepareResultsForHistory(ImportsOnly, VarValImp, 0, ValOut, AbsErr)
        Else
            VarTP = BDT.C.Tp(j, k)
            VarValImp = BDT.C.InV(j, k)
            PrepareResultsForHistory(ImportsOnly, BDT.C.OutV(j, k), BDT.C.AbsErr(j, k), ValOut, AbsErr)
        End If

        If BDT.EnS(StrmPos) = 1 Then 'Enthalpy stream
        ElseIf BDT.StS(StrmPos) = 1 Then 'An outlet strm of splitter
            If InStr(BDT.Strm.ID(StrmPos), "&PZ", vbBinaryCompare) < 1 Then
                SaveHistRec2(DTM1, "C", StrmPos, BDT.Strm.ID(StrmPos), k, BDT.C.ID(k), BDT.U.Conc, VarTP, VarIFN, VarValImp, ValOut, AbsErr)
            Else
            End If
        Else
            SaveHistRec2(DTM1, "C", StrmPos, BDT.Strm.ID(StrmPos), k, BDT.C.ID(k), BDT.U.Conc, VarTP, VarIFN, VarValImp, ValOut, AbsErr)
        End If
    End Sub

    ''' <summary>
    ''' Temperature rows use type "T" and the temperature unit; the import check runs only for IDs
    ''' without "&amp;PZ".
    ''' </summary>
    Public Sub SaveHistTRec(ByVal ImportsOnly As Boolean, ByVal DTM1 As Date, ByVal i As Integer)
            Dim VarIFN As String
            Dim ValOut As Object
            Dim AbsErr As Object
            VarIFN = ""
            ValOut = Nothing
            AbsErr = Nothing

            If InStr(BDT.T.ID(i), "&PZ", vbBinaryCompare) < 1 Then
                IMP_Unpack(BDT.T.ImpRef(i), "", "", VarIFN, "", "", "", "", False)
                If ImportsOnly And VarIFN = "" Then Exit Sub
                PrepareResultsForHistory(ImportsOnly, BDT.T.OutV(i), BDT.T.AbsErr(i), ValOut, AbsErr)
                SaveHistRec2(DTM1, "T", i, BDT.T.ID(i), 0, "", BDT.U.Temp, BDT.T.Tp(i), VarIFN, BDT.T.InV(i), ValOut, AbsErr)
            End If
    End Sub

    ''' <summary>
    ''' Same pattern as temperatures, with type "P" and the pressure unit.
    ''' </summary>
    Public Sub SaveHistPRec(ByVal ImportsOnly As Boolean, ByVal DTM1 As Date, ByVal i As Integer)
            Dim VarIFN As String
            Dim ValOut As Object
            Dim AbsErr As Object
            VarIFN = ""
            ValOut = Nothing
            AbsErr = Nothing

            If InStr(BDT.P.ID(i), "&PZ", vbBinaryCompare) < 1 Then
                IMP_Unpack(BDT.P.ImpRef(i), "", "", VarIFN, "", "", "", "", False)
                If ImportsOnly And VarIFN = "" Then Exit Sub
                PrepareResultsForHistory(ImportsOnly, BDT.P.OutV(i), BDT.P.AbsErr(i), ValOut, AbsErr)
                SaveHistRec2(DTM1, "P", i, BDT.P.ID(i), 0, "", BDT.U.Pres, BDT.P.Tp(i), VarIFN, BDT.P.InV(i), ValOut, AbsErr)
            End If
    End Sub

    ''' <summary>
    ''' Same pattern again, with type "X" and the unit held in BDT.U.Wetn.
    ''' </summary>
    Public Sub SaveHistXRec(ByVal ImportsOnly As Boolean, ByVal DTM1 As Date, ByVal i As Integer)
            Dim VarIFN As String
            Dim ValOut As Object
            Dim AbsErr As Object
            VarIFN = ""
            ValOut = Nothing
            AbsErr = Nothing

            If InStr(BDT.X.ID(i), "&PZ", vbBinaryCompare) < 1 Then
                IMP_Unpack(BDT.X.ImpRef(i), "", "", VarIFN, "", "", "", "", False)
                If ImportsOnly And VarIFN = "" Then Exit Sub
                PrepareResultsForHistory(ImportsOnly, BDT.X.OutV(i), BDT.X.AbsErr(i), ValOut, AbsErr)
                SaveHistRec2(DTM1, "X", i, BDT.X.ID(i), 0, "", BDT.U.Wetn, BDT.X.Tp(i), VarIFN, BDT.X.InV(i), ValOut, AbsErr)
            End If
    End Sub

    ''' <summary>
    ''' Roughness rows have no "&amp;PZ" filter and use the length unit.
    ''' </summary>
    Public Sub SaveHistEpsRec(ByVal ImportsOnly As Boolean, ByVal DTM1 As Date, ByVal i As Integer)
            Dim VarIFN As String
            Dim ValOut As Object
            Dim AbsErr As Object
            VarIFN = ""
            ValOut = Nothing
            AbsErr = Nothing

            IMP_Unpack(BDT.Eps.ImpRef(i), "", "", VarIFN, "", "", "", "", False)
            If ImportsOnly And VarIFN = "" Then Exit Sub
            PrepareResultsForHistory(ImportsOnly, BDT.Eps.OutV(i), BDT.Eps.AbsErr(i), ValOut, AbsErr)
            SaveHistRec2(DTM1, tabRougs, i, BDT.Eps.ID(i), 0, "", BDT.U.Leng, BDT.Eps.Tp(i), VarIFN, BDT.Eps.InV(i), ValOut, AbsErr)
    End Sub


    ''' <summary>
    ''' Auxiliary rows carry an empty unit. The input column normally holds InV, but a ValTP.f
    ''' variable that IsAuxPostprocessed reports as postprocessed stores its OutV there instead.
    ''' </summary>
    Public Sub SaveHistVRec(ByVal ImportsOnly As Boolean, ByVal DTM1 As Date, ByVal AuxPos As Integer)
        Dim a As Integer
        Dim VarIFN As String = ""
        Dim VarUnit As String = ""
        Dim AuxVal As Object = Nothing 'can be either string or numeric value
        Dim AuxValOut As Object = Nothing
        Dim AbsErr As Object = Nothing

        a = AuxPos

        IMP_Unpack(BDT.A.ImpRef(a), "", "", VarIFN, "", "", "", "", False)
        If ImportsOnly And VarIFN = "" Then Exit Sub
        'BeginDTM not necessary because no import begin of
        PrepareResultsForHistory(ImportsOnly, BDT.A.OutV(a), BDT.A.AbsErr(a), AuxValOut, AbsErr)

        AuxVal = BDT.A.InV(a)
        If BDT.A.Tp(a) = ValTP.f Then
            If IsAuxPostprocessed(a) Then AuxVal = BDT.A.OutV(a)
        End If

        SaveHistRec2(DTM1, "V", a, BDT.A.ID(a), 0, "", VarUnit, BDT.A.Tp(a), VarIFN, AuxVal, AuxValOut, AbsErr)
    End Sub

    ''' <summary>
    ''' An empty string in RVal or AErr marks a missing result. Imports-only runs, QMin above 999,
    ''' and QMin at or above a positive StatusMax blank both; this repeats the slvng test in
    ''' SaveHistRec and must stay in step with it.
    ''' </summary>
    Public Sub PrepareResultsForHistory(ByVal ImportsOnly As Boolean, ByVal OutV As Double, ByVal AbsErr As Double, ByRef RVal As Object, ByRef AErr As Object)
        If ImportsOnly Then
            RVal = ""
            AErr = ""
        Else
            RVal = OutV
            AErr = AbsErr
            Dim QMin As Double = GetMinQ()
            If QMin > 999 Then
                RVal = "" '1003 creating partial solutions
                AErr = ""
            Else
                If SLV.StatusMax > 0 Then
                    If QMin >= SLV.StatusMax Then
                        RVal = ""
                        AErr = ""
                        Exit Sub
                    End If
                End If
                ' Example: AbsErr -1 gives -1 + 1 = 0, so RVal is blanked while AErr keeps -1.
                If IsEQZero(AbsErr + 1) Then RVal = "" 'Imbalance becomes unknown in case of fatal error
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills ValArr with two rows per node that has non-enthalpy streams: position 1 is the
    ''' absolute imbalance, position 2 the percentage. Column 4 holds the value from input flows and
    ''' column 6 the value from result flows unless blnResExcluded; column 8 is the bracketed unit.
    ''' </summary>
    Public Sub ProvideImbals(ByVal blnResExcluded As Boolean, ByRef ValArr As Object(,))
        Dim a As Integer
        Dim ErrMsg As String = ""
        ' Two rows per node is the most that can be needed; the array is trimmed at the end.
        ReDim ValArr(2 * BDT.Node.n - 1, 10)
        ' Everything below reads BDT, so it is swapped for a copy of BDT_Anal; the Finally block
        ' restores the saved copy even after an error, discarding what SwapVirtValues changed.
        Dim bck As TypeBDT = CloneObj(BDT)
        BDT = CloneObj(BDT_Anal)
        SwapVirtValues()
        a = -1
        Try 'Global
            Dim i As Integer
            Dim j As Integer
            Dim bas1 As Integer
            Dim StckFact As Double
            Dim OutletQm As Double
            Dim InletQm As Double
            Dim InletQw As Double
            Dim OutletQw As Double
            Dim SumF1 As Double 'Shm
            Dim SumF2 As Double 'Shw
            Dim InletStrmFact As Double
            Dim FlowUnit As String

            For n As Integer = 1 To BDT.Node.n
                Dim Inlets(-1) As String
                Dim Outlets(-1) As String
                Dim NodeName As String = BDT.Node.ID(n)
                If FirstNonEnStrm(n, 0) < 1 Then
                    'nop
                Else
                    FindInlets(n, Inlets, Nothing)
                    FindOutlets(n, Outlets, Nothing)
                    StckFact = GetStockFact(BDT.BalTime1)
                    InletQm = 0
                    InletQw = 0
                    ' Inlets skip enthalpy and "&PZ" streams; each flow is divided by its stream
                    ' factor, with InV summed into the Qm totals and OutV into the Qw totals.
                    For i = 0 To Inlets.GetUpperBound(0)
                        j = GetVectorIdx(1, Inlets(i), BDT.Strm.ID)
                        If BDT.EnS(j) <> 0 Then 'nop
                        ElseIf InStr(BDT.Strm.ID(j), "&PZ", vbBinaryCompare) Then
                        Else 'Stream
                            InletStrmFact = GetStreamFact(tabMFlows, j, "")
                            InletQm += BDT.Strm.InV(j) / InletStrmFact
                            InletQw += BDT.Strm.OutV(j) / InletStrmFact
                            bas1 = BDT.FlowBas(j)
                        End If
                    Next i
                    OutletQm = 0
                    OutletQw = 0
                    For i = 0 To Outlets.GetUpperBound(0)
                        j = GetVectorIdx(1, Outlets(i), BDT.Strm.ID)
                        If BDT.EnS(j) <> 0 Then 'nop
                        Else 'Stream
                            InletStrmFact = GetStreamFact(tabMFlows, j, "")
                            OutletQm += BDT.Strm.InV(j) / InletStrmFact
                            OutletQw += BDT.Strm.OutV(j) / InletStrmFact
                            bas1 = BDT.FlowBas(j)
                            ' A splitter outlet with a positive StckFact has its matching "&PZ"
                            ' stream subtracted from the outlet totals.
                            If BDT.StS(j) = 0 Then
                            ElseIf IsGTZero(StckFact) Then
                                'Splitter outlet which is Not iterable/controlled --> vector has to be corrected
                                j = GetVectorIdx(1, Outlets(i) & "&PZ", BDT.Strm.ID)
                                InletStrmFact = GetStreamFact(tabMFlows, j, "")
                                OutletQm -= BDT.Strm.InV(j) / InletStrmFact 'j is OutQ of Splitter Q=fact.Q/tot.Factor
                                OutletQw -= BDT.Strm.OutV(j) / InletStrmFact
                            End If
                        End If
                    Next i

                    SumF1 = InletQm - OutletQm
                    SumF2 = InletQw - OutletQw
                    Dim ImbPM As Object = Nothing
                    Dim ImbPW As Object = Nothing
                    ' The percentage compares the difference with the mean of inlet and outlet
                    ' flow. Example: inlet 110 and outlet 90 give 200*20/200 = 20. Both
                    ' percentages stay Nothing when the Qm sum is zero, even if the Qw sum is not.
                    If IsNonZero(InletQm + OutletQm) Then
                        ImbPM = (200 * SumF1 / (InletQm + OutletQm))
                        ImbPW = (200 * SumF2 / (InletQw + OutletQw))
                    End If
                    FlowUnit = BDT.U.Flow
                    ' The sign flip makes the absolute value outlet minus inlet, scaled by
                    ' StckFact. Example: inlet 110, outlet 90, StckFact 2 gives -10.
                    SumF1 = -SumF1 / StckFact
                    SumF2 = -SumF2 / StckFact

                    a += 1
                    ValArr(a, 0) = tabImbal
                    ValArr(a, 1) = BDT.Node.ID(n)
                    ValArr(a, 2) = 1
                    ValArr(a, 3) = ValTP.M
                    ValArr(a, 4) = SumF1
                    ValArr(a, 5) = Nothing
                    ValArr(a, 6) = Nothing
                    ValArr(a, 7) = Nothing
                    ValArr(a, 8) = "[" & FlowUnit & "]"
                    ValArr(a, 9) = ""
                    ValArr(a, 10) = ""
                    If Not blnResExcluded Then ValArr(a, 6) = SumF2

                    a += 1
                    ValArr(a, 0) = tabImbal
                    ValArr(a, 1) = BDT.Node.ID(n)
                    ValArr(a, 2) = 2
                    ValArr(a, 3) = ValTP.M
                    ValArr(a, 4) = ImbPM
                    ValArr(a, 5) = Nothing
                    ValArr(a, 6) = Nothing
                    ValArr(a, 7) = Nothing
                    ValArr(a, 8) = "[%]"
                    ValArr(a, 9) = ""
                    ValArr(a, 10) = ""
                    If Not blnResExcluded Then ValArr(a, 6) = ImbPW
                End If
            Next n


            ' Trims to the used rows; with no qualifying node one row of empty values remains.
            If a > -1 Then
                RedimPreserveObj2(ValArr, a, ValArr.GetUpperBound(1))
            Else
                ReDim ValArr(0, ValArr.GetUpperBound(1))
            End If
        Catch ex As Exception
            ErrBeep()
            ' ErrMsg is never set here, so only the exception text is shown.
            MsgBox(ErrMsg & vbCrLf & ex.Message, vbCritical, "ProvideImbals")
        Finally
            BDT = CloneObj(bck)
        End Try

    End Sub


End Module
End Namespace
