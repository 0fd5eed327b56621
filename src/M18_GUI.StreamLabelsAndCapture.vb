Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System
Imports System.Drawing.Drawing2D
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions

Namespace Torlafen.Net
Partial Module M18_GUI

	Private Const SRCCOPY As Integer = &HCC0020  'BitBlt source copy
	''' <summary>
	''' Capture rectangle corners, filled by CapturedRectanglePosition.
	''' All are zero until the first store.
	''' </summary>
	Private CapX1, CapX2, CapY1, CapY2 As Single    'Coord of capture rectangle is memorized so to avoid copy in two different points

    '----------------------------------------------------------------------------------------------------------------------------
    'Copies to the clipboard information of the material stream with the specified position
    'Returns an array of string with [0,0]=Stream ID and [First row]=[Property extension] [Property name] [Extension]
    'Parameters:
    '	StrmPos			Position of the stream
    '	blnSuspect		True for computing stream variables which are not fully specified
    '	BothValues		If True the stream value will be displayed also in specified and bulk unit
    '----------------------------------------------------------------------------------------------------------------------------
    Public Sub FillStrmInfoOld(ByVal StrmPos As Integer, ByVal blnSuspect As Boolean, ByRef StrmInfo As String(,), ByRef InfoColor() As Integer, Optional ByVal BothValues As Boolean = True)
        Dim c As Integer        'Data row counter
        Dim r As Integer        'Info row counter
        Dim l() As Integer      'Position of the Char ">>"
        Dim s() As Integer      'Stream length in characters
        Dim m As Integer        'Max value of l()
        Dim x As Integer        'Number of characters in the fillup string
		Dim StrmInfo2(,) As Object

		' Every early exit below leaves this 1x1 result with an empty (0,0) and colour 0, which
		' callers read as nothing to show.
		ReDim StrmInfo(0, 0)    'Default, void string
		StrmInfo(0, 0) = ""
		ReDim InfoColor(0)      'Color vector
		InfoColor(0) = 0
		If Not ZM.StrmValues Then Exit Sub
		If Not BDT.Solved Then Exit Sub
		If StrmPos < 1 Then Exit Sub 'Exit
		FillStrmInfo2(StrmPos, blnSuspect, StrmInfo2)   'Info snapshot
		ReDim StrmInfo(6, 1)                            'Re-dimension the output array
		ReDim InfoColor(6)
		'CAUTION: Info array starts from 1 in 1D (first index is dedicated to Header labels),starts from 0 in 2D       
		r = -1
		' Row 0 of StrmInfo2 holds the stream ID and becomes the header row. Rows with an empty
		' column 0 (no T, P, X or H position found) are skipped, so output rows are compacted.
		For c = 0 To UBound(StrmInfo2, 1)               'Reset output array
			If StrmInfo2(c, 0) <> "" Then          'Some variable is present
				r = r + 1                           'Increment info counter index by one
				If c = 0 Then
					StrmInfo(r, 1) = " " & StrmInfo2(c, 0)     '2D Info array
					' The header's column 0 holds the variable type label taken from StrmInfo2 row
					' 1, not the ID.
					StrmInfo(r, 0) = StrmInfo2(1, 0).ToString
					InfoColor(r) = Val(StrmInfo2(c, 6))        'Info color
				Else
					If Not BothValues Then
						StrmInfo(r, 1) = " " & StrmInfo2(c, 3) & "  " & StrmInfo2(c, 5)
					Else
						StrmInfo(r, 0) = " " & StrmInfo2(c, 1)
						StrmInfo(r, 1) = " " & StrmInfo2(c, 2) & " >>" & StrmInfo2(c, 3) & "  " & StrmInfo2(c, 5) & " "
					End If
					InfoColor(r) = Val(StrmInfo2(c, 6))        'Info color
				End If
			End If
		Next c

		'The following code is made in order that characters ">>" will align
		If r < 1 Then
			StrmInfo(0, 0) = ""             'Void string
			InfoColor(0) = 0
		Else
			' ReDim Preserve can only resize the last dimension of a 2D array, so the helper is
			' needed to shrink the row count.
			RedimPreserveStr2(StrmInfo, r, UBound(StrmInfo, 2))         'Resize array
			ReDim Preserve InfoColor(r)         'Preserve option is used just for 1D arrays
			' Without BothValues no row holds ">>", so there is nothing to align.
			If Not BothValues Then Exit Sub     'No need to compute correct tab

			ReDim l(r)          'Position of the Char ">>"
			ReDim s(r)          'Stream length in characters
			For c = 1 To r      'Loop on the stream property rows
				l(c) = InStr(StrmInfo(c, 1), ">>")      'Char. position
				s(c) = Len(StrmInfo(c, 1))         'Stream length
			Next c
			m = l(1)        'Maximum position of the Char ">>"
			For c = 2 To r
				If m < l(c) Then m = l(c)               '2D, Array starts from 0
			Next c
			'Fill data rows adding some spaces
			For c = 1 To r
				' The ")" of each shorter row gets 1.5 spaces per missing character, because the
				' proportional font makes a space narrower than a digit. Example: m=20, l(c)=14
				' gives x=6 and 9 spaces.
				x = m - l(c)        'Distance from the Char. ">>"
				If x > 0 Then
					StrmInfo(c, 1) = ReplaceCode(StrmInfo(c, 1), ")", ")" + Space(x * 1.5))    'Replace the ")" with ")<spaces>"
				End If
			Next c
		End If
	End Sub

	Public Sub FillStrmInfo(ByVal StrmPos As Integer, ByVal blnSuspect As Boolean, ByRef StrmInfo As String(,), ByRef InfoColor() As Integer)
		Dim i As Integer        'Data column counter
		Dim c As Integer        'Data row counter
		Dim r As Integer        'Info row counter
		Dim l() As Integer      'Position of the Char ">>"
		Dim s() As Integer      'Stream length in characters
		Dim m As Integer        'Max value of l()
		Dim x As Integer        'Number of characters in the fillup string
		Dim NumVar As Integer   'Number of permanent bubbles variables
		Dim IsVar As Integer    'Position of the variable in  PermBubbl()
		Dim StrmInfo2(,) As Object

		ReDim StrmInfo(0, 0)    'Default, void string
		StrmInfo(0, 0) = ""
		ReDim InfoColor(0)      'Color vector
		InfoColor(0) = 0
		If Not ZM.StrmValues Then Exit Sub
		If Not BDT.Solved Then Exit Sub
		If StrmPos < 1 Then Exit Sub 'Exit

		' With a tracked component, the label shows only that component and replaces the property
		' rows.
		If ZM.TrackComp > 0 Then
			'Copy to the clipboard information of the component in a stream
			FillStrmInfo3(StrmPos, StrmInfo, InfoColor)     '160720
		Else
			NumVar = HowManyVariables(IsVar)                'How many variables are valid
			' With permanent bubbles and no selected variable, nothing is shown.
			If NumVar = 0 And G_PermanentBubbles Then Exit Sub
			FillStrmInfo2(StrmPos, blnSuspect, StrmInfo2)   'Info snapshot
			ReDim StrmInfo(6, 1)                            'Re-dimension the output array
			ReDim InfoColor(6)
			'CAUTION: Info array starts from 1 in 1D (first index is dedicated to Header labels),starts from 0 in 2D       
			r = -1
			' Full tooltip: a label column, then the specified value and the reconciled value
			' separated by ">>".
			If Not G_PermanentBubbles And NumVar = 0 Then
				For c = 0 To UBound(StrmInfo2, 1)               'Reset output array
					If StrmInfo2(c, 0) <> "" Then          'Some variable is present
						r = r + 1                           'Increment info counter index by one
						If c = 0 Then
							StrmInfo(r, 1) = " " & StrmInfo2(c, 0)     '2D Info array
							StrmInfo(r, 0) = StrmInfo2(1, 0)
						Else
							StrmInfo(r, 0) = " " & StrmInfo2(c, 1)
							StrmInfo(r, 1) = " " & StrmInfo2(c, 2) & "  " & ">>" & StrmInfo2(c, 3) & "  " & StrmInfo2(c, 5) & " "
						End If
						InfoColor(r) = Val(StrmInfo2(c, 6))        'Info color
					End If
				Next c
			ElseIf G_PermanentBubbles And NumVar = 1 Then           '150224
				For c = 0 To UBound(StrmInfo2, 1)                   'Reset output array
					If c = 0 Or c = IsVar Then                      'Fix header +  variable
						If StrmInfo2(c, 0) <> "" Then          'Some variable is present
							r = r + 1                           'Increment info counter index by one
							If c = 0 Then
								StrmInfo(r, 1) = " " & StrmInfo2(c, 0)     '2D Info array
								StrmInfo(r, 0) = StrmInfo2(1, 0)
							Else
								StrmInfo(r, 0) = " " & StrmInfo2(c, 1) & ":"
								StrmInfo(r + 0, 1) = " " & StrmInfo2(c, 2) & "  " & StrmInfo2(c, 5)
								If StrmInfo2(c, 1) <> "F" Then
									StrmInfo(r + 1, 0) = " R:"
									StrmInfo(r + 1, 1) = " " & StrmInfo2(c, 3) & "  " & StrmInfo2(c, 5)  '151223
									StrmInfo(r + 2, 0) = " D:"
									' D is the reconciled value minus the specified value. Val
									' reads the leading number and ignores any trailing unit.
									' Example: "12.5" and "12.0" give 0.5.
									StrmInfo(r + 2, 1) = " " & Round4(Val(StrmInfo2(c, 3)) - Val(StrmInfo2(c, 2))) & "  " & StrmInfo2(c, 5)
									' Rows 0 to 3 are now used: header, value, R and D. Setting r
									' sets the final row count.
									r = 3
								End If
							End If
							InfoColor(r) = Val(StrmInfo2(c, 6))        'Info color
						End If
					End If
				Next c
			Else
				' Compact form with reconciled value and unit only. These rows have no ">>", so
				' InStr returns 0 and no padding is added.
				For c = 0 To UBound(StrmInfo2, 1)                   'Reset output array
					If StrmInfo2(c, 0) <> "" Then          'Some variable is present
						r = r + 1                           'Increment info counter index by one
						If c = 0 Then
							StrmInfo(r, 1) = " " & StrmInfo2(c, 0)     '2D Info array
							StrmInfo(r, 0) = StrmInfo2(1, 0)
						Else
							StrmInfo(r, 1) = " " & StrmInfo2(c, 3) & "  " & StrmInfo2(c, 5)
						End If
						InfoColor(r) = Val(StrmInfo2(c, 6))        'Info color
					End If
				Next c
			End If

			'The following code is made in order that characters ">>" will align
			If r < 1 Then
				StrmInfo(0, 0) = ""             'Void string
				InfoColor(0) = 0
			Else
				RedimPreserveStr2(StrmInfo, r, UBound(StrmInfo, 2))         'Resize array
				ReDim Preserve InfoColor(r)         'Preserve option is used just for 1D arrays
				' Bubble layouts are fixed, so the ">>" alignment is skipped.
				If G_PermanentBubbles Then Exit Sub    'No need to compute correct tab
				ReDim l(r)          'Position of the Char ">>"
				ReDim s(r)          'Stream length in characters
				For c = 1 To r      'Loop on the stream property rows
					l(c) = InStr(StrmInfo(c, 1), ">>")      'Char. position
					s(c) = Len(StrmInfo(c, 1))         'Stream length
				Next c
				m = l(1)        'Maximum position of the Char ">>"
				For c = 2 To r
					If m < l(c) Then m = l(c)               '2D, Array starts from 0
				Next c
				'Fill data rows adding some spaces
				For c = 1 To r
					x = m - l(c)        'Distance from the Char. ">>"
					If x > 0 Then
						Dim s3 As String = ")" + Space(x * 1.5)
						StrmInfo(c, 1) = ReplaceCode(StrmInfo(c, 1), ")", s3)    'Replace the ")" with ")<spaces>"
					End If
				Next c
			End If
		End If
	End Sub


    '----------------------------------------------------------------------------------------------------------------------------------------
    'Copies to the clipboard information of the material stream with the specified position
    'Validates the specified position and collects the basic information of the specified stream 
    '	in InfoRes2. If there is information this can be copied to the clipboard or merged with solver results
    'Parameters:
    '			StrmPos			Position of the Stream
    '			blnSuspect	True for computing stream variables which are not fully specified
    '----------------------------------------------------------------------------------------------------------------------------------------
    Public Sub FillStrmInfo2(ByVal StrmPos As Integer, ByVal blnSuspect As Boolean, ByRef vntInfo As Object(,))
        Dim r As Integer            'Data row counter
        Dim l As Integer            'Max. info row index
		Dim Ty As String          'Variable label: H for enthalpy systems
        Dim sU As String            'Variable Unit
        Dim iH1 As Integer          'Position of the Node 1
        Dim iH2 As Integer          'Position of the Node 2
        Dim iP1 As Integer          'Position of the pressure node
        Dim iT1 As Integer          'Position of the temperature node
        Dim iF1 As Integer          'Position of the enthalpy function
        Dim iX1 As Integer          'Position of the liquid phase node
        Dim H1 As Integer           'Node 1 (n=0) is an enthalpy node (=1)
        Dim H2 As Integer           'Node 2 (n=0) is an enthalpy node (=1)

        ' Rows: 0 ID, 1 flow, 2 T, 3 P, 4 X, 5 H. Column 6 holds the colour. Row 1's column 5 unit
        ' is overwritten by sUnit(1) in the transfer loop below.
        ReDim vntInfo(5, 6)                 'Resize info array (but column=0 that is void)
        If Not ZM.StrmValues Then Exit Sub  'Gatekeeper
        If Not BDT.Solved Then Exit Sub     'Gatekeeper
        If StrmPos = 0 Then Exit Sub        'No stream selected

        'Variable labels and units
        If BDT.EnS(StrmPos) = 1 Then
            Ty = VarTP.HF
            sU = GetHFlowUnit(BDT.U.Flow, BDT.U.Heat)
        ElseIf BDT.StS(StrmPos) = 1 Then
            Ty = VarTP.M
            sU = GetStreamUnit("M", BDT.FlowBas(StrmPos), False)
        Else
            Ty = VarTP.MF
            sU = GetStreamUnit("MF", BDT.FlowBas(StrmPos), False)
        End If

        'Fill the stream ID and stream type data in the array 3d dimension of array starts from 0
        vntInfo(0, 0) = BDT.Strm.ID(StrmPos)            'Stream ID
        vntInfo(0, 6) = RGB(0, 0, 255)                  'Stream ID color
        vntInfo(1, 0) = Ty                              'Stream variable type
        vntInfo(1, 1) = BDT.Strm.Tp(StrmPos)            'Stream type
        vntInfo(1, 5) = sU                              'Flow rate unit
        vntInfo(1, 6) = G_FColor

        l = UBound(vntInfo, 1)                          'Max. info row index
        For r = 2 To l
            vntInfo(r, 6) = G_FColor                    'Label color for Temperature, Pressure and Vapor fraction
        Next r

        'Variable values
        If BDT.EnS(StrmPos) = 0 And SLV.BilTep = 1 Then
            iH1 = GetItemPosition(1, BDT.Node.ID(BDT.SN1(StrmPos)), BDT.Node.ID)     'iH1=position of the source node
            iH2 = GetItemPosition(1, BDT.Node.ID(BDT.SN2(StrmPos)), BDT.Node.ID)
            If Not IsHeatNode(iH1, H1) Then 'Node <iH1> is thermal
            End If
            If Not IsHeatNode(iH2, H2) Then 'Node <iH2> is thermal
            End If
        End If

        'Copy variable information in vntInfo()
        If blnSuspect And H1 = 0 And H2 = 0 Then vntInfo(0, 6) = RGB(255, 0, 0)     'To detect hub problem in run-time phase
        ' Node 1 takes precedence. Node 2 supplies the F, T, P and X positions only when node 1 is
        ' not an enthalpy node.
        If H1 > 0 Then
            TakeNodeParams(StrmPos, iH1, iF1, iT1, iP1, iX1)     'Extract variable positions and info
        ElseIf H2 > 0 Then
            TakeNodeParams(StrmPos, iH2, iF1, iT1, iP1, iX1)
        End If

        ' Indexed like the rows of vntInfo. Index 0 is not used.
        Dim sTp(l) As String        'Variable type
        Dim sInp(l) As String       'Input value
        Dim sOut(l) As String       'Output value
        Dim sAbs(l) As String       'Absolute error
        Dim sUnit(l) As String      'Unit

        VariableInfo(BDT.Strm, BDT_Solv.Strm, StrmPos, Ty, sU, sTp(1), sInp(1), sOut(1), sAbs(1), sUnit(1))

        If iT1 > 0 Then     'Position of the temperature node 
            vntInfo(2, 0) = "T"
            VariableInfo(BDT.T, BDT_Solv.T, iT1, "T", BDT.U.Temp, sTp(2), sInp(2), sOut(2), sAbs(2), sUnit(2))
        End If

        If iP1 > 0 Then     'Position of the pressure node 
            vntInfo(3, 0) = "P"
            VariableInfo(BDT.P, BDT_Solv.P, iP1, "P", BDT.U.Pres, sTp(3), sInp(3), sOut(3), sAbs(3), sUnit(3))
        End If

        If iX1 > 0 Then     'Position of the vapor phase node
            vntInfo(4, 0) = "X"
            VariableInfo(BDT.X, BDT_Solv.X, iX1, "X", BDT.U.Wetn, sTp(4), sInp(4), sOut(4), sAbs(4), sUnit(4))
        End If

		' Any nonzero position counts here, because the Integer converts to True.
		If iF1 Then           'Store enthalpy values
			vntInfo(5, 0) = "H"
			EnthalpyInfo(StrmPos, iF1, iT1, iP1, iX1, sTp(5), sInp(5), sOut(5), sAbs(5), sUnit(5))
		End If

		'Transfer 2D data to the output array    
		For r = 1 To l
            vntInfo(r, 1) = sTp(r)
            vntInfo(r, 2) = sInp(r)
            vntInfo(r, 3) = sOut(r)
            vntInfo(r, 4) = sAbs(r)
            vntInfo(r, 5) = sUnit(r)
        Next r

        ' The stream counts as informative only if some row has a column 2 value. Otherwise the ID
        ' is blanked, and FillStrmInfo then drops the header row too.
        For r = 1 To l             'Return as a void string if no information exist
            If vntInfo(r, 2) <> "" Then Exit Sub
        Next r
        vntInfo(0, 0) = ""          'Void string if no stream variable exist (or just the name is defined)
    End Sub

    '----------------------------------------------------------------------------------------------------------------------------
    'Copies to the clipboard information of the material component activated with TRACK property
    'Parameters:
    '	StrmPos		Position of the stream
    '----------------------------------------------------------------------------------------------------------------------------
    Public Sub FillStrmInfo3(ByVal StrmPos As Integer, ByRef StrmInfo As String(,), ByRef InfoColor() As Integer) '160720
        Dim c As Integer        'Track-component position
        Dim u As String       'Flow rate unit

		' Fixed 2x2 result: header row 0 and one data row.
		ReDim StrmInfo(1, 1)    'Default, void string
		ReDim InfoColor(1)
		StrmInfo(0, 0) = ""
		'CAUTION: Info array starts from 1 in 1D (first index is dedicated to Header labels),starts from 0 in 2D       
		InfoColor(0) = RGB(0, 0, 255)               'Header color
		InfoColor(1) = G_FColor
		If Not ZM.StrmValues Then Exit Sub
		If Not BDT.Solved Then Exit Sub
		If StrmPos < 1 Then Exit Sub 'Exit
		If ZM.TrackComp = 0 Then Exit Sub               'No tracked component
		If BDT.EnS(StrmPos) = 1 Then Exit Sub           'Energy flow
		' A zero tracked-component flow leaves (0,0) empty, so no label is drawn.
		If IsEQZero(G_CompVal(StrmPos, 0)) Then Exit Sub     'No flow of the tracked component
		u = GetStreamUnit("MF", BDT.FlowBas(StrmPos), False)     'Take the correct unit
		c = ZM.TrackComp
		StrmInfo(0, 1) = BDT.Strm.ID(StrmPos) & "<" & BDT.C.ID(c) & ">"     '2D Info array
		StrmInfo(1, 1) = Round4(G_CompVal(StrmPos, 0)) & " " & u             'Flow rate
		StrmInfo(1, 1) = StrmInfo(1, 1) & " = " & Round4(G_CompVal(StrmPos, 1)) & " %"      'Mole fraction %
		' "C" is set last, so (0,0) is non-empty only when every check has passed.
		StrmInfo(0, 0) = "C"
	End Sub

	'----------------------------------------------------------------------------------------------------------------------------
	'Prints the text with a string rotated with a specified angle
	'----------------------------------------------------------------------------------------------------------------------------
	Public Sub PrintStrmLabel(ByVal StrmPos As Integer, ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single, ByVal Angle As Single)
        Dim f As Single      'Font size to be printed
        Dim xTX As Single 'x text
        Dim yTX As Single 'y text
        Dim c As Integer      'Text color
        Dim v As Integer      'Copy of StrmPos value
        '
        v = Math.Sign(StrmPos)              'v>0 for active strream, v<0 for ZOOM-end stream
        StrmPos = Math.Abs(StrmPos)       'So to consider positive StrmPos in each GUI-d function
        '
        f = GetStrmFSize(DRW.FStrm) / 1.03  'Font size to be printed
        Call StringPosition(BDT.Strm.ID(StrmPos), f, Angle, X1, Y1, X2, Y2, xTX, yTX)
        '
        c = G_FColor           'Text color
        If v <= 0 Then c = CFG.BColor   'Background color
        '
        Call PrintLabel(BDT.Strm.ID(StrmPos), xTX, yTX, Angle, f, c)
    End Sub
    '
    '----------------------------------------------------------------------------------------------------------------------------
    'Prints the screen-tip of the material stream corresponding to mouse position in the ZOOM window
    'Parameters: StrmPos,StrmInfo(),InfoColor(),gr,X1...Angle
    'Macro of TED_1
    '----------------------------------------------------------------------------------------------------------------------------
    Public Sub PrintStrmLabel2(ByVal StrmPos As Integer, ByRef StrmInfo As String(,), ByRef InfoColor() As Integer, ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single, ByVal RateX As Single, ByVal Angle As Single)
		'An algorithm to get text in the specified area (variables are label + values)
		'This is what doesn't work as PrintText
		On Error GoTo Escape
        '
        Dim x As Integer, y As Integer
        Dim n As Integer, k As Integer
        Dim c As Integer  'Color
        Dim n2 As Integer  'Counter
        Dim n3 As Integer  'Counter
        Dim nLRow As Integer  '# of option row
		Dim nDRow As Integer  '# of data row (variables)
		Dim nVar As Integer   '# of variables
		Dim xText As Single, yText As Single
		Dim v As Single   'Various pourposes
		Dim tW As Single   'Text width
		Dim fH As Single   'Text height
		Dim yD As Single   'Text row distance
		Dim xD As Single   'Text col distance
		Dim fS As Single   'Font Size
		Dim fN As String  'Font Name (Popup menu bar)
		' StrmInfo must have at most two columns, since rW has two entries. A third column raises
		' an error and ends the sub through Escape without drawing. InfoColor needs one entry per
		' row.
		Dim xL() As Single '
		Dim yL() As Single '
		Dim rW(1) As Single  'Ratio X1:X2
		Dim rS As Integer         'Row longer than X2-X1 exists
        '
        nDRow = UBound(StrmInfo)  'End of data array
        ' Rows share the height evenly. Example: Y2-Y1=120 with rows 0 to 5 gives yD=20 and a
        ' starting font of 11.1.
        yD = (Y2 - Y1) / (nDRow + 1)        'Text row distance (heads at the left and full at the right in pwr point)
		' Column 0 gets the RateX share of the width and column 1 the rest.
		xD = (X2 - X1) * RateX        'Text col distance
		fS = yD / 1.8         'Font Size
		fN = frmGUI.Font.Name '
		'
		rW(0) = RateX
		rW(1) = 1 - RateX
		v = 0 'Avoid Warning Message raised...
Try_n_Error:
		n2 = 0
		nVar = UBound(StrmInfo)
		For n = 0 To nVar           'n=Option row
			nLRow = UBound(StrmInfo, 2)   'End of option's subrow
			For n3 = 0 To nLRow
				MeasureText(fN, fS, StrmInfo(n, n3), tW, fH)
				v = (X2 - X1) * rW(n3)    'Percentage of text length related to X1:X2 distance
				If tW > v Then
					' Each cell that is too wide cuts the font by 10% in the same pass, so three
					' wide cells give 0.9^3, about 0.73.
					fS = fS * 0.9 'Reduce the Font Size by a 10% (10% less is also possible!)
					n2 = n2 + 1
				End If
			Next
		Next
		' Shrinking stops once the font falls below 0.45*yD (9 for yD=20), even if some text still
		' overflows.
		If n2 > 0 And fS >= yD * 9 / 20 Then GoTo Try_n_Error   'At least one text lengths longer than X2-X1 distance
		'
		c = G_FColor           'Text color
		'
        For n = 0 To UBound(StrmInfo)  'n=option row
            yText = Y1 + (n * yD)  'Row position + W-distance row-to-row
            For n3 = 0 To UBound(StrmInfo, 2)
                xText = X1 + (n3 * xD)  'Col position + W-distance col-to-col
                Call PrintLabel(StrmInfo(n, n3), xText, yText, Angle, fS, InfoColor(n))
            Next
        Next
        '
        frmGUI.GUIperc.Text = ""            'Clear percentage
        ' Skipped when an error occurs, because the error handler jumps straight to Escape.
        Call frmGUI.GUIRefresh(frmGUI)
        '
Escape:
    End Sub
    '
    '----------------------------------------------------------------------------------------------------------------------------
    'Return a bitmap from a picturebox that may contain values computed by the solver
    '----------------------------------------------------------------------------------------------------------------------------
    Function GetFormImage(ByVal Frm As Form, ByVal X1 As Single, ByVal Y1 As Single, ByVal Width As Single, ByVal Height As Single) As Bitmap
		Dim g As System.Drawing.Graphics    'Graphics obj from drawing
		Dim gBmp As System.Drawing.Graphics 'Graphics obj from Bmp
		Dim myb As System.Drawing.Bitmap     'Bmp from drawing
		Dim hdcThis As IntPtr               'Graphics context of thisform
		Dim hdcBitMap As IntPtr             'Graphics context from Bmp
        '
        With Frm                                'Optimize the code
            g = .CreateGraphics()           'Create a graphic from the current form
            ' The copy is drawn into the form's own BackgroundImage bitmap, which is returned
            ' without cloning. It must be a Bitmap and not Nothing, or Graphics.FromImage fails.
            myb = CType(.BackgroundImage, Bitmap) 'If a bmp from vblib is imported pic.image is void
            '
            ' Create graphic from bitmap & set 2 hdc pointers
            gBmp = Graphics.FromImage(myb)     'New graphic context
            hdcBitMap = gBmp.GetHdc            'Take the graphic context
            hdcThis = g.GetHdc            'Take the form context
            '
            BitBlt(hdcBitMap, X1, Y1, Width, Height, hdcThis, 0, 0, SRCCOPY)
			' GDI+ Graphics objects cannot be used while their HDC is held, so both handles are
			' released before the bitmap is returned.
			g.ReleaseHdc(hdcThis)
			gBmp.ReleaseHdc(hdcBitMap)         'Close it
			g.Dispose()
			gBmp.Dispose()
			'
        End With
        '
		Return (myb)
    End Function


    '----------------------------------------------------------------------------------------------------------------------------
    'Save/Take the coordinates of the capture rectangle
    'Macro of CAPTUR, MAKEBMP
    '----------------------------------------------------------------------------------------------------------------------------
	Public Sub CapturedRectanglePosition(ByRef X1 As Single, ByRef Y1 As Single, ByRef X2 As Single, ByRef Y2 As Single, ByVal ToStore As Boolean)
		' ByRef parameters: reading writes the stored corners back into the caller's variables, so
		' one saved rectangle serves both macros.
		If ToStore Then
			CapX1 = X1 : CapX2 = X2 : CapY1 = Y1 : CapY2 = Y2         'Coord of capture rectangle is memorized
		Else					'So to avoid copy in two different points
			X1 = CapX1 : X2 = CapX2 : Y1 = CapY1 : Y2 = CapY2         'Coord of capture rectangle is memorized
		End If
	End Sub
	'
	Public Sub ReturnRectanglePosition(ByRef X1 As Single, ByRef Y1 As Single, ByRef X2 As Single, ByRef Y2 As Single)
		CapturedRectanglePosition(X1, Y1, X2, Y2, False)
	End Sub

	''' <summary>
	''' Keeps the schema under a bubble (in form coordinates less the menu) in bmBubble, so that
	''' ReturnRectangle can put it back.
	''' </summary>
	Public Sub CaptureRectangle(ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single)
		CapturedRectanglePosition(X1, Y1, X2, Y2, True)
		Dim Src As Bitmap = TryCast(frmGUI.BackgroundImage, Bitmap)
		If Src Is Nothing Then Exit Sub
		Dim R As Rectangle = Rectangle.Intersect(New Rectangle(CInt(X1), CInt(Y1) + G_MenuH, CInt(X2 - X1), CInt(Y2 - Y1)), New Rectangle(0, 0, Src.Width, Src.Height))
		If R.Width > 0 AndAlso R.Height > 0 Then bmBubble = Src.Clone(R, Src.PixelFormat)
	End Sub

	''' <summary>
	''' Position and scale of the screen against the logical pixels; the window is drawn at scale 1.
	''' </summary>
	Public Sub ReadScreenParams(ByRef X As Integer, ByRef Y As Integer, ByRef ScaleWidth As Double, ByRef ScaleHeight As Double, ByVal ToLog As Boolean)
		X = Screen.PrimaryScreen.Bounds.X
		Y = Screen.PrimaryScreen.Bounds.Y
		ScaleWidth = 1
		ScaleHeight = 1
		If ToLog Then SaveDebug("ReadScreenParams: " & X & ", " & Y)
	End Sub

	Public Sub ReadPixels(ByRef X0 As Integer, ByRef Y0 As Integer, ByRef X As Integer, ByRef Y As Integer, ByRef ScreenWidth As Integer, ByRef ScreenHeight As Integer, ByVal ToLog As Boolean)
		ReadScreenParams(X0, Y0, 1, 1, False)
		X = X0 : Y = Y0
		ScreenWidth = Screen.PrimaryScreen.Bounds.Width
		ScreenHeight = Screen.PrimaryScreen.Bounds.Height
		If ToLog Then SaveDebug("ReadPixels: " & ScreenWidth & " x " & ScreenHeight)
	End Sub

	Public Function CaptureScreen(ByVal X As Integer, ByVal Y As Integer, ByVal Width As Integer, ByVal Height As Integer) As Bitmap
		Return TakePartImage(X, Y, Width, Height)
	End Function

	<DllImport("gdi32.dll")>
	Private Function BitBlt(ByVal hdcDest As IntPtr, ByVal nXDest As Integer, ByVal nYDest As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer,
	                        ByVal hdcSrc As IntPtr, ByVal nXSrc As Integer, ByVal nYSrc As Integer, ByVal dwRop As Integer) As Boolean
	End Function

	'----------------------------------------------------------------------------------------------------------------------------
	'Returns a bitmap with the client area size of the specified form to fit the actual screen resolution
	'Parameters
	'		Frm			Form to be measured
	'	Copy in "scrDuplicateOrExtend.vb"
	'	Used in "M09_GUI"
	'Copy in "Script.vb"
	'----------------------------------------------------------------------------------------------------------------------------
	Public Function GetBitmap(ByVal Frm As Form) As Bitmap
		Dim ScrWidth, ScrHeight As Integer

		' The bitmap is sized to the largest client area without the menu and help bar heights. It
		' takes the resolution of the form's Graphics.
		MaximumClientSize(Frm, G_MenuH, G_HelpH, ScrWidth, ScrHeight)
		Using gFrm As Graphics = Frm.CreateGraphics()
			GetBitmap = New Bitmap(ScrWidth, ScrHeight, gFrm)
		End Using
	End Function
	'
	Public Function GetBitmapMax() As Bitmap
		' Primary monitor only. Other monitors' sizes are not considered.
		Dim sz As Size = System.Windows.Forms.SystemInformation.PrimaryMonitorMaximizedWindowSize
		Return New Bitmap(sz.Width, sz.Height)
	End Function

	'Purpose: Retrieve the graphics object from bitmap
	'	Return - A graphics object from bitmap
	'Parameter bm - An existing bitmap object
	Public Function GetGraphics(ByVal bm As Bitmap) As Graphics
		' The caller owns the returned Graphics and disposes it.
		If bm Is Nothing Then Return Nothing
		Return Graphics.FromImage(bm)
	End Function


	'----------------------------------------------------------------------------------------------------------------------------
	'Take new picture of the schema. Used to refresh the bmp after a task
	'----------------------------------------------------------------------------------------------------------------------------
	Public Sub MeasureSchemaOld()
		Dim PctP As PictureBox  'The value < 0 changes after TP macro
		Dim gOld, gMe As Graphics

		If WRK.JustName = "" Then Exit Sub
		' Measuring runs when no zoom limits exist yet or the task changed since the last
		' snapshot.
		If ZM.LimX1 = 0 AndAlso ZM.LimX2 = 0 AndAlso ZM.LimY1 = 0 AndAlso ZM.LimY2 = 0 Then
		ElseIf IsTaskChanged(BDT_Prev, GUI_Prev) Then
		Else
			Exit Sub
		End If
		PctP = New PictureBox           'Option for picture.visible=true is not checked by hide/show (try it!)  
		PctP.Visible = False
		' DrawSchema draws through module-level gr, so gr is pointed at a hidden PictureBox to
		' measure without painting the visible form. gr must be restored before gMe is disposed.
		gOld = gr
		gMe = PctP.CreateGraphics()
		gr = gMe
		DrawSchema(False)
		gr = gOld
		gMe.Dispose()
		gMe = Nothing
		PctP.Dispose()
		PctP = Nothing
	End Sub

	Public Sub MoveSchema(ByVal intWhat As Integer, ByVal dblDeltaX As Double, ByVal dblDeltaY As Double)
		' intWhat 0, or any unlisted value, moves only the elements. Case 1 moves only the
		' insertion rectangle and returns.
		Select Case intWhat
			Case 0
			Case 1      'Horizontal move
				' Rebasing keeps positions relative to the old LimX1. Example: LimX1=100,
				' delta=10, x=150 gives 60.
				GUI.X1I = GUI.X1I - ZM.LimX1 + dblDeltaX
				' In case 1, Y is shifted by delta without rebasing on LimY1.
				GUI.Y1I = GUI.Y1I + dblDeltaY
				GUI.X2I = GUI.X2I - ZM.LimX1 + dblDeltaX
				GUI.Y2I = GUI.Y2I + dblDeltaY
				Return
			Case 2      'Translation
				GUI.X1I = GUI.X1I - ZM.LimX1 + dblDeltaX
				GUI.Y1I = GUI.Y1I - ZM.LimY1 + dblDeltaY
				GUI.X2I = GUI.X2I - ZM.LimX1 + dblDeltaX
				GUI.Y2I = GUI.Y2I - ZM.LimY1 + dblDeltaY
		End Select
		'CALCULATION OF NEW COMPONENT COORDINATES 
		For Com = 1 To BDT.Com.n
			GUI.X1D(Com) = GUI.X1D(Com) - ZM.LimX1 + dblDeltaX
			GUI.Y1D(Com) = GUI.Y1D(Com) - ZM.LimY1 + dblDeltaY
		Next Com
		'
		'CALCULATION OF NEW NODE COORDINATES
		For Com = 1 To BDT.Node.n
			GUI.X1N(Com) = GUI.X1N(Com) - ZM.LimX1 + dblDeltaX
			GUI.Y1N(Com) = GUI.Y1N(Com) - ZM.LimY1 + dblDeltaY
			GUI.X2N(Com) = GUI.X2N(Com) - ZM.LimX1 + dblDeltaX
			GUI.Y2N(Com) = GUI.Y2N(Com) - ZM.LimY1 + dblDeltaY
		Next Com
		'
		'CALCULATION OF NEW STREAM ENDPOINTS 
		For Com = 1 To BDT.Strm.n
			GUI.X1S(Com) = GUI.X1S(Com) - ZM.LimX1 + dblDeltaX
			GUI.Y1S(Com) = GUI.Y1S(Com) - ZM.LimY1 + dblDeltaY
			'NODE-TO-STREAM LINES COORD FOR COMPONDENT ACTIVATED WITH OPORT (ONLY!) PROPERTY
			For k = 1 To GUI.PPL(Com)
				GUI.X1F(Com, k) = GUI.X1F(Com, k) - ZM.LimX1 + dblDeltaX
				GUI.Y1F(Com, k) = GUI.Y1F(Com, k) - ZM.LimY1 + dblDeltaY
				GUI.X2F(Com, k) = GUI.X2F(Com, k) - ZM.LimX1 + dblDeltaX
				GUI.Y2F(Com, k) = GUI.Y2F(Com, k) - ZM.LimY1 + dblDeltaY
			Next k
		Next Com
		'
		'Coordinates of components in the exch component array
		For Com = 1 To BDT.Exch.n
			GUI.xCTR(Com) = GUI.xCTR(Com) - ZM.LimX1 + dblDeltaX
			GUI.yCTR(Com) = GUI.yCTR(Com) - ZM.LimY1 + dblDeltaY
		Next Com
		'
		'CONTROL BEGIN OF GUI WORK FOR DRAWING SUBROUTINE
		Dim OldX1 As Double = ZM.LimX1
		Dim OldY1 As Double = ZM.LimY1
		ZM.LimX1 = ZM.LimX1 - OldX1 + dblDeltaX
		ZM.LimX2 = ZM.LimX2 - OldX1 + dblDeltaX
		ZM.LimY1 = ZM.LimY1 - OldY1 + dblDeltaY
		ZM.LimY2 = ZM.LimY2 - OldY1 + dblDeltaY
	End Sub
End Module
End Namespace
