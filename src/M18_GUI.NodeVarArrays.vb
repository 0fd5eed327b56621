' Builds column-by-row string grids for nodes and exchangers out of the shared BDT model, and
' keeps the per-stream pointer sets of heat nodes consistent. The node and exchanger grid
' functions both order their entities by ID through SortVector and put a blank row before each
' entity's block. GetExportSet turns the GetExportTags grid into a DataView of string columns, and
' IsFilterSet then filters that view to collect first-column IDs and restores it afterwards. The
' Take, Copy and Swap procedures read, write or exchange the four HNode.Func entries of a stream's
' slot in a heat node. ChangeStreamPos passes stream positions on to the UDE bodies and groups.
Option Strict Off
Option Explicit On

Imports System.Math
Imports System.Runtime.InteropServices
Imports System.IO
Imports Microsoft.Data.Sqlite
Imports System.Environment

Namespace Torlafen.Net
Partial Module M18_GUI

    ''' <summary>
    ''' Result is indexed (column, row): for each node in ID order there is one empty row, then one
    ''' row per stream in that node's InS list. Columns up to 57 are written, so intColCount must be
    ''' at least 58.
    ''' </summary>
    Function GetNodeVarArray(ByVal intColCount As Integer) As String(,)
        Dim vntArr As String(,)

        Dim ir As Integer
        Dim ip As Integer
        Dim ic As Integer
        Dim ix As Integer
        Dim iTotRows As Integer

        Dim vntOrd() As Integer = {}
        Dim data As String(,) = {}
        Dim CError As Boolean
        Dim c As Integer
        Dim E As Double
        Dim Q As Double
        Dim Dens As Double
        Dim dMW As Double
        Dim Tave As Double
        Dim Pave As Double
        Dim un As String

        ' Starting at -1 makes iTotRows the last zero-based stream row once the sum is done; with
        ' no nodes, or nodes without streams, it stays -1.
        iTotRows = -1
        For ir = 1 To BDT.Node.n : iTotRows += BDT.Node.nInS(ir) : Next ir
        If iTotRows < 0 Then
            ' Empty case: a single row whose cells are all Nothing.
            vntArr = New String(intColCount - 1, 0) {}
            Return vntArr
        End If

        'ordina per ID di Nodo
        SortVector(1, BDT.Node.ID, vntOrd)

        'crea array modelli
        FillModelArray(data)

        ' Upper bound iTotRows + n gives one row per stream plus one per node. Example: two nodes
        ' with 3 and 2 streams give iTotRows 4 and bound 6, so seven rows: empty row 0, rows 1–3,
        ' empty row 4, rows 5–6.
        vntArr = New String(intColCount - 1, iTotRows + BDT.Node.n) {}
        iTotRows = -1
        For ir = 1 To BDT.Node.n
            ' Advancing here, before the stream loop, leaves the node's separator row empty.
            iTotRows += 1
            ' vntOrd is read as the node position for the ir-th block, so blocks follow the order
            ' SortVector leaves in it.
            ip = vntOrd(ir)
            For ic = 1 To BDT.Node.nInS(ip)
                ' InS entries are signed; the absolute value is the stream position, and the sign
                ' decides column 9 below.
                ix = Abs(BDT.Node.InS(ip, ic))
                iTotRows += 1
                vntArr(0, iTotRows) = ChrW(39) & BDT.Node.ID(ip)
                vntArr(1, iTotRows) = BDT.Node.Desc(ip)
                If BDT.Node.BaN(ip) = 1 Then vntArr(2, iTotRows) = Msg(1686, -1) _
                Else vntArr(2, iTotRows) = Msg(1687, -1)
                If BDT.Node.HyN(ip) = 1 Then vntArr(3, iTotRows) = Msg(1686, -1) _
                Else vntArr(3, iTotRows) = Msg(1687, -1)
                ' IsHeatNode also sets c, which selects the HNode.Func row read for columns 26–57.
                If IsHeatNode(ip, c) Then vntArr(4, iTotRows) = Msg(1686, -1) _
                Else vntArr(4, iTotRows) = Msg(1687, -1)
                If IsReacNode(ip, 0) Then vntArr(5, iTotRows) = Msg(1686, -1) _
                Else vntArr(5, iTotRows) = Msg(1687, -1)
                If BDT.StS(ix) = 1 Then vntArr(6, iTotRows) = Msg(1686, -1) _
                Else vntArr(6, iTotRows) = Msg(1687, -1)
                vntArr(7, iTotRows) = ChrW(39) & BDT.Strm.ID(ix)
                vntArr(8, iTotRows) = BDT.Strm.Desc(ix)
                If BDT.Node.InS(ip, ic) > 0 Then vntArr(9, iTotRows) = Msg(443, -1) _
                Else vntArr(9, iTotRows) = Msg(444, -1)

                ' 1673 only when all three flags are zero; otherwise the first flag equal to 1,
                ' tested in the order EnS, HyS, StS, wins, so EnS = HyS = 1 gives 1675. Other flag
                ' values leave the cell empty.
                If BDT.EnS(ix) = 0 And BDT.HyS(ix) = 0 And BDT.StS(ix) = 0 Then
                    vntArr(10, iTotRows) = Msg(1673, -1)
                ElseIf BDT.EnS(ix) = 1 Then
                    vntArr(10, iTotRows) = Msg(1675, -1)
                ElseIf BDT.HyS(ix) = 1 Then
                    vntArr(10, iTotRows) = Msg(1674, -1)
                ElseIf BDT.StS(ix) = 1 Then
                    vntArr(10, iTotRows) = Msg(1809, -1)
                End If

                vntArr(11, iTotRows) = BDT.Strm.Tp(ix)
                vntArr(12, iTotRows) = BDT.Strm.InV(ix).ToString
                ' Output and absolute-error columns are filled only once BDT.Solved is set and
                ' stay Nothing before that.
                If BDT.Solved Then vntArr(13, iTotRows) = BDT.Strm.OutV(ix).ToString
                vntArr(14, iTotRows) = GetErrStr(BDT.Strm.Tp(ix), BDT.Strm.MErr(ix))
                ' An error string ending in "%" gets the same leading apostrophe as the ID
                ' columns.
                If Right(vntArr(14, iTotRows), 1) = "%" Then vntArr(14, iTotRows) = ChrW(39) & vntArr(14, iTotRows)
                If BDT.Solved Then vntArr(15, iTotRows) = BDT.Strm.AbsErr(ix).ToString
                vntArr(16, iTotRows) = GetVarUnit("S", ix)
                vntArr(17, iTotRows) = BDT.Strm.ImpRef(ix)
                vntArr(18, iTotRows) = BDT.Strm.ExpTag(ix)
                ' Var 1–5 gives 1686, above 5 gives 1687, and zero or negative leaves the cell
                ' empty.
                If BDT.SModel(ix).Var >= 1 And BDT.SModel(ix).Var <= 5 Then vntArr(19, iTotRows) = Msg(1686, -1) _
                Else If BDT.SModel(ix).Var > 5 Then vntArr(19, iTotRows) = Msg(1687, -1)

                'diametro
                Dim D As Double = GetDiamVal(ix)
                ' Column 20 is set only for a positive diameter, and columns 21–25 hang on it;
                ' Trim of an unset cell gives "", so the block is skipped.
                If IsGTZero(D) Then vntArr(20, iTotRows) = D.ToString
                'nell'incertezza sul calcolo/soluzione del diametro, posso avere errore in funzione di un D non corretto
                If Trim(vntArr(20, iTotRows)) <> "" Then
                    'densita
                    If BDT.SDens(ix).Var > 0 Then vntArr(21, iTotRows) = BDT.A.ID(BDT.SDens(ix).Var)
                    If BDT.SDens(ix).UDE > 0 Then vntArr(22, iTotRows) = BDT.UDE.ID(BDT.SDens(ix).UDE)
                    ' SModel.Var counts from 1 while the rows of data count from 0, hence Var - 1.
                    If BDT.SModel(ix).Var > 0 Then vntArr(23, iTotRows) = data(BDT.SModel(ix).Var - 1, 0)

                    'energia ed errore
                    If BDT.Solved And SLV.BilTep = 1 And SLV.BilKin = 1 Then
                        'calcola (in lavoro) portata corretta
                        CalcFlowCor(ix, Q, CError, False, False)
                        ' Besides E, GetKineticHNS fills Dens and may set CError; the guard below
                        ' depends on both.
                        E = GetKineticHNS(c, ix, ic, Q, Dens, CError, True)
                        ' Columns 24 and 25 are written only when the result is not flagged as
                        ' an error and Dens is positive.
                        If Not CError And IsGTZero(Dens) Then
                            ' faccio 1 per rimettere il dt su tutt'altra base (tempo!)
                            dMW = 1
                            ' dMW stays 1 unless BalBas is 1. The averages from ParamsS are
                            ' converted to K and PA before the molecular weight lookup, and a zero
                            ' result falls back to 1. So in the worst case column 25 is E
                            ' converted without scaling.
                            If BDT.BalBas = 1 Then
                                ParamsS(ix, 0, Tave, Pave, 0, False, False)
                                'per fare prima, prendo comoda la media finale per la conversione di base
                                'ipotesi che MW non varii apprezzabilmente con T e P
                                Tave = RecalcT(BDT.U.Temp, "K", Tave)
                                Pave = RecalcP(BDT.U.Pres, "PA", Pave)
                                dMW = GetStrmMW(ix, Tave, Pave, CError, False, True)
                                If IsEQZero(dMW) Then dMW = 1
                            End If
                            ' Density is written divided by uFactD, with no string formatting.
                            vntArr(24, iTotRows) = Dens / uFactD
                            un = BDT.U.Spen
                            ' E times dMW is converted from the base "SE" unit to the unit in
                            ' BDT.U.Spen.
                            vntArr(25, iTotRows) = RecalcSE(BaseUnit("SE"), un, E * dMW).ToString
                        End If
                    End If
                End If

                ' This runs for every row, whatever IsHeatNode returned. A negative pointer
                ' selects the IHF2 entry at its absolute value; zero or positive selects BDT.F at
                ' that index.
                If BDT.HNode.Func(c, ic, 0) < 0 Then
                    vntArr(26, iTotRows) = ChrW(39) & IHF2.ID(Abs(BDT.HNode.Func(c, ic, 0)))
                    vntArr(27, iTotRows) = IHF2.Desc(Abs(BDT.HNode.Func(c, ic, 0)))
                Else
                    vntArr(26, iTotRows) = ChrW(39) & BDT.F.ID(BDT.HNode.Func(c, ic, 0))
                    vntArr(27, iTotRows) = BDT.F.Desc(BDT.HNode.Func(c, ic, 0))
                End If

                ' The other three pointers are read only for heat nodes. Each block fills its ten
                ' columns only when its pointer is positive.
                If c > 0 Then
                    If BDT.HNode.Func(c, ic, 1) > 0 Then
                        vntArr(28, iTotRows) = ChrW(39) & BDT.T.ID(BDT.HNode.Func(c, ic, 1))
                        vntArr(29, iTotRows) = BDT.T.Desc(BDT.HNode.Func(c, ic, 1))
                        vntArr(30, iTotRows) = BDT.T.Tp(BDT.HNode.Func(c, ic, 1))
                        vntArr(31, iTotRows) = BDT.T.InV(BDT.HNode.Func(c, ic, 1)).ToString
                        If BDT.Solved Then vntArr(32, iTotRows) = BDT.T.OutV(BDT.HNode.Func(c, ic, 1)).ToString
                        vntArr(33, iTotRows) = GetErrStr(BDT.T.Tp(BDT.HNode.Func(c, ic, 1)), BDT.T.MErr(BDT.HNode.Func(c, ic, 1)))
                        If Right(vntArr(33, iTotRows), 1) = "%" Then vntArr(33, iTotRows) = ChrW(39) & vntArr(33, iTotRows)
                        If BDT.Solved Then vntArr(34, iTotRows) = BDT.T.AbsErr(BDT.HNode.Func(c, ic, 1)).ToString
                        ' The unit column comes from the global BDT.U.Temp rather than from the
                        ' item itself.
                        vntArr(35, iTotRows) = BDT.U.Temp
                        vntArr(36, iTotRows) = BDT.T.ImpRef(BDT.HNode.Func(c, ic, 1))
                        vntArr(37, iTotRows) = BDT.T.ExpTag(BDT.HNode.Func(c, ic, 1))
                    End If
                    If BDT.HNode.Func(c, ic, 2) > 0 Then
                        vntArr(38, iTotRows) = ChrW(39) & BDT.P.ID(BDT.HNode.Func(c, ic, 2))
                        vntArr(39, iTotRows) = BDT.P.Desc(BDT.HNode.Func(c, ic, 2))
                        vntArr(40, iTotRows) = BDT.P.Tp(BDT.HNode.Func(c, ic, 2))
                        vntArr(41, iTotRows) = BDT.P.InV(BDT.HNode.Func(c, ic, 2)).ToString
                        If BDT.Solved Then vntArr(42, iTotRows) = BDT.P.OutV(BDT.HNode.Func(c, ic, 2)).ToString
                        vntArr(43, iTotRows) = GetErrStr(BDT.P.Tp(BDT.HNode.Func(c, ic, 2)), BDT.P.MErr(BDT.HNode.Func(c, ic, 2)))
                        If Right(vntArr(43, iTotRows), 1) = "%" Then vntArr(43, iTotRows) = ChrW(39) & vntArr(43, iTotRows)
                        If BDT.Solved Then vntArr(44, iTotRows) = BDT.P.AbsErr(BDT.HNode.Func(c, ic, 2)).ToString
                        vntArr(45, iTotRows) = BDT.U.Pres
                        vntArr(46, iTotRows) = BDT.P.ImpRef(BDT.HNode.Func(c, ic, 2))
                        vntArr(47, iTotRows) = BDT.P.ExpTag(BDT.HNode.Func(c, ic, 2))
                    End If
                    If BDT.HNode.Func(c, ic, 3) > 0 Then
                        vntArr(48, iTotRows) = ChrW(39) & BDT.X.ID(BDT.HNode.Func(c, ic, 3))
                        vntArr(49, iTotRows) = BDT.X.Desc(BDT.HNode.Func(c, ic, 3))
                        vntArr(50, iTotRows) = BDT.X.Tp(BDT.HNode.Func(c, ic, 3))
                        vntArr(51, iTotRows) = BDT.X.InV(BDT.HNode.Func(c, ic, 3)).ToString
                        If BDT.Solved Then vntArr(52, iTotRows) = BDT.X.OutV(BDT.HNode.Func(c, ic, 3)).ToString
                        vntArr(53, iTotRows) = GetErrStr(BDT.X.Tp(BDT.HNode.Func(c, ic, 3)), BDT.X.MErr(BDT.HNode.Func(c, ic, 3)))
                        If Right(vntArr(53, iTotRows), 1) = "%" Then vntArr(53, iTotRows) = ChrW(39) & vntArr(53, iTotRows)
                        If BDT.Solved Then vntArr(54, iTotRows) = BDT.X.AbsErr(BDT.HNode.Func(c, ic, 3)).ToString
                        vntArr(55, iTotRows) = BDT.U.Wetn
                        vntArr(56, iTotRows) = BDT.X.ImpRef(BDT.HNode.Func(c, ic, 3))
                        vntArr(57, iTotRows) = BDT.X.ExpTag(BDT.HNode.Func(c, ic, 3))
                    End If
                End If

            Next ic
        Next ir

        Return vntArr
    End Function

    ''' <summary>
    ''' Result is indexed (column, row): for each exchanger in ID order there is one empty row, then
    ''' four rows: the HS stream with ic 1 and 2, then the CS stream with ic 1 and 2. Columns up to
    ''' 50 are written, so intColCount must be at least 51.
    ''' </summary>
    Function GetExchVarArray(ByVal intColCount As Integer) As String(,)
        Dim vntArr As String(,)

        Dim isd As Integer
        Dim ir As Integer
        Dim hc As Integer
        Dim ic As Integer
        Dim iRow As Integer
        Dim Arr1() As Integer
        Dim vntSide As String()
        Dim vntOrd() As Integer = {}

        ' Four filled rows per exchanger plus one separator each gives the bound 4n + n below.
        iRow = 4 * BDT.Exch.n
        If BDT.Exch.n = 0 Then
            vntArr = New String(intColCount - 1, 0) {}
            Return vntArr
        End If

        'ordina per ID di scambiatore
        SortVector(1, BDT.Exch.ID, vntOrd)

        ' Example: n = 2 gives bound 10. Rows 0 and 5 stay empty, rows 1–4 and 6–9 are filled, and
        ' row 10 is never reached.
        vntArr = New String(intColCount - 1, iRow + BDT.Exch.n) {}
        iRow = -1
        For ir = 1 To BDT.Exch.n
            iRow += 1
            isd = vntOrd(ir)
            ' The step equals CS - HS, so hc visits HS and then CS. For example, HS = 7 and CS = 3
            ' give step -4 and hc = 7, then 3. hc is itself the stream position.
            For hc = BDT.Exch.HS(isd) To BDT.Exch.CS(isd) Step (-(BDT.Exch.HS(isd) - BDT.Exch.CS(isd)))
                For ic = 1 To 2
                    iRow += 1

                    'prende i puntamenti ai vari tipi di funzioni
                    If ic = 1 Then
                        'calcolo del ramo
                        If hc = BDT.Exch.HS(isd) Then
                            ' ic 1 copies the HI or CI entries and ic 2 the HO or CO entries, so
                            ' the column code below does not depend on the side.
                            Arr1 = { _
                            BDT.Exch.HI(isd, 0), _
                            BDT.Exch.HI(isd, 1), _
                            BDT.Exch.HI(isd, 2), _
                            BDT.Exch.HI(isd, 3)}
                        Else
                            Arr1 = { _
                            BDT.Exch.CI(isd, 0), _
                            BDT.Exch.CI(isd, 1), _
                            BDT.Exch.CI(isd, 2), _
                            BDT.Exch.CI(isd, 3)}
                        End If
                    Else
                        If hc = BDT.Exch.HS(isd) Then
                            Arr1 = { _
                            BDT.Exch.HO(isd, 0), _
                            BDT.Exch.HO(isd, 1), _
                            BDT.Exch.HO(isd, 2), _
                            BDT.Exch.HO(isd, 3)}
                        Else
                            Arr1 = { _
                            BDT.Exch.CO(isd, 0), _
                            BDT.Exch.CO(isd, 1), _
                            BDT.Exch.CO(isd, 2), _
                            BDT.Exch.CO(isd, 3)}
                        End If
                    End If

                    vntArr(0, iRow) = BDT.Exch.ID(isd)
                    vntArr(1, iRow) = BDT.Exch.Desc(isd)
                    If BDT.Exch.BAL(isd) = 1 Then vntArr(2, iRow) = Msg(1686, -1) _
                    Else vntArr(2, iRow) = Msg(1687, -1)
                    vntArr(3, iRow) = Trim(BDT.Exch.Area(isd).ToString)
                    Dim data As String(,) = {}
                    ' ListOfPasses is refilled for every row. The first column of its first six
                    ' rows forms vntSide, so Exch.Pass must lie in 0–5.
                    ListOfPasses(data)
                    vntSide = { _
                        data(0, 0), _
                        data(1, 0), _
                        data(2, 0), _
                        data(3, 0), _
                        data(4, 0), _
                        data(5, 0)}

                    vntArr(4, iRow) = ChrW(39) & vntSide(BDT.Exch.Pass(isd))
                    If BDT.Solved Then vntArr(5, iRow) = Trim(BDT.Exch.Q(isd).ToString)
                    ' The side column gets 1684 for the HS stream and 1685 for the CS stream.
                    If hc = BDT.Exch.HS(isd) Then vntArr(6, iRow) = Msg(1684, -1) _
                    Else vntArr(6, iRow) = Msg(1685, -1)

                    vntArr(7, iRow) = ChrW(39) & BDT.Strm.ID(hc)
                    vntArr(8, iRow) = BDT.Strm.Desc(hc)
                    ' Here the direction comes from ic, not from a sign as in the node grid.
                    If ic = 1 Then vntArr(9, iRow) = Msg(443, -1) _
                    Else vntArr(9, iRow) = Msg(444, -1)

                    If BDT.EnS(hc) = 0 And BDT.HyS(hc) = 0 And BDT.StS(hc) = 0 Then
                        vntArr(10, iRow) = Msg(1673, -1)
                    ElseIf BDT.EnS(hc) = 1 Then
                        vntArr(10, iRow) = Msg(1675, -1)
                    ElseIf BDT.HyS(hc) = 1 Then
                        vntArr(10, iRow) = Msg(1674, -1)
                    ElseIf BDT.StS(hc) = 1 Then
                        vntArr(10, iRow) = Msg(1809, -1)
                    End If

                    vntArr(11, iRow) = BDT.Strm.Tp(hc)
                    vntArr(12, iRow) = BDT.Strm.InV(hc).ToString
                    If BDT.Solved Then vntArr(13, iRow) = BDT.Strm.OutV(hc).ToString
                    vntArr(14, iRow) = BDT.Strm.MErr(hc).ToString
                    vntArr(14, iRow) = GetErrStr(BDT.Strm.Tp(hc), BDT.Strm.MErr(hc))
                    If Right(vntArr(14, iRow), 1) = "%" Then vntArr(14, iRow) = ChrW(39) & vntArr(14, iRow)
                    If BDT.Solved Then vntArr(15, iRow) = BDT.Strm.AbsErr(hc).ToString
                    vntArr(16, iRow) = GetVarUnit("S", hc)
                    vntArr(17, iRow) = BDT.Strm.ImpRef(hc)
                    vntArr(18, iRow) = BDT.Strm.ExpTag(hc)

                    ' Same rule as the node grid: a negative Arr1(0) selects IHF2 by absolute
                    ' value, otherwise BDT.F.
                    If Arr1(0) < 0 Then
                        vntArr(19, iRow) = ChrW(39) & IHF2.ID(Abs(Arr1(0)))
                        vntArr(20, iRow) = IHF2.Desc(Abs(Arr1(0)))
                    Else
                        vntArr(19, iRow) = ChrW(39) & BDT.F.ID(Arr1(0))
                        vntArr(20, iRow) = BDT.F.Desc(Arr1(0))
                    End If

                    ' Unlike the node grid there is no heat-node check; each block depends only on
                    ' its pointer being positive.
                    If Arr1(1) > 0 Then
                        vntArr(21, iRow) = ChrW(39) & BDT.T.ID(Arr1(1))
                        vntArr(22, iRow) = BDT.T.Desc(Arr1(1))
                        vntArr(23, iRow) = BDT.T.Tp(Arr1(1))
                        vntArr(24, iRow) = BDT.T.InV(Arr1(1)).ToString
                        If BDT.Solved Then vntArr(25, iRow) = BDT.T.OutV(Arr1(1)).ToString
                        vntArr(26, iRow) = GetErrStr(BDT.T.Tp(Arr1(1)), BDT.T.MErr(Arr1(1)))
                        If Right(vntArr(26, iRow), 1) = "%" Then vntArr(26, iRow) = ChrW(39) & vntArr(26, iRow)
                        If BDT.Solved Then vntArr(27, iRow) = BDT.T.AbsErr(Arr1(1)).ToString
                        vntArr(28, iRow) = BDT.U.Temp
                        vntArr(29, iRow) = BDT.T.ImpRef(Arr1(1))
                        vntArr(30, iRow) = BDT.T.ExpTag(Arr1(1))
                    End If

                    If Arr1(2) > 0 Then
                        vntArr(31, iRow) = ChrW(39) & BDT.P.ID(Arr1(2))
                        vntArr(32, iRow) = BDT.P.Desc(Arr1(2))
                        vntArr(33, iRow) = BDT.P.Tp(Arr1(2))
                        vntArr(34, iRow) = BDT.P.InV(Arr1(2)).ToString
                        If BDT.Solved Then vntArr(35, iRow) = BDT.P.OutV(Arr1(2)).ToString
                        vntArr(36, iRow) = GetErrStr(BDT.P.Tp(Arr1(2)), BDT.P.MErr(Arr1(2)))
                        If Right(vntArr(36, iRow), 1) = "%" Then vntArr(36, iRow) = ChrW(39) & vntArr(36, iRow)
                        If BDT.Solved Then vntArr(37, iRow) = BDT.P.AbsErr(Arr1(2)).ToString
                        vntArr(38, iRow) = BDT.U.Pres
                        vntArr(39, iRow) = BDT.P.ImpRef(Arr1(2))
                        vntArr(40, iRow) = BDT.P.ExpTag(Arr1(2))
                    End If

                    If Arr1(3) > 0 Then
                        vntArr(41, iRow) = ChrW(39) & BDT.X.ID(Arr1(3))
                        vntArr(42, iRow) = BDT.X.Desc(Arr1(3))
                        vntArr(43, iRow) = BDT.X.Tp(Arr1(3))
                        vntArr(44, iRow) = BDT.X.InV(Arr1(3)).ToString
                        If BDT.Solved Then vntArr(45, iRow) = BDT.X.OutV(Arr1(3)).ToString
                        vntArr(46, iRow) = GetErrStr(BDT.X.Tp(Arr1(3)), BDT.X.MErr(Arr1(3)))
                        If Right(vntArr(46, iRow), 1) = "%" Then vntArr(46, iRow) = ChrW(39) & vntArr(46, iRow)
                        If BDT.Solved Then vntArr(47, iRow) = BDT.X.AbsErr(Arr1(3)).ToString
                        vntArr(48, iRow) = BDT.U.Wetn
                        vntArr(49, iRow) = BDT.X.ImpRef(Arr1(3))
                        vntArr(50, iRow) = BDT.X.ExpTag(Arr1(3))
                    End If

                Next ic
            Next hc
        Next ir

        Return vntArr
    End Function

    ''' <summary>
    ''' Returns Nothing when the target index is 0, when the tag grid is a single empty cell, or
    ''' when building the table throws.
    ''' </summary>
    Function GetExportSet() As DataView

        Dim i As Integer
        Dim iTarget As Integer
        Dim intc As Integer

        iTarget = GetTargetIdx(BDT.ExpTarget)
        If iTarget = 0 Then Return Nothing

        'prepara tabella per l'export
        Dim vnt(,) As String = GetExportTags(ExpTyp.Export, 1)

        ' The first dimension of vnt gives the columns and the second gives the rows of the table.
        Dim intx As Integer = UBound(vnt, 1)
        Dim inty As Integer = UBound(vnt, 2)
        ' A 1×1 grid whose only cell is null or empty counts as no data.
        If intx = 0 And inty = 0 Then
            If String.IsNullOrEmpty(vnt(0, 0)) Then
                Return Nothing
            End If
        End If

        Dim reco As DataRow

        Try

            'aggiunge il cursore
            Dim dt As New DataTable("dt")
            ' Columns are named C0 to Cintx, all of type String, so filters must refer to these
            ' names.
            For i = 0 To intx : dt.Columns.Add("C" & CStr(i), GetType(System.String)) : Next i
            For intc = 0 To inty
                reco = dt.NewRow()
                ' Each value of the second index becomes one DataRow, filled column by column from
                ' vnt.
                For i = 0 To intx : reco("C" & CStr(i)) = vnt(i, intc) : Next i
                dt.Rows.Add(reco)
            Next intc
            Dim dw As New DataView(dt)
            i = dw.Count

            Return dw

        Catch ex As Exception

        End Try

        ' Reached only after an exception inside the Try, which is swallowed.
        Return Nothing

    End Function

    ''' <summary>
    ''' Returns True when at least one row matches Criteria, with vntIDs holding the column-0 text
    ''' of each matching row in view order. With no match, or with no view, vntIDs is Nothing.
    ''' </summary>
    Function IsFilterSet(ByVal dv As DataView, ByVal Criteria As String, ByVal OutCol As String,
                         ByRef vntIDs() As String) As Boolean

        vntIDs = Nothing
        If dv Is Nothing Then Return False

        ' An invalid filter expression makes DataView throw; the exception reaches the caller and
        ' the reset below is skipped.
        dv.RowFilter = Criteria
        Dim a As Integer = dv.Count
        If a > 0 Then
            ReDim vntIDs(a - 1)
            For intx As Integer = 0 To a - 1
                vntIDs(intx) = dv(intx).Item(0).ToString
            Next intx
        End If
        ' Sort and RowFilter are cleared so the shared view is unfiltered for its next user.
        dv.Sort = String.Empty
        dv.RowFilter = String.Empty

        Return a > 0

    End Function

    ''' <summary>
    ''' Outputs are zeroed first, so every early exit returns four zeros. That happens when the
    ''' stream's EnS flag is nonzero, the node is not a heat node, or the stream is not in the
    ''' node's list.
    ''' </summary>
    Sub TakeNodeParams(ByVal StrmPos As Integer, ByVal NodePos As Integer, ByRef intF As Integer, ByRef intT As Integer, ByRef intP As Integer, ByRef intX As Integer)

        'azzera
        intF = 0
        intT = 0
        intP = 0
        intX = 0

        'controllo coerenza
        If BDT.EnS(StrmPos) <> 0 Then Exit Sub

        'nodo calcolo
        Dim ip As Integer
        ' ip is the position in HNode; HNode.Node(ip) maps it back to the node position, whose InS
        ' list is searched.
        If Not IsHeatNode(NodePos, ip) Then Exit Sub

        'item ("is" puntatore alla posizione in HNode.Node)
        Dim i As Integer
        Dim is1 As Integer
        Dim n As Integer
        is1 = ip
        For i = 1 To BDT.Node.nInS(BDT.HNode.Node(is1))
            n = Abs(BDT.Node.InS(BDT.HNode.Node(is1), i))
            ' The match ignores the sign of the InS entry and stops at the first slot found. The
            ' slot index i is also the second index of Func.
            If n = StrmPos Then
                intF = BDT.HNode.Func(is1, i, 0)
                intT = BDT.HNode.Func(is1, i, 1)
                intP = BDT.HNode.Func(is1, i, 2)
                intX = BDT.HNode.Func(is1, i, 3)
                Exit For
            End If
        Next i

    End Sub

    ''' <summary>
    ''' The inverse of TakeNodeParams: the four ByRef arguments are only read. Nothing is written
    ''' when EnS is nonzero, intF is 0, the node is not a heat node, or the stream is absent.
    ''' </summary>
    Sub CopyNodeParams(ByVal StrmPos As Integer, ByVal NodePos As Integer, ByRef intF As Integer, ByRef intT As Integer, ByRef intP As Integer, ByRef intX As Integer)

        'controllo coerenza
        If BDT.EnS(StrmPos) <> 0 Then Exit Sub
        If intF = 0 Then Exit Sub

        'nodo calcolo
        Dim ip As Integer
        If Not IsHeatNode(NodePos, ip) Then Exit Sub

        'item ("is" puntatore alla posizione in HNode.Node)
        Dim i As Integer
        Dim is1 As Integer
        Dim n As Integer
        is1 = ip
        ' Here NodePos's own stream list is walked directly, and slot i is used as the Func index
        ' for the HNode position is1.
        For i = 1 To BDT.Node.nInS(NodePos)
            n = Abs(BDT.Node.InS(NodePos, i))
            If n = StrmPos Then
                BDT.HNode.Func(is1, i, 0) = intF
                BDT.HNode.Func(is1, i, 1) = intT
                BDT.HNode.Func(is1, i, 2) = intP
                BDT.HNode.Func(is1, i, 3) = intX
                Exit For
            End If
        Next i

    End Sub

    ''' <summary>
    ''' Exchanges the four Func entries of the stream's slot in the first heat node with its slot in
    ''' the second. Nothing changes unless both are heat nodes, EnS is zero and the stream appears
    ''' in both lists.
    ''' </summary>
    Sub SwapNodeParams(ByVal StrmPos As Integer, ByVal NodePos As Integer, ByVal NodePos2 As Integer)

        'controllo coerenza
        If BDT.EnS(StrmPos) <> 0 Then Exit Sub
        Dim i As Integer

        'nodo calcolo 1
        Dim is1 As Integer
        If Not IsHeatNode(NodePos, is1) Then Exit Sub

        'nodo calcolo 2
        Dim is2 As Integer
        If Not IsHeatNode(NodePos2, is2) Then Exit Sub

        'item ("is" puntatore alla posizione in HNode.Node)
        Dim j As Integer
        Dim n As Integer
        For i = 1 To BDT.Node.nInS(BDT.HNode.Node(is1))
            n = Abs(BDT.Node.InS(BDT.HNode.Node(is1), i))
            If n = StrmPos Then
                For j = 1 To BDT.Node.nInS(BDT.HNode.Node(is2))
                    n = Abs(BDT.Node.InS(BDT.HNode.Node(is2), j))
                    If n = StrmPos Then
                        Swap(BDT.HNode.Func(is2, j, 0), BDT.HNode.Func(is1, i, 0))
                        Swap(BDT.HNode.Func(is2, j, 1), BDT.HNode.Func(is1, i, 1))
                        Swap(BDT.HNode.Func(is2, j, 2), BDT.HNode.Func(is1, i, 2))
                        Swap(BDT.HNode.Func(is2, j, 3), BDT.HNode.Func(is1, i, 3))
                        Exit For
                    End If
                Next j
                ' Leaves after the first matching slot in the first node, whether or not the
                ' second node matched.
                Exit For
            End If
        Next i

    End Sub

    ''' <summary>
    ''' For each UDE body the result of ChangeStrmIdxUE is stored back. Each group gets two
    ''' ChangeVarIdxGrp calls, one with kind "S" and one with "C" plus StrmPos as text. With no UDEs
    ''' or groups nothing happens.
    ''' </summary>
    Sub ChangeStreamPos(ByVal StrmPos As Integer, ByVal StrmPos2 As Integer)

        'cambia le correlazioni globali che comportano calcolo con stream
        Dim i As Integer
        For i = 1 To BDT.UDE.n
            BDT.UDE.Body(i) = ChangeStrmIdxUE(BDT.UDE.Body(i), StrmPos, StrmPos2)
        Next i
        For i = 1 To BDT.Group.n
            ChangeVarIdxGrp(i, "S", "", "", StrmPos, StrmPos2)
            ChangeVarIdxGrp(i, "C", Trim(StrmPos.ToString), "", StrmPos, StrmPos2)
        Next i

    End Sub

End Module
End Namespace
