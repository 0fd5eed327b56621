' Draws selection handles on the drawing surface, keeps title-block rectangles inside the form,
' and exports result tables to Excel/CSV. Each export routine follows one path: it builds parallel
' per-sheet arrays (titles, sheet names, header rows, format rows, data matrices), fills the
' matrices from the global BDT, and then calls PrepareExcelPath followed by SaveExcelSheets. The
' standards and preprocessing exports drop empty matrices and shift all parallel arrays together
' so that indices stay aligned. Routines that alter BDT first take a CloneObj snapshot and restore
' BDT from it afterwards.
Option Explicit On

Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Reflection
Imports VB = Microsoft.VisualBasic

Imports System.Runtime.InteropServices
Imports System.Math
Imports System.Windows.Forms.DataVisualization.Charting
Imports FileDialogExtenders
Imports System.Drawing.Drawing2D
Imports Microsoft.VisualBasic.Devices

Imports Torlafen.Net.M02_Declar
Imports Torlafen.Net.M03_Declar2
Imports Torlafen.Net.M05_Common
Imports Torlafen.Net.M11_DESC2
Imports Torlafen.Net.M19_Draw
Imports Torlafen.Net.M33_Tests
Imports Torlafen.Net.M38_Units
Imports Torlafen.Net.M40_FCH
Imports Torlafen.Net.M50_Excel
Imports Torlafen.Net.M58_History
Imports Torlafen.Net.M60_Sort
Imports Torlafen.Net.M62_Solver
Imports Torlafen.Net.M82_Libra
Imports Torlafen.Net.M84_Libra2

Namespace Torlafen.Net
Partial Module M18_GUI
	''' <summary>
	''' Draws a square handle at the corner given by the first and fourth outputs of
	''' DescFramePosition. The handle is twice NodeStrip wide; with NodeStrip = 4 it spans x-4..x+4
	''' and y-4..y+4. It is painted filled green first and then outlined in G_FColor, so the outline
	''' stays visible.
	''' </summary>
	Public Sub DrawDescHandles(ByVal DescPos As Integer)
		Dim HandW As Integer : HandW = NodeStrip * 2
		Dim sngWN1 As Single, sngWN2 As Single, sngWN3 As Single, sngWN4 As Single
		DescFramePosition(DescPos, 0, sngWN1, sngWN2, sngWN3, sngWN4)
		DrawBox(sngWN1 - HandW / 2, sngWN4 - HandW / 2, sngWN1 + HandW / 2, sngWN4 + HandW / 2, RGB(0, 255, 0), True)
		DrawBox(sngWN1 - HandW / 2, sngWN4 - HandW / 2, sngWN1 + HandW / 2, sngWN4 + HandW / 2, G_FColor, False)
	End Sub
	''' <summary>
	''' Draws a green handle for a node at a point given in form coordinates, which include the menu
	''' height. The node's rectangle is first turned into screen coordinates by subtracting the zoom
	''' origin (ZM.X1, ZM.Y1) and scaling by ZM.FactX/FactY.
	''' </summary>
	Public Sub DrawStrmHandle(ByVal xBorder As Single, ByVal yBorder As Single, ByVal NodePos As Integer, Optional ByVal RefreshFrm As Boolean = True)
		' Stored as Integer, so NodeStrip times the zoom factor is rounded before it is used as
		' the handle size.
		Dim sngHandW As Integer : sngHandW = NodeStrip * ZM.FactX
		Dim J As Integer : J = NodePos
		Dim sngX1N As Single : sngX1N = (GUI.X1N(J) - ZM.X1) * ZM.FactX
		Dim sngY1N As Single : sngY1N = (GUI.Y1N(J) - ZM.Y1) * ZM.FactY
		Dim sngX2N As Single : sngX2N = (GUI.X2N(J) - ZM.X1) * ZM.FactX
		Dim sngY2N As Single : sngY2N = (GUI.Y2N(J) - ZM.Y1) * ZM.FactY
		' A point that falls on the node's left or right edge, compared after rounding to whole
		' pixels, is moved inward by half a handle so the handle does not straddle the edge.
		If CInt(xBorder) = CInt(sngX1N) Then xBorder = sngX1N + sngHandW / 2 Else If CInt(xBorder) = CInt(sngX2N) Then xBorder = sngX2N - sngHandW / 2
		' Same inward shift vertically; the node edges are offset by G_MenuH because yBorder is
		' measured in form coordinates.
		If CInt(yBorder) = CInt(sngY1N + G_MenuH) Then yBorder = sngY1N + G_MenuH + sngHandW / 2 Else If CInt(yBorder) = CInt(sngY2N + G_MenuH) Then yBorder = sngY2N + G_MenuH - sngHandW / 2
		sngX1N = xBorder - sngHandW / 2 : sngY1N = yBorder - sngHandW / 2
		sngX2N = xBorder + sngHandW / 2 : sngY2N = yBorder + sngHandW / 2
		' Horizontal clamp keeps the handle inside the node's left and right edges while
		' preserving its width; there is no matching vertical clamp.
		If sngX1N < (GUI.X1N(J) - ZM.X1) * ZM.FactX Then sngX1N = (GUI.X1N(J) - ZM.X1) * ZM.FactX : sngX2N = sngX1N + sngHandW
		If sngX2N > (GUI.X2N(J) - ZM.X1) * ZM.FactX Then sngX2N = (GUI.X2N(J) - ZM.X1) * ZM.FactX : sngX1N = sngX2N - sngHandW
		' The size is clamped to 6..12 only after it has positioned the box, and the clamped value
		' is then used as padding. Example: NodeStrip 5 with FactX 4 gives 20; the box is 20 wide,
		' the size clamps to 12, and 6 is added on each side, giving 32.
		If sngHandW > 12 Then sngHandW = 12 Else If sngHandW < 6 Then sngHandW = 6
		sngX1N = sngX1N - sngHandW / 2
		sngY1N = sngY1N - sngHandW / 2
		sngX2N = sngX2N + sngHandW / 2
		sngY2N = sngY2N + sngHandW / 2
		' Removing G_MenuH converts the box back to drawing-surface coordinates before
		' DrawBoxShape.
		sngY1N -= G_MenuH : sngY2N -= G_MenuH : DrawBoxShape(sngX1N, sngY1N, sngX2N, sngY2N, RGB(0, 255, 0), RefreshFrm) ' True/False = with/without refresh
	End Sub
	''' <summary>
	''' Shifts a rectangle of the given width and height so it lies within the form's pixel area,
	''' changing both corners by the same amount.
	''' </summary>
	Public Sub WholeInfoOnForm(ByVal sngWidth As Single, ByVal sngHeight As Single, ByRef X1 As Single, ByRef Y1 As Single, ByRef X2 As Single, ByRef Y2 As Single)
		' -> Check whether the title blocks are still into the form
		If X1 < 0 Then X2 = X2 + Abs(X1) : X1 = X1 + Abs(X1)
		' Example: width 100, form 800 pixels wide, X2 = 850 gives X1 = 700 and X2 = 800. The
		' right-edge rule runs after the left-edge rule, so it decides the result when both apply.
		If X2 > GetPixelsX() - 0 Then X1 = GetPixelsX() - sngWidth - 0 : X2 = X1 + sngWidth
		If Y1 < 0 Then Y2 = Y2 + Abs(Y1) : Y1 = Y1 + Abs(Y1)
		If Y2 > GetPixelsY() - 0 Then Y1 = GetPixelsY() - sngHeight - 0 : Y2 = Y1 + sngHeight
	End Sub
	''' <summary>
	''' Exports the comparison tables for streams, T, P, X, Eps and V, one sheet each, working on a
	''' clone of BDT.
	''' </summary>
	Public Sub StandardsToExcel(ByVal Frm As Form)
		Dim I As Integer
		Dim Tx() As String = {} : Dim CFo() As String = {}
		Dim S(,) As String = {}
		Dim T(,) As String = {}
		Dim P(,) As String = {}
		Dim X(,) As String = {}
		Dim Eps(,) As String = {}
		Dim V(,) As String = {}
		Dim HNe(,) As String = {}
		Dim MxA()(,) As String = {}, MxH()() As String = {}, MxF()() As String = {}
		Dim BackDT As TypeBDT = CloneObj(BDT)
		' Headers and formats use indices 1..11, leaving index 0 empty. "@" is Excel's text
		' format; columns 4, 5, 8 and 9 are left without a format.
		ReDim Tx(11) : ReDim CFo(11)
		Tx(1) = Msg(781, -1) : Tx(2) = Msg(124, -1) : Tx(3) = Msg(121, -1)
		Tx(4) = Msg(1626, -1) : Tx(5) = Msg(1303, -1)
		Tx(6) = Msg(721, -1) : Tx(7) = "S-" & Msg(121, -1)
		Tx(8) = "S-" & Msg(1626, -1) : Tx(9) = "S-" & Msg(1303, -1)
		Tx(10) = "S-" & Msg(721, -1) : Tx(11) = Msg(447, -1)
		For I = 1 To UBound(CFo) : CFo(I) = "@" : Next I
		CFo(4) = "" : CFo(5) = "" : CFo(8) = "" : CFo(9) = ""
		ReDim MxH(6) : ReDim MxF(6)
		' Every sheet gets the same header and format arrays.
		MxH(0) = Tx : MxH(1) = Tx : MxH(2) = Tx : MxH(3) = Tx : MxH(4) = Tx : MxH(5) = Tx : MxH(6) = Tx
		MxF(0) = CFo : MxF(1) = CFo : MxF(2) = CFo : MxF(3) = CFo : MxF(4) = CFo : MxF(5) = CFo : MxF(6) = CFo
		Dim ShN(6) As String
		ShN(0) = Msg(1643, 0) : ShN(1) = Msg(261, 0) : ShN(2) = Msg(868, 0)
		ShN(3) = Msg(872, 0) : ShN(4) = Msg(866, 0) : ShN(5) = Msg(243, 0)
		ShN(6) = Msg(877, 0)
		ShN(0) = ReplaceCode(ShN(0), "&", "")
		Dim TiN(UBound(ShN)) As String
		Dim ExcSuffix As String = ReplaceCode(Msg(2327, -1), "&", "") & "  (S)"
		Dim TiNb(6) As String
		TiNb(0) = Msg(1643, -1) : TiNb(1) = Msg(261, -1) : TiNb(2) = Msg(868, -1)
		TiNb(3) = Msg(872, -1) : TiNb(4) = Msg(866, -1) : TiNb(5) = Msg(243, -1)
		TiNb(6) = Msg(877, -1)
		TiNb(0) = ReplaceCode(TiNb(0), "&", "")
		' Each title is the long caption plus the menu caption without its accelerator and " (S)".
		For I = 0 To UBound(ShN) : TiN(I) = TiNb(I) & ":  " & ExcSuffix : Next I
		S = GetDataComparison("S", BackDT.Strm)
		T = GetDataComparison("T", BackDT.T)
		P = GetDataComparison("P", BackDT.P)
		X = GetDataComparison("X", BackDT.X)
		Eps = GetDataComparison("EPS", BackDT.Eps)
		V = GetDataComparison("V", BackDT.A)
		' The order must match the ShN/TiNb indices 0..6. HNe is never filled, so slot 0 is always
		' dropped by the loop below.
		MxA = New String()(,) {HNe, V, Eps, X, P, T, S} ' Available matrices
		PrepareExcelPath("EXPORT")
		' BDT is reset from the copy taken at entry before the sheets are saved.
		BDT = CloneObj(BackDT)
		Dim LastElement As Integer : LastElement = -1
		' Compacts in place, keeping order: a matrix survives only when it has cells and a
		' non-empty first cell. Example: if only V and T have data, V moves to slot 0 and T to
		' slot 1, and their titles, names, headers and formats move with them.
		For I = 0 To UBound(MxA) ' -> Control elimination of empty matrices
			If (MxA(I).Length > 0 AndAlso MxA(I)(0, 0) <> "") Then
				LastElement += 1 : MxA(LastElement) = MxA(I)
				TiN(LastElement) = TiN(I) : ShN(LastElement) = ShN(I) : TiNb(LastElement) = TiNb(I)
				MxH(LastElement) = MxH(I) : MxF(LastElement) = MxF(I)
			End If 	' Remove empty elements from the array
		Next I
		If LastElement > -1 Then ' -> Dimension the arrays according to the real elements
			ReDim Preserve MxA(LastElement), TiN(LastElement), ShN(LastElement)
			ReDim Preserve TiNb(LastElement), MxH(LastElement), MxF(LastElement)
		End If
		' When every matrix is empty, nothing is written.
		If LastElement > -1 Then SaveExcelSheets(Frm, TiN, ShN, MxH, MxF, MxA, 7)	' Save the Excel/CSV file
	End Sub
	''' <summary>
	''' Runs the preprocessing, then exports the resulting values or differences against the state
	''' before preprocessing. It needs at least one UDE entry and the user's confirmation.
	''' </summary>
	Public Sub PreprocToExcel(ByVal Frm As Form)
		If BDT.UDE.n = 0 Then ErrBeep() : MsgBox(Msg(1241, -1) & " = 0 !", MsgBoxStyle.Information) : Exit Sub
		Dim ToEx As String = "" : Dim Ans As Integer
		ToEx = Msg(800, -1) & " " & Msg(2354, -1) & vbCrLf & Msg(162, -1)
		Ans = MsgBox(ToEx, MsgBoxStyle.Question + MsgBoxStyle.YesNo, Msg(2353, -1)) : If Ans = vbNo Then Exit Sub
		Dim BDr As TypeBDT : BDr = CloneObj(BDT)
		' On failure BDT returns to its state before preprocessing. On success BDr is the reference
		' for the differences read below, and BDT is put back from it once the sheet is made.
		If Not RunPreprocess() Then BDT = CloneObj(BDr) : Exit Sub
		Dim ShortNa(), DesNa() As String : ShortNa = {} : DesNa = {}
		Dim S(,) As String = {}, T(,) As String = {}, P(,) As String = {}, X(,) As String = {}
		Dim Eps(,) As String = {}, V(,) As String = {}, UDE(,) As String = {} : Dim Aeb(,) As String = {}
		Dim NC(,) As String = {}
		Dim MxA()(,) As String = {}, MxH()() As String = {}, MxF()() As String = {}
		' Header slots 1..11; format "@" (text) everywhere except columns 5, 6, 9, 10 and 11.
		ReDim ShortNa(11)
		ReDim DesNa(11)
		ShortNa(1) = "TP"
		ShortNa(2) = Msg(781, -1) : ShortNa(3) = Msg(124, -1) : ShortNa(4) = Msg(121, -1)
		ShortNa(5) = Msg(1626, -1) : ShortNa(6) = Msg(998, -1) : ShortNa(7) = Msg(721, -1)
		ShortNa(8) = "UDF-" & Msg(781, -1) : ShortNa(9) = "PRE-" & Msg(1626, -1)
		ShortNa(10) = "PRE-" & Msg(1140, -1).ToUpper & " abs" : ShortNa(11) = "PRE-" & Msg(1140, -1).ToUpper & " rel"
		Dim J As Integer
		For J = 1 To UBound(DesNa) : DesNa(J) = "@" : Next J
		DesNa(5) = "" : DesNa(6) = "" : DesNa(9) = "" : DesNa(10) = "" : DesNa(11) = ""
		ReDim MxH(8)
		ReDim MxF(8)
		MxH(0) = ShortNa : MxH(1) = ShortNa : MxH(2) = ShortNa : MxH(3) = ShortNa
		MxH(4) = ShortNa : MxH(5) = ShortNa : MxH(6) = ShortNa : MxH(7) = ShortNa : MxH(8) = ShortNa
		MxF(0) = DesNa : MxF(1) = DesNa : MxF(2) = DesNa : MxF(3) = DesNa : MxF(4) = DesNa : MxF(5) = DesNa
		MxF(6) = DesNa : MxF(7) = DesNa : MxF(8) = DesNa
		' DataNb holds the short sheet names and DataN the long titles; both are indexed 0..8 in
		' the same order as MxA below.
		Dim DataN(), DataNb() As String : ReDim DataNb(8) : ReDim DataN(UBound(DataNb))
		' Slot 0 (UDE) has no name because the UDE matrix is never filled and is always dropped.
		DataNb(0) = "" : DataNb(1) = UCase(Msg(1963, 0)) : DataNb(2) = Msg(261, 0) : DataNb(3) = Msg(868, 0)
		DataNb(4) = Msg(872, 0) : DataNb(5) = Msg(866, 0) : DataNb(6) = Msg(243, 0) : DataNb(7) = Msg(408, 0)
		DataNb(8) = Msg(877, 0) : DataNb(0) = PrunedText(DataNb(0), "&")
		Dim ExcSuffix As String  ' -> Data
		ExcSuffix = PrunedText(Msg(2353, -1), "&") ' the menu caption without its accelerator
		DataN = {"", UCase(Msg(1963, -1)), Msg(261, -1), Msg(868, -1), Msg(872, -1), Msg(866, -1), Msg(243, -1), Msg(408, -1), Msg(877, -1)}
		For J = 1 To UBound(DataNb) : DataN(J) = DataN(J) & ":  " & ExcSuffix : Next J
		' -> Read the data (pres. values or differences)
		T = GetDataPreproc("T", BDT.T, BDr.T, 0) : P = GetDataPreproc("P", BDT.P, BDr.P, 0) : X = GetDataPreproc("X", BDT.X, BDr.X, 0)
		' NC is built from the component data by GetDataPreprocC, not by GetDataPreproc.
		Eps = GetDataPreproc("EPS", BDT.Eps, BDr.Eps, 0) : V = GetDataPreproc("V", BDT.A, BDr.A, 0) : S = GetDataPreproc("S", BDT.Strm, BDr.Strm, 0) : NC = GetDataPreprocC(BDT.C, BDr.C, 0)
		' The combined sheet starts from the stream matrix and adds the columns of NC, T, P, X,
		' Eps and V in that order.
		CopyMatr(S, Aeb) : AppendColsToMatrix(Aeb, NC, False) : AppendColsToMatrix(Aeb, T, False) : AppendColsToMatrix(Aeb, P, False) : AppendColsToMatrix(Aeb, X, False) : AppendColsToMatrix(Aeb, Eps, False) : AppendColsToMatrix(Aeb, V, False)
		MxA = New String()(,) {UDE, Aeb, V, Eps, X, P, T, NC, S}
		Dim LastElement As Integer : LastElement = -1
		' Same order-preserving compaction as in StandardsToExcel, with an extra Nothing check.
		For J = 0 To UBound(MxA) ' -> Control elimination of empty matrices
			' GetDataPreproc gives Nothing for a type no preprocessing uses.
			If (MxA(J) IsNot Nothing AndAlso MxA(J).Length > 0 AndAlso MxA(J)(0, 0) <> "") Then
				LastElement += 1 : MxA(LastElement) = MxA(J) : DataN(LastElement) = DataN(J)
				DataNb(LastElement) = DataNb(J) : MxH(LastElement) = MxH(J) : MxF(LastElement) = MxF(J)
			End If 	' Remove empty elements from the array
		Next J
		If LastElement > -1 Then ' -> Dimension the arrays according to the real elements
			ReDim Preserve MxA(LastElement), DataN(LastElement), DataNb(LastElement)
			ReDim Preserve MxH(LastElement), MxF(LastElement)
		End If
		PrepareExcelPath("PRINT")
		If LastElement > -1 Then SaveExcelSheets(Frm, DataN, DataNb, MxH, MxF, MxA, 7)	' Save the Excel/CSV file
		' Runs even when nothing was saved, so BDT always ends in its state before preprocessing.
		BDT = CloneObj(BDr)
	End Sub
	''' <summary>
	''' Writes node imbalance sheets: overall (NodeBal), per component (NodeCBal) and via NodeEBal.
	''' Node rows are in sorted-ID order, and the component and NodeEBal sheets are kept only when
	''' there is more than one component.
	''' </summary>
	Public Sub ImbalsToExcel(ByVal Frm As Form)
		Dim I As Integer
		Dim ShortNac(), ShortNaN(), ShortNat(), DesNac(), DesNaN(), DesNat() As String
		Dim ConcC(,) As String = {} : Dim ConcT(,) As String = {}
		Dim DataN(), DataNb() As String
		Dim Nodes(,) As String = {} : Dim SeqNodes() As Integer
		Dim Hea(), NodeHe() As String
		Dim uFtL(,) As String, uFtM(,) As String, uFtH(,) As String, T As String
		Dim ncsp As Integer, stT As Integer, nchw As Integer, neew As Integer, Bty As Integer, J As Integer
		Dim sngMB() As Double, sngMH() As Double
		Dim MxA()(,) As String = {}, MxH()() As String = {}, MxF()() As String = {}
		If BDT.Node.n = 0 Then ErrBeep() : MsgBox(Msg(70, -1) & " = 0 !", MsgBoxStyle.Information) : Exit Sub
		ReDim Nodes(BDT.Node.n - 1, 0) : ConcC = Nodes : ConcT = Nodes
		' ncsp holds the node count only for sizing below; it is later reused as a loop counter.
		' ELM is provided when there are several components and it is still empty.
		ncsp = BDT.Node.n : nchw = BDT.C.n : If BDT.C.n > 1 AndAlso ELM.n = 0 Then ProvideELM(0)
		neew = ELM.n
		NodeBalHeaders(0, Hea, NodeHe)
		' Node matrix columns: 0 is the ID, then one (value, percentage) pair per balance type
		' 1..2. A header index is one more than its column index.
		ReDim Nodes(ncsp - 1, 4) : ReDim DesNac(5), ShortNac(5) : DesNac(1) = Msg(50, -1) : ShortNac(1) = "@"
		For I = 1 To 2 : DesNac(2 * I + 0) = Hea(I) : DesNac(2 * I + 1) = ChangeMUnit(Hea(I), "%") : Next I
		NodeBalHeaders(1, Hea, NodeHe)
		' Example: nchw = 3 gives columns 0..8 (ID plus 4 pairs) and headers 1..9.
		ReDim ConcC(ncsp - 1, (nchw + 1) * 2) : ReDim DesNaN((nchw + 1) * 2 + 1), ShortNaN((nchw + 1) * 2 + 1) : DesNaN(1) = Msg(50, -1) : ShortNaN(1) = "@"
		T = GetTaskUnit("C", False) & GetConcUnitsDesc(BDT.BalBas)
		For I = 1 To nchw + 1
			DesNaN(2 * I + 0) = Hea(I) & "[" & T & "]"
			DesNaN(2 * I + 1) = Hea(I) & "[%]"
		Next I
		' The first pair keeps the header text unchanged, with only its unit switched to % for the
		' second column.
		DesNaN(2) = Hea(1) : DesNaN(3) = ChangeMUnit(Hea(1), "%")
		NodeBalHeaders(2, Hea, NodeHe)
		ReDim ConcT(ncsp - 1, (neew + 1) * 2) : ReDim DesNat((neew + 1) * 2 + 1), ShortNat((neew + 1) * 2 + 1) : DesNat(1) = Msg(50, -1) : ShortNat(1) = "@"
		T = GetSubstring(Hea(1), "[", "]", 0, 0)
		For I = 1 To neew + 1
			DesNat(2 * I + 0) = Hea(I) & "[" & T & "]"
			DesNat(2 * I + 1) = Hea(I) & "[%]"
		Next I
		DesNat(2) = Hea(1) : DesNat(3) = ChangeMUnit(Hea(1), "%")
		' SeqNodes maps output positions 1..n to node indices in sorted-ID order.
		SortVector(1, BDT.Node.ID, SeqNodes)
		For stT = 0 To 2
			For I = 1 To BDT.Node.n
				J = SeqNodes(I)
				Nodes(I - 1, 0) = BDT.Node.ID(J)
				ConcC(I - 1, 0) = BDT.Node.ID(J) : ConcT(I - 1, 0) = BDT.Node.ID(J)
				Select Case stT
					Case 0 : NodeBal(J, True, uFtL, uFtM, uFtH, 0, 0)
						For Bty = 1 To 2
							' Row 1 of uFtH is copied only when the balance routine returned two
							' rows; otherwise the percentage column stays empty.
							Nodes(I - 1, 2 * Bty - 1) = uFtH(0, Bty) : If UBound(uFtH, 1) > 0 Then Nodes(I - 1, 2 * Bty - 0) = uFtH(1, Bty)
						Next Bty
					Case 1 : NodeCBal(J, uFtL, uFtM, uFtH, True)
						For ncsp = 1 To nchw + 1
							ConcC(I - 1, 2 * ncsp - 1) = uFtH(0, ncsp) : If UBound(uFtH, 1) > 0 Then ConcC(I - 1, 2 * ncsp - 0) = uFtH(1, ncsp)
						Next ncsp
					Case 2 : NodeEBal(J, uFtL, uFtM, uFtH, sngMB, sngMH, True)
						For ncsp = 1 To neew + 1
							ConcT(I - 1, 2 * ncsp - 1) = uFtH(0, ncsp) : If UBound(uFtH, 1) > 0 Then ConcT(I - 1, 2 * ncsp - 0) = uFtH(1, ncsp)
						Next ncsp
				End Select
			Next I
			' With one component, only the overall pass runs.
			If BDT.C.n = 1 Then Exit For
		Next stT
		Nodes = GetTranspArray(Nodes) : ConcC = GetTranspArray(ConcC) : ConcT = GetTranspArray(ConcT)
		ReDim DataNb(2) : ReDim DataN(UBound(DataNb))
		DataNb(0) = Msg(1718, -1) : DataNb(1) = Msg(242, -1) : DataNb(2) = Msg(163, -1)
		DataN = {Msg(1718, 0), Msg(242, 0), Msg(163, 0)}
		ReDim MxH(UBound(DataNb))
		ReDim MxF(UBound(DataNb))
		MxH(0) = DesNat : MxH(1) = DesNaN : MxH(2) = DesNac
		MxF(0) = ShortNat : MxF(1) = ShortNaN : MxF(2) = ShortNac
		' Order matches DataNb: the NodeEBal sheet, then the component sheet, then the overall
		' sheet.
		MxA = New String()(,) {ConcT, ConcC, Nodes} ' Available matrices
		' With a single component, the arrays are rebuilt to hold only the overall sheet.
		If BDT.C.n = 1 Then
			ReDim DataNb(0) : ReDim DataN(UBound(DataNb)) : DataNb = {Msg(163, -1)} : DataN = {Msg(163, 0)}
			ReDim MxH(0) : MxH = {DesNac} : ReDim MxF(0) : MxF = {ShortNac} : MxA = New String()(,) {Nodes}
		End If
		For I = 0 To UBound(DataNb) : DataNb(I) = Msg(2352, -1) & ": " & UCase(DataNb(I)) & " (" & Msg(433, -1) & ")" : Next I
		PrepareExcelPath("PRINT")
		' No empty-matrix filtering is done here, so every prepared sheet is written.
		SaveExcelSheets(Frm, DataNb, DataN, MxH, MxF, MxA, 7)	' Save the Excel/CSV file
	End Sub
	''' <summary>
	''' Runs the stream phase check in converted units and exports its findings as one sheet.
	''' </summary>
	Public Sub PhasesToExcel(ByVal Frm As Form)
		If BDT.Strm.n = 0 Then ErrBeep() : MsgBox(Msg(81, -1) & " = 0 !", MsgBoxStyle.Information) : Exit Sub
		' -> Presets
		BasicUnitFactors(BDT.U.Flow, BDT.U.Conc, BDT.U.Temp, BDT.U.Pres,
				   BDT.U.Wetn, BDT.U.Heat, BDT.U.Leng, BDT.U.Dens,
				   BDT.U.Visc, BDT.U.Volu, BDT.U.Spen)
		' The mass and heat flow factors are scaled by the stock factor derived from BalTime1.
		BDT.StockFact = GetStockFact(BDT.BalTime1) : uFactMF *= BDT.StockFact : uFactHF *= BDT.StockFact
		SLV.BilSlo = 0 : If BDT.C.n > 1 Then SLV.BilSlo = 1
		If BDT.nEnS > 0 Or BDT.HNode.n > 0 Or BDT.Exch.n > 0 Then SLV.BilTep = 1
		' The iteration counter and log are saved and cleared so the check starts from zero; both
		' are put back, with BDT, right after CheckStreamPhase.
		BDT.BasicSI = False : Dim Itp As Integer, LogB As String : Itp = SLV.IT : LogB = RF.LOG : SLV.IT = 0 : RF.LOG = ""
		Dim BDr As TypeBDT = CloneObj(BDT)
		UnitsBDT(True, True)
		Dim S(,) As String : S = {}
		Dim P(,) As String : CheckStreamPhase(True, P)
		SLV.IT = Itp : RF.LOG = LogB : BDT = CloneObj(BDr)
		' When the check returns no usable array, the message reports OK and nothing is exported.
		If Not IsArrayOK(P) Then ErrBeep() : MsgBox(Msg(2356, -1) & ": OK", MsgBoxStyle.Information) : Exit Sub
		Dim DataN, DataNb As String : DataN = Msg(2356, -1) : DataNb = "PHASES"
		' The header count follows the first bound of P, which is the column count; fixed captions
		' fill headers 1..9.
		Dim J As Integer : J = UBound(P) + 1
		Dim Hea(J) As String, Des(J) As String : Hea(1) = "Iter." : Hea(2) = "Stream" : Hea(3) = "Node"
		Hea(4) = "Property" : Hea(5) = "Model" : Hea(6) = "Error" : Hea(7) = "Error description"
		Hea(8) = "T - TE" : Hea(9) = "P - PE"
		For I As Integer = 1 To J : Des(I) = "@" : Next I
		Dim ShortNa() As String = {}, DesNa() As String = {}
		Dim MxA()(,) As String = {}, MxH()() As String = {}, MxF()() As String = {}
		J = UBound(Hea) - 2
		ReDim ShortNa(0) : ReDim DesNa(0) : ShortNa(0) = DataN : DesNa(0) = DataNb
		' Removes the "Error" column: header item 6 pairs with row 5 of P because headers are
		' one-based.
		DelVectItem(Hea, 6) : DelVectItem(Des, 6) : DelArrayRows(P, 5, 1)
		ReDim MxH(0) : ReDim MxF(0) : MxH(0) = Hea : MxF(0) = Des
		ReDim MxA(0) : MxA(0) = P ' Available matrix
		' The exported array is also kept in G_Exc.Arr.
		G_Exc.Arr = P
		PrepareExcelPath("PRINT")
		SaveExcelSheets(Frm, ShortNa, DesNa, MxH, MxF, MxA, 7)
	End Sub
	''' <summary>
	''' Returns True only when GetPrepIdx yields a positive index and that UDE entry's Used value is
	''' zero. A zero or negative index returns False.
	''' </summary>
	Public Function IsVarPrep(ByVal VarTP As String, ByVal Idx As Integer, Optional ByVal Idx2 As Integer = 0) As Boolean
		Dim ju As Integer : ju = GetPrepIdx(VarTP, Idx, Idx2) : If ju <= 0 Then Return False
		If BDT.UDE.Used(ju) = 0 Then Return True Else Return False
	End Function
End Module
End Namespace
