' Draws small vector pictograms of process equipment (coolers, exchangers, pumps, tanks, columns,
' turbines, valves and more) that stand for nodes, and supplies an English and a Czech name for
' each. DrawNodePict maps a picture number to one drawing routine and one pair of names; a
' negative number returns only the names, which CreatePictList uses to build the selection table
' by probing numbers upwards until one is unknown. Each drawing routine first normalises its frame
' with PreparePictParams, then places shapes at fixed fractions of that frame and hands them to
' the private primitives (DrawLine, DrawBox, DrawCircle, DrawEllipse, DrawArc, DrawPolygon,
' DrawBezier), which all paint on gr in OLE colour integers, mostly G_FColor. Module fields m_Pts
' and pts are scratch point buffers shared by all routines, and gr must be ready before any
' drawing call.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Namespace Torlafen.Net
''' <summary>
''' Holds no per-object state: the fields below are shared by every routine in the module, so
''' whatever one call leaves in m_Pts, pts or m_BackColor is what the next call starts with.
''' </summary>
Module MEE_Strips
	'
	'===========================================================================================================
	' M93_Strip.BAS ... MODULE FOR USER MODEL OF MASS AND ENERGY EXCHANGERS IN MOUSE I.X
	' - VIEW PRIMITIVES IN SLRM - METHODS
	'===========================================================================================================
	'
	'________________________ DECLARATION OF VARIABLES AND CONSTANTS ___________________________
	'
	Dim m_LightGray As Integer
	''' <summary>
	''' OLE colour of the dotted frame drawn around a node picture. DrawNodePict sets it from
	''' BColor, or from the form's BackColor when BColor is 0, just before drawing that frame.
	''' </summary>
	Dim m_BackColor As Integer
	''' <summary>
	''' Scratch polygon vertices. DrawNuclear resizes it to 4 points and DrawOilWell to 10, and each
	''' fills the whole array before handing it to DrawPolygon, so no routine depends on what
	''' another left in it.
	''' </summary>
	Dim pts() As Point		'array of points for polygon drawing
	''' <summary>
	''' Four slots for one cubic Bézier: start point, two control points, end point. Many routines
	''' change only slots 1 and 2 between two calls so that a mirrored curve reuses the same start
	''' and end; a new routine must set all four before its first DrawBezier, since the slots still
	''' hold the last routine's values.
	''' </summary>
	Dim m_Pts(3) As PointF	'array of points for bezier drawing
	'
	'-------------------------------- PROCEDURES AND FUNCTIONS  --------------------------------
	'
	'______________________________________ DRAW NODE PICTURE ____________________________________
	'
	Public Sub DrawNodePict(ByVal Frm As Form, ByVal Index As Integer, ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single, ByVal BColor As Integer, Optional ByRef vntPictDesc() As String = Nothing)
		'
		ReDim vntPictDesc(1)
		'----- DRAW BACK BOX
		If (Index > 0) Then	'draw back box
			' Runs only for a positive Index, the drawing mode: a negative Index asks for the
			' names alone, so no frame is painted for it. BColor is copied first so the test below
			' can replace a zero with the form's colour.
			m_BackColor = BColor 'overwrite in this picture form because fo "BLACK BACK COLOR IN NODE ICON WHEN IT IS MOVED"
			'
			'--- adjust box for picture formatting
			If (m_BackColor = 0) Then
				' A BColor of 0 means "use the form's own background", converted to the OLE
				' integer form that DrawBox turns back into a Color. Since black is also 0 as an
				' OLE value, black can never be requested as the frame colour; it always falls
				' back to the form colour.
				m_BackColor = ColorTranslator.ToOle(Frm.BackColor)
			Else : m_BackColor = BColor
			End If
			' Outer frame one pixel outside the picture rectangle, drawn one pixel wide and dotted
			' in the back colour.
			Call DrawBox(X1 - 1, Y1 - 1, X2 + 1, Y2 + 1, m_BackColor, False, 1, Drawing2D.DashStyle.Dot)
			' Fills the area one pixel inside the rectangle with white before any equipment
			' stroke, covering whatever was painted there earlier. The order matters: the strokes
			' drawn afterwards stay on top of the white card.
			Call DrawBox(X1 + 1, Y1 + 1, X2 - 1, Y2 - 1, RGB(255, 255, 255), True, 2, Drawing2D.DashStyle.Solid)
		End If
		'
		'--- actual node picture
		Select Case System.Math.Abs(Index)
			' Each case writes the English name to slot 0 and the Czech name to slot 1 of the
			' two-slot array made at the top of the routine, then leaves at once when Index is
			' negative, so listing callers get both names without any drawing. The case numbers
			' are the stored picture numbers: renumbering or removing one changes which picture
			' existing nodes show, and a gap ends CreatePictList's scan early.
			Case 1
				vntPictDesc(0) = "Water cooler"
				vntPictDesc(1) = "Vodní chladič"
				' This early exit for a negative Index also skips the Nothing assignment at the
				' end of the routine, which is what keeps the two names for a known number.
				If (Index < 0) Then Exit Sub
				Call DrawWCooler(Frm, X1, Y1, X2, Y2)
			Case 2
				vntPictDesc(0) = "Water cooler 2"
				vntPictDesc(1) = "Vodní chladič 2"
				If (Index < 0) Then Exit Sub
				Call DrawWCoolerV(Frm, X1, Y1, X2, Y2)
			Case 3
				vntPictDesc(0) = "Simple heat exchanger"
				vntPictDesc(1) = "Jednoduchý tepelný výměník"
				If (Index < 0) Then Exit Sub
				Call DrawHX(Frm, X1, Y1, X2, Y2)
			Case 4
				vntPictDesc(0) = "Simple heat exchanger 2"
				vntPictDesc(1) = "Jednoduchý tepelný výměník 2"
				If (Index < 0) Then Exit Sub
				Call DrawHXV(Frm, X1, Y1, X2, Y2)
			Case 5
				vntPictDesc(0) = "Simple furnace"
				vntPictDesc(1) = "Jednoduchá pec"
				If (Index < 0) Then Exit Sub
				Call DrawFurnace(Frm, X1, Y1, X2, Y2)
			Case 6
				vntPictDesc(0) = "Fan or blower"
				vntPictDesc(1) = "Ventilátor nebo dmychadlo"
				If (Index < 0) Then Exit Sub
				Call DrawFan(Frm, X1, Y1, X2, Y2)
			Case 7
				vntPictDesc(0) = "Spraying equipment"
				vntPictDesc(1) = "Rozprašovací zařízení"
				If (Index < 0) Then Exit Sub
				Call DrawSpray(Frm, X1, Y1, X2, Y2)
			Case 8
				vntPictDesc(0) = "Air cooler"
				vntPictDesc(1) = "Vzduchový chladič"
				If (Index < 0) Then Exit Sub
				Call DrawAirCooler(Frm, X1, Y1, X2, Y2)
			Case 9
				vntPictDesc(0) = "Axial fan"
				vntPictDesc(1) = "Ventilátor s axiálním prouděním"
				If (Index < 0) Then Exit Sub
				Call DrawFlowFan(Frm, X1, Y1, X2, Y2)
			Case 10
				vntPictDesc(0) = "Mixer"
				vntPictDesc(1) = "Mixer"
				If (Index < 0) Then Exit Sub
				Call DrawMixer(Frm, X1, Y1, X2, Y2)
			Case 11
				vntPictDesc(0) = "AC generator"
				vntPictDesc(1) = "Generátor střídavého proudu"
				If (Index < 0) Then Exit Sub
				Call DrawACgenerator(Frm, X1, Y1, X2, Y2)
			Case 12
				vntPictDesc(0) = "Pump"
				vntPictDesc(1) = "Čerpadlo"
				If (Index < 0) Then Exit Sub
				Call DrawPump(Frm, X1, Y1, X2, Y2)
			Case 13
				vntPictDesc(0) = "Pump 2"
				vntPictDesc(1) = "Čerpadlo 2"
				If (Index < 0) Then Exit Sub
				Call DrawPump2(Frm, X1, Y1, X2, Y2)
			Case 14
				vntPictDesc(0) = "Covered tank"
				vntPictDesc(1) = "Krytá nádrž"
				If (Index < 0) Then Exit Sub
				Call DrawCoveredTank(Frm, X1, Y1, X2, Y2)
			Case 15
				vntPictDesc(0) = "Gas holder, basic"
				vntPictDesc(1) = "Zásobník plynu, základní"
				If (Index < 0) Then Exit Sub
				Call DrawGasHolder(Frm, X1, Y1, X2, Y2)
			Case 16
				vntPictDesc(0) = "Hermetically sealed tank"
				vntPictDesc(1) = "Hermeticky uzavřená nádrž"
				If (Index < 0) Then Exit Sub
				Call DrawSealedTank(Frm, X1, Y1, X2, Y2)
			Case 17
				vntPictDesc(0) = "Floating roof tank"
				vntPictDesc(1) = "Nádrž s plovoucí střechou"
				If (Index < 0) Then Exit Sub
				Call DrawFloatingRoof(Frm, X1, Y1, X2, Y2)
			Case 18
				vntPictDesc(0) = "Plate exchanger"
				vntPictDesc(1) = "Deskový výměník"
				If (Index < 0) Then Exit Sub
				Call DrawPlate(Frm, X1, Y1, X2, Y2)
			Case 19
				vntPictDesc(0) = "Fixed tube exchanger"
				vntPictDesc(1) = "Výměník s pevnými čely"
				If (Index < 0) Then Exit Sub
				Call DrawFixTube(Frm, X1, Y1, X2, Y2)
			Case 20
				vntPictDesc(0) = "Flow head exchanger or U-tube exchanger"
				vntPictDesc(1) = "Výměník s plovoucími hlavami nebo s U-trubicí"
				If (Index < 0) Then Exit Sub
				Call DrawFloatingHead(Frm, X1, Y1, X2, Y2)
			Case 21
				vntPictDesc(0) = "Steam reboiler"
				vntPictDesc(1) = "Parní reboiler"
				If (Index < 0) Then Exit Sub
				' Number 21 draws DrawKettle; routine names do not follow the case labels, so the
				' mapping here is the only place that ties a number to a shape.
				Call DrawKettle(Frm, X1, Y1, X2, Y2)
			Case 22
				vntPictDesc(0) = "Simple vessel"
				vntPictDesc(1) = "Jednoduchá nádoba"
				If (Index < 0) Then Exit Sub
				Call DrawVessel(Frm, X1, Y1, X2, Y2)
			Case 23
				vntPictDesc(0) = "Separating drum (with cleaning filter)"
				vntPictDesc(1) = "Odlučovací buben (s čisticím filtrem)"
				If (Index < 0) Then Exit Sub
				Call DrawKnockOut(Frm, X1, Y1, X2, Y2)
			Case 24
				vntPictDesc(0) = "Column, simple"
				vntPictDesc(1) = "Kolona, jednoduchá"
				If (Index < 0) Then Exit Sub
				Call DrawTraycol(Frm, X1, Y1, X2, Y2)
			Case 25
				vntPictDesc(0) = "Compressor"
				vntPictDesc(1) = "Kompresor"
				If (Index < 0) Then Exit Sub
				Call DrawCompr(Frm, X1, Y1, X2, Y2)
			Case 26
				vntPictDesc(0) = "Cyclone or hydro-cyclone"
				vntPictDesc(1) = "Cyklon nebo hydrocyklon"
				If (Index < 0) Then Exit Sub
				Call DrawCyclone(Frm, X1, Y1, X2, Y2)
			Case 27
				vntPictDesc(0) = "Steam ejector"
				vntPictDesc(1) = "Parní elektor"
				If (Index < 0) Then Exit Sub
				Call DrawEjector(Frm, X1, Y1, X2, Y2)
			Case 28
				vntPictDesc(0) = "Air cooler 2"
				vntPictDesc(1) = "Vzduchový chladič 2"
				If (Index < 0) Then Exit Sub
				Call DrawAirForced(Frm, X1, Y1, X2, Y2)
			Case 29
				vntPictDesc(0) = "Air cooler 3"
				vntPictDesc(1) = "Vzduchový chladič 3"
				If (Index < 0) Then Exit Sub
				Call DrawAirInduced(Frm, X1, Y1, X2, Y2)
			Case 30
				vntPictDesc(0) = "Clarifier or settling tank"
				vntPictDesc(1) = "Čeřicí nebo usazovací nádrž"
				If (Index < 0) Then Exit Sub
				Call DrawSettling(Frm, X1, Y1, X2, Y2)
			Case 31
				vntPictDesc(0) = "Container for mixing liquids, simple"
				vntPictDesc(1) = "Nádoba na směšování kapalin, jednoduchá"
				If (Index < 0) Then Exit Sub
				Call DrawFluidcont(Frm, X1, Y1, X2, Y2)
			Case 32
				vntPictDesc(0) = "Reactor or absorber"
				vntPictDesc(1) = "Reakční nebo absorpční nádoba, jednoduchá"
				If (Index < 0) Then Exit Sub
				Call DrawReactor(Frm, X1, Y1, X2, Y2)
			Case 33
				vntPictDesc(0) = "Autoclave"
				vntPictDesc(1) = "Autokláv"
				If (Index < 0) Then Exit Sub
				Call DrawAutoclave(Frm, X1, Y1, X2, Y2)
			Case 34
				vntPictDesc(0) = "Piston pump"
				vntPictDesc(1) = "Pístové čerpadlo"
				If (Index < 0) Then Exit Sub
				Call DrawRecipr(Frm, X1, Y1, X2, Y2)
			Case 35
				vntPictDesc(0) = "Piston pump 2"
				vntPictDesc(1) = "Pístové čerpadlo 2"
				If (Index < 0) Then Exit Sub
				Call DrawReciprH(Frm, X1, Y1, X2, Y2)
			Case 36
				vntPictDesc(0) = "Column, detailed"
				vntPictDesc(1) = "Kolona, podrobná"
				If (Index < 0) Then Exit Sub
				Call DrawColumn(Frm, X1, Y1, X2, Y2)
			Case 37
				vntPictDesc(0) = "Coal boiler"
				vntPictDesc(1) = "Uhelný kotel"
				If (Index < 0) Then Exit Sub
				Call DrawBoiler(Frm, X1, Y1, X2, Y2)
			Case 38
				vntPictDesc(0) = "Cooling tower"
				vntPictDesc(1) = "Chladicí věž"
				If (Index < 0) Then Exit Sub
				Call DrawCoolingTower(Frm, X1, Y1, X2, Y2)
			Case 39
				vntPictDesc(0) = "Turbine"
				vntPictDesc(1) = "Turbína"
				If (Index < 0) Then Exit Sub
				Call DrawTurbine(Frm, X1, Y1, X2, Y2)
			Case 40
				vntPictDesc(0) = "Turbine 2"
				vntPictDesc(1) = "Turbína 2"
				If (Index < 0) Then Exit Sub
				Call DrawTurbine2(Frm, X1, Y1, X2, Y2)
			Case 41
				vntPictDesc(0) = "Turbine 3"
				vntPictDesc(1) = "Turbína 3"
				If (Index < 0) Then Exit Sub
				' Number 41 is drawn by DrawTurbine3, which splits the frame and calls the two
				' single turbine routines, one per half.
				Call DrawTurbine3(Frm, X1, Y1, X2, Y2)
			Case 42
				vntPictDesc(0) = "Stack"
				vntPictDesc(1) = "Komín"
				If (Index < 0) Then Exit Sub
				Call DrawStack(Frm, X1, Y1, X2, Y2)
			Case 43
				vntPictDesc(0) = "Pump 3"
				vntPictDesc(1) = "Čerpadlo 3"
				If (Index < 0) Then Exit Sub
				Call DrawPump3(Frm, X1, Y1, X2, Y2)
			Case 44
				vntPictDesc(0) = "Safety valve"
				vntPictDesc(1) = "Pojistný ventil"
				If (Index < 0) Then Exit Sub
				Call DrawSafetyValve(Frm, X1, Y1, X2, Y2)
			Case 45
				vntPictDesc(0) = "Control valve"
				vntPictDesc(1) = "Regulační ventil"
				If (Index < 0) Then Exit Sub
				Call DrawControlValve(Frm, X1, Y1, X2, Y2)
			Case 46
				vntPictDesc(0) = "Control valve 2"
				vntPictDesc(1) = "Regulační ventil 2"
				If (Index < 0) Then Exit Sub
				Call DrawControlValve2(Frm, X1, Y1, X2, Y2)
			Case 47
				vntPictDesc(0) = "Electrostatic precipitator"
				vntPictDesc(1) = "Elektrostatický odlučovač"
				If (Index < 0) Then Exit Sub
				Call DrawPrecipitator(Frm, X1, Y1, X2, Y2)
			Case 48
				vntPictDesc(0) = "Exchanger tubes"
				vntPictDesc(1) = "Trubky výměníku"
				If (Index < 0) Then Exit Sub
				Call DrawTubes(Frm, X1, Y1, X2, Y2)
			Case 49
				vntPictDesc(0) = "Exchanger tubes 2"
				vntPictDesc(1) = "Trubky výměníku 2"
				If (Index < 0) Then Exit Sub
				Call DrawTubes2(Frm, X1, Y1, X2, Y2)
			Case 50
				vntPictDesc(0) = "Exchanger shell"
				vntPictDesc(1) = "Plášť výměníku"
				If (Index < 0) Then Exit Sub
				Call DrawShell(Frm, X1, Y1, X2, Y2)
			Case 51
				vntPictDesc(0) = "Nuclear equipment"
				vntPictDesc(1) = "Nukleární zařízení"
				If (Index < 0) Then Exit Sub
				Call DrawNuclear(Frm, X1, Y1, X2, Y2)
			Case 52
				vntPictDesc(0) = "Coal wagon"
				vntPictDesc(1) = "Uhelný vagón"
				If (Index < 0) Then Exit Sub
				Call DrawCoalWagon(Frm, X1, Y1, X2, Y2)
			Case 53
				vntPictDesc(0) = "Photovoltaics"
				vntPictDesc(1) = "Fotovoltaika"
				If (Index < 0) Then Exit Sub
				Call DrawPhotovoltaics(Frm, X1, Y1, X2, Y2)
			Case 54
				vntPictDesc(0) = "Wind turbine"
				vntPictDesc(1) = "Větrná turbína"
				If (Index < 0) Then Exit Sub
				Call DrawWindTurbine(Frm, X1, Y1, X2, Y2)
			Case 55
				vntPictDesc(0) = "Hydroelectric power station"
				vntPictDesc(1) = "Vodní elektrárna"
				If (Index < 0) Then Exit Sub
				Call DrawHydroelectric(Frm, X1, Y1, X2, Y2)
			Case 56
				vntPictDesc(0) = "Oil well"
				vntPictDesc(1) = "Ropný vrt"
				If (Index < 0) Then Exit Sub
				Call DrawOilWell(Frm, X1, Y1, X2, Y2)
			' Unknown numbers, 0, and anything beyond the last case land here with two empty
			' names. For a positive unknown Index the frame from above is still drawn but no
			' equipment appears inside it.
			Case Else
				vntPictDesc(0) = ""
				vntPictDesc(1) = ""
		End Select
		'
		If (Index < 0) Then		'return only view description
			' Only an unmatched negative Index gets this far, because every matched case has
			' already left. Handing back Nothing instead of the two blanks marks the number as
			' unknown, and that is the result CreatePictList stops on.
			vntPictDesc = Nothing
			Exit Sub
		End If
		' Asks the form to repaint once drawing is done; label-only calls never reach it, so
		' listing the names does not cause a repaint.
		Call Frm.Refresh()
	End Sub
	'
	'_______________________________________________________________________________________
	'
	Public Sub CreatePictList(ByVal Frm As Form, ByRef Pict2D(,) As String)
		'
		ReDim Pict2D(100, 1)
		' Builds the picture table: row i holds the picture number as text in column 0 and its
		' name in column 1, row 0 stays empty. The table starts with 101 rows, so at most 100
		' pictures can be listed.
		Dim vntPictDesc() As String
		Dim i, nOK As Integer
		' Starts as an empty array; DrawNodePict resizes it to two slots on every call anyway and
		' may hand back Nothing in its place.
		ReDim vntPictDesc(-1)
		'
		nOK = 0
		' Probes numbers 1, 2, 3 and on with a negative Index and a zero-size frame, so nothing is
		' drawn and Frm is only passed through. With the 56 cases of DrawNodePict, number 57 comes
		' back unmatched and the loop ends with nOK = 56.
		For i = 1 To UBound(Pict2D)
			Call DrawNodePict(Frm, -i, 0, 0, 0, 0, 0, vntPictDesc)
			' Stops at the first number DrawNodePict does not know, so a gap in the case numbers
			' would hide every picture after it.
			If (IsArrayOK(vntPictDesc) = False) Then Exit For
			' Str puts a leading space before a non-negative number, so row 5 holds " 5"; code
			' that matches against this column must trim it or build its keys the same way.
			Pict2D(i, 0) = Str(i)
			Pict2D(i, 1) = vntPictDesc(1)
			' Language 1 keeps the Czech name from slot 1; any other USR.Lang value replaces it
			' with the English name from slot 0.
			If (USR.Lang <> 1) Then Pict2D(i, 1) = vntPictDesc(0)
			' nOK tracks the last row actually filled, so it is the row bound handed on below.
			nOK = i
		Next i
		' Passes the last filled row and column bound 1 to RedimPreserveStr2. When not even number
		' 1 is known, this is skipped and the table keeps its 101 empty rows.
		If (nOK > 0) Then Call RedimPreserveStr2(Pict2D, nOK, 1)
	End Sub
	'
	'_______________________________________________________________________________________
	'				SOME COMMON BASIC PROCEDURES FOR PICTURE DRAWING
	'_______________________________________________________________________________________
	'
	Public Sub PreparePictParams(ByRef X1 As Single, ByRef Y1 As Single, ByRef X2 As Single, ByRef Y2 As Single, ByRef cx As Single, ByRef cy As Single, ByRef Radius As Single, Optional ByRef Width As Single = Nothing, Optional ByRef Height As Single = Nothing)
		'
		If (X2 < X1) Then Call Swap(X1, X2)
		' Corner pairs arrive by reference and Swap is applied when a pair is reversed, so later
		' code can treat X1,Y1 as the top-left corner; the shape routines build everything as X1
		' plus a fraction of w and Y1 plus a fraction of h on that basis.
		If (Y2 < Y1) Then Call Swap(Y1, Y2)
		' The centre is the midpoint of the frame; the round pictures measure everything from it,
		' the box-like ones from X1,Y1.
		cx = (X1 + X2) / 2
		cy = (Y1 + Y2) / 2
		' Radius becomes half of the shorter side, so a circle of that radius around the centre
		' always fits the frame. Example: corners (10,20) and (50,40) give cx 30, cy 30,
		' half-width 20 and half-height 10, so Radius is 10, Width 40 and Height 20.
		Radius = X2 - cx
		If (Radius > Y2 - cy) Then Radius = Y2 - cy
		' Width and Height are optional by-reference outputs; routines that only need a circle
		' omit them and work from cx, cy and Radius alone.
		Width = X2 - X1
		Height = Y2 - Y1
	End Sub
    ''' <summary>
    ''' Draws one cubic Bézier from pt0 to pt3 with pt1 and pt2 as control points, always black and
    ''' two pixels wide, unlike the other primitives which take a colour.
    ''' </summary>
    Public Sub DrawBezier(ByVal pt0 As PointF, pt1 As PointF, ByVal pt2 As PointF, ByVal pt3 As PointF)
        '
        Dim plyPen As Pen = New Pen(Color.Black, 2) 'Color, width
        ' Anti-aliasing is switched on for gr and not switched back, so strokes drawn afterwards
        ' by DrawLine or DrawBox are smoothed as well.
        gr.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        gr.DrawBezier(plyPen, pt0, pt1, pt2, pt3)
        plyPen.Dispose()
    End Sub
    ''' <summary>
    ''' Straight stroke in an OLE colour. DPW is the pen width and DStyle the dash pattern; both
    ''' default to a solid two-pixel line, which most shape routines rely on by leaving them out.
    ''' </summary>
    Private Sub DrawLine(ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double, ByVal Color As Integer, Optional ByVal DPW As Integer = 2, Optional ByVal DStyle As Drawing2D.DashStyle = Drawing2D.DashStyle.Solid)
        '
        Dim LineColor As System.Drawing.Color = ColorTranslator.FromOle(Color)
        Dim LinePen As Pen = New Pen(LineColor, DPW)
        '
        LinePen.StartCap = Drawing2D.LineCap.Round
        LinePen.EndCap = Drawing2D.LineCap.Round
        LinePen.DashStyle = DStyle
        ' Coordinates are rounded to whole pixels with CInt, which rounds halves to the even
        ' neighbour: 2.5 becomes 2 and 3.5 becomes 4, so points of small pictures can shift by a
        ' pixel.
        gr.DrawLine(LinePen, CInt(X1), CInt(Y1), CInt(X2), CInt(Y2))
        ' Each call builds and disposes its own pen, so no drawing object outlives the call.
        LinePen.Dispose()
    End Sub
    ''' <summary>
    ''' Draws a four-sided outline whose diagonal runs from (X0,Y0) to (X2,Y2), with one side length
    ''' given by Width or Height and the other derived from the diagonal; with neither given it
    ''' falls back to an axis-aligned box in G_FColor.
    ''' </summary>
    Private Sub DrawInclinedBox(ByVal Frm As Object, ByVal X0 As Double, ByVal Y0 As Double, ByVal X2 As Double, ByVal Y2 As Double, Optional ByVal DPW As Integer = 2, Optional ByVal Width As Double = Nothing, Optional ByVal Height As Double = Nothing)
        '     
        Dim X1, Y1, X3, Y3, X4, Y4 As Double
        ' Both sizes at zero, their default, means no inclination was asked for.
        If (Width = 0 And Height = 0) Then
            Call DrawBox(X0, Y0, X2, Y2, G_FColor, False)
            Exit Sub
        End If
        '
        Dim a, abs, b, del1, del2, alfa, alfa1, alfa2, beta As Double
        '
        Const gama As Double = Math.PI
        '
        a = X2 - X0
        ' abs is the length of the diagonal. Example: a = 30 and b = 40 give abs = 50; with Width
        ' 30 the missing Height becomes sqrt(2500 - 900) = 40. A given side longer than the
        ' diagonal makes the square-root argument negative.
        b = Y2 - Y0
        abs = Math.Sqrt(a * a + b * b)
        If (Height = 0) Then Height = Math.Sqrt(abs * abs - Width * Width)
        If (Width = 0) Then Width = Math.Sqrt(abs * abs - Height * Height)
        ' GetAngle is given the sides of the two triangles formed by the diagonal: first its x and
        ' y projections, then the two box sides. del1 is pi minus both results and is used below
        ' as an angle in radians for Cos and Sin.
        alfa1 = GetAngle(a, abs, b, alfa)
        alfa2 = GetAngle(Height, abs, Width, beta)
        del1 = gama - alfa1 - alfa2
        del2 = 180 - alfa - beta
        '
        X1 = X2 + Height * Math.Cos(del1)
        Y1 = Y2 - Height * Math.Sin(del1)
        ' Edges go from X0 to corner 1, to X2, to corner 3 and back to X0, closing the loop.
        Call DrawLine(CSng(X0), CSng(Y0), CSng(X1), CSng(Y1), G_FColor, 2)
        Call DrawLine(X1, Y1, X2, Y2, G_FColor)
        X3 = X0 - Height * Math.Cos(del1)
        Y3 = Y0 + Height * Math.Sin(del1)
        Call DrawLine(X2, Y2, X3, Y3, G_FColor)
        Call DrawLine(X3, Y3, X0, Y0, G_FColor)
    End Sub
    ''' <summary>
    ''' Axis-aligned rectangle from (X1,Y1) to (X2,Y2), either filled or outlined, never both; a
    ''' filled box with a border takes two calls, fill first. Width and height are plain
    ''' differences, so the corners must already be ordered.
    ''' </summary>
    Private Sub DrawBox(ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double, ByVal Color As Integer, ByVal ToFill As Boolean, Optional ByVal DPW As Integer = 2, Optional ByVal DStyle As Drawing2D.DashStyle = Drawing2D.DashStyle.Solid)
        Dim LineColor As System.Drawing.Color = ColorTranslator.FromOle(Color)
        Dim LinePen As Pen = New Pen(LineColor, DPW)
        Dim LineBrush As SolidBrush = New SolidBrush(LineColor)
        LinePen.DashStyle = DStyle
        If (ToFill) Then
            ' The fill covers exactly the rounded rectangle, while an outline straddles the edge
            ' by half the pen width on each side.
            gr.FillRectangle(LineBrush, New Rectangle(CInt(X1), CInt(Y1), CInt(X2 - X1), CInt(Y2 - Y1)))
        Else
            ' DStyle only affects this outlined branch; a filled box ignores it.
            gr.DrawRectangle(LinePen, New Rectangle(CInt(X1), CInt(Y1), CInt(X2 - X1), CInt(Y2 - Y1)))
        End If
        LineBrush.Dispose()
        LinePen.Dispose()
    End Sub
    ''' <summary>
    ''' Circle given by centre and radius R2; its bounding square starts at (cx - R2, cy - R2) with
    ''' side 2 * R2. Outline mode switches gr to anti-aliasing, fill mode leaves gr's smoothing as
    ''' it found it.
    ''' </summary>
    Private Sub DrawCircle(ByVal cx As Single, ByVal cy As Single, ByVal R2 As Single, ByVal Color As Integer, ByVal ToFill As Boolean, Optional ByVal DPW As Integer = 2)
        Dim LineColor As System.Drawing.Color = ColorTranslator.FromOle(Color)
        Dim DStyle As Drawing2D.DashStyle = Drawing2D.DashStyle.Solid
        Dim LineBrush As SolidBrush = New SolidBrush(LineColor)
        Dim LinePen As Pen = New Pen(LineColor, DPW)
        If ToFill Then
            ' Filled circles get no outline, so a ring or a wheel with an axle takes an outlined
            ' circle followed by a smaller filled one on the same centre, as DrawCoalWagon does.
            gr.FillEllipse(LineBrush, cx - R2, cy - R2, 2 * R2, 2 * R2)
        Else
            LinePen.DashStyle = DStyle
            gr.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            gr.DrawEllipse(LinePen, cx - R2, cy - R2, 2 * R2, 2 * R2)
        End If
        LineBrush.Dispose()
        LinePen.Dispose()
    End Sub
    ''' <summary>
    ''' Ellipse inside the box from (X1,Y1) to (X2,Y2); unlike DrawCircle it takes corners, not a
    ''' centre and radius.
    ''' </summary>
    Private Sub DrawEllipse(ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single, ByVal Color As Integer, ByVal ToFill As Boolean, Optional ByVal DPW As Integer = 1)
        ' DPW is set to 2 before the pen is built, so an outlined ellipse is always two pixels
        ' wide whatever the caller passes.
        DPW = 2
        Dim LineColor As System.Drawing.Color = ColorTranslator.FromOle(Color)
        Dim DStyle As Drawing2D.DashStyle = Drawing2D.DashStyle.Solid
        Dim LineBrush As SolidBrush = New SolidBrush(LineColor)
        Dim LinePen As Pen = New Pen(LineColor, DPW)
        If ToFill Then
            gr.FillEllipse(LineBrush, X1, Y1, X2 - X1, Y2 - Y1)
        Else
            LinePen.DashStyle = DStyle
            gr.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            gr.DrawEllipse(LinePen, X1, Y1, X2 - X1, Y2 - Y1)
        End If
        LineBrush.Dispose()
        LinePen.Dispose()
    End Sub
    ''' <summary>
    ''' Arc of the circle of radius R2 around (cx,cy). Angles are in degrees, measured clockwise on
    ''' screen from the positive x axis, and a negative sweep runs anticlockwise: start 0 with sweep
    ''' 180 gives the lower half, start 0 with sweep -180 the upper half, start 90 with sweep 180
    ''' the left half and start 270 with sweep 180 the right half.
    ''' </summary>
    Private Sub DrawArc(ByVal cx As Single, ByVal cy As Single, ByVal R2 As Single, ByVal Color As Integer, ByVal startAngle As Single, ByVal sweepAngle As Single, Optional ByVal DPW As Integer = 1)
        Dim LineColor As System.Drawing.Color = ColorTranslator.FromOle(Color)
        Dim DStyle As Drawing2D.DashStyle = Drawing2D.DashStyle.Solid
        Dim LineBrush As SolidBrush = New SolidBrush(LineColor)
        Dim LinePen As Pen = New Pen(LineColor, DPW)
        LinePen.DashStyle = DStyle
        gr.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        '----- create rectangle to draw
        Dim rect As Rectangle = New Rectangle(CInt(cx - R2), CInt(cy - R2), CInt(2 * R2), CInt(2 * R2))
        gr.DrawArc(LinePen, rect, startAngle, sweepAngle)
        LineBrush.Dispose()
        LinePen.Dispose()
    End Sub
    ''' <summary>
    ''' Closed polygon through pts: the outline is drawn first and then, when ToFill is set (the
    ''' default), filled in the same colour over it. The parameter pts hides the module field of the
    ''' same name, which is what callers in this module pass in.
    ''' </summary>
    Private Sub DrawPolygon(ByVal pts() As Point, ByVal FColor As Integer, Optional ByVal ToFill As Boolean = True, Optional ByVal DPW As Integer = 2)
        Dim DStyle As Drawing2D.DashStyle = Drawing2D.DashStyle.Solid
        Dim LineColor As System.Drawing.Color = ColorTranslator.FromOle(FColor)
        Dim LinePen As Pen = New Pen(LineColor, DPW)
        Dim LineBrush As SolidBrush = New SolidBrush(LineColor)

        gr.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        gr.DrawPolygon(LinePen, pts)
        If ToFill Then
            gr.FillPolygon(LineBrush, pts)
        End If
        LineBrush.Dispose()
        LinePen.Dispose()
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawWCooler(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal x As Single, ByVal y As Single)
        '
        Dim cx, cy, R2 As Single
        Dim X3, Y3, X4, Y4, X5, Y5, X6, Y6, Width, Height As Single
        ' Reduces the frame to centre and radius. The picture is a circle crossed by a zigzag coil
        ' that rises from the bottom, and an arrowhead at the coil's lower right end.
        Call PreparePictParams(X1, Y1, x, y, cx, cy, R2)
        Call DrawCircle(cx, cy, R2, G_FColor, False, 2)
        ' X4,Y4 (upper right of the coil) and X5,Y5 (bottom of the circle straight below it)
        ' define the last coil segment, and X3,Y3 keeps that bottom point as the arrow's tip. CInt
        ' snaps them to whole pixels, matching the integer arguments passed to UhelVektoru.
        X4 = CInt(cx + R2 / 2)
        Y4 = CInt(cy - R2 / 2)
        X5 = X4
        Y5 = CInt(cy + R2)
        X3 = X5
        Y3 = Y5
        Call DrawLine(cx - R2 / 2, cy + R2, cx - R2 / 2, cy - R2 / 2, G_FColor)
        Call DrawLine(cx - R2 / 2, cy - R2 / 2, cx, cy + R2 / 4, G_FColor)
        Call DrawLine(cx, cy + R2 / 4, X4, cy - R2 / 2, G_FColor)
        ' The last segment stops R2/4 short of the tip, which equals the arrow length Width
        ' whenever the 300 cap does not apply, so the line ends at the arrowhead's base.
        Call DrawLine(X4, Y4, X5, Y5 - R2 / 4, G_FColor)
        ' Arrow length is a quarter of the radius, at most 300, and its half-width a third of
        ' that. Example: R2 = 24 gives Width 6 and Height 2.
        Width = R2 / 4
        If (Width > 300) Then Width = 300
        Height = Width / 3
        ' gama is the direction returned by UhelVektoru for the segment from (X4,Y4) to (X5,Y5);
        ' its cosine and sine below move along and across that direction.
        Dim gama As Double = UhelVektoru(CInt(X4), CInt(Y4), CInt(X5), CInt(Y5))
        Dim cosg, sing As Single
        cosg = Math.Cos(gama)
        sing = Math.Sin(gama)
        ' X4..Y5 are reused for the two base corners: each sits Width back from the tip along (cos
        ' gama, sin gama) and Height to one side of it.
        X4 = X5 - cosg * Width - sing * Height
        Y4 = Y5 - sing * Width + cosg * Height
        X5 = X5 - cosg * Width + sing * Height
        Y5 = Y5 - sing * Width - cosg * Height
        ' Width is R2/4, or capped at 300 only when R2 exceeds 1200, so this exit is taken only
        ' when R2 is zero or negative, as for an empty frame.
        If (R2 <= Width) Then Exit Sub
        ' Three edges give the outline of the arrowhead; it is not filled.
        Call DrawLine(X3, Y3, X4, Y4, G_FColor)
        Call DrawLine(X4, Y4, X5, Y5, G_FColor)
        Call DrawLine(X5, Y5, X3, Y3, G_FColor)
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawWCoolerV(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal x As Single, ByVal y As Single)
        '
        Dim cx, cy, R2 As Single
        Dim X3, Y3, X4, Y4, X5, Y5, X6, Y6, Width, Height As Single
        ' Same coil and arrow as DrawWCooler, turned a quarter: the coil enters horizontally from
        ' the left edge at cy - R2/2, zigzags through the centre and leaves leftwards at cy +
        ' R2/2, with the arrow tip at (cx - R2, cy + R2/2).
        Call PreparePictParams(X1, Y1, x, y, cx, cy, R2)
        Call DrawCircle(cx, cy, R2, G_FColor, False, 2)
        X4 = CInt(cx + R2 / 2)
        Y4 = CInt(cy + R2 / 2)
        X5 = CInt(cx - R2)
        Y5 = CInt(cy + R2 / 2)
        Call DrawLine(cx - R2, cy - R2 / 2, cx + R2 / 2, cy - R2 / 2, G_FColor)
        Call DrawLine(cx + R2 / 2, cy - R2 / 2, cx - R2 / 2, cy, G_FColor)
        Call DrawLine(cx - R2 / 2, cy, cx + R2 / 2, Y5, G_FColor)
        ' Ends R2/4 before the tip, the uncapped arrow length, as in DrawWCooler.
        Call DrawLine(X4, Y5, X5 + R2 / 4, Y5, G_FColor)
        Width = R2 / 4
        If (Width > 300) Then Width = 300
        Height = Width / 3
        X3 = X5
        Y3 = Y5
        ' The direction comes from the segment (X4,Y4)-(X5,Y5), both at cy + R2/2, so the
        ' arrowhead lies flat.
        Dim gama As Double = UhelVektoru(CInt(X4), CInt(Y4), CInt(X5), CInt(Y5))
        Dim cosg, sing As Single
        cosg = Math.Cos(gama)
        sing = Math.Sin(gama)
        X4 = X5 - cosg * Width - sing * Height
        Y4 = Y5 - sing * Width + cosg * Height
        X5 = X5 - cosg * Width + sing * Height
        Y5 = Y5 - sing * Width - cosg * Height
        ' Exits only for a zero or negative radius, as in DrawWCooler.
        If (R2 <= Width) Then Exit Sub
        Call DrawLine(X3, Y3, X4, Y4, G_FColor)
        Call DrawLine(X4, Y4, X5, Y5, G_FColor)
        Call DrawLine(X5, Y5, X3, Y3, G_FColor)
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawHX(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal x As Single, ByVal y As Single, Optional ByVal DPW As Integer = 2)
        '
        Dim cx, cy, R2 As Single
        ' Circle with a line crossing it from left to right that kinks through the centre: edge,
        ' then R2/2 left of centre, up to R2/2 above the centre, straight down to R2/2 below it,
        ' back to the axis R2/2 right of centre and out to the right edge. DPW reaches every
        ' stroke so the picture can be drawn thinner.
        Call PreparePictParams(X1, Y1, x, y, cx, cy, R2)
        Call DrawCircle(cx, cy, R2, G_FColor, False, DPW)
        Call DrawLine(cx - R2, cy, cx - R2 / 2, cy, G_FColor, DPW)
        Call DrawLine(cx - R2 / 2, cy, cx, cy - R2 / 2, G_FColor, DPW)
        Call DrawLine(cx, cy - R2 / 2, cx, cy + R2 / 2, G_FColor, DPW)
        Call DrawLine(cx, cy + R2 / 2, cx + R2 / 2, cy, G_FColor, DPW)
        Call DrawLine(cx + R2 / 2, cy, cx + R2, cy, G_FColor, DPW)
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawHXV(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal x As Single, ByVal y As Single, Optional ByVal DPW As Integer = 2)
        '
        Dim cx, cy, R2 As Single
        ' The same crossing turned to run from the top edge to the bottom edge, with its kink made
        ' of a horizontal stroke across the centre.
        Call PreparePictParams(X1, Y1, x, y, cx, cy, R2)
        Call DrawCircle(cx, cy, R2, G_FColor, False, DPW)
        Call DrawLine(cx, cy - R2, cx, cy - R2 / 2, G_FColor, DPW)
        Call DrawLine(cx, cy - R2 / 2, cx + R2 / 2, cy, G_FColor, DPW)
        Call DrawLine(cx + R2 / 2, cy, cx - R2 / 2, cy, G_FColor, DPW)
        Call DrawLine(cx - R2 / 2, cy, cx, cy + R2 / 2, G_FColor, DPW)
        Call DrawLine(cx, cy + R2 / 2, cx, cy + R2, G_FColor, DPW)
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawFurnace(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal x As Single, ByVal y As Single)
        '
        Dim cx, cy, R2, w, h As Single
        ' Works from the frame's own width and height instead of a radius, so the picture
        ' stretches with the frame; everything is measured up from the bottom edge y.
        Call PreparePictParams(X1, Y1, x, y, cx, cy, R2, w, h)
        Call DrawLine(X1, y, x, y, G_FColor)
        ' Each side wall rises half the height, slants inwards by a third of the width over the
        ' next quarter, then rises to the top, leaving a flue w/3 wide. Example: X1 0, w 60, h 80
        ' gives walls 40 high, slopes reaching x 20 and x 40 at 60 above the floor, and flue walls
        ' up to the top.
        Call DrawLine(X1, y, X1, y - h / 2, G_FColor)
        Call DrawLine(X1, y - h / 2, X1 + w / 3, y - 3 * h / 4, G_FColor)
        Call DrawLine(X1 + w / 3, y - 3 * h / 4, X1 + w / 3, y - h, G_FColor)
        Call DrawLine(x, y, x, y - h / 2, G_FColor)
        Call DrawLine(x, y - h / 2, x - w / 3, y - 3 * h / 4, G_FColor)
        Call DrawLine(x - w / 3, y - 3 * h / 4, x - w / 3, y - h, G_FColor)
        ' A short stem from the floor with a small ellipse above it marks the middle: the ellipse
        ' is w/6 wide and lies between h/7 and h/5 above the floor.
        Call DrawLine(cx, y, cx, y - h / 7, G_FColor)
        Call DrawEllipse(cx - w / 12, y - h / 5, cx + w / 12, y - h / 7, G_FColor, False)
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawFan(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal x As Single, ByVal y As Single)
        '
        Dim cx, cy, R2, w, h As Single
        ' Two pairs of Bézier curves form leaf-shaped blades meeting at the centre, one pair
        ' reaching the left edge and one the right, with a short vertical shaft. All bulges are
        ' fractions of cx - X1, which is half the width.
        Call PreparePictParams(X1, Y1, x, y, cx, cy, R2, w, h)
        m_Pts(0).X = cx
        m_Pts(0).Y = cy
        m_Pts(1).X = cx - w / 5
        ' Example: width 60 gives cx - X1 = 30, so the control points sit 6 and 5 pixels off the
        ' centre line and each curve bulges (0 + 3*6 + 3*5 + 0)/8, about 4 pixels, at its middle.
        m_Pts(1).Y = cy + (cx - X1) / 5
        m_Pts(2).X = X1
        m_Pts(2).Y = cy + (cx - X1) / 6
        m_Pts(3).X = X1
        m_Pts(3).Y = cy
        Call DrawBezier(m_Pts(0), m_Pts(1), m_Pts(2), m_Pts(3))    'front up
        ' Only the control points change for the mirrored curve; slots 0 and 3 still hold the
        ' centre and the blade tip from the call before.
        m_Pts(1).X = cx - w / 5
        m_Pts(1).Y = cy - (cx - X1) / 5
        m_Pts(2).X = X1
        m_Pts(2).Y = cy - (cx - X1) / 6
        Call DrawBezier(m_Pts(0), m_Pts(1), m_Pts(2), m_Pts(3))    'front down
        '...............................
        m_Pts(0).X = cx
        m_Pts(0).Y = cy
        m_Pts(1).X = cx + w / 5
        m_Pts(1).Y = cy + (cx - X1) / 5
        m_Pts(2).X = x
        m_Pts(2).Y = cy + (cx - X1) / 6
        m_Pts(3).X = x
        m_Pts(3).Y = cy
        Call DrawBezier(m_Pts(0), m_Pts(1), m_Pts(2), m_Pts(3))    'back up
        m_Pts(1).X = cx + w / 5
        m_Pts(1).Y = cy - (cx - X1) / 5
        m_Pts(2).X = x
        m_Pts(2).Y = cy - (cx - X1) / 6
        Call DrawBezier(m_Pts(0), m_Pts(1), m_Pts(2), m_Pts(3))    'back down
        ' The shaft runs a fifth of the half-width above the centre and a third of it below.
        Call DrawLine(cx, cy - (cx - X1) / 5, cx, cy + (cx - X1) / 3, G_FColor) 'shaft
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawSpray(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal x As Single, ByVal y As Single, Optional ByVal DPW As Integer = 2)
        '
        Dim cx, cy, R2, w, h As Single
        Call PreparePictParams(X1, Y1, x, y, cx, cy, R2, w, h)
        '----- input
        Call DrawLine(X1, cy - h / 4, cx + w / 4, cy - h / 4, G_FColor, DPW)
        Call DrawLine(cx + w / 4, cy - h / 4, cx + w / 4, cy + h / 6, G_FColor, DPW)
        Call DrawLine(cx + w / 4, cy + h / 6, cx, CSng(cy + 0.4 * h), G_FColor, DPW)
        '----- output
        Call DrawLine(cx + w / 4, cy + h / 6, x, CSng(cy + 0.4 * h), G_FColor, DPW)
        Call DrawLine(cx + w / 4, cy + h / 6, CSng(X1 + 0.66 * w), y, G_FColor, DPW)
        Call DrawLine(cx + w / 4, cy + h / 6, CSng(X1 + 0.83 * w), y, G_FColor, DPW)
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawAirCooler(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal x As Single, ByVal y As Single)
        '
        Dim cx, cy, R2, w, h As Single
        ' The blades of DrawFan pulled in by a tenth of the width on each side, inside a rectangle
        ' spanning the full width. Its top and bottom, cy - w/6 and cy + w/5, derive from the
        ' width alone, so on a tall frame the rectangle does not reach the top or bottom edge.
        Call PreparePictParams(X1, Y1, x, y, cx, cy, R2, w, h)
        m_Pts(0).X = cx
        m_Pts(0).Y = cy
        m_Pts(1).X = cx - w / 5
        m_Pts(1).Y = cy + (cx - X1) / 5
        m_Pts(2).X = X1 + w / 10
        m_Pts(2).Y = cy + (cx - X1) / 6
        m_Pts(3).X = X1 + w / 10
        m_Pts(3).Y = cy
        Call DrawBezier(m_Pts(0), m_Pts(1), m_Pts(2), m_Pts(3))    'front up
        m_Pts(1).X = cx - w / 5
        m_Pts(1).Y = cy - (cx - X1) / 5
        m_Pts(2).X = X1 + w / 10
        m_Pts(2).Y = cy - (cx - X1) / 6
        Call DrawBezier(m_Pts(0), m_Pts(1), m_Pts(2), m_Pts(3))    'front down
        '...............................
        m_Pts(0).X = cx
        m_Pts(0).Y = cy
        m_Pts(1).X = cx + w / 5
        m_Pts(1).Y = cy + (cx - X1) / 5
        m_Pts(2).X = x - w / 10
        m_Pts(2).Y = cy + (cx - X1) / 6
        m_Pts(3).X = x - w / 10
        m_Pts(3).Y = cy
        Call DrawBezier(m_Pts(0), m_Pts(1), m_Pts(2), m_Pts(3))    'back up
        m_Pts(1).X = cx + w / 5
        m_Pts(1).Y = cy - (cx - X1) / 5
        m_Pts(2).X = x - w / 10
        m_Pts(2).Y = cy - (cx - X1) / 6
        Call DrawBezier(m_Pts(0), m_Pts(1), m_Pts(2), m_Pts(3))    'back down
        Call DrawLine(cx, cy - (cx - X1) / 5, cx, cy + (cx - X1) / 3, G_FColor) 'shaft
        Call DrawBox(X1, cy - (cx - X1) / 3, x, cy + (cx - X1) / 2.5, G_FColor, False)
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawFlowFan(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal x As Single, ByVal y As Single)
        '
        Dim cx, cy, R2, w, h As Single
        ' Axial variant: the two blade pairs point up and down from the centre instead of
        ' sideways, the shaft is horizontal, and the whole frame is outlined. Control points are
        ' fractions of h from the top and bottom edges, so the blades grow with the height.
        Call PreparePictParams(X1, Y1, x, y, cx, cy, R2, w, h)
        m_Pts(0).X = cx
        m_Pts(0).Y = cy
        m_Pts(1).X = cx - w / 8
        m_Pts(1).Y = Y1 + h / 4
        m_Pts(2).X = cx - w / 8
        m_Pts(2).Y = Y1 + h / 10
        m_Pts(3).X = cx
        m_Pts(3).Y = Y1 + h / 10
        Call DrawBezier(m_Pts(0), m_Pts(1), m_Pts(2), m_Pts(3))    'front right
        m_Pts(1).X = cx + w / 8
        m_Pts(1).Y = Y1 + h / 4
        m_Pts(2).X = cx + w / 8
        m_Pts(2).Y = Y1 + h / 10
        Call DrawBezier(m_Pts(0), m_Pts(1), m_Pts(2), m_Pts(3))    'front left
        '...............................
        m_Pts(0).X = cx
        m_Pts(0).Y = cy
        m_Pts(1).X = cx - w / 8
        m_Pts(1).Y = y - h / 4
        m_Pts(2).X = cx - w / 8
        m_Pts(2).Y = y - h / 10
        m_Pts(3).X = cx
        m_Pts(3).Y = y - h / 10
        Call DrawBezier(m_Pts(0), m_Pts(1), m_Pts(2), m_Pts(3))    'back right
        m_Pts(1).X = cx + w / 8
        m_Pts(1).Y = y - h / 4
        m_Pts(2).X = cx + w / 8
        m_Pts(2).Y = y - h / 10
        Call DrawBezier(m_Pts(0), m_Pts(1), m_Pts(2), m_Pts(3))    'back left
        Call DrawLine(cx - w / 6, cy, cx + w / 6, cy, G_FColor)    'shaft
        Call DrawBox(X1, Y1, x, y, G_FColor, False)
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawMixer(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal x As Single, ByVal y As Single)
        '
        Dim cx, cy, R2, w, h As Single
        Call PreparePictParams(X1, Y1, x, y, cx, cy, R2, w, h)
        If (h > w) Then
            h = w
        ElseIf (w > h) Then
            w = h
        End If
        ' Square upper half from cy - R2 down to cy, closed across the top, with a round bottom
        ' added below.
        Call DrawLine(cx - R2, cy, cx - R2, cy - R2, G_FColor)
        Call DrawLine(cx - R2, cy - R2, cx + R2, cy - R2, G_FColor)
        Call DrawLine(cx + R2, cy - R2, cx + R2, cy, G_FColor)
        Dim StartAngle As Single = 0
        Dim SweepAngle As Single = 180
        ' Start 0 with sweep 180 on the circle of radius R2 is the lower half, which joins the two
        ' walls at cy.
        Call DrawArc(cx, cy, R2, G_FColor, StartAngle, SweepAngle)
        ' Three blades from the centre: one straight down, two rising to either side to 0.75 * R2
        ' out and R2/2 up.
        Call DrawLine(cx, cy, cx, CSng(cy + 0.75 * R2), G_FColor)
        Call DrawLine(cx, cy, CSng(cx - 0.75 * R2), cy - R2 / 2, G_FColor)
        Call DrawLine(cx, cy, CSng(cx + 0.75 * R2), cy - R2 / 2, G_FColor)
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawACgenerator(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal x As Single, ByVal y As Single)
        '
        Dim cx, cy, R2, w, h As Single
        Call PreparePictParams(X1, Y1, x, y, cx, cy, R2, w, h)
        If (h > w) Then
            h = w
        ElseIf (w > h) Then
            w = h
        End If
        ' Circle with a wave sign inside: the left half-wave rises above the centre line and the
        ' right one falls below it, each ending 0.75 * R2 from the centre and peaking 0.3 * R2 off
        ' the line, three quarters of the 0.4 * R2 control offset.
        Call DrawCircle(cx, cy, R2, G_FColor, False, 2)
        m_Pts(0).X = cx
        m_Pts(0).Y = cy
        m_Pts(1).X = cx - R2 * 0.3
        m_Pts(1).Y = cy - R2 * 0.4
        m_Pts(2).X = cx - R2 * 0.6
        m_Pts(2).Y = cy - R2 * 0.4
        m_Pts(3).X = cx - R2 * 0.75
        m_Pts(3).Y = cy
        Call DrawBezier(m_Pts(0), m_Pts(1), m_Pts(2), m_Pts(3))    'front up
        m_Pts(0).X = cx
        m_Pts(0).Y = cy
        m_Pts(1).X = cx + R2 * 0.3
        m_Pts(1).Y = cy + R2 * 0.4
        m_Pts(2).X = cx + R2 * 0.6
        m_Pts(2).Y = cy + R2 * 0.4
        m_Pts(3).X = cx + R2 * 0.75
        m_Pts(3).Y = cy
        Call DrawBezier(m_Pts(0), m_Pts(1), m_Pts(2), m_Pts(3))    'back up
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawPump(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal x As Single, ByVal y As Single)
        '
        Dim cx, cy, R2, w, h As Single
        ' A circle standing on a base line with two short legs.
        Call PreparePictParams(X1, Y1, x, y, cx, cy, R2, w, h)
        '----- pump scroll casing
        If (h > (1.2 * w)) Then     'Fix correct shape if off-shapen
            h = 1.2 * w
        ElseIf (w > 0.85 * h) Then
            w = 0.85 * h
        End If
        R2 = w / 2
        If (R2 > h / 2) Then R2 = h / 2
        Call DrawCircle(cx, cy, R2, G_FColor, False, 2)
        ' The base lies 1.15 * R2 below the centre; the legs run from its ends to points 0.7 * R2
        ' across and 0.75 * R2 down, about 1.03 * R2 from the centre, so they start just outside
        ' the circle.
        Call DrawLine(cx - R2, CSng(cy + R2 * 1.15), cx + R2, CSng(cy + R2 * 1.15), G_FColor) 'base
        Call DrawLine(cx - R2, CSng(cy + R2 * 1.15), CSng(cx - 0.7 * R2), CSng(cy + R2 * 0.75), G_FColor)
        Call DrawLine(cx + R2, CSng(cy + R2 * 1.15), CSng(cx + 0.7 * R2), CSng(cy + R2 * 0.75), G_FColor)
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawPump2(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal x As Single, ByVal y As Single)
        '
        Dim cx, cy, R2, w, h As Single
        ' Same casing and stand as DrawPump, plus a horizontal shaft and an X through the circle.
        Call PreparePictParams(X1, Y1, x, y, cx, cy, R2, w, h)
        '----- pump scroll casing
        If (h > (1.2 * w)) Then     'Fix correct shape if off-shapen
            h = 1.2 * w
        ElseIf (w > 0.85 * h) Then
            w = 0.85 * h
        End If
        R2 = w / 2
        If (R2 > h / 2) Then R2 = h / 2
        Call DrawCircle(cx, cy, R2, G_FColor, False, 2)
        Call DrawLine(cx - R2, CSng(cy + R2 * 1.15), cx + R2, CSng(cy + R2 * 1.15), G_FColor) 'base
        Call DrawLine(cx - R2, CSng(cy + R2 * 1.15), CSng(cx - 0.7 * R2), CSng(cy + R2 * 0.75), G_FColor)
        Call DrawLine(cx + R2, CSng(cy + R2 * 1.15), CSng(cx + 0.7 * R2), CSng(cy + R2 * 0.75), G_FColor)
        ' The X arms end at (plus or minus 0.5, plus or minus 0.65) times R2 from the centre, a
        ' distance of about 0.82 * R2, so they stay inside the circle.
        Call DrawLine(CSng(cx - 0.8 * R2), cy, CSng(cx + 0.8 * R2), cy, G_FColor) 'lower shaft
        Call DrawLine(CSng(cx - 0.5 * R2), CSng(cy + 0.65 * R2), CSng(cx + 0.5 * R2), CSng(cy - 0.65 * R2), G_FColor) 'screw
        Call DrawLine(CSng(cx + 0.5 * R2), CSng(cy + 0.65 * R2), CSng(cx - 0.5 * R2), CSng(cy - 0.65 * R2), G_FColor)
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawCoveredTank(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal x As Single, ByVal y As Single)
        '
        Dim cx, cy, R2, w, h As Single
        ' Lid and body are separate open outlines: the lid spans the full width and hangs 0.2 * h
        ' down, while the body is inset 5% per side and rises to 0.1 * h without a top line, so
        ' its walls run up inside the lid's rim.
        Call PreparePictParams(X1, Y1, x, y, cx, cy, R2, w, h)
        Call DrawLine(X1, CSng(Y1 + h * 0.2), X1, Y1, G_FColor)
        Call DrawLine(X1, Y1, x, Y1, G_FColor)
        Call DrawLine(x, Y1, x, CSng(Y1 + h * 0.2), G_FColor)
        Call DrawLine(CSng(X1 + w * 0.95), CSng(Y1 + h * 0.1), CSng(X1 + w * 0.95), y, G_FColor)
        Call DrawLine(CSng(X1 + w * 0.95), y, CSng(X1 + w * 0.05), y, G_FColor)
        Call DrawLine(CSng(X1 + w * 0.05), y, CSng(X1 + w * 0.05), CSng(Y1 + h * 0.1), G_FColor)
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawGasHolder(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal x As Single, ByVal y As Single)
        '
        Dim cx, cy, R2, w, h As Single
        ' A domed bell over an open tank. The dome's ends sit 0.1 * h down at 5% and 95% of the
        ' width and its control points lie on the top edge, so its crest is (2 * 0.1h + 0)/8 =
        ' 0.025 * h below Y1.
        Call PreparePictParams(X1, Y1, x, y, cx, cy, R2, w, h)
        m_Pts(0).X = CSng(X1 + w * 0.05)
        m_Pts(0).Y = CSng(Y1 + h * 0.1)
        m_Pts(1).X = CSng(X1 + w * 0.25)
        m_Pts(1).Y = Y1
        m_Pts(2).X = CSng(X1 + w * 0.75)
        m_Pts(2).Y = Y1
        m_Pts(3).X = CSng(X1 + w * 0.95)
        m_Pts(3).Y = CSng(Y1 + h * 0.1)
        Call DrawBezier(m_Pts(0), m_Pts(1), m_Pts(2), m_Pts(3))    'upper
        ' Bell walls go down to half the height while the tank walls start at 0.35 * h, so the
        ' bell appears to sit inside the tank over the last 15% of its height.
        Call DrawLine(CSng(X1 + w * 0.05), CSng(Y1 + h * 0.5), CSng(X1 + w * 0.05), CSng(Y1 + h * 0.1), G_FColor)
        Call DrawLine(CSng(X1 + w * 0.95), CSng(Y1 + h * 0.1), CSng(X1 + w * 0.95), CSng(Y1 + h * 0.5), G_FColor)
        Call DrawLine(X1 + w * 1, CSng(Y1 + h * 0.35), X1 + w * 1, y, G_FColor)
        Call DrawLine(X1 + w * 1, y, X1, y, G_FColor)
        Call DrawLine(X1, y, X1, CSng(Y1 + h * 0.35), G_FColor)
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawSealedTank(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal x As Single, ByVal y As Single)
        '
        Dim cx, cy, R2, w, h As Single
        ' A closed box from 0.15 * h down, topped by a small flanged nozzle between 10% and 30% of
        ' the width: two short flange lines at the top edge and 0.03 * h, and two pipe walls at
        ' 15% and 25% dropping to the roof.
        Call PreparePictParams(X1, Y1, x, y, cx, cy, R2, w, h)
        Call DrawLine(CSng(X1 + w * 0.1), Y1, CSng(X1 + w * 0.3), Y1, G_FColor)
        Call DrawLine(CSng(X1 + w * 0.1), CSng(Y1 + h * 0.03), CSng(X1 + w * 0.3), CSng(Y1 + h * 0.03), G_FColor)
        Call DrawLine(CSng(X1 + w * 0.15), CSng(Y1 + h * 0.03), CSng(X1 + w * 0.15), CSng(Y1 + h * 0.15), G_FColor)
        Call DrawLine(X1 + w * 0.25, CSng(Y1 + h * 0.03), X1 + w * 0.25, Y1 + h * 0.15, G_FColor)
        Call DrawLine(X1, CSng(Y1 + h * 0.15), X1 + w, CSng(Y1 + h * 0.15), G_FColor)
        Call DrawLine(X1 + w, CSng(Y1 + h * 0.15), X1 + w, y, G_FColor)
        Call DrawLine(X1 + w, y, X1, y, G_FColor)
        Call DrawLine(X1, y, X1, Y1 + h * 0.15, G_FColor)
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawFloatingRoof(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal x As Single, ByVal y As Single)
        '
        Dim cx, cy, R2, w, h As Single
        ' The roof is a U-shaped channel hanging between 5% and 95% of the width down to 0.15 * h.
        ' The shell is open at the top: its left wall ends 0.15 * h above the floor and joins the
        ' floor through a sloped step from 75% to 80% of the width, while the right wall runs full
        ' height. A thin dotted line runs from the roof centre to mid-height of the right wall.
        Call PreparePictParams(X1, Y1, x, y, cx, cy, R2, w, h)
        Call DrawLine(X1 + w * 0.05, Y1, X1 + w * 0.05, Y1 + h * 0.15, G_FColor)
        Call DrawLine(X1 + w * 0.05, Y1 + h * 0.15, X1 + w * 0.95, Y1 + h * 0.15, G_FColor)
        Call DrawLine(X1 + w * 0.95, Y1 + h * 0.15, X1 + w * 0.95, Y1, G_FColor)
        Call DrawLine(X1, Y1 + h * 0, X1, y - h * 0.15, G_FColor)
        Call DrawLine(X1, y - h * 0.15, X1 + w * 0.75, y - h * 0.15, G_FColor)
        Call DrawLine(X1 + w, y, X1 + w, Y1, G_FColor)
        Call DrawLine(X1 + w * 0.8, y - h * 0, X1 + w, y, G_FColor)
        Call DrawLine(X1 + w * 0.75, y - h * 0.15, X1 + w * 0.8, y, G_FColor)
        Call DrawLine(cx, Y1 + h * 0.15, X1 + w, Y1 + h * 0.5, G_FColor, 1, Drawing2D.DashStyle.Dot)
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawPlate(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal x As Single, ByVal y As Single)
        '
        Dim cx, cy, R2, w, h As Single
        ' Top and bottom edges plus seven evenly spaced verticals at k * w/6 for k from 0 to 6, so
        ' the outer two double as the box sides.
        Call PreparePictParams(X1, Y1, x, y, cx, cy, R2, w, h)
        Call DrawLine(X1, Y1 + h * 0, X1 + w, Y1, G_FColor)  'upper face
        Call DrawLine(X1, Y1 + h * 1, X1 + w, Y1 + h, G_FColor)    'lower face
        Call DrawLine(X1 + w * 0, Y1 + h * 0, X1 + w * 0, Y1 + h, G_FColor)
        Call DrawLine(X1 + w * 1 / 6, Y1 + h * 0, X1 + w * 1 / 6, Y1 + h, G_FColor)
        Call DrawLine(X1 + w * 2 / 6, Y1 + h * 0, X1 + w * 2 / 6, Y1 + h, G_FColor)
        Call DrawLine(X1 + w * 3 / 6, Y1 + h * 0, X1 + w * 3 / 6, Y1 + h, G_FColor)
        Call DrawLine(X1 + w * 4 / 6, Y1 + h * 0, X1 + w * 4 / 6, Y1 + h, G_FColor)
        Call DrawLine(X1 + w * 5 / 6, Y1 + h * 0, X1 + w * 5 / 6, Y1 + h, G_FColor)
        Call DrawLine(X1 + w * 6 / 6, Y1 + h * 0, X1 + w * 6 / 6, Y1 + h, G_FColor)
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawFixTube(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal x As Single, ByVal y As Single)
        '
        Dim cx, cy, R2, w, h As Single
        ' Shell from 1/7 to 6/7 of the width with two inner vertical faces at 2/7 and 5/7; the
        ' ends are Bézier heads bulging out to the frame edges.
        Call PreparePictParams(X1, Y1, x, y, cx, cy, R2, w, h)
        '... Side faces
        Call DrawLine(X1 + w * 1 / 7, Y1 + h * 0, X1 + w * 6 / 7, Y1, G_FColor)
        Call DrawLine(X1 + w * 1 / 7, Y1 + h * 1, X1 + w * 6 / 7, Y1 + h, G_FColor)
        '... Inner faces
        Call DrawLine(X1 + w * 2 / 7, Y1 + h * 0, X1 + w * 2 / 7, Y1 + h, G_FColor)
        Call DrawLine(X1 + w * 5 / 7, Y1 + h * 0, X1 + w * 5 / 7, Y1 + h, G_FColor)
        '... Left face: inlet
        m_Pts(0).X = X1 + w * 1 / 7
        m_Pts(0).Y = Y1 + h * 0
        m_Pts(1).X = X1
        m_Pts(1).Y = CSng(Y1 + h * 0.25)
        m_Pts(2).X = X1
        m_Pts(2).Y = CSng(Y1 + h * 0.75)
        m_Pts(3).X = X1 + w * 1 / 7
        m_Pts(3).Y = Y1 + h
        Call DrawBezier(m_Pts(0), m_Pts(1), m_Pts(2), m_Pts(3))
        '... Right face: outlet
        m_Pts(0).X = X1 + w * 6 / 7
        m_Pts(0).Y = Y1
        m_Pts(1).X = X1 + w * 1
        m_Pts(1).Y = CSng(Y1 + h * 0.25)
        m_Pts(2).X = X1 + w * 1
        m_Pts(2).Y = CSng(Y1 + h * 0.75)
        m_Pts(3).X = X1 + w * 6 / 7
        m_Pts(3).Y = Y1 + h * 1
        Call DrawBezier(m_Pts(0), m_Pts(1), m_Pts(2), m_Pts(3))
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawFloatingHead(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal x As Single, ByVal y As Single)
        '
        Dim cx, cy, R2, w, h As Single
        ' As DrawFixTube but with only the right inner face, a rounder right head (controls at 0.2
        ' and 0.8 of the height), and a horizontal line from that face almost to the right edge at
        ' mid-height.
        Call PreparePictParams(X1, Y1, x, y, cx, cy, R2, w, h)
        Call DrawLine(X1 + w * 1 / 7, Y1 + h * 0, X1 + w * 6 / 7, Y1, G_FColor)  'upper side face
        Call DrawLine(X1 + w * 1 / 7, Y1 + h * 1, X1 + w * 6 / 7, Y1 + h, G_FColor)    'lower side face
        Call DrawLine(X1 + w * 5 / 7, Y1 + h * 0, X1 + w * 5 / 7, Y1 + h, G_FColor)    'inner face
        '-----fix tube left end face
        m_Pts(0).X = X1 + w * 1 / 7
        m_Pts(0).Y = Y1 + h * 0
        m_Pts(1).X = X1
        m_Pts(1).Y = CSng(Y1 + h * 0.25)
        m_Pts(2).X = X1
        m_Pts(2).Y = CSng(Y1 + h * 0.75)
        m_Pts(3).X = X1 + w * 1 / 7
        m_Pts(3).Y = Y1 + h
        Call DrawBezier(m_Pts(0), m_Pts(1), m_Pts(2), m_Pts(3))
        '----- right end face
        m_Pts(0).X = X1 + w * 6 / 7
        m_Pts(0).Y = Y1
        m_Pts(1).X = X1 + w * 1
        m_Pts(1).Y = CSng(Y1 + h * 0.2)
        m_Pts(2).X = X1 + w * 1
        m_Pts(2).Y = CSng(Y1 + h * 0.8)
        m_Pts(3).X = X1 + w * 6 / 7
        m_Pts(3).Y = Y1 + h * 1
        Call DrawBezier(m_Pts(0), m_Pts(1), m_Pts(2), m_Pts(3))
        Call DrawLine(X1 + w * 5 / 7, Y1 + h * 0.5, X1 + w * 0.97, Y1 + h * 0.5, G_FColor)
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawKettle(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal x As Single, ByVal y As Single)
        '
        Dim cx, cy, R2, w, h As Single
        ' Together the two limits always leave w = 2 * h: a frame wider than that has its width
        ' cut to 2 * h, any other has its height cut to w/2, each recentred on the frame centre.
        ' Example: 100 by 80 passes the first test, then h becomes 50 with Y1 = cy - 25.
        Call PreparePictParams(X1, Y1, x, y, cx, cy, R2, w, h)
        If (w > h * 2) Then 'Fix correct shape if off-shapen
            w = h * 2
            X1 = cx - w / 2
            x = cx + w / 2
        End If
        If (h > w / 2) Then
            h = w / 2
            Y1 = cy - h / 2
            y = cy + h / 2
        End If
        ' A wide lower shell from 1/7 to 6/7 of the width and a narrower upper part starting at
        ' 0.4 * w, joined by a slope down to 2/7 of the width at half height.
        Call DrawLine(X1 + w * 0.4, Y1 + h * 0.0, X1 + w * 6 / 7, Y1, G_FColor)  'up small face
        Call DrawLine(X1 + w * 1 / 7, Y1 + h * 1, X1 + w * 6 / 7, Y1 + h, G_FColor)    'lower face
        Call DrawLine(X1 + w * 0.4, Y1 + h * 0.0, X1 + w * 2 / 7, Y1 + h / 2, G_FColor)   'left up
        Call DrawLine(X1 + w * 2 / 7, Y1 + h * 1 / 2, X1 + w * 2 / 7, Y1 + h, G_FColor) 'left lower
        Call DrawLine(X1 + w * 5 / 7, Y1 + h * 1 / 2, X1 + w * 5 / 7, Y1 + h, G_FColor) 'right
        Call DrawLine(X1 + w * 1 / 7, Y1 + h * 1 / 2, X1 + w * 2 / 7, Y1 + h * 1 / 2, G_FColor)   'left small line
        Call DrawLine(X1 + w * 0.03, Y1 + h * 3 / 4, X1 + w * 2 / 7, Y1 + h * 3 / 4, G_FColor)   'left small line
        '-----fix tube left end face
        m_Pts(0).X = X1 + w * 1 / 7
        m_Pts(0).Y = Y1 + h * 1 / 2
        m_Pts(1).X = X1
        m_Pts(1).Y = CSng(Y1 + h * 0.62)
        m_Pts(2).X = X1
        m_Pts(2).Y = CSng(Y1 + h * 0.87)
        m_Pts(3).X = X1 + w * 1 / 7
        m_Pts(3).Y = Y1 + h
        Call DrawBezier(m_Pts(0), m_Pts(1), m_Pts(2), m_Pts(3))
        '----- right end face
        m_Pts(0).X = X1 + w * 6 / 7
        m_Pts(0).Y = Y1 + h * 0
        m_Pts(1).X = X1 + w
        m_Pts(1).Y = CSng(Y1 + h * 0.2)
        m_Pts(2).X = X1 + w
        m_Pts(2).Y = CSng(Y1 + h * 0.8)
        m_Pts(3).X = X1 + w * 6 / 7
        m_Pts(3).Y = Y1 + h * 1
        Call DrawBezier(m_Pts(0), m_Pts(1), m_Pts(2), m_Pts(3))
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawVessel(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal x As Single, ByVal y As Single)
        '
        Dim cx, cy, R2, w, h As Single
        ' Upright vessel: straight sides between 1/7 and 6/7 of the height, closed at the top and
        ' bottom by Bézier heads whose control points lie on the frame edge. Such a head peaks
        ' h/28 from the edge; for h = 140 the top is 5 pixels below Y1. DrawKnockOut, DrawTraycol,
        ' DrawFluidcont, DrawReactor and DrawColumn build the same body.
        Call PreparePictParams(X1, Y1, x, y, cx, cy, R2, w, h)
        Call DrawLine(X1, Y1 + h * 1 / 7, X1, Y1 + h * 6 / 7, G_FColor)   'left side
        Call DrawLine(X1 + w, Y1 + h * 1 / 7, X1 + w, Y1 + h * 6 / 7, G_FColor)   'right side
        '----- left end face
        m_Pts(0).X = X1
        m_Pts(0).Y = Y1 + h * 1 / 7
        m_Pts(1).X = CSng(X1 + w * 0.25)
        m_Pts(1).Y = Y1
        m_Pts(2).X = CSng(X1 + w * 0.75)
        m_Pts(2).Y = Y1
        m_Pts(3).X = X1 + w
        m_Pts(3).Y = Y1 + h * 1 / 7
        Call DrawBezier(m_Pts(0), m_Pts(1), m_Pts(2), m_Pts(3))
        '----- right end face
        m_Pts(0).X = X1
        m_Pts(0).Y = Y1 + h * 6 / 7
        m_Pts(1).X = CSng(X1 + w * 0.25)
        m_Pts(1).Y = Y1 + h
        m_Pts(2).X = CSng(X1 + w * 0.75)
        m_Pts(2).Y = Y1 + h
        m_Pts(3).X = X1 + w
        m_Pts(3).Y = Y1 + h * 6 / 7
        Call DrawBezier(m_Pts(0), m_Pts(1), m_Pts(2), m_Pts(3))
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawKnockOut(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal x As Single, ByVal y As Single)
        '
        Dim cx, cy, R2, w, h As Single
        Call PreparePictParams(X1, Y1, x, y, cx, cy, R2, w, h)
        ' The vessel uses only 80% of the width, so the nozzle drawn at 1.1 to 1.15 times the
        ' reduced width, 88% to 92% of the frame width, still fits inside the frame.
        w = w * 0.8
        Call DrawLine(X1, Y1 + h * 1 / 7, X1, Y1 + h * 6 / 7, G_FColor)   'left side
        Call DrawLine(X1 + w, Y1 + h * 1 / 7, X1 + w, Y1 + h * 6 / 7, G_FColor)   'right side
        Call DrawLine(X1 + w, CSng(Y1 + h * 0.48), CSng(X1 + w * 1.1), CSng(Y1 + h * 0.48), G_FColor)
        Call DrawLine(X1 + w, CSng(Y1 + h * 0.55), CSng(X1 + w * 1.1), CSng(Y1 + h * 0.55), G_FColor)
        Call DrawLine(CSng(X1 + w * 1.1), CSng(Y1 + h * 0.4), CSng(X1 + w * 1.1), CSng(Y1 + h * 0.6), G_FColor)
        Call DrawLine(CSng(X1 + w * 1.15), CSng(Y1 + h * 0.4), CSng(X1 + w * 1.15), CSng(Y1 + h * 0.6), G_FColor)
        ' A band between 0.2 * h and 0.3 * h holds a crossed mesh: four one-pixel diagonals each
        ' way, one per quarter of the width.
        Call DrawLine(X1, CSng(Y1 + h * 0.2), X1 + w, CSng(Y1 + h * 0.2), G_FColor)
        Call DrawLine(X1, CSng(Y1 + h * 0.3), X1 + w, CSng(Y1 + h * 0.3), G_FColor)
        Call DrawLine(CSng(X1 + w * 0.0), CSng(Y1 + h * 0.2), CSng(X1 + w * 0.25), CSng(Y1 + h * 0.3), G_FColor, 1)
        Call DrawLine(CSng(X1 + w * 0.25), CSng(Y1 + h * 0.2), CSng(X1 + w * 0.5), CSng(Y1 + h * 0.3), G_FColor, 1)
        Call DrawLine(CSng(X1 + w * 0.5), CSng(Y1 + h * 0.2), CSng(X1 + w * 0.75), CSng(Y1 + h * 0.3), G_FColor, 1)
        Call DrawLine(CSng(X1 + w * 0.75), CSng(Y1 + h * 0.2), CSng(X1 + w * 1.0), CSng(Y1 + h * 0.3), G_FColor, 1)
        Call DrawLine(CSng(X1 + w * 0.0), CSng(Y1 + h * 0.3), CSng(X1 + w * 0.25), CSng(Y1 + h * 0.2), G_FColor, 1)
        Call DrawLine(CSng(X1 + w * 0.25), CSng(Y1 + h * 0.3), CSng(X1 + w * 0.5), CSng(Y1 + h * 0.2), G_FColor, 1)
        Call DrawLine(CSng(X1 + w * 0.5), CSng(Y1 + h * 0.3), CSng(X1 + w * 0.75), CSng(Y1 + h * 0.2), G_FColor, 1)
        Call DrawLine(CSng(X1 + w * 0.75), CSng(Y1 + h * 0.3), CSng(X1 + w * 1.0), CSng(Y1 + h * 0.2), G_FColor, 1)
        '----- left end face
        m_Pts(0).X = X1
        m_Pts(0).Y = Y1 + h * 1 / 7
        m_Pts(1).X = CSng(X1 + w * 0.25)
        m_Pts(1).Y = Y1
        m_Pts(2).X = CSng(X1 + w * 0.75)
        m_Pts(2).Y = Y1
        m_Pts(3).X = X1 + w
        m_Pts(3).Y = Y1 + h * 1 / 7
        Call DrawBezier(m_Pts(0), m_Pts(1), m_Pts(2), m_Pts(3))
        '----- right end face
        m_Pts(0).X = X1
        m_Pts(0).Y = Y1 + h * 6 / 7
        m_Pts(1).X = CSng(X1 + w * 0.25)
        m_Pts(1).Y = Y1 + h
        m_Pts(2).X = CSng(X1 + w * 0.75)
        m_Pts(2).Y = Y1 + h
        m_Pts(3).X = X1 + w
        m_Pts(3).Y = Y1 + h * 6 / 7
        Call DrawBezier(m_Pts(0), m_Pts(1), m_Pts(2), m_Pts(3))
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawTraycol(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal x As Single, ByVal y As Single)
        '
        Dim cx, cy, R2, w, h As Single
        ' Same vessel body as DrawVessel, with six one-pixel dashed lines in two groups: three
        ' near the top at 2/9, 2.3/9 and 2.6/9 of the height, three lower at 7/10, 6.6/9 and 7/9.
        Call PreparePictParams(X1, Y1, x, y, cx, cy, R2, w, h)
        Call DrawLine(X1, Y1 + h * 1 / 7, X1, Y1 + h * 6 / 7, G_FColor)   'left side
        Call DrawLine(X1 + w, Y1 + h * 1 / 7, X1 + w, Y1 + h * 6 / 7, G_FColor)   'right side
        '----- left end face
        m_Pts(0).X = X1
        m_Pts(0).Y = Y1 + h * 1 / 7
        m_Pts(1).X = CSng(X1 + w * 0.25)
        m_Pts(1).Y = Y1
        m_Pts(2).X = CSng(X1 + w * 0.75)
        m_Pts(2).Y = Y1
        m_Pts(3).X = X1 + w
        m_Pts(3).Y = Y1 + h * 1 / 7
        Call DrawBezier(m_Pts(0), m_Pts(1), m_Pts(2), m_Pts(3))
        '----- right end face
        m_Pts(0).X = X1
        m_Pts(0).Y = Y1 + h * 6 / 7
        m_Pts(1).X = CSng(X1 + w * 0.25)
        m_Pts(1).Y = Y1 + h
        m_Pts(2).X = CSng(X1 + w * 0.75)
        m_Pts(2).Y = Y1 + h
        m_Pts(3).X = X1 + w
        m_Pts(3).Y = Y1 + h * 6 / 7
        Call DrawBezier(m_Pts(0), m_Pts(1), m_Pts(2), m_Pts(3))
        '----- interior
        Call DrawLine(X1, Y1 + h * 2 / 9, X1 + w, Y1 + h * 2 / 9, G_FColor, 1, Drawing2D.DashStyle.Dash)
        Call DrawLine(X1, CSng(Y1 + h * 2.3 / 9), X1 + w, CSng(Y1 + h * 2.3 / 9), G_FColor, 1, Drawing2D.DashStyle.Dash)
        Call DrawLine(X1, CSng(Y1 + h * 2.6 / 9), X1 + w, CSng(Y1 + h * 2.6 / 9), G_FColor, 1, Drawing2D.DashStyle.Dash)
        Call DrawLine(X1, Y1 + h * 7 / 10, X1 + w, Y1 + h * 7 / 10, G_FColor, 1, Drawing2D.DashStyle.Dash)
        Call DrawLine(X1, CSng(Y1 + h * 6.6 / 9), X1 + w, CSng(Y1 + h * 6.6 / 9), G_FColor, 1, Drawing2D.DashStyle.Dash)
        Call DrawLine(X1, Y1 + h * 7 / 9, X1 + w, Y1 + h * 7 / 9, G_FColor, 1, Drawing2D.DashStyle.Dash)
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawCompr(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal x As Single, ByVal y As Single)
        '
        Dim cx, cy, R2, w, h As Single
        ' The two limits always end at w:h = 5:3. A frame wider than 1.5 * h is cut to w = 1.5 * h
        ' and then h to 0.6 of that, 0.9 * h; otherwise h becomes 0.6 * w. Example: 100 by 100
        ' keeps w and sets h = 60 with Y1 = cy - 30.
        Call PreparePictParams(X1, Y1, x, y, cx, cy, R2, w, h)
        If (w > h * 1.5) Then
            w = h * 1.5
            X1 = cx - w / 2
            x = cx + w / 2
        End If
        If (h > w * 0.6) Then
            h = w * 0.6
            Y1 = cy - h / 2
            y = cy + h / 2
        End If
        ' A trapezoid narrowing to the right: full height on the left edge, the middle half of the
        ' height on the right edge.
        Call DrawLine(X1, Y1 + h * 0, X1 + w * 1, Y1 + h * 0.25, G_FColor)
        Call DrawLine(X1 + w * 1, Y1 + h * 0.25, X1 + w * 1, Y1 + h * 0.75, G_FColor)
        Call DrawLine(X1 + w * 1, Y1 + h * 3 / 4, X1, Y1 + h, G_FColor)
        Call DrawLine(X1, Y1 + h * 1, X1, Y1, G_FColor)
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawTurbine(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single)
        '
        Dim cx, cy, R2, w, h As Single
        ' Same 5:3 limit and the same trapezoid, narrowing to the right, as DrawCompr.
        Call PreparePictParams(X1, Y1, X2, Y2, cx, cy, R2, w, h)
        If (w > h * 1.5) Then
            w = h * 1.5
            X1 = cx - w / 2
            X2 = cx + w / 2
        End If
        If (h > w * 0.6) Then
            h = w * 0.6
            Y1 = cy - h / 2
            Y2 = cy + h / 2
        End If
        Call DrawLine(X1, Y1 + h * 0, X1 + w * 1, Y1 + h * 0.25, G_FColor)
        Call DrawLine(X1 + w * 1, Y1 + h * 0.25, X1 + w * 1, Y1 + h * 0.75, G_FColor)
        Call DrawLine(X1 + w * 1, Y1 + h * 3 / 4, X1, Y1 + h, G_FColor)
        Call DrawLine(X1, Y1 + h * 1, X1, Y1, G_FColor)
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawTurbine2(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single)
        '
        Dim cx, cy, R2, w, h As Single
        Call PreparePictParams(X1, Y1, X2, Y2, cx, cy, R2, w, h)
        If (w > h * 1.5) Then
            w = h * 1.5
            X1 = cx - w / 2
            X2 = cx + w / 2
        End If
        If (h > w * 0.6) Then
            h = w * 0.6
            Y1 = cy - h / 2
            Y2 = cy + h / 2
        End If
        ' Mirror image of DrawTurbine: the full-height side is now the right edge and the narrow
        ' side the left edge.
        Call DrawLine(X1 + w * 1, Y1 + h * 0, X1 + w * 0, Y1 + h * 0.25, G_FColor)
        Call DrawLine(X1 + w * 0, Y1 + h * 0.25, X1 + w * 0, Y1 + h * 0.75, G_FColor)
        Call DrawLine(X1 + w * 0, Y1 + h * 3 / 4, X1 + w * 1, Y1 + h * 1, G_FColor)
        Call DrawLine(X1 + w * 1, Y1 + h * 1, X1 + w * 1, Y1 + h * 0, G_FColor)
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawTurbine3(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal x2 As Single, ByVal y2 As Single)
        '
        Dim cx, cy, R2, w, h As Single
        Call PreparePictParams(X1, Y1, x2, y2, cx, cy, R2, w, h)
        ' Splits the frame at its centre: the left half gets DrawTurbine and the right half
        ' DrawTurbine2, so the two narrow ends face each other near cx. Each half applies its own
        ' 5:3 limit around its own centre.
        Call DrawTurbine(Frm, X1, Y1, cx, y2)
        Call DrawTurbine2(Frm, cx, Y1, x2, y2)
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawCyclone(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal x As Single, ByVal y As Single)
        '
        Dim cx, cy, R2, w, h As Single
        Call PreparePictParams(X1, Y1, x, y, cx, cy, R2, w, h)
        ' A closed top line, straight walls down a quarter of the height, then a cone meeting at
        ' the bottom centre.
        Call DrawLine(X1, Y1 + h * 0, X1 + w * 1, Y1, G_FColor)
        Call DrawLine(X1, Y1 + h * 0, X1, Y1 + h * 0.25, G_FColor)
        Call DrawLine(X1 + w * 1, Y1 + h * 0, X1 + w * 1, Y1 + h * 0.25, G_FColor)
        Call DrawLine(X1, Y1 + h * 0.25, X1 + w * 0.5, Y1 + h, G_FColor)
        Call DrawLine(X1 + w * 1, Y1 + h * 0.25, X1 + w * 0.5, Y1 + h, G_FColor)
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawEjector(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal x As Single, ByVal y As Single)
        '
        Dim cx, cy, R2, w, h As Single
        Call PreparePictParams(X1, Y1, x, y, cx, cy, R2, w, h)
        ' The height is capped at half the width without moving Y1 or y; every point below is
        ' placed about cy. A nozzle box 0.3 of the width sits on the left, and a cone opens from a
        ' point on the centre line to the full capped height at the right edge.
        If (h > w / 2) Then h = w / 2
        Call DrawBox(X1, cy - h * 0.5, X1 + w * 0.3, cy + h * 0.5, G_FColor, False)
        Call DrawLine(X1 + w * 0.3, cy - h * 0, X1 + w * 1, cy - h * 0.5, G_FColor)
        Call DrawLine(X1 + w * 0.3, cy - h * 0, X1 + w * 1, cy + h * 0.5, G_FColor)
        Call DrawLine(X1 + w * 1, cy - h * 0.5, X1 + w * 1, cy + h * 0.5, G_FColor)
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawAirForced(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal x As Single, ByVal y As Single)
        '
        Dim cx, cy, R2, w, h As Single
        ' A flat box over the upper 45% of the height, split at 25% and 75% of the width by
        ' zero-width boxes, on two legs splaying outwards to the bottom; under it two Bézier blade
        ' pairs form a fan at cy + h/4.
        Call PreparePictParams(X1, Y1, x, y, cx, cy, R2, w, h)
        Call DrawBox(X1, Y1 + h * 0, X1 + w * 1, Y1 + h * 0.45, G_FColor, False)
        Call DrawBox(X1 + w * 0.25, Y1 + h * 0, X1 + w * 0.25, Y1 + h * 0.45, G_FColor, False)
        Call DrawBox(X1 + w * 0.75, Y1 + h * 0, X1 + w * 0.75, Y1 + h * 0.45, G_FColor, False)
        Call DrawLine(X1 + w * 0.25, Y1 + h * 0.45, X1 + w * 0.1, Y1 + h, G_FColor)
        Call DrawLine(X1 + w * 0.75, Y1 + h * 0.45, X1 + w * 0.9, Y1 + h, G_FColor)
        '----- fan 1
        m_Pts(0).X = cx
        ' Left blade: both curves start at the centre and end 0.25 * w to the left, one bowed
        ' below through 0.3 and 0.4 of h and one above through 0.2 and 0.1, closing the blade.
        m_Pts(1).X = cx - w * 0.10
        m_Pts(2).X = cx - w * 0.25
        m_Pts(3).X = cx - w * 0.25
        m_Pts(0).Y = CSng(cy + h * 0.25)
        m_Pts(1).Y = CSng(cy + h * 0.3)
        m_Pts(2).Y = CSng(cy + h * 0.4)
        m_Pts(3).Y = CSng(cy + h * 0.25)
        Call DrawBezier(m_Pts(0), m_Pts(1), m_Pts(2), m_Pts(3))    'up
        m_Pts(1).X = CSng(cx - w * 0.1)
        m_Pts(2).X = CSng(cx - w * 0.25)
        m_Pts(1).Y = CSng(cy + h * 0.2)
        m_Pts(2).Y = CSng(cy + h * 0.1)
        Call DrawBezier(m_Pts(0), m_Pts(1), m_Pts(2), m_Pts(3))    'down
        ' The right blade mirrors the left by flipping the sign of the x offsets.
        m_Pts(0).X = cx
        m_Pts(1).X = CSng(cx + w * 0.1)
        m_Pts(2).X = CSng(cx + w * 0.25)
        m_Pts(3).X = CSng(cx + w * 0.25)
        m_Pts(0).Y = CSng(cy + h * 0.25)
        m_Pts(1).Y = CSng(cy + h * 0.3)
        m_Pts(2).Y = CSng(cy + h * 0.4)
        m_Pts(3).Y = CSng(cy + h * 0.25)
        Call DrawBezier(m_Pts(0), m_Pts(1), m_Pts(2), m_Pts(3))    'up
        m_Pts(1).X = CSng(cx + w * 0.1)
        m_Pts(2).X = CSng(cx + w * 0.25)
        m_Pts(1).Y = CSng(cy + h * 0.2)
        m_Pts(2).Y = CSng(cy + h * 0.1)
        Call DrawBezier(m_Pts(0), m_Pts(1), m_Pts(2), m_Pts(3))    'down
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawAirInduced(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal x As Single, ByVal y As Single)
        '
        Dim cx, cy, R2, w, h As Single
        ' The upside-down arrangement of DrawAirForced: box over the lower 45%, legs rising to the
        ' top edge, and the fan above the box at cy - h/4 with its curves mirrored vertically.
        Call PreparePictParams(X1, Y1, x, y, cx, cy, R2, w, h)
        Call DrawBox(X1, Y1 + h * 0.55, X1 + w * 1, Y1 + h, G_FColor, False)
        Call DrawBox(X1 + w * 0.2, Y1 + h * 0.55, X1 + w * 0.2, Y1 + h, G_FColor, False)
        Call DrawBox(X1 + w * 0.8, Y1 + h * 0.55, X1 + w * 0.8, Y1 + h, G_FColor, False)
        Call DrawLine(X1 + w * 0.2, Y1 + h * 0.55, X1 + w * 0.25, Y1, G_FColor)
        Call DrawLine(X1 + w * 0.8, Y1 + h * 0.55, X1 + w * 0.75, Y1, G_FColor)
        '----- fan 1
        m_Pts(0).X = cx
        m_Pts(1).X = cx - w * 0.10
        m_Pts(2).X = cx - w * 0.25
        m_Pts(3).X = cx - w * 0.25
        m_Pts(0).Y = CSng(cy - h * 0.25)
        m_Pts(1).Y = CSng(cy - h * 0.3)
        m_Pts(2).Y = CSng(cy - h * 0.4)
        m_Pts(3).Y = CSng(cy - h * 0.25)
        Call DrawBezier(m_Pts(0), m_Pts(1), m_Pts(2), m_Pts(3))    'up
        ' Only the y values of the control points change for the second curve; the x values set
        ' above stay in m_Pts.
        m_Pts(1).Y = CSng(cy - h * 0.2)
        m_Pts(2).Y = CSng(cy - h * 0.1)
        Call DrawBezier(m_Pts(0), m_Pts(1), m_Pts(2), m_Pts(3))    'down
        m_Pts(0).X = cx
        m_Pts(1).X = cx + w * 0.1
        m_Pts(2).X = cx + w * 0.25
        m_Pts(3).X = cx + w * 0.25
        m_Pts(0).Y = CSng(cy - h * 0.25)
        m_Pts(1).Y = CSng(cy - h * 0.3)
        m_Pts(2).Y = CSng(cy - h * 0.4)
        m_Pts(3).Y = CSng(cy - h * 0.25)
        Call DrawBezier(m_Pts(0), m_Pts(1), m_Pts(2), m_Pts(3))    'up
        m_Pts(1).Y = CSng(cy - h * 0.2)
        m_Pts(2).Y = CSng(cy - h * 0.1)
        Call DrawBezier(m_Pts(0), m_Pts(1), m_Pts(2), m_Pts(3))    'down
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawSettling(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal x As Single, ByVal y As Single)
        '
        Dim cx, cy, R2, w, h As Single
        Call PreparePictParams(X1, Y1, x, y, cx, cy, R2, w, h)
        ' As DrawCyclone without the top line, so the basin is open.
        Call DrawLine(X1, Y1 + h * 0, X1, Y1 + h * 0.25, G_FColor)
        Call DrawLine(X1 + w * 1, Y1 + h * 0, X1 + w * 1, Y1 + h * 0.25, G_FColor)
        Call DrawLine(X1, Y1 + h * 0.25, X1 + w * 0.5, Y1 + h * 1, G_FColor)
        Call DrawLine(X1 + w, Y1 + h * 0.25, X1 + w * 0.5, Y1 + h * 1, G_FColor)
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawFluidcont(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal x As Single, ByVal y As Single)
        '
        Dim cx, cy, R2, w, h As Single
        ' Same vessel as DrawVessel with a band between a quarter and three quarters of the
        ' height, crossed by an X of one-pixel lines.
        Call PreparePictParams(X1, Y1, x, y, cx, cy, R2, w, h)
        Call DrawLine(X1, Y1 + h * 1 / 7, X1, Y1 + h * 6 / 7, G_FColor)   'left side
        Call DrawLine(X1 + w * 1, Y1 + h * 1 / 7, X1 + w * 1, Y1 + h * 6 / 7, G_FColor)   'right side
        '----- left end face
        m_Pts(0).X = X1
        m_Pts(0).Y = Y1 + h * 1 / 7
        m_Pts(1).X = CSng(X1 + w * 0.25)
        m_Pts(1).Y = Y1
        m_Pts(2).X = CSng(X1 + w * 0.75)
        m_Pts(2).Y = Y1
        m_Pts(3).X = X1 + w
        m_Pts(3).Y = Y1 + h * 1 / 7
        Call DrawBezier(m_Pts(0), m_Pts(1), m_Pts(2), m_Pts(3))
        '----- right end face
        m_Pts(0).X = X1
        m_Pts(0).Y = Y1 + h * 6 / 7
        m_Pts(1).X = CSng(X1 + w * 0.25)
        m_Pts(1).Y = Y1 + h
        m_Pts(2).X = CSng(X1 + w * 0.75)
        m_Pts(2).Y = Y1 + h
        m_Pts(3).X = X1 + w
        m_Pts(3).Y = Y1 + h * 6 / 7
        Call DrawBezier(m_Pts(0), m_Pts(1), m_Pts(2), m_Pts(3))
        '----- interior
        Call DrawLine(X1, Y1 + h * 1 / 4, X1 + w * 1.0, Y1 + h * 1 / 4, G_FColor, 1, Drawing2D.DashStyle.Solid)
        Call DrawLine(X1, Y1 + h * 3 / 4, X1 + w * 1.0, Y1 + h * 3 / 4, G_FColor, 1, Drawing2D.DashStyle.Solid)
        Call DrawLine(X1, Y1 + h * 1 / 4, X1 + w * 1.0, Y1 + h * 3 / 4, G_FColor, 1, Drawing2D.DashStyle.Solid)
        Call DrawLine(X1, Y1 + h * 3 / 4, X1 + w * 1.0, Y1 + h * 1 / 4, G_FColor, 1, Drawing2D.DashStyle.Solid)
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawReactor(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal x As Single, ByVal y As Single)
        '
        Dim cx, cy, R2, w, h As Single
        ' Same vessel and band as DrawFluidcont, hatched with seven parallel one-pixel diagonals
        ' rising to the right, each offset by a quarter of the width or an eighth of the height
        ' from the one before.
        Call PreparePictParams(X1, Y1, x, y, cx, cy, R2, w, h)
        Call DrawLine(X1, Y1 + h * 1 / 7, X1, Y1 + h * 6 / 7, G_FColor)   'left side
        Call DrawLine(X1 + w * 1, Y1 + h * 1 / 7, X1 + w * 1, Y1 + h * 6 / 7, G_FColor)   'right side
        '----- left end face
        m_Pts(0).X = X1
        m_Pts(0).Y = Y1 + h * 1 / 7
        m_Pts(1).X = CSng(X1 + w * 0.25)
        m_Pts(1).Y = Y1
        m_Pts(2).X = CSng(X1 + w * 0.75)
        m_Pts(2).Y = Y1
        m_Pts(3).X = X1 + w
        m_Pts(3).Y = Y1 + h * 1 / 7
        Call DrawBezier(m_Pts(0), m_Pts(1), m_Pts(2), m_Pts(3))
        '----- right end face
        m_Pts(0).X = X1
        m_Pts(0).Y = Y1 + h * 6 / 7
        m_Pts(1).X = CSng(X1 + w * 0.25)
        m_Pts(1).Y = Y1 + h
        m_Pts(2).X = CSng(X1 + w * 0.75)
        m_Pts(2).Y = Y1 + h
        m_Pts(3).X = X1 + w
        m_Pts(3).Y = Y1 + h * 6 / 7
        Call DrawBezier(m_Pts(0), m_Pts(1), m_Pts(2), m_Pts(3))
        '----- interior
        Call DrawLine(X1, Y1 + h * 1 / 4, X1 + w * 1.0, Y1 + h * 1 / 4, G_FColor, 1, Drawing2D.DashStyle.Solid)
        Call DrawLine(X1, Y1 + h * 3 / 4, X1 + w * 1.0, Y1 + h * 3 / 4, G_FColor, 1, Drawing2D.DashStyle.Solid)
        Call DrawLine(X1, Y1 + h * 3 / 8, X1 + w * 1 / 4, Y1 + h * 1 / 4, G_FColor, 1, Drawing2D.DashStyle.Solid)
        Call DrawLine(X1, Y1 + h * 4 / 8, X1 + w * 2 / 4, Y1 + h * 1 / 4, G_FColor, 1, Drawing2D.DashStyle.Solid)
        Call DrawLine(X1, Y1 + h * 5 / 8, X1 + w * 3 / 4, Y1 + h * 1 / 4, G_FColor, 1, Drawing2D.DashStyle.Solid)
        Call DrawLine(X1, Y1 + h * 6 / 8, X1 + w * 4 / 4, Y1 + h * 1 / 4, G_FColor, 1, Drawing2D.DashStyle.Solid)
        Call DrawLine(X1 + w * 1 / 4, Y1 + h * 6 / 8, X1 + w * 4 / 4, Y1 + h * 3 / 8, G_FColor, 1, Drawing2D.DashStyle.Solid)
        Call DrawLine(X1 + w * 2 / 4, Y1 + h * 6 / 8, X1 + w * 4 / 4, Y1 + h * 4 / 8, G_FColor, 1, Drawing2D.DashStyle.Solid)
        Call DrawLine(X1 + w * 3 / 4, Y1 + h * 6 / 8, X1 + w * 4 / 4, Y1 + h * 5 / 8, G_FColor, 1, Drawing2D.DashStyle.Solid)
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawAutoclave(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal x As Single, ByVal y As Single)
        '
        Dim cx, cy, R2, w, h As Single
        Call PreparePictParams(X1, Y1, x, y, cx, cy, R2, w, h)
        ' An inner vessel between 10% and 90% of the width, domed on top with a shallow curved
        ' bottom; an outer jacket from 0.35 * h to 0.85 * h wraps it, its shoulders slanting in to
        ' the vessel at 0.25 * h, with its own curved bottom; a shaft from the top edge ends in a
        ' small box at 0.7 to 0.75 of the height.
        m_Pts(0).X = CSng(X1 + w * 0.1)
        m_Pts(1).X = CSng(X1 + w * 0.25)
        m_Pts(2).X = CSng(X1 + w * 0.75)
        m_Pts(3).X = CSng(X1 + w * 0.9)
        m_Pts(0).Y = CSng(Y1 + h * 0.1)
        m_Pts(1).Y = Y1
        m_Pts(2).Y = Y1
        m_Pts(3).Y = CSng(Y1 + h * 0.1)
        Call DrawBezier(m_Pts(0), m_Pts(1), m_Pts(2), m_Pts(3))    'muzzle
        Call DrawLine(X1 + w * 0.1, Y1 + h * 0.1, X1 + w * 0.1, Y1 + h * 0.8, G_FColor)   'left side
        Call DrawLine(X1 + w * 0.9, Y1 + h * 0.1, X1 + w * 0.9, Y1 + h * 0.8, G_FColor)   'right side
        m_Pts(0).X = CSng(X1 + w * 0.1)
        m_Pts(1).X = CSng(X1 + w * 0.25)
        m_Pts(2).X = CSng(X1 + w * 0.75)
        m_Pts(3).X = CSng(X1 + w * 0.9)
        m_Pts(0).Y = CSng(Y1 + h * 0.8)
        m_Pts(1).Y = CSng(Y1 + h * 0.9)
        m_Pts(2).Y = CSng(Y1 + h * 0.9)
        m_Pts(3).Y = CSng(Y1 + h * 0.8)
        Call DrawBezier(m_Pts(0), m_Pts(1), m_Pts(2), m_Pts(3))    'lower
        '----- screws
        Call DrawLine(X1, Y1 + h * 0.35, X1, Y1 + h * 0.85, G_FColor)
        Call DrawLine(X1 + w * 1, Y1 + h * 0.35, X1 + w * 1, Y1 + h * 0.85, G_FColor)
        Call DrawLine(X1, Y1 + h * 0.35, X1 + w * 0.1, Y1 + h * 0.25, G_FColor)
        Call DrawLine(X1 + w * 1, Y1 + h * 0.35, X1 + w * 0.9, Y1 + h * 0.25, G_FColor)
        m_Pts(0).X = X1
        m_Pts(1).X = CSng(X1 + w * 0.25)
        m_Pts(2).X = CSng(X1 + w * 0.75)
        m_Pts(3).X = X1 + w * 1
        m_Pts(0).Y = CSng(Y1 + h * 0.85)
        m_Pts(1).Y = Y1 + h * 1
        m_Pts(2).Y = Y1 + h * 1
        m_Pts(3).Y = CSng(Y1 + h * 0.85)
        Call DrawBezier(m_Pts(0), m_Pts(1), m_Pts(2), m_Pts(3))    'muzzle
        '----- shaft
        Call DrawLine(X1 + w * 0.5, Y1 + h * 0, X1 + w * 0.5, Y1 + h * 0.75, G_FColor)
        Call DrawBox(X1 + w * 0.4, Y1 + h * 0.7, X1 + w * 0.6, Y1 + h * 0.75, G_FColor, False)
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawRecipr(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal x As Single, ByVal y As Single)
        '
        Dim cx, cy, R2, w, h As Single
        ' Width capped at 0.8 * h and recentred. A cylinder fills the top 80%; a band across its
        ' middle, 0.45 to 0.55 of the height, is filled with m_LightGray and then outlined; a thin
        ' box runs from the band down to the bottom edge.
        Call PreparePictParams(X1, Y1, x, y, cx, cy, R2, w, h)
        If (w > CSng(0.8 * h)) Then
            w = 0.8 * h
            X1 = cx - w / 2
            x = cx + w / 2
        End If
        Call DrawBox(X1, Y1, X1 + w, Y1 + h * 0.8, G_FColor, False)
        ' Fill first, outline second, on the same corners, so the border stays visible over the
        ' grey.
        Call DrawBox(X1, Y1 + h * 0.45, X1 + w, Y1 + h * 0.55, m_LightGray, True)     'shaft
        Call DrawBox(X1, Y1 + h * 0.45, X1 + w, Y1 + h * 0.55, G_FColor, False)       'shaft outline
        Call DrawBox(X1 + w * 0.49, Y1 + h * 0.55, X1 + w * 0.51, Y1 + h, G_FColor, False)       'shaft to ground
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawReciprH(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal x As Single, ByVal y As Single)
        '
        Dim cx, cy, R2, w, h As Single
        ' Horizontal version: height capped at 0.8 * w and recentred, cylinder from 20% of the
        ' width to the right edge, a vertical band at 50% to 55% of the width, and a thin
        ' horizontal box from the left edge to the band.
        Call PreparePictParams(X1, Y1, x, y, cx, cy, R2, w, h)
        If (h > 0.8 * w) Then
            h = 0.8 * w
            Y1 = cy - h / 2
            y = cy + h / 2
        End If
        Call DrawBox(X1 + w * 0.2, Y1 + h * 0, X1 + w * 1, Y1 + h, G_FColor, False)
        Call DrawBox(X1 + w * 0.5, Y1 + h * 0, X1 + w * 0.55, Y1 + h, m_LightGray, True)     'shaft
        Call DrawBox(X1 + w * 0.5, Y1 + h * 0, X1 + w * 0.55, Y1 + h, G_FColor, False)       'shaft outline
        Call DrawBox(X1, Y1 + h * 0.49, X1 + w * 0.55, Y1 + h * 0.51, G_FColor, False)       'shaft outline
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawColumn(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal x As Single, ByVal y As Single)
        '
        Dim cx, cy, R2, w, h As Single
        ' Width capped at 0.8 * h and recentred; body as in DrawVessel, with a flanged nozzle
        ' outside the right wall between 0.2 and 0.4 of the height, dashed trays at a quarter and
        ' half height, a shorter tray at 0.55, a small side pipe and a bottom pipe.
        Call PreparePictParams(X1, Y1, x, y, cx, cy, R2, w, h)
        If (w > 0.8 * h) Then
            w = h * 0.8
            X1 = cx - w / 2
            x = cx + w / 2
        End If
        Call DrawLine(X1, Y1 + h * 1 / 7, X1, Y1 + h * 6 / 7, G_FColor)   'left side
        Call DrawLine(X1 + w * 1, Y1 + h * 1 / 7, X1 + w * 1, Y1 + h * 6 / 7, G_FColor)   'right side
        '-----right side screws
        Call DrawLine(X1 + w * 1, Y1 + h * 0.28, X1 + w * 1.1, Y1 + h * 0.28, G_FColor)
        Call DrawLine(X1 + w * 1, Y1 + h * 0.35, X1 + w * 1.1, Y1 + h * 0.35, G_FColor)
        Call DrawLine(X1 + w * 1.1, Y1 + h * 0.2, X1 + w * 1.1, Y1 + h * 0.4, G_FColor)
        Call DrawLine(X1 + w * 1.15, Y1 + h * 0.2, X1 + w * 1.15, Y1 + h * 0.4, G_FColor)
        '----- left end face
        m_Pts(0).X = X1
        m_Pts(0).Y = Y1 + h * 1 / 7
        m_Pts(1).X = CSng(X1 + w * 0.25)
        m_Pts(1).Y = Y1
        m_Pts(2).X = CSng(X1 + w * 0.75)
        m_Pts(2).Y = Y1
        m_Pts(3).X = X1 + w
        m_Pts(3).Y = Y1 + h * 1 / 7
        Call DrawBezier(m_Pts(0), m_Pts(1), m_Pts(2), m_Pts(3))
        '----- right end face
        m_Pts(0).X = X1
        m_Pts(0).Y = Y1 + h * 6 / 7
        m_Pts(1).X = CSng(X1 + w * 0.25)
        m_Pts(1).Y = Y1 + h
        m_Pts(2).X = CSng(X1 + w * 0.75)
        m_Pts(2).Y = Y1 + h
        m_Pts(3).X = X1 + w
        m_Pts(3).Y = Y1 + h * 6 / 7
        Call DrawBezier(m_Pts(0), m_Pts(1), m_Pts(2), m_Pts(3))
        '----- interior
        Call DrawLine(X1, Y1 + h * 0.25, X1 + w * 1.0, Y1 + h * 0.25, G_FColor, 1, Drawing2D.DashStyle.Dash)
        Call DrawLine(X1, Y1 + h * 0.5, X1 + w * 1.0, Y1 + h * 0.5, G_FColor, 1, Drawing2D.DashStyle.Dash)
        Call DrawLine(X1, Y1 + h * 0.55, X1 + w * 0.6, Y1 + h * 0.55, G_FColor, 1, Drawing2D.DashStyle.Dash)
        '-----side pipe
        Call DrawLine(X1 + w * 0.65, Y1 + h * 0.55, X1 + w * 0.65, Y1 + h * 0.7, G_FColor)
        Call DrawLine(X1, Y1 + h * 0.6, X1 + w * 0.5, Y1 + h * 0.65, G_FColor)
        Call DrawLine(X1 + w * 0.5, Y1 + h * 0.65, X1 + w * 0.5, Y1 + h * 0.7, G_FColor)
        '-----bottom pipe
        Call DrawLine(X1 + w * 0.5, Y1 + h * 0.8, X1 + w * 0.5, Y1 + h * 0.96, G_FColor)
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawBoiler(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal x As Single, ByVal y As Single)
        '
        Dim cx, cy, R2, w, h As Single
        Call PreparePictParams(X1, Y1, x, y, cx, cy, R2, w, h)
        ' Caps the horizontal size at the vertical one and recentres X; the next test caps the
        ' vertical size at 2.5 times the horizontal. Example 100 wide by 80 tall: w becomes 80 and
        ' X1 = cx - 40, then 80 > 200 fails and h stays 80.
        If (w > h) Then 'Fix correct shape if off-shapen
            w = h
            X1 = cx - w / 2
            x = cx + w / 2
        End If
        If (h > w * 2.5) Then
            h = w * 2.5
            Y1 = cy - h / 2
            y = cy + h / 2
        End If
        ' The outline follows one path: top edge, left wall down to 0.9 * h, a V reaching the
        ' bottom edge at 25% of the width, an inner wall at half the width up to 0.35 * h with a
        ' hook to 0.23 * h, and a right wall down to 0.57 * h closing via a slope to 0.75 of the
        ' width; a small box sits outside the right wall.
        Call DrawLine(X1 + w * 0.05, Y1 + h * 0, X1 + w * 0.95, Y1, G_FColor)  'upper side
        Call DrawLine(X1 + w * 0.05, Y1 + h * 0, X1 + w * 0.05, Y1 + h * 0.9, G_FColor)
        Call DrawLine(X1 + w * 0.05, Y1 + h * 0.9, X1 + w * 0.25, y, G_FColor)
        Call DrawLine(X1 + w * 0.25, y, X1 + w * 0.5, Y1 + h * 0.9, G_FColor)
        Call DrawLine(X1 + w * 0.5, Y1 + h * 0.9, X1 + w * 0.5, Y1 + h * 0.35, G_FColor)
        Call DrawLine(X1 + w * 0.5, Y1 + h * 0.35, X1 + w * 0.4, Y1 + h * 0.3, G_FColor)
        Call DrawLine(X1 + w * 0.4, Y1 + h * 0.3, X1 + w * 0.57, Y1 + h * 0.23, G_FColor)
        Call DrawLine(X1 + w * 0.57, Y1 + h * 0.23, X1 + w * 0.57, Y1 + h * 0.49, G_FColor)
        Call DrawLine(X1 + w * 0.95, Y1 + h * 0.0, X1 + w * 0.95, Y1 + h * 0.57, G_FColor)
        Call DrawLine(X1 + w * 0.95, Y1 + h * 0.57, X1 + w * 0.85, Y1 + h * 0.57, G_FColor)
        Call DrawLine(X1 + w * 0.85, Y1 + h * 0.57, X1 + w * 0.75, Y1 + h * 0.62, G_FColor)
        Call DrawLine(X1 + w * 0.75, Y1 + h * 0.62, X1 + w * 0.57, Y1 + h * 0.49, G_FColor)
        Call DrawBox(X1 + w * 0.95, Y1 + h * 0.38, X1 + w * 1.0, Y1 + h * 0.57, G_FColor, False)
        ' Tube bundles reuse DrawTubes2 (upright runs) and DrawTubes (level runs) with one-pixel
        ' pens inside sub-rectangles of the boiler; each applies its own aspect limit within its
        ' rectangle.
        Call DrawTubes2(Frm, CSng(X1 + w * 0.07), CSng(Y1 + h * 0.03), CSng(X1 + w * 0.45), CSng(Y1 + h * 0.23), 1)
        Call DrawTubes(Frm, CSng(X1 + w * 0.61), CSng(Y1 + h * 0.03), CSng(X1 + w * 0.89), CSng(Y1 + h * 0.21), 1)
        Call DrawTubes(Frm, CSng(X1 + w * 0.61), CSng(Y1 + h * 0.31), CSng(X1 + w * 0.89), CSng(Y1 + h * 0.49), 1)
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawCoolingTower(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal x As Single, ByVal y As Single)
        '
        Dim cx, cy, R2, w, h As Single
        Call PreparePictParams(X1, Y1, x, y, cx, cy, R2, w, h)
        ' The limits leave w between 0.5 * h and 0.6 * h: a frame wider than 0.6 * h is narrowed
        ' to it, and one narrower than 0.5 * h has its height cut to 2 * w. Example: 100 by 100
        ' becomes 60 wide and 100 high.
        If (w > 0.6 * h) Then
            w = 0.6 * h
            X1 = cx - w / 2
            x = cx + w / 2
        End If
        If (h > w * 2) Then
            h = w * 2
            Y1 = cy - h / 2
            y = cy + h / 2
        End If
        Call DrawLine(X1 + w * 0.25, Y1 + h * 0.15, X1 + w * 0.75, Y1 + h * 0.15, G_FColor)
        Call DrawLine(X1 + w * 0, Y1 + h * 1, X1 + w * 1, Y1 + h * 1, G_FColor)
        ' Each side is one Bézier from the top opening at 25% (or 75%) of the width down to the
        ' base corner; control points almost straight below the opening give the waisted curve.
        m_Pts(0).X = CSng(X1 + w * 0.25)
        m_Pts(0).Y = CSng(Y1 + h * 0.15)
        m_Pts(1).X = CSng(X1 + w * 0.25)
        m_Pts(1).Y = CSng(Y1 + h * 0.35)
        m_Pts(2).X = CSng(X1 + w * 0.23)
        m_Pts(2).Y = CSng(Y1 + h * 0.55)
        m_Pts(3).X = X1
        m_Pts(3).Y = CSng(Y1 + h * 1.0)
        Call DrawBezier(m_Pts(0), m_Pts(1), m_Pts(2), m_Pts(3))    'upper
        m_Pts(0).X = CSng(X1 + w * 0.75)
        m_Pts(0).Y = CSng(Y1 + h * 0.15)
        m_Pts(1).X = CSng(X1 + w * 0.75)
        m_Pts(1).Y = CSng(Y1 + h * 0.35)
        m_Pts(2).X = CSng(X1 + w * 0.77)
        m_Pts(2).Y = CSng(Y1 + h * 0.55)
        m_Pts(3).X = X1 + w * 1
        m_Pts(3).Y = CSng(Y1 + h * 1.0)
        Call DrawBezier(m_Pts(0), m_Pts(1), m_Pts(2), m_Pts(3))    'upper
        ' A one-pixel DrawSpray fills the lower band, 0.8 to 0.9 of the height over the left 70%
        ' of the width; three short slanted strokes above the opening come last.
        Call DrawSpray(Frm, X1, CSng(Y1 + h * 0.8), CSng(X1 + w * 0.7), CSng(Y1 + h * 0.9), 1)
        Call DrawLine(X1 + w * 0.35, Y1 + h * 0.12, X1 + w * 0.5, Y1 + h * 0.0, G_FColor, 1, Drawing2D.DashStyle.Solid)
        Call DrawLine(X1 + w * 0.5, Y1 + h * 0.12, X1 + w * 0.65, Y1 + h * 0.0, G_FColor, 1, Drawing2D.DashStyle.Solid)
        Call DrawLine(X1 + w * 0.65, Y1 + h * 0.12, X1 + w * 0.8, Y1 + h * 0.0, G_FColor, 1, Drawing2D.DashStyle.Solid)
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawStack(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal x As Single, ByVal y As Single)
        '
        Dim cx, cy, R2, w, h As Single
        Call PreparePictParams(X1, Y1, x, y, cx, cy, R2, w, h)
        ' The limits always leave w = 0.4 * h: a wide frame is narrowed to it, and a narrow one
        ' has its height cut to 2.5 * w. Example: 100 by 100 becomes 40 wide, centred on cx.
        If (w > 0.4 * h) Then
            w = 0.4 * h
            X1 = cx - w / 2
            x = cx + w / 2
        End If
        If (h > w * 2.5) Then
            h = w * 2.5
            Y1 = cy - h / 2
            y = cy + h / 2
        End If
        Call DrawLine(X1 + w * 0.35, Y1 + h * 0.15, X1 + w * 0.65, Y1 + h * 0.15, G_FColor)
        Call DrawLine(X1 + w * 0.15, Y1 + h * 0.9, X1 + w * 0.85, Y1 + h * 0.9, G_FColor)
        Call DrawLine(X1 + w * 0, Y1 + h * 1, X1 + w * 1, Y1 + h * 1, G_FColor)
        ' Sides taper from 35% and 65% of the width at 0.15 * h to 15% and 85% at 0.9 * h, then
        ' flare to the base corners.
        Call DrawLine(X1 + w * 0.35, Y1 + h * 0.15, X1 + w * 0.15, Y1 + h * 0.9, G_FColor)
        Call DrawLine(X1 + w * 0.15, Y1 + h * 0.9, X1 + w * 0, Y1 + h * 1, G_FColor)
        Call DrawLine(X1 + w * 0.65, Y1 + h * 0.15, X1 + w * 0.85, Y1 + h * 0.9, G_FColor)
        Call DrawLine(X1 + w * 0.85, Y1 + h * 0.9, X1 + w * 1, Y1 + h * 1, G_FColor)
        Call DrawLine(X1 + w * 0.35, Y1 + h * 0.12, X1 + w * 0.5, Y1 + h * 0.0, G_FColor, 1, Drawing2D.DashStyle.Solid)
        Call DrawLine(X1 + w * 0.5, Y1 + h * 0.12, X1 + w * 0.65, Y1 + h * 0.0, G_FColor, 1, Drawing2D.DashStyle.Solid)
        Call DrawLine(X1 + w * 0.65, Y1 + h * 0.12, X1 + w * 0.8, Y1 + h * 0.0, G_FColor, 1, Drawing2D.DashStyle.Solid)
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawPump3(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal x As Single, ByVal y As Single)
        '
        Dim cx, cy, R2, w, h As Single
        Call PreparePictParams(X1, Y1, x, y, cx, cy, R2, w, h)
        ' Circle of 0.8 * R2 with two tangential pipes: a top one from the centre line leftwards
        ' to 0.78 * R2, and a side one from the frame's right edge in to 0.22 * R2 right of
        ' centre. Both get the arrowhead shape used by DrawWCooler.
        Call DrawCircle(cx, cy, R2 * 0.8, G_FColor, False, 2)
        Call DrawLine(cx - R2 * 0, cy - R2 * 0.8, cx - R2 * 0.78, cy - R2 * 0.8, G_FColor)
        Call DrawLine(cx + R2 * 1, cy - 0, cx + R2 * 0.22, cy - 0, G_FColor)
        Dim Radius, AX As Single
        Dim DRad, w1, w2, w3, w4 As Single
        Dim a2, b2, a1, b1, BX, BY As Single
        Dim alfa As Double
        Dim w5, w6 As Single
        ' Arrow length Radius is R2/4, at most 300, and its half-width DRad a third of that.
        ' Example: R2 = 60 gives Radius 15 and DRad 5.
        Radius = R2 / 4
        If (Radius > 300) Then Radius = 300
        DRad = Radius / 3
        a2 = CInt(cx - R2 * 0)
        b2 = CInt(cy - R2 * 0.8)
        a1 = CInt(cx - R2 * 1)
        b1 = CInt(cy - R2 * 0.8)
        ' The direction is taken along the top pipe, from (cx, cy - 0.8 * R2) towards (cx - R2, cy
        ' - 0.8 * R2); the second point becomes the tip BX,BY.
        alfa = UhelVektoru(CInt(a2), CInt(b2), CInt(a1), CInt(b1))
        w1 = Math.Cos(alfa)
        w2 = Math.Sin(alfa)
        BX = a1
        BY = b1
        a2 = a1 - w1 * Radius - w2 * DRad
        b2 = b1 - w2 * Radius + w1 * DRad
        a1 = a1 - w1 * Radius + w2 * DRad
        b1 = b1 - w2 * Radius - w1 * DRad
        ' True for any positive R2, because Radius is at most R2/4.
        If (R2 > (1 * Radius)) Then
            Call DrawLine(BX, BY, a2, b2, G_FColor, 2)
            Call DrawLine(a2, b2, a1, b1, G_FColor, 2)
            Call DrawLine(a1, b1, BX, BY, G_FColor, 2)
            '......
            w5 = R2 * 1
            w6 = CSng(R2 * 0.8)
            Call DrawLine(BX + w5, BY + w6, a2 + w5, b2 + w6, G_FColor, 2)
            Call DrawLine(a2 + w5, b2 + w6, a1 + w5, b1 + w6, G_FColor, 2)
            Call DrawLine(a1 + w5, b1 + w6, BX + w5, BY + w6, G_FColor, 2)
        End If
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawSafetyValve(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal x As Single, ByVal y As Single)
        '
        Dim cx, cy, R2, w, h As Single
        Dim Radius, AX, DRad, a2, b2, a1, b1 As Single
        Dim alfa As Double
        Call PreparePictParams(X1, Y1, x, y, cx, cy, R2, w, h)
        ' A stem from the top edge to the centre, and two triangles sharing their apex at the
        ' centre: one with its base on the bottom edge 0.33 * R2 either side of cx, one with its
        ' base on the right edge 0.33 * R2 above and below cy.
        Call DrawLine(cx - R2 * 0, cy - R2 * 1, cx - R2 * 0, cy - R2 * 0, G_FColor)
        Call DrawLine(cx + R2 * 0, cy + R2 * 0, cx - R2 * 0.33, cy + R2 * 1, G_FColor)
        Call DrawLine(cx - R2 * 0.33, cy + R2 * 1, cx + R2 * 0.33, cy + R2 * 1, G_FColor)
        Call DrawLine(cx + R2 * 0.33, cy + R2 * 1, cx + R2 * 0, cy + R2 * 0, G_FColor)
        Call DrawLine(cx + R2 * 0, cy + R2 * 0, cx + R2 * 1, cy - R2 * 0.33, G_FColor)
        Call DrawLine(cx + R2 * 1, cy - R2 * 0.33, cx + R2 * 1, cy + R2 * 0.33, G_FColor)
        Call DrawLine(cx + R2 * 1, cy + R2 * 0.33, cx + R2 * 0, cy + R2 * 0, G_FColor)
        ' Three parallel strokes, each rising to the right, cross the upper stem.
        Call DrawLine(cx - R2 * 0.25, cy - R2 * 0.73, cx + R2 * 0.25, cy - R2 * 1, G_FColor)
        Call DrawLine(cx - R2 * 0.25, cy - R2 * 0.43, cx + R2 * 0.25, cy - R2 * 0.66, G_FColor)
        Call DrawLine(cx - R2 * 0.25, cy - R2 * 0.1, cx + R2 * 0.25, cy - R2 * 0.33, G_FColor)
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawControlValve(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal x As Single, ByVal y As Single)
        '
        Dim cx, cy, R2, w, h As Single
        Call PreparePictParams(X1, Y1, x, y, cx, cy, R2, w, h)
        Dim StartAngle As Single = 0
        Dim SweepAngle As Single = -180
        ' Upper half of a circle of radius 0.3 * R2 centred 0.7 * R2 above cy (start 0, sweep
        ' -180), closed by the flat line under it; the stem drops from there to cy + R2/3.
        Call DrawArc(cx, cy - R2 * 0.70, R2 * 0.3, G_FColor, StartAngle, SweepAngle, 1)
        Call DrawLine(cx - R2 * 0.3, cy - R2 * 0.70, cx + R2 * 0.33, cy - R2 * 0.70, G_FColor)
        Call DrawLine(cx - R2 * 0, cy - R2 * 0.70, cx - R2 * 0, cy + R2 * 0.33, G_FColor)
        Call DrawLine(cx - R2 * 1, cy - R2 * 0.33, cx - R2 * 1, cy + R2 * 1, G_FColor)
        Call DrawLine(cx + R2 * 1, cy - R2 * 0.33, cx + R2 * 1, cy + R2 * 1, G_FColor)
        '...........
        Call DrawLine(cx - R2 * 1, cy - R2 * 0.33, cx + R2 * 1, cy + R2 * 1, G_FColor)
        Call DrawLine(cx - R2 * 1, cy + R2 * 1, cx + R2 * 1, cy - R2 * 0.33, G_FColor)
        Call DrawCircle(cx + R2 * 0, CSng(cy + R2 * 0.33), CSng(R2 * 0.1), G_FColor, True) 'small filled circle
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawControlValve2(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal X As Single, ByVal Y As Single)
        '
        Dim cx, cy, R2, w, h As Single
        Call PreparePictParams(X1, Y1, X, Y, cx, cy, R2, w, h)
        Dim StartAngle As Single = 90
        Dim SweepAngle As Single = 180
        ' The same valve turned a quarter: the half circle faces left (start 90, sweep 180) with
        ' its flat side upright at cx - 0.7 * R2, the stem runs right to cx + 0.3 * R2, and the
        ' body's diagonals cross at cx + 0.335 * R2, where the dot sits.
        Call DrawArc(cx - R2 * 0.70, cy, R2 * 0.3, G_FColor, StartAngle, SweepAngle, 1)
        Call DrawLine(cx - R2 * 0.70, cy - R2 * 0.3, cx - R2 * 0.70, cy + R2 * 0.3, G_FColor)
        Call DrawLine(cx - R2 * 0.70, cy - R2 * 0, cx + R2 * 0.3, cy + R2 * 0, G_FColor)
        '.....................
        Call DrawLine(cx - R2 * 0.33, cy - R2 * 1, cx + R2 * 1, cy - R2 * 1, G_FColor)
        Call DrawLine(cx - R2 * 0.33, cy + R2 * 1, cx + R2 * 1, cy + R2 * 1, G_FColor)
        '...........
        Call DrawLine(cx - R2 * 0.33, cy - R2 * 1, cx + R2 * 1, cy + R2 * 1, G_FColor)
        Call DrawLine(cx - R2 * 0.33, cy + R2 * 1, cx + R2 * 1, cy - R2 * 1, G_FColor)
        Call DrawCircle(CSng(cx + R2 * 0.33), cy, CSng(R2 * 0.1), G_FColor, True) 'small filled circle
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawPrecipitator(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal X As Single, ByVal Y As Single)
        '
        Dim cx, cy, R2, w, h As Single
        Call PreparePictParams(X1, Y1, X, Y, cx, cy, R2, w, h)
        If (w > 0.4 * h) Then
            w = 0.4 * h
            X1 = cx - w / 2
            X = cx + w / 2
        End If
        If (h > w * 2.5) Then
            h = w * 2.5
            Y1 = cy - h / 2
            Y = cy + h / 2
        End If
        ' Drawn in units of R2 around the centre: a box from cy - R2 down to cy + 0.3 * R2 with a
        ' one-pixel floor line, and under it three V-shaped hoppers, each a third of the width,
        ' whose points reach cy + R2.
        Call DrawLine(cx - R2 * 1, cy - R2 * 1, cx + R2 * 1, cy - R2 * 1, G_FColor)
        Call DrawLine(cx - R2 * 1, cy - R2 * 1, cx - R2 * 1, cy + R2 * 0.3, G_FColor)
        Call DrawLine(cx + R2 * 1, cy - R2 * 1, cx + R2 * 1, cy + R2 * 0.3, G_FColor)
        Call DrawLine(cx - R2 * 1, cy + R2 * 0.3, cx + R2 * 1, cy + R2 * 0.3, G_FColor, 1)
        Call DrawLine(cx - R2 * 1, cy + R2 * 0.3, cx - R2 * 4 / 6, cy + R2 * 1, G_FColor)
        Call DrawLine(cx - R2 * 4 / 6, cy + R2 * 1, cx - R2 * 2 / 6, cy + R2 * 0.3, G_FColor)
        Call DrawLine(cx - R2 * 2 / 6, cy + R2 * 0.3, cx - R2 * 0 / 6, cy + R2 * 1, G_FColor)
        Call DrawLine(cx - R2 * 0 / 6, cy + R2 * 1, cx + R2 * 2 / 6, cy + R2 * 0.3, G_FColor)
        Call DrawLine(cx + R2 * 2 / 6, cy + R2 * 0.3, cx + R2 * 4 / 6, cy + R2 * 1, G_FColor)
        Call DrawLine(cx + R2 * 4 / 6, cy + R2 * 1, cx + R2 * 6 / 6, cy + R2 * 0.3, G_FColor)
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawTubes(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal X As Single, ByVal Y As Single, Optional ByVal DPW As Integer = 2)
        '
        Dim cx, cy, R2, w, h, R4 As Single
        ' A serpentine of five horizontal runs joined by half-circle bends, entering at the top
        ' right and leaving at the bottom left. The height is first limited to the width.
        Call PreparePictParams(X1, Y1, X, Y, cx, cy, R2, w, h)
        If (h > w) Then
            h = w
            Y1 = cy - h / 2
        End If
        '----- fix params form fit frame ellipse
        h = h / 2
        w = w / 2
        R4 = h
        Call DrawLine(cx - CSng(w * 0.78), cy - h * 1, cx + w * 1, cy - h * 1, G_FColor, DPW)
        ' Bends alternate sides: start 90 with sweep 180 is a left half circle, start 270 with
        ' sweep 180 a right one. Example: a 40 by 40 frame gives runs 10 apart and bends of radius
        ' 5 whose centres are 15.6 from cx.
        Call DrawArc(CSng(cx - w * 0.78), cy - CSng(h * 0.765), CSng(R4 * 0.25), G_FColor, 90, 180, DPW)
        Call DrawLine(cx - CSng(w * 0.78), cy - CSng(h * 0.5), cx + CSng(w * 0.78), cy - CSng(h * 0.5), G_FColor, DPW)
        Call DrawArc(cx + CSng(w * 0.78), cy - CSng(h * 0.265), CSng(R4 * 0.25), G_FColor, 270, 180, DPW)
        Call DrawLine(cx - CSng(w * 0.78), cy - h * 0, cx + CSng(w * 0.78), cy - h * 0, G_FColor, DPW)
        Call DrawArc(cx - CSng(w * 0.78), cy + CSng(h * 0.235), CSng(R4 * 0.25), G_FColor, 90, 180, DPW)
        Call DrawLine(cx - CSng(w * 0.78), cy + CSng(h * 0.5), cx + CSng(w * 0.78), cy + CSng(h * 0.5), G_FColor, DPW)
        Call DrawArc(cx + CSng(w * 0.78), cy + CSng(h * 0.765), CSng(R4 * 0.25), G_FColor, 270, 180, DPW)
        Call DrawLine(cx - w * 1, cy + h * 1, cx + CSng(w * 0.78), cy + h * 1, G_FColor, DPW)
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawTubes2(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal X As Single, ByVal Y As Single, Optional ByVal DPW As Integer = 2)
        '
        Dim cx, cy, R2, w, h, R4 As Single
        Call PreparePictParams(X1, Y1, X, Y, cx, cy, R2, w, h)
        ' Upright counterpart: the width is limited to the height, and after halving, five
        ' vertical runs at cx - w, -w/2, 0, +w/2 and +w are joined by bends of radius w/4,
        ' alternately at the bottom (start 360, the same as 0, with sweep 180) and the top (sweep
        ' -180). The path starts at the top edge on the left and ends at the bottom edge on the
        ' right.
        If (h < w) Then w = h
        '----- fix params form fit frame ellipse
        h = h / 2
        w = w / 2
        R4 = w
        Call DrawLine(cx - w * 1, cy - h * 1, cx - w * 1, CSng(cy + h * 0.79), G_FColor, DPW)
        Call DrawArc(CSng(cx - w * 0.75), cy + CSng(h * 0.75), CSng(R4 * 0.25), G_FColor, 360, 180, DPW)
        Call DrawLine(cx - CSng(w * 0.5), cy - CSng(h * 0.79), cx - CSng(w * 0.5), cy + CSng(h * 0.79), G_FColor, DPW)
        Call DrawArc(cx - CSng(w * 0.26), cy - CSng(h * 0.75), CSng(R4 * 0.25), G_FColor, 0, -180, DPW)
        Call DrawLine(cx - w * 0, cy - CSng(h * 0.79), cx + w * 0, cy + CSng(h * 0.79), G_FColor, DPW)
        Call DrawArc(CSng(cx + w * 0.25), cy + CSng(h * 0.75), CSng(R4 * 0.25), G_FColor, 360, 180, DPW)
        Call DrawLine(cx + CSng(w * 0.5), cy - CSng(h * 0.79), cx + CSng(w * 0.5), cy + CSng(h * 0.79), G_FColor, DPW)
        Call DrawArc(cx + CSng(w * 0.75), cy - CSng(h * 0.75), CSng(R4 * 0.25), G_FColor, 0, -180, DPW)
        Call DrawLine(cx + w * 1, cy - CSng(h * 0.79), cx + w * 1, cy + h * 1, G_FColor, DPW)
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawShell(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal X As Single, ByVal Y As Single, Optional ByVal DPW As Integer = 2)
        '
        Dim cx, cy, R2, w, h, r4 As Single
        Call PreparePictParams(X1, Y1, X, Y, cx, cy, R2, w, h)
        ' x2 and y2 copy the right and bottom edges so they can be recentred together with X1 and
        ' Y1 by the two limits: height at most half the width, then width at most eight times the
        ' possibly reduced height.
        Dim x2, y2 As Single
        x2 = X
        y2 = Y
        If (h > w * 0.5) Then
            h = w * 0.5
            Y1 = cy - h / 2
            y2 = cy + h / 2
        End If
        If (w > h * 8) Then
            w = h * 8
            X1 = cx - w / 2
            x2 = cx + w / 2
        End If
        '----- fix params form fit frame ellipse
        h = h / 2
        w = w / 2
        r4 = h * 0.75
        Call DrawLine(X1 + r4, cy - CSng(h * 0.75), x2 - r4, cy - CSng(h * 0.75), G_FColor, DPW)
        Call DrawLine(X1 + r4, cy + CSng(h * 0.75), x2 - r4, cy + CSng(h * 0.75), G_FColor, DPW)
        '...... Arcs
        Call DrawArc(X1 + r4, cy + h * 0, r4 * 1, G_FColor, 90, 180, DPW)
        Call DrawArc(x2 - CSng(r4 * 1.01), cy + h * 0, r4 * 1, G_FColor, 270, 180, DPW)
        '...... Small vertical lines
        Call DrawLine(X1 + CSng(r4 * 1.5), cy - CSng(h * 0.75), X1 + CSng(r4 * 1.5), cy + CSng(h * 0.75), G_FColor, 1)
        Call DrawLine(x2 - r4 * 1.5, cy - CSng(h * 0.75), x2 - r4 * 1.5, cy + CSng(h * 0.75), G_FColor, 1)
        Call DrawLine(X1 + r4 * 0, cy - h * 0, X1 + CSng(r4 * 1.5), cy - h * 0, G_FColor, 1)
        '...... Ar settling tube
        '......
        Call DrawLine(X1 + CSng(r4 * 1.15), cy - CSng(h * 0.75), X1 + CSng(r4 * 1.15), cy - CSng(h * 0.99), G_FColor, 3)
        Call DrawLine(X1 + r4 * 1.01, cy - h * 0.99, X1 + CSng(r4 * 1.3), cy - CSng(h * 0.99), G_FColor, 3)
        Call DrawLine(x2 - CSng(r4 * 1.85), cy - CSng(h * 0.75), x2 - CSng(r4 * 1.85), cy - CSng(h * 0.99), G_FColor, 3)
        Call DrawLine(x2 - r4 * 2, cy - CSng(h * 0.99), x2 - CSng(r4 * 1.7), cy - CSng(h * 0.99), G_FColor, 3)
        '......
        Call DrawLine(X1 + CSng(r4 * 1.15), cy + CSng(h * 0.75), X1 + CSng(r4 * 1.15), cy + CSng(h * 0.99), G_FColor, 3)
        Call DrawLine(X1 + CSng(r4 * 1.01), cy + CSng(h * 0.99), X1 + CSng(r4 * 1.3), cy + CSng(h * 0.99), G_FColor, 3)
        Call DrawLine(X1 + CSng(r4 * 1.85), cy + CSng(h * 0.75), X1 + CSng(r4 * 1.85), cy + CSng(h * 0.99), G_FColor, 3)
        Call DrawLine(X1 + CSng(r4 * 1.7), cy + CSng(h * 0.99), X1 + CSng(r4 * 1.99), cy + CSng(h * 0.99), G_FColor, 3)
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawNuclear(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal X As Single, ByVal Y As Single, Optional ByVal DPW As Integer = 2)
        '
        Dim DarkColor, YellowColor As Integer
        ' Colours are built with RGB, giving the same OLE integers that DrawEllipse and
        ' DrawPolygon convert back, so this picture uses fixed yellow and black instead of
        ' G_FColor.
        YellowColor = RGB(255, 255, 0)   'Yellow
        DarkColor = RGB(0, 0, 0)
        Dim cx, cy, R2, w, h, R4 As Single
        Call PreparePictParams(X1, Y1, X, Y, cx, cy, R2, w, h)
        Dim TwoPi As Double
        ' Math.Atan(1) is a quarter of pi, so TwoPi holds 2 pi. Step_Renamed is 2 pi / 12,
        ' which is 30 degrees.
        TwoPi = Math.Atan(1) * 8
        Dim R5, R6, R7, R8 As Single
        R5 = R2 * 0.95
        R6 = R2 * 0.8
        R7 = R2 * 0.28
        R8 = R2 * 0.18
        ' Filled discs in order, each covering the middle of the one before: black of radius R2,
        ' yellow of 0.95 * R2, black of 0.8 * R2, leaving a thin yellow ring.
        Call DrawEllipse(cx - R2, cy - R2, cx + R2, cy + R2, DarkColor, True)
        Call DrawEllipse(cx - R5, cy - R5, cx + R5, cy + R5, YellowColor, True)
        Call DrawEllipse(cx - R6, cy - R6, cx + R6, cy + R6, DarkColor, True)
        Dim i, n As Integer
        n = 3
        Dim Step_Renamed As Double
        ' Step_Renamed is a twelfth of a turn, 30 degrees. Each loop pass uses four steps: from
        ' the centre it adds points 30, 60 and 90 degrees on, then skips the fourth step, so
        ' wedges start 120 degrees apart with gaps between them.
        Step_Renamed = TwoPi / (n * 4)
        ReDim pts(n)
        Dim arg As Double
        arg = 0
        For i = 0 To n
            pts(0) = New Point(CInt(cx), CInt(cy))
            arg = arg + Step_Renamed
            ' Sine goes with x and cosine with y, so the angle is measured from straight down
            ' towards +x: at 30 degrees the point lies below and right of the centre.
            pts(1) = New Point(CInt(cx + R6 * 1.01 * Math.Sin(arg)), CInt(cy + R6 * 1.01 * Math.Cos(arg)))
            arg = arg + Step_Renamed
            pts(2) = New Point(CInt(cx + R5 * 0.99 * Math.Sin(arg)), CInt(cy + R5 * 0.99 * Math.Cos(arg)))
            arg = arg + Step_Renamed
            pts(3) = New Point(CInt(cx + R6 * 1.01 * Math.Sin(arg)), CInt(cy + R6 * 1.01 * Math.Cos(arg)))
            ' pts has exactly four slots (ReDim pts(n) with n = 3), so each polygon is the centre
            ' plus three rim points: a wedge whose outer corner at 0.99 * R5 reaches into the
            ' yellow ring.
            Call DrawPolygon(pts, YellowColor)
            arg = arg + Step_Renamed
        Next i
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        Call DrawEllipse(cx - R7, cy - R7, cx + R7, cy + R7, YellowColor, True)
        Call DrawEllipse(cx - R8, cy - R8, cx + R8, cy + R8, DarkColor, True)
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawCoalWagon(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal x As Single, ByVal y As Single, Optional ByVal DPW As Integer = 2)
        '
        Dim cx, cy, R2, w, h, R4 As Single
        Call PreparePictParams(X1, Y1, x, y, cx, cy, R2, w, h)
        ' Sizes are fractions of R2: heaps of radius about R2/3, wheels of R2/4, axles of R2/12.
        Dim r5, R6, R7 As Single
        r5 = R2 / 3     'arch radius
        R6 = R2 / 4     'wheel radius
        R7 = R2 / 12    'axis radius
        Dim StartAngle, SweepAngle As Single
        StartAngle = 0
        SweepAngle = -180
        ' Three upper half-arcs (sweep -180) form the heap over the body strip; the middle one
        ' starts at -18 degrees, which tilts it.
        Call DrawArc(cx - R2 * 6 / 9, cy - R2 * 5 / 9, CSng(r5 * 0.92), G_FColor, StartAngle, SweepAngle, 1)
        Call DrawArc(cx - R2 * 0 / 9, cy - R2 * 6 / 9, r5 * 1, G_FColor, StartAngle - 18, SweepAngle, 1)
        Call DrawArc(cx + R2 * 5 / 9, cy - R2 * 5 / 9, CSng(r5 * 0.9), G_FColor, StartAngle, SweepAngle, 1)
        Call DrawBox(cx - R2 * 1, cy - R2 * 5 / 9, cx + R2 * 1, cy - R2 * 3 / 9, G_FColor, False)
        ' Each wheel is an outlined circle followed by a filled axle disc on the same centre, at
        ' (cx plus or minus 0.75 * R2, cy + 0.75 * R2).
        Call DrawCircle(CSng(cx - R2 * 0.75), CSng(cy + R2 * 0.75), R6 * 1, G_FColor, False)
        Call DrawCircle(CSng(cx - R2 * 0.75), CSng(cy + R2 * 0.75), R7 * 1, G_FColor, True)
        Call DrawCircle(CSng(cx + R2 * 0.75), CSng(cy + R2 * 0.75), R6 * 1, G_FColor, False)
        Call DrawCircle(CSng(cx + R2 * 0.75), CSng(cy + R2 * 0.75), R7 * 1, G_FColor, True)
        ' Sloped sides run from the strip's ends down towards the wheels, and a line between the
        ' wheels at axle height closes the chassis.
        Call DrawLine(cx - R2 * 1, cy - R2 * 3 / 9, CSng(cx - R2 * 0.775), CSng(cy + R2 * 0.5), G_FColor)
        Call DrawLine(cx + R2 * 1, cy - R2 * 3 / 9, CSng(cx + R2 * 0.775), CSng(cy + R2 * 0.5), G_FColor)
        Call DrawLine(CSng(cx - R2 * 0.5), CSng(cy + R2 * 0.75), CSng(cx + R2 * 0.5), CSng(cy + R2 * 0.75), G_FColor)
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawPhotovoltaics(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal x As Single, ByVal y As Single, Optional ByVal DPW As Integer = 2)
        '
        Dim cx, cy, R2, w, h As Single
        Call PreparePictParams(X1, Y1, x, y, cx, cy, R2, w, h)
        Dim r5, R6, R7 As Single
        ' Everything is in ninths of R2 from the centre. Five short rays fan out above an arc of
        ' radius 0.35 * R2 whose sweep of -150 from -15 degrees leaves 15 degrees clear at each
        ' side.
        r5 = R2 / 4
        Call DrawLine(cx - R2 * 5 / 9, cy - R2 * 6 / 9, cx - R2 * 3 / 9, cy - R2 + r5 * 14 / 9, G_FColor)
        Call DrawLine(cx - R2 * 3 / 9, cy - R2 * 8.5 / 9, cx - R2 * 2 / 9, cy - R2 + r5, G_FColor)
        Call DrawLine(cx - R2 * 0 / 9, cy - R2 * 8.8 / 9, cx + R2 * 0 / 9, cy - R2 + r5, G_FColor)
        Call DrawLine(cx + R2 * 3 / 9, cy - R2 * 8.5 / 9, cx + R2 * 2 / 9, cy - R2 + r5, G_FColor)
        Call DrawLine(cx + R2 * 5 / 9, cy - R2 * 6 / 9, cx + R2 * 3 / 9, cy - R2 + r5 * 14 / 9, G_FColor)
        Dim StartAngle, SweepAngle As Single
        StartAngle = 0
        SweepAngle = -180
        Call DrawArc(cx - R2 * 0 / 9, CSng(cy - R2 * 3.7 / 9), CSng(r5 * 1.4), G_FColor, -15, -150)
        ' The panel is a trapezoid from 6/9 of R2 each side at the top to the full R2 at the
        ' bottom, split into three by two slanted dividers; two legs run down to a thick dashed
        ' ground line at cy + R2.
        Call DrawLine(cx - R2 * 6 / 9, cy - R2 * 4 / 9, cx + R2 * 6 / 9, cy - R2 * 4 / 9, G_FColor)
        Call DrawLine(cx - R2 * 7 / 9, cy + R2 * 0.5 / 9, cx + R2 * 7 / 9, cy + R2 * 0.5 / 9, G_FColor) 'up border horizonatal
        Call DrawLine(cx - R2 * 9 / 9, cy + R2 * 6 / 9, cx + R2 * 9 / 9, cy + R2 * 6 / 9, G_FColor) 'Lower border
        Call DrawLine(cx - R2 * 6 / 9, cy - R2 * 4 / 9, cx - R2 * 9 / 9, cy + R2 * 6 / 9, G_FColor)
        Call DrawLine(cx - R2 * 2 / 9, cy - R2 * 4 / 9, cx - R2 * 3 / 9, cy + R2 * 6 / 9, G_FColor)
        Call DrawLine(cx + R2 * 2 / 9, cy - R2 * 4 / 9, cx + R2 * 3 / 9, cy + R2 * 6 / 9, G_FColor)
        Call DrawLine(cx + R2 * 6 / 9, cy - R2 * 4 / 9, cx + R2 * 9 / 9, cy + R2 * 6 / 9, G_FColor)
        Call DrawLine(cx - R2 * 1.5 / 9, cy + R2 * 6 / 9, cx - R2 * 1.5 / 9, cy + R2 * 9 / 9, G_FColor)
        Call DrawLine(cx + R2 * 1.5 / 9, cy + R2 * 6 / 9, cx + R2 * 1.5 / 9, cy + R2 * 9 / 9, G_FColor)
        Call DrawLine(cx - R2 * 9 / 9, cy + R2 * 9 / 9, cx + R2 * 9 / 9, cy + R2 * 9 / 9, G_FColor, 3, Drawing2D.DashStyle.Dash)
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawWindTurbine(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal x As Single, ByVal y As Single, Optional ByVal DPW As Integer = 2)
        '
        Dim cx, cy, R2, w, h As Single
        ' A hub circle of radius R2/8 (r5 = R2/12, R6 = 1.5 * r5) sits 2.5/9 of R2 above the
        ' centre; each of the three blades pairs a Bézier edge with a straight back edge between
        ' the same end points.
        Call PreparePictParams(X1, Y1, x, y, cx, cy, R2, w, h)
        Dim r5, R6, R7 As Single
        r5 = R2 / 12
        R6 = r5 * 1.5
        Call DrawCircle(cx - R2 * 0 / 9, CSng(cy - R2 * 2.5 / 9), R6 * 1, G_FColor, False)
        m_Pts(0).X = cx
        m_Pts(0).Y = cy - R2 * 9 / 9
        m_Pts(1).X = CSng(cx + R2 * 2.5 / 9)
        m_Pts(1).Y = CSng(cy - R2 * 8.9 / 9)
        m_Pts(2).X = CSng(cx + R2 * 0.9 / 9)
        m_Pts(2).Y = CSng(cy - R2 * 5.8 / 9)
        m_Pts(3).X = cx
        m_Pts(3).Y = cy - R2 * 4 / 9
        Call DrawBezier(m_Pts(0), m_Pts(1), m_Pts(2), m_Pts(3))
        Call DrawLine(cx, cy - R2 * 9 / 9, cx, cy - R2 * 4 / 9, G_FColor)
        '.................... next blade
        m_Pts(0).X = CSng(cx + R2 * 1.3 / 9)
        m_Pts(0).Y = CSng(cy - R2 * 2.1 / 9)
        m_Pts(1).X = CSng(cx + R2 * 2.4 / 9)
        m_Pts(1).Y = CSng(cy - R2 * 1.2 / 9)
        m_Pts(2).X = cx + R2 * 1 / 9
        m_Pts(2).Y = CSng(cy + R2 * 1.2 / 9)
        m_Pts(3).X = CSng(cx + R2 * 5.7 / 9)
        m_Pts(3).Y = CSng(cy + R2 * 1.1 / 9)
        Call DrawBezier(m_Pts(0), m_Pts(1), m_Pts(2), m_Pts(3))
        Call DrawLine(cx + R2 * 1.3 / 9, cy - R2 * 2.1 / 9, cx + R2 * 5.7 / 9, cy + R2 * 1.1 / 9, G_FColor)
        '.................... next blade
        m_Pts(0).X = CSng(cx - R2 * 1.3 / 9)
        m_Pts(0).Y = CSng(cy - R2 * 2.1 / 9)
        m_Pts(1).X = CSng(cx - R2 * 3.2 / 9)
        m_Pts(1).Y = CSng(cy - R2 * 1.9 / 9)
        m_Pts(2).X = CSng(cx - R2 * 5.8 / 9)
        m_Pts(2).Y = CSng(cy - R2 * 1.6 / 9)
        m_Pts(3).X = CSng(cx - R2 * 5.6 / 9)
        m_Pts(3).Y = CSng(cy + R2 * 0.9 / 9)
        Call DrawBezier(m_Pts(0), m_Pts(1), m_Pts(2), m_Pts(3))
        Call DrawLine(cx - R2 * 1.3 / 9, cy - R2 * 2.1 / 9, cx - R2 * 5.6 / 9, cy + R2 * 0.9 / 9, G_FColor)
        '.................... next blade
        Call DrawLine(cx - r5 * 6 / 9, cy - r5 * 4 / 9, cx - r5 * 15 / 9, cy + R2 * 8 / 9, G_FColor)
        Call DrawLine(cx + r5 * 6 / 9, cy - r5 * 4 / 9, cx + r5 * 15 / 9, cy + R2 * 8 / 9, G_FColor)
        Call DrawLine(cx - r5 * 15 / 9, cy + R2 * 8 / 9, cx + r5 * 15 / 9, cy + R2 * 8 / 9, G_FColor)
        Call DrawLine(cx - R2 * 9 / 9, cy + R2 * 9 / 9, cx - r5 * 15 / 9, cy + R2 * 7 / 9, G_FColor)
        Call DrawLine(cx + r5 * 15 / 9, cy + R2 * 7 / 9, cx + R2 * 9 / 9, cy + R2 * 9 / 9, G_FColor)
        Dim StartAngle, SweepAngle As Single
        StartAngle = 0
        SweepAngle = -180
        ' Two three-quarter arcs (start 90, sweep -270) with straight tails to the left form two
        ' curled strokes left of the rotor.
        Call DrawArc(cx - R2 * 4 / 9 + R6, CSng(cy - R2 * 4.5 / 9 - R6 * 2.3), CSng(R6 * 0.8), G_FColor, 90, -270, 1)
        Call DrawLine(cx - R2 * 8 / 9, cy - R2 * 4.4 / 9 - R6 * 1.5, cx - R2 * 2.9 / 9, cy - R2 * 4.5 / 9 - R6 * 1.5, G_FColor, 1)
        Call DrawArc(cx - R2 * 4 / 9, CSng(cy - R2 * 4.5 / 9), R6, G_FColor, 90, -270, 1)
        Call DrawLine(cx - R2 * 9 / 9, cy - R2 * 4.4 / 9 + R6, cx - R2 * 4.5 / 9, cy - R2 * 4.5 / 9 + r5 * 1.5, G_FColor, 1)
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawHydroelectric(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal x As Single, ByVal y As Single, Optional ByVal DPW As Integer = 2)
        '
        Dim cx, cy, R2, w, h As Single
        Call PreparePictParams(X1, Y1, x, y, cx, cy, R2, w, h)
        ' The frame is squared to 2 * R2 on each side, and X1 and Y1 are moved to its corner
        ' below, so the picture keeps its shape in any frame.
        h = 2 * R2
        w = 2 * R2
        ' Frames under 60 pixels get one-pixel arcs and waves; the straight lines keep DrawLine's
        ' default width either way.
        If (h < 60) Then DPW = 1
        '----- params of arch
        Dim r5, R3, r4, Down, Right As Single
        ' R3 = R2/5 is the grid unit of the building and r4 = R2/10 the bend radius of the wheel
        ' housings. Example: R2 = 50 gives R3 = 10, r4 = 5 and a 100-pixel square, so DPW stays as
        ' passed.
        r5 = R2
        R3 = R2 / 5
        r4 = R2 / 10
        X1 = cx - r5
        Right = cx + r5
        Y1 = cy - r5
        Down = cy + r5
        '..... ARCH BUILDING
        Call DrawLine(X1 + 1 * R3, Down - 2 * R3, X1 + 1 * R3, Y1 + R3, G_FColor)
        Call DrawLine(X1 + 1 * R3, Y1 + R3, X1 + 2 * R3, Y1 + R3, G_FColor)
        Call DrawLine(X1 + 2 * R3, Y1 + R3, X1 + 2 * R3, Down - 1 * R3, G_FColor)
        Call DrawLine(Right - 1 * R3, Down - 2 * R3, Right - 1 * R3, Y1 + R3, G_FColor)
        Call DrawLine(Right - 1 * R3, Y1 + R3, Right - 2 * R3, Y1 + R3, G_FColor)
        Call DrawLine(Right - 2 * R3, Y1 + R3, Right - 2 * R3, Down - 1 * R3, G_FColor)
        Call DrawLine(X1 + 2 * R3, Y1 + 1.5 * R3, Right - 2 * R3, Y1 + 1.5 * R3, G_FColor)
        Call DrawLine(X1 + 2 * R3, Y1 + 2.5 * R3, Right - 2 * R3, Y1 + 2.5 * R3, G_FColor)
        '.....WHEEL
        Call DrawLine(cx - 1.5 * R3 - 1.9 * r4, cy - 1.9 * r4, cx - 1.5 * R3 + 1.9 * r4, cy - 1.9 * r4, G_FColor) '1st upper
        Call DrawLine(cx - 1.5 * R3 - 1.9 * r4, cy - 1.9 * r4, cx - 1.5 * R3 - 1.9 * r4, cy + 1.2 * r4, G_FColor) '1st side left
        Call DrawLine(cx - 1.5 * R3 + 1.9 * r4, cy - 1.9 * r4, cx - 1.5 * R3 + 1.9 * r4, cy + 1.2 * r4, G_FColor) '1st side right
        Call DrawArc(CSng(cx - 1.5 * R3), cy - 0 * R2, r4, G_FColor, 0, -180, DPW)  '1st bottom arch
        Call DrawLine(cx - 1.5 * R3 - r4, cy - 0 * R2, cx - 1.5 * R3 - 1.4 * r4, Down - R3, G_FColor) '1st slope left
        Call DrawLine(cx - 1.5 * R3 + r4, cy - 0 * R2, cx - 1.5 * R3 + 1.4 * r4, Down - R3, G_FColor) '1st slope left
        '...............................
        Call DrawLine(cx + 1.5 * R3 - 1.9 * r4, cy - 1.9 * r4, cx + 1.5 * R3 + 1.9 * r4, cy - 1.9 * r4, G_FColor) '2st   upper
        Call DrawLine(cx + 1.5 * R3 - 1.9 * r4, cy - 1.9 * r4, cx + 1.5 * R3 - 1.9 * r4, cy + 1.2 * r4, G_FColor) '2nd side left
        Call DrawLine(cx + 1.5 * R3 + 1.9 * r4, cy - 1.9 * r4, cx + 1.5 * R3 + 1.9 * r4, cy + 1.2 * r4, G_FColor) '2nd side right
        Call DrawArc(CSng(cx + 1.5 * R3), cy - 0 * R2, r4, G_FColor, 0, -180, DPW)   '2st  bottom arch
        Call DrawLine(cx + 1.5 * R3 - r4, cy - 0 * R2, cx + 1.5 * R3 - 1.4 * r4, Down - R3, G_FColor) '2st  slope left
        Call DrawLine(cx + 1.5 * R3 + r4, cy - 0 * R2, cx + 1.5 * R3 + 1.4 * r4, Down - R3, G_FColor) '2st slope left
        '.....WAVES
        Call DrawWaves(Frm, X1 + R3, Down - 1 * R3, Right - R3, Down - 0 * R3, DPW, 24)
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawOilWell(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal x As Single, ByVal y As Single, Optional ByVal DPW As Integer = 2)
        '
        Dim cx, cy, R2, w, h As Single
        Dim i, n, DarkColor As Integer

        Call PreparePictParams(X1, Y1, x, y, cx, cy, R2, w, h)
        Dim r5, R6, R7 As Single
        Dim Step_Renamed As Double
        ' Step_Renamed is simply R2, so every coordinate is in ninths of R2 around the centre. The
        ' nine-cornered outline is closed by repeating pts(0) as pts(9) and drawn unfilled in
        ' black.
        n = 9
        Step_Renamed = R2
        ReDim pts(n)
        pts(0) = New Point(CInt(cx + Step_Renamed * 5.5 / 9), CInt(cy - Step_Renamed * 1.1 / 9))
        pts(1) = New Point(CInt(cx + Step_Renamed * 5.1 / 9), CInt(cy - Step_Renamed * 0.1 / 9))
        pts(2) = New Point(CInt(cx - Step_Renamed * 2.0 / 9), CInt(cy - Step_Renamed * 3.5 / 9))
        pts(3) = New Point(CInt(cx - Step_Renamed * 4.0 / 9), CInt(cy - Step_Renamed * 1.0 / 9))
        pts(4) = New Point(CInt(cx - Step_Renamed * 4.7 / 9), CInt(cy - Step_Renamed * 1.6 / 9))
        pts(5) = New Point(CInt(cx - Step_Renamed * 3.9 / 9), CInt(cy - Step_Renamed * 4.9 / 9))
        pts(6) = New Point(CInt(cx - Step_Renamed * 1.8 / 9), CInt(cy - Step_Renamed * 6.7 / 9))
        pts(7) = New Point(CInt(cx - Step_Renamed * 1.0 / 9), CInt(cy - Step_Renamed * 5.9 / 9))
        pts(8) = New Point(CInt(cx - Step_Renamed * 1.3 / 9), CInt(cy - Step_Renamed * 4.5 / 9))
        pts(9) = pts(0)
        DarkColor = RGB(0, 0, 0)
        Call DrawPolygon(pts, DarkColor, False)
        ' A small filled dot sits inside the outline; two verticals drop to 7/9 of R2 below the
        ' centre, the right one onto a small box that rests on the ground line at cy + R2.
        Call DrawCircle(CSng(cx + Step_Renamed * 1.05 / 9), CSng(cy - Step_Renamed * 2.6 / 9), CSng(Step_Renamed * 0.05), G_FColor, True)
        Call DrawLine(cx - Step_Renamed * 4.35 / 9, cy - Step_Renamed * 0.8 / 9, cx - Step_Renamed * 4.35 / 9, cy + R2 * 7 / 9, G_FColor)
        Call DrawLine(cx + Step_Renamed * 5.3 / 9, cy - Step_Renamed * 1.1 / 9, cx + Step_Renamed * 5.3 / 9, cy + R2 * 7 / 9, G_FColor)
        Call DrawBox(cx + Step_Renamed * 4.8 / 9, cy + Step_Renamed * 7 / 9, cx + Step_Renamed * 5.8 / 9, cy + Step_Renamed * 9 / 9, G_FColor, False)
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        Call DrawLine(cx - Step_Renamed * 9 / 9, cy + Step_Renamed * 9 / 9, cx + Step_Renamed * 9 / 9, cy + Step_Renamed * 9 / 9, G_FColor)
        ' Four struts from two ground points rise to points near the dot, forming a crossed frame
        ' under the outline.
        Call DrawLine(cx - Step_Renamed * 1.5 / 9, cy + Step_Renamed * 9 / 9, cx + Step_Renamed * 0.4 / 9, cy - Step_Renamed * 1.89 / 9, G_FColor)
        Call DrawLine(cx - Step_Renamed * 1.5 / 9, cy + Step_Renamed * 9 / 9, cx + Step_Renamed * 2.5 / 9, cy + Step_Renamed * 3.1 / 9, G_FColor)
        Call DrawLine(cx + Step_Renamed * 3.3 / 9, cy + Step_Renamed * 9 / 9, cx - Step_Renamed * 0.2 / 9, cy + Step_Renamed * 3.1 / 9, G_FColor)
        Call DrawLine(cx + Step_Renamed * 3.3 / 9, cy + Step_Renamed * 9 / 9, cx + Step_Renamed * 1.5 / 9, cy - Step_Renamed * 1.85 / 9, G_FColor)
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DrawWaves(ByVal Frm As Object, ByVal X1 As Single, ByVal Y1 As Single, ByVal x As Single, ByVal y As Single, Optional ByVal DPW As Integer = 2, Optional ByVal nWaves As Integer = 32)
        '
        Dim cx, cy, R2, w, h As Single
        Call PreparePictParams(X1, Y1, x, y, cx, cy, R2, w, h)

        ' At least one wave, so the division below never divides by zero.
        If (nWaves < 1) Then nWaves = 1
        Dim R3, r4, Left, Right As Single
        R3 = w / 2
        ' r4 is both the arc radius and half the step between arc centres, and each arc spans 2 *
        ' r4, so only about half of nWaves arcs fit in the width.
        r4 = w / nWaves
        Dim x3 As Single
        Left = cx - R3
        Right = cx + R3
        ' The first step moves x3 to Left + r4, which puts the first arc's left end on Left.
        x3 = Left - r4
        ' A zero or negative width would keep x3 from ever passing Right, so the loop is skipped.
        If (r4 <= 0) Then Exit Sub
        Do
            ' Example: Left 0, Right 100 and nWaves 4 give r4 = 25: a lower half-arc centred at
            ' 25, an upper one at 75, then the next centre 125 fails the test.
            x3 = x3 + 2 * r4
            ' Stops before any arc would pass Right.
            If (x3 + r4 > Right) Then Exit Sub
            ' The radius is rounded with CInt for the call while the centres advance by the
            ' unrounded r4, so neighbouring arcs can meet up to half a pixel apart.
            Call DrawArc(x3, cy - 0 * R3, CInt(r4), G_FColor, 0, 180, DPW)
            x3 = x3 + 2 * r4
            If (x3 + r4 > Right) Then Exit Sub
            Call DrawArc(x3, cy - 0 * R3, CInt(r4), G_FColor, 0, -180, DPW)
        Loop
    End Sub
End Module
End Namespace
