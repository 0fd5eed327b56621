Namespace Torlafen.Net
Module M48_Trend

	''' <summary>
	''' Hours are used when the period fits the hour list, else days. Hours add 24, so only periods
	''' of up to 24 hours stay in hours: 10 hours apart gives 34, position 4 (36 h). Days add 1: 5
	''' days apart gives 6, position 4.
	''' </summary>
	Public Sub Span_DefPos(ByVal InitDate As Date, ByVal LastDate As Date)
		'------------------------------------------------------------------------------ 
		'Arguments:  initialization and terminating date
		'Purpose  :  determines default time span and position in selection list
		'------------------------------------------------------------------------------
		Dim Span As Integer

		'trying hours
		Call Span_Setting("H")
		Span = DateDiff(DateInterval.Hour, InitDate, LastDate) + 24
		If Span <= SPN.Span(SPN.Count) Then
			SPN.DefPos = Span_ActPos(Span) : Exit Sub
		End If

		'trying days
		Call Span_Setting("D")
		Span = DateDiff(DateInterval.Day, InitDate, LastDate) + 1
		' Beyond the longest day span, SPN stays on days with the default position 1 set by
		' Span_Setting.
		If Span <= SPN.Span(SPN.Count) Then
			SPN.DefPos = Span_ActPos(Span) : Exit Sub
		End If
	End Sub

	''' <summary>
	''' Lists are 1-based with element 0 unused; each call also resets SPN.Steps and SPN.Markers.
	''' </summary>
	Public Sub Span_Setting(ByVal strBasis As String)
		'------------------------------------------------------------------------------ 
		'Arguments:  initialization period ("H" or "D")
		'Purpose  :  default time span selection list in time selection form
		'------------------------------------------------------------------------------
		Dim i As Integer

		'default years back
		SPN.YearsBack = Today.Year - 1999

		Select Case strBasis
			Case "H"
				'in hours
				SPN.Count = 5
				ReDim SPN.Span(SPN.Count)
				SPN.Span(1) = 8 : SPN.Span(2) = 12 : SPN.Span(3) = 24 : SPN.Span(4) = 36 : SPN.Span(5) = 48
				SPN.XUnit = "H" : SPN.DefPos = 3
			Case "D"
				'in days
				SPN.Count = 1461
				ReDim SPN.Span(SPN.Count)
				' Day spans run from 3 to 1463.
				For i = 1 To SPN.Count : SPN.Span(i) = 2 + i : Next
				SPN.XUnit = "D" : SPN.DefPos = 1
		End Select
		SPN.Steps = False  'step chart (vs. normal)
		SPN.Markers = False 'markers ON/OFF
	End Sub

	''' <summary>
	''' Returns the first position whose span is at least the value; larger values get the last
	''' position, and an empty list gives 0.
	''' </summary>
	Public Function Span_ActPos(ByVal lngValue As Integer) As Integer
		'------------------------------------------------------------------------------ 
		'Arguments:  time span (hours or days)
		'Results  :  position in the list box on the form
		'------------------------------------------------------------------------------
		Dim k As Integer, ActPos As Integer

		For k = 1 To SPN.Count
			ActPos = k
			If lngValue <= SPN.Span(k) Then Exit For
		Next

		Span_ActPos = ActPos
	End Function

	''' <summary>
	''' LastDate is the date of NOW, moved to the day before ZeroDate when ZeroDate lies more than
	''' one day after it. InitDate lies intSpan hours or days before ZeroDate.
	''' </summary>
	Public Sub SetDates(ByVal strXAxis As String, ByVal DateTime As Date, ByVal intSpan As Integer, ByRef ZeroDate As Date, ByRef InitDate As Date, Optional ByRef LastDate As Date = #12:00:00 AM#)
		'------------------------------------------------------------------------------ 
		'Arguments:  x-axis unit, NOW, time span in days or hours
		'Results  :  calculates zero, initial and last dates
		'------------------------------------------------------------------------------
		'midnight on NOW
		ZeroDate = GetZeroDate(Nothing, DateTime, True)

		'either yesterday or today
		LastDate = DateTime.Date
		If DateDiff(DateInterval.Day, LastDate, ZeroDate) > 1 Then LastDate = DateAdd(DateInterval.Day, -1, ZeroDate)

		'ini date of the curve
		InitDate = CalcXDate(strXAxis, ZeroDate, -intSpan)
	End Sub

	Public Function GetMaxChartCount() As Integer
		'------------------------------------------------------------------------------ 
		'Results  :  maximum number of tags to be shown together
		'------------------------------------------------------------------------------
		GetMaxChartCount = 4
	End Function

	''' <summary>
	''' Converts an axis point in hours or days to minutes from Zero2, 60 per hour and 1440 per day,
	''' so -36 on "H" gives 2160 minutes earlier. Any other unit leaves zero and scale at their
	''' defaults and returns the default Date.
	''' </summary>
	Function CalcXDate(ByVal strXAxis As String, ByVal Zero2 As Date, ByVal vntPointX As Double) As Date
		'------------------------------------------------------------------------------ 
		'Arguments:  x-axis unit, NOW+0, x-axis point
		'Results  :  actual date and time for the x-axis point
		'------------------------------------------------------------------------------
		Dim DTimeZero As Date, DTimeScale As Double, DateX As Double

		'actualy axis point
		DateX = vntPointX

		Select Case strXAxis
			Case "H"
				DTimeZero = Zero2 : DTimeScale = 1 / 24
			Case "D"
				DTimeZero = Zero2 : DTimeScale = 1
		End Select

		'actual date on this point
		CalcXDate = DateAdd(DateInterval.Minute, DateX * DTimeScale * 1440, DTimeZero)
	End Function

	''' <summary>
	''' Resets TR(i) for one member: tag, description and unit by variable type, then an empty
	''' series of 4 rows and one column. Tags of C and RE read "component&lt;stream&gt;" and
	''' "reaction&lt;node&gt;".
	''' </summary>
	Public Sub Trend_FillG2(ByVal QTP As String, ByVal i As Integer, ByVal Idx As Integer, ByVal IdxC As Integer)
		'------------------------------------------------------------------------------ 
		'Arguments:  index in a group, ID variable, component
		'Purpose  :  fill in the description and other parameters
		'------------------------------------------------------------------------------
		Select Case QTP
			Case "MF", "HF", "S"
				TR(i).tag = BDT.Strm.ID(Idx)
				TR(i).Desc = BDT.Strm.Desc(Idx) : TR(i).Unit = GetVarUnit("S", Idx)
			Case "M"
				TR(i).tag = BDT.Strm.ID(Idx)
				TR(i).Desc = BDT.Strm.Desc(Idx) : TR(i).Unit = GetVarUnit("M", Idx)
			Case "C"
				TR(i).tag = BDT.C.ID(IdxC) + "<" + BDT.Strm.ID(Idx) + ">"
				TR(i).Desc = BDT.C.Desc(IdxC) : TR(i).Unit = BDT.U.Conc + GetConcUnitsDesc(BDT.ConcBas(BDT.MS(Idx)))
			Case "T"
				TR(i).tag = BDT.T.ID(Idx)
				TR(i).Desc = BDT.T.Desc(Idx) : TR(i).Unit = BDT.U.Temp
			Case "P"
				TR(i).tag = BDT.P.ID(Idx)
				TR(i).Desc = BDT.P.Desc(Idx) : TR(i).Unit = BDT.U.Pres
			Case "X"
				TR(i).tag = BDT.X.ID(Idx)
				TR(i).Desc = BDT.X.Desc(Idx) : TR(i).Unit = BDT.U.Wetn
			Case "EPS"
				TR(i).tag = BDT.Eps.ID(Idx)
				TR(i).Desc = BDT.Eps.Desc(Idx) : TR(i).Unit = BDT.U.Leng
			Case "V"
				TR(i).tag = BDT.A.ID(Idx)
				TR(i).Desc = BDT.A.Desc(Idx) : TR(i).Unit = AuxUnitFromDesc2(BDT.A.ID(Idx), "[1]", True)
			Case "RE"
				TR(i).tag = BDT.Reac.ID(IdxC) + "<" + BDT.Node.ID(Idx) + ">"
				TR(i).Desc = BDT.Reac.Desc(IdxC) : TR(i).Unit = GetRExtentUnit(BDT.U.Flow)
			Case "HTC"
				TR(i).tag = BDT.Exch.ID(Idx)
				TR(i).Desc = BDT.Exch.Desc(Idx) : TR(i).Unit = BDT.U.HTC
			Case "Q"
				TR(i).tag = BDT.Exch.ID(Idx)
				TR(i).Desc = BDT.Exch.Desc(Idx) : TR(i).Unit = GetHFlowUnit(BDT.U.Flow, BDT.U.Heat)
			Case "QMIN"
				TR(i).tag = GetQminName(Idx, 0)
				TR(i).Desc = GetQminDesc(Idx) : TR(i).Unit = GetVarUnit("QMIN", 0)
			Case "IMB"
				TR(i).tag = "IMB<" + BDT.Node.ID(Idx) + ">"
				' IdxC 1 describes the imbalance as a flow, 2 in percent; any other value leaves
				' Desc and Unit as they were.
				If IdxC = 1 Then
					TR(i).Desc = Msg(2082, -1) : TR(i).Unit = BDT.U.Flow
				ElseIf IdxC = 2 Then
					TR(i).Desc = Msg(2083, -1) : TR(i).Unit = "%"
				End If
		End Select

		TR(i).SelX = "" : TR(i).SelY = ""
		TR(i).QTP = QTP : TR(i).QID = Idx : TR(i).CID = IdxC
		ReDim TR(i).DescY(2)
		TR(i).DescY(1) = Msg(559, 0) : TR(i).DescY(2) = Msg(567, 0)
		TR(i).PointCount = 0
		ReDim TR(i).Arr(3, 0)
	End Sub

	''' <summary>
	''' Item 0 is a bracketed message entry, so list position i holds the i-th group in sorted
	''' order; ivecGroup is read from index 1.
	''' </summary>
	Public Sub FillGroup(ByRef Obj As System.Windows.Forms.ListBox)
		'------------------------------------------------------------------------------ 
		'Arguments:  ListBox handle
		'Purpose  :  fill in groups into ListBox
		'------------------------------------------------------------------------------
		Dim i As Integer, ptr As Integer
		Dim ivecGroup() As Integer

		'sort project groups
		ReDim ivecGroup(-1)
		SortVector(1, BDT.Group.ID, ivecGroup)

		'initialize
		Obj.Items.Clear() : Obj.Items.Add("<" + Msg(547, -1) + ">")

		'process
		For i = 1 To BDT.Group.n
			'pointer in a "orted" group vector
			ptr = ivecGroup(i)

			'add group id to the ListBox
			Obj.Items.Add(BDT.Group.ID(ptr))
		Next
	End Sub

	Public Sub FillGroup2(ByRef Obj As System.Windows.Forms.ComboBox)
		'------------------------------------------------------------------------------ 
		'Arguments:  ListBox handle
		'Purpose  :  fill in groups into ListBox
		'------------------------------------------------------------------------------
		Dim i As Integer, ptr As Integer
		Dim ivecGroup() As Integer

		'sort project groups
		ReDim ivecGroup(-1)
		SortVector(1, BDT.Group.ID, ivecGroup)

		'initialize
		Obj.Items.Clear()
		Obj.Items.Add("<" + Msg(547, -1) + ">")

		'process
		For i = 1 To BDT.Group.n
			'pointer in a "orted" group vector
			ptr = ivecGroup(i)

			'add group id to the ListBox
			Obj.Items.Add(BDT.Group.ID(ptr))
		Next
	End Sub

	Public Sub FillGroupMembers(ByRef Obj As System.Windows.Forms.ListBox, ByVal GroupPos As Integer)
		'------------------------------------------------------------------------------ 
		'Arguments:  ListBox handle, group index
		'Purpose  :  fill in group members listbox
		'------------------------------------------------------------------------------
		Dim GroupTag() As String
		Dim GroupDesc() As String

		ReDim GroupTag(-1) : ReDim GroupDesc(-1)

		'initialize
		Obj.Items.Clear() : Obj.Tag = ""

		'get group members
		Call GroupMembers(GroupPos, GroupTag, GroupDesc)
		' With no members the list stays empty and Tag stays empty; otherwise Tag holds the group
		' position.
		If GroupTag(0) = "" Then Exit Sub

		'fill in
		FillInList2(Obj, GroupTag, 6, GroupDesc)
		Obj.Tag = GroupPos.ToString.Trim
	End Sub

	Public Sub FillComp(ByVal TheList As System.Windows.Forms.ListBox)
		'------------------------------------------------------------------------------ 
		'Arguments:  ListBox handle
		'Purpose  :  fill components into ListBox
		'------------------------------------------------------------------------------
		Dim i As Integer

		'initialize
		TheList.Items.Clear()
		For i = 1 To BDT.C.n
			'add element id to the ListBox
			TheList.Items.Add(BDT.C.ID(i))
		Next
	End Sub

	Public Sub FillNReac(ByVal RNodePos As Integer, ByVal TheList As System.Windows.Forms.ListBox)
		'------------------------------------------------------------------------------ 
		'Arguments:  pointer to reactor node, component ListBox
		'Purpose  :  fill components into ListBox
		'------------------------------------------------------------------------------
		Dim i As Integer

		'initialize
		TheList.Items.Clear()

		For i = 1 To BDT.RNode.NR(RNodePos)
			'add element id to the ListBox
			TheList.Items.Add(BDT.Reac.ID(BDT.RNode.Reac(RNodePos, i)))
		Next
	End Sub

	''' <summary>
	''' TR is rebuilt 0-based with one entry per member. Memb counts members from 1; column 0 is the
	''' type, 1 the element index, 2 the component, reaction or imbalance index. Val gives 0 for
	''' text that is not a number.
	''' </summary>
	Public Sub Trend_FillG(ByVal GroupPos As Integer, ByVal TagCount As Integer)
		'------------------------------------------------------------------------------ 
		'Arguments:  group pointer, number of group members
		'Purpose  :  fill in group members' tags and descriptions
		'------------------------------------------------------------------------------
		Dim strQTP As String
		Dim i As Integer, Idx As Integer, IdxC As Integer

		'preconditions
		If TagCount = 0 Then Exit Sub

		'redimension
		ReDim TR(TagCount - 1)

		'cycle thorugh group members
		For i = 0 To TagCount - 1
			'either "S" or one 
			strQTP = BDT.Group.Memb(GroupPos, i + 1, 0)
			'element index
			Idx = Val(BDT.Group.Memb(GroupPos, i + 1, 1))
			'component index
			IdxC = 0
			If strQTP = "C" Then IdxC = Val(BDT.Group.Memb(GroupPos, i + 1, 2))
			If strQTP = "RE" Then IdxC = Val(BDT.Group.Memb(GroupPos, i + 1, 2))
			If strQTP = "IMB" Then IdxC = Val(BDT.Group.Memb(GroupPos, i + 1, 2))

			Call Trend_FillG2(strQTP, i, Idx, IdxC)
		Next
	End Sub

	''' <summary>
	''' Only tags with more than lngMin points count; the default 0 counts every non-empty tag.
	''' </summary>
	Public Function Data_GetPointsTot(Optional ByVal lngMin As Integer = 0) As Integer
		'------------------------------------------------------------------------------ 
		'Arguments:  skip variables with a fewer number of points than
		'Results  :  total number of points
		'------------------------------------------------------------------------------
		Dim j As Integer, p As Integer

		'cycle thgough the vectors
		p = 0
		For j = 1 To UBound(TR) + 1
			'skip "short" tags, as requested
			If TR(j - 1).PointCount > lngMin Then
				p = p + TR(j - 1).PointCount
			End If
		Next

		Data_GetPointsTot = p
	End Function

	Public Sub Span_Change(ByVal intValue As Integer, ByRef intActSpan As Integer)
		'------------------------------------------------------------------------------ 
		'Arguments:  position in the list box
		'Purpose  :  get time span in either hours or days
		'------------------------------------------------------------------------------
		'intervals check
		If intValue < 1 Then Exit Sub
		' Out-of-range positions leave intActSpan unchanged.
		If intValue > SPN.Count Then Exit Sub

		'getting the time span
		intActSpan = SPN.Span(intValue)
	End Sub

	''' <summary>
	''' Keeps only points from the start of the visible period onward, compacted in place at the
	''' front of Arr. Rows of Arr are read as 0 date, 1 and 2 values, 3 time stamp, and points must
	''' come in ascending time order.
	''' </summary>
	Public Sub Trend_Cut(ByRef utpTR As TypeTR, ByVal LastDate As Date, ByVal intSpan As Integer)
		'------------------------------------------------------------------------------ 
		'Arguments:  trend vector, max time, time span
		'Purpose  :  cuts off points outside the visible range (curve cutting)
		'------------------------------------------------------------------------------
		Dim i As Integer, j As Integer, k As Integer
		Dim InitDte As Date, Temp As Double, QMin As Double, Dbl As Double
		Dim TU0 As Date, TU1 As Date, TU As Double, TD As Double, TD2 As Double

		'saving the original values prior to cutting
		ReDim utpTR.PrevY(UBound(utpTR.Arr))

		InitDte = CalcXDate(SPN.XUnit, LastDate, -intSpan)
		TU0 = #12:00:00 AM# : Temp = Double.NaN : QMin = Double.NaN : k = -1
		' Writing at index k never overtakes reading at i, because the extra edge point is added
		' only after at least one earlier point was dropped and freed its slot.
		For i = 0 To utpTR.PointCount - 1
			'current time stamp
			TU1 = utpTR.Arr(3, i)

			Select Case TU1
				Case Is < InitDte
					'keeping time and values on the left side
					TU0 = TU1 : Temp = Double.NaN : QMin = Double.NaN
					If Not IsNothing(utpTR.Arr(1, i)) AndAlso IsAppDbl(utpTR.Arr(1, i).ToString, Dbl) Then Temp = Dbl
					If Not IsNothing(utpTR.Arr(2, i)) AndAlso IsAppDbl(utpTR.Arr(2, i).ToString, Dbl) Then QMin = Dbl
				' A point exactly on the edge is kept as it is, and clearing TU0 stops an
				' interpolated point being added later.
				Case InitDte
					'keeping time and values at the left part's edge, not the last one
					TU0 = #12:00:00 AM# : k = k + 1
					For j = 0 To UBound(utpTR.Arr)
						utpTR.Arr(j, k) = utpTR.Arr(j, i)
					Next
				Case Is > InitDte
					'adding the first point on the right at the left's edge position
					If TU0 <> #12:00:00 AM# Then
						' The edge point is added only when the last dropped point had at least
						' one numeric value; each value is interpolated only if the first kept
						' point also has it, otherwise it stays Nothing.
						If Not Temp.Equals(Double.NaN) OrElse Not QMin.Equals(Double.NaN) Then
							k = k + 1
							utpTR.Arr(0, k) = InitDte : utpTR.Arr(1, k) = Nothing : utpTR.Arr(2, k) = Nothing
							utpTR.Arr(3, k) = InitDte

							'interpolation between TU0 and TU1
							TU = DateDiff(DateInterval.Minute, TU0, TU1)
							TD = 0 : TD2 = DateDiff(DateInterval.Minute, TU0, InitDte)
							If Not Temp.Equals(Double.NaN) Then
								If Not IsNothing(utpTR.Arr(1, i)) Then
									If IsAppDbl(utpTR.Arr(1, i).ToString, Dbl) Then utpTR.Arr(1, k) = GetInterpol(Temp, Dbl, TD, TU, TD2)
								End If
							End If
							If Not QMin.Equals(Double.NaN) Then
								If Not IsNothing(utpTR.Arr(2, i)) Then
									If IsAppDbl(utpTR.Arr(2, i).ToString, Dbl) Then utpTR.Arr(2, k) = GetInterpol(QMin, Dbl, TD, TU, TD2)
								End If
							End If
							TU0 = #12:00:00 AM#
						End If
					End If

					'keeping the value properly
					k = k + 1
					For j = 0 To UBound(utpTR.Arr)
						utpTR.Arr(j, k) = utpTR.Arr(j, i)
					Next
			End Select
		Next

		' When no point reaches the visible period, Arr is left unchanged and PointCount becomes
		' 1.
		If k < 0 Then
			utpTR.PointCount = 1
		Else
			utpTR.PointCount = k + 1
			ReDim Preserve utpTR.Arr(UBound(utpTR.Arr), k)
		End If
	End Sub

	''' <summary>
	''' Turns the series into a step line, each value held flat until the next date, where it jumps.
	''' Three points give six columns: point 0 with the end date from GetEndDtm, point 0, date 0
	''' with values of point 1, point 1, date 1 with values of point 2, point 2.
	''' </summary>
	Public Sub Trend_Steps(ByRef utpTR As TypeTR)
		'------------------------------------------------------------------------------ 
		'Arguments:  trend vector
		'Purpose  :  modifies the vector, so that it might be displayed as steps
		'------------------------------------------------------------------------------
		Dim i As Integer, j As Integer, i0 As Integer, k As Integer, k0 As Integer
		Dim Temp(,) As Object

		If SPN.Steps = False Then Exit Sub

		'new vector's dimensioning
		ReDim Temp(UBound(utpTR.Arr), 2 * utpTR.PointCount)

		'preconditions
		i0 = -1 : k0 = -1
		For i = 0 To utpTR.PointCount - 1
			If Not IsNothing(utpTR.Arr(0, i)) Then
				i0 = i	'new pointer's index
				Temp(0, i0) = GetEndDtm(utpTR.Arr(0, i))
				Temp(1, i0) = utpTR.Arr(1, i)
				Temp(2, i0) = utpTR.Arr(2, i)
				Temp(3, i0) = utpTR.Arr(3, i)
				Exit For
			End If
		Next

		'step modification of the original trend vector
		For i = i0 + 1 To utpTR.PointCount
			Temp(0, 2 * i - 1) = utpTR.Arr(0, i - 1)
			Temp(1, 2 * i - 1) = utpTR.Arr(1, i - 1)
			Temp(2, 2 * i - 1) = utpTR.Arr(2, i - 1)
			Temp(3, 2 * i - 1) = utpTR.Arr(3, i - 1)

			Temp(0, 2 * i) = utpTR.Arr(0, i - 1)
			' The last point gets no jump column, so the line ends on the final value.
			If i < utpTR.PointCount Then
				Temp(1, 2 * i) = utpTR.Arr(1, i)
				Temp(2, 2 * i) = utpTR.Arr(2, i)
				Temp(3, 2 * i) = utpTR.Arr(3, i)
			Else
				'"breaking" the step line
				k0 = 2 * i - 1
				Exit For
			End If
			k0 = 2 * i
		Next

		'putting the step array into the original vector
		ReDim Preserve utpTR.Arr(UBound(utpTR.Arr), k0)
		For j = 0 To UBound(utpTR.Arr)
			For k = 0 To k0
				utpTR.Arr(j, k) = Temp(j, k)
			Next
		Next

		'new number of points
		utpTR.PointCount = k0 + 1
	End Sub

	''' <summary>
	''' Replaces the second value by its difference from the first and sets the first to 0, so the
	''' curve shows drift against the first value. Example: 5.0 and 7.5 become 0 and 2.5. Rows 0 and
	''' 3 are kept.
	''' </summary>
	Public Sub Trend_Drift(ByRef utpTR As TypeTR)
		'------------------------------------------------------------------------------ 
		'Arguments:  trend vector
		'Purpose  :  modifies the vector, if requested
		'------------------------------------------------------------------------------
		Dim k1 As Double, k2 As Double, Ndx As Integer, NPnt As Integer
		Dim i As Integer, j As Integer, k As Integer
		Dim Temp(,) As Object

		If SPN.Drift = False Then Exit Sub

		'new vector's dimensioning
		Ndx = UBound(utpTR.Arr) : NPnt = UBound(utpTR.Arr, 2)
		ReDim Temp(Ndx, NPnt)

		'cycle through all points
		utpTR.DescY(2) = "( " + utpTR.DescY(2) + " - " + utpTR.DescY(1) + " )"
		utpTR.DescY(1) = "( " + utpTR.DescY(1) + " - " + utpTR.DescY(1) + " )"
		For i = 0 To NPnt
			' When either value is missing, the first row ends up Nothing: a missing first value
			' gives a second of 0, a missing second leaves both empty.
			If IsNothing(utpTR.Arr(1, i)) AndAlso IsNothing(utpTR.Arr(2, i)) Then
				'nothing left nor right
			ElseIf IsNothing(utpTR.Arr(1, i)) Then
				'nothing left
				Temp(2, i) = 0
			ElseIf IsNothing(utpTR.Arr(2, i)) Then
				'nothing right
				Temp(2, i) = Nothing
			Else
				'generic case
				If IsAppDbl(utpTR.Arr(1, i).ToString, k1) AndAlso IsAppDbl(utpTR.Arr(2, i).ToString, k2) Then
					Temp(2, i) = k2 - k1 : Temp(1, i) = 0
				Else
					'array index missleading?
					Temp(1, i) = Nothing : Temp(2, i) = Nothing : ErrBeep()
				End If
			End If

			'keeping date and time stamp
			Temp(0, i) = utpTR.Arr(0, i)
			Temp(3, i) = utpTR.Arr(3, i)
		Next

		'putting the array into the original vector
		For j = 0 To Ndx
			For k = 0 To NPnt
				utpTR.Arr(j, k) = Temp(j, k)
			Next
		Next
	End Sub

	''' <summary>
	''' Only trends holding points are reset; Arr keeps its row count with one column. Any
	''' exception, such as TR not yet dimensioned, ends in a beep and nothing else.
	''' </summary>
	Public Sub ClearAllTrends()
		'------------------------------------------------------------------------------ 
		'Purpose  :  clears all trend vectors
		'------------------------------------------------------------------------------
		Dim j As Integer, Temp As String

		Try
			For j = 0 To UBound(TR)
				If TR(j).PointCount > 0 Then
					ReDim TR(j).PrevY(UBound(TR(j).Arr))
					ReDim TR(j).Arr(UBound(TR(j).Arr), 0)
					TR(j).SelX = "" : TR(j).SelY = ""
					TR(j).PointCount = 0
				End If
			Next

		Catch ex As Exception
			Temp = ex.Message
			ErrBeep()
		Finally
		End Try
	End Sub

	''' <summary>
	''' Exports two sheets, R values first and M values second, with one column per time step and
	''' one row per trend that has points.
	''' </summary>
	Public Sub TrendToExcel(ByVal Frm As System.Windows.Forms.Form, ByVal strTitle As String)
		'------------------------------------------------------------------------------ 
		'Arguments:  form handle
		'Purpose  :  get selected trend data and export them into a spreadsheet
		'------------------------------------------------------------------------------
		Dim j As Integer, i As Integer, k As Integer
		Dim M2D(,) As String, R2D(,) As String, strSug As String
		Dim Header1Array() As String, Header2Array() As String
		Dim HdrArrayPack()(,) As String
		Dim VarTimeStamps(GRP.TagCount + 1) As String, VarIMinute(GRP.TagCount + 1) As String
		Dim VarTStampsPack()() As String, VarIMinutePack()() As String, InitDate As Date

		'cursor
		CursorWait2Current()

		'project directory
		Call PrepareExcelPath("PRINT")

		'accompanying objects
		If BDT.BalStep = 1440 Then
			'daily balances
			InitDate = GetBegDtm(GetTrendMinX)
			' Daily balances show a time only when the steps do not end at midnight.
			If Hour(InitDate) = 0 Then
				VarIMinute(1) = "yyyy-MM-dd"
			Else
				VarIMinute(1) = "yyyy-MM-dd HH:00"
			End If
		Else
			'hourly, 15-minute and user-defined balances
			VarIMinute(1) = "yyyy-MM-dd HH:mm"
		End If
		VarTimeStamps(1) = Msg(924, -1)

		'accompanying object's names
		For i = 2 To UBound(VarIMinute)
			' Header entries from index 2 follow TR from index 0; QMIN shows its description, and
			' every header ends with the unit on a second line.
			VarTimeStamps(i) = TR(i - 2).tag
			If TR(i - 2).QTP = "QMIN" Then VarTimeStamps(i) = TR(i - 2).Desc
			VarTimeStamps(i) = VarTimeStamps(i) + vbLf + "[" + TR(i - 2).Unit + "]"
		Next

		'total balance vectors
		M2D = ConvertTrendData("M") : R2D = ConvertTrendData("R")
		' Without data, empty tables with a time stamp row and one row per trend are used; the
		' narrower table is then widened so both have the same column count.
		If IsNothing(M2D) Then ReDim M2D(UBound(VarIMinute) - 1, 0)
		If IsNothing(R2D) Then ReDim R2D(UBound(VarIMinute) - 1, 0)

		'adjusting R2D and M2D
		If UBound(M2D, 2) > UBound(R2D, 2) Then ReDim Preserve R2D(UBound(VarIMinute) - 1, UBound(M2D, 2))
		If UBound(R2D, 2) > UBound(M2D, 2) Then ReDim Preserve M2D(UBound(VarIMinute) - 1, UBound(R2D, 2))

		'contemporary messages in the status bar
		strSug = Msg(1621, -1)

		'removing the original dates zeroing the row "Balance stop" for all trends
		k = 0
		' Rows of trends with points move up to row k together with their headers, so row 0 keeps
		' the time stamps and rows 1 to k the kept trends.
		For i = 2 To UBound(VarIMinute)
			If TR(i - 2).PointCount > 0 Then
				k = k + 1
				For j = 0 To UBound(M2D, 2)
					M2D(k, j) = M2D(i - 1, j) : R2D(k, j) = R2D(i - 1, j)

					'standardization of messages in the status bar on the level right
					If InStr(1, VarTimeStamps(i), strSug) = 1 Then
						Dim str As String

						str = ""
						If R2D(k, j) = "0" Then
							str = Msg(1508, -1)
						ElseIf R2D(k, j) <> "" Then
							str = GetStatDesc(Val(R2D(k, j)))
						End If
						If str <> "" Then R2D(k, j) = R2D(k, j) + " ~ " + str
					End If
				Next
				VarTimeStamps(k + 1) = VarTimeStamps(i) : VarIMinute(k + 1) = VarIMinute(i)
			End If
		Next
		If k > 0 Then
			Call RedimPreserveStr2(M2D, k, UBound(M2D, 2))
			Call RedimPreserveStr2(R2D, k, UBound(R2D, 2))
		Else
			' With no kept trend, both tables shrink to a single emptied row.
			ReDim M2D(0, UBound(M2D, 2)) : ReDim R2D(0, UBound(R2D, 2))
		End If
		ReDim Preserve VarTimeStamps(k + 1) : ReDim Preserve VarIMinute(k + 1)

		'removing the original dates zeroing the column "Balance stop" for all trends
		Dim iBeg As Integer
		iBeg = -1
		' Drops columns with no value in any trend row; the time stamp in row 0 moves with its
		' column. If every column is empty the table is left as it is.
		For j = 0 To UBound(M2D, 2)
			i = 0
			For k = 1 To UBound(M2D, 1)
				If Trim(M2D(k, j)) <> "" Then
					i = k : iBeg = iBeg + 1 : Exit For
				End If
			Next
			For k = 0 To UBound(M2D, 1)
				If i = 0 Then Exit For
				M2D(k, iBeg) = M2D(k, j)
			Next
		Next
		If iBeg > -1 Then ReDim Preserve M2D(UBound(M2D, 1), iBeg)

		iBeg = -1
		For j = 0 To UBound(R2D, 2)
			i = 0
			For k = 1 To UBound(R2D, 1)
				If Trim(R2D(k, j)) <> "" Then
					i = k : iBeg = iBeg + 1 : Exit For
				End If
			Next
			For k = 0 To UBound(R2D, 1)
				If i = 0 Then Exit For
				R2D(k, iBeg) = R2D(k, j)
			Next
		Next
		If iBeg > -1 Then ReDim Preserve R2D(UBound(R2D, 1), iBeg)

		'spreadsheet names
		Header1Array = {strTitle + " - " + Msg(1139, -1), strTitle + " - " + Msg(1133, -1)}
		Header2Array = {Msg(195, 0), Msg(194, 0)}
		' Both sheets use the same headers and time formats; the first sheet takes R2D.
		HdrArrayPack = {R2D, M2D}
		VarTStampsPack = {VarIMinute, VarIMinute}
		VarIMinutePack = {VarTimeStamps, VarTimeStamps}

		'cursor
		CursorDefault2Current()

		'excel data
		Call SaveExcelSheets(Frm, Header1Array, Header2Array, VarIMinutePack, VarTStampsPack, HdrArrayPack, 7)
	End Sub

	''' <summary>
	''' Row 0 holds time stamps at the end of each balance step, row e holds TR(e - 1). Column j is
	''' minutes from the first time stamp divided by BalStep, so with BalStep 60 a stamp 150 minutes
	''' in lands in column 2.
	''' </summary>
	Public Function ConvertTrendData(ByVal strType As String) As String(,)
		'------------------------------------------------------------------------------ 
		'Arguments:  type of values ("M" or "R")
		'Purpose  :  gets trend data into Excel for particular XAxis
		'Remark   :  time in MINUTES
		'------------------------------------------------------------------------------
		Dim j As Integer, i As Integer, k As Integer, e As Integer
		Dim m As Integer, jlb As Integer, jub As Integer
		Dim TimeEnd As Date, LastDate As Date, FirstDate As Date
		Dim Res(,) As String, Res2() As String

		'identifying the trimming period for the trend data, shortening to 15-minute basis, if requested
		FirstDate = GetTrendMinX() : LastDate = GetTrendMaxX()
		' Index of the last step column: 1440 minutes with BalStep 60 gives 23, i.e. 24 columns.
		m = DateDiff(DateInterval.Minute, FirstDate, GetEndDtm(LastDate)) \ BDT.BalStep - 1

		'preconditions
		ReDim Res(UBound(TR) + 1, m)
		ReDim Res2(m)

		'time stamps
		TimeEnd = GetBegDtm(FirstDate)
		For i = 0 To m
			'time stamps normally correspond to the end of a particular step
			TimeEnd = GetEndDtm(TimeEnd)

			If BDT.BalStep = 1440 Then
				'actual time stamp
				If Hour(TimeEnd) = 0 Then
					Res(0, i) = Format(TimeEnd, "yyyy-MM-dd")
				Else
					Res(0, i) = Format(TimeEnd, "yyyy-MM-dd HH:00")
				End If
			Else
				'actual time stamp
				Res(0, i) = Format(TimeEnd, "yyyy-MM-dd HH:mm")
			End If
		Next

		'some initial preparations
		k = 0 : jlb = m + 1 : jub = -1
		For j = 0 To m : Res2(j) = "0" : Next
		j = 0
		For e = 1 To UBound(TR) + 1
			Dim ObjTreCpy As TypeTR
			' CH is a module-level work variable; it is set back to TR_Init after the loop.
			ObjTreCpy = CloneObj(TR(e - 1)) : CH = ObjTreCpy

			'cycle through CH's component
			For i = 0 To CH.PointCount - 1
				'this condition is mandatory ~ each array should be checked
				If Not IsNothing(CH.Arr(3, i)) Then
					' Points beyond the last column are skipped; jlb and jub track the first and
					' last filled columns for trimming.
					j = DateDiff(DateInterval.Minute, FirstDate, CH.Arr(3, i)) \ BDT.BalStep

					If j <= m Then
						'variable value
						If strType = "M" Then
							' CDbl and ToString follow the current culture, so the decimal
							' separator in the sheet does too.
							If Not IsNothing(CH.Arr(1, i)) Then Res(e, j) = CDbl(CH.Arr(1, i)).ToString
						ElseIf strType = "R" Then
							If Not IsNothing(CH.Arr(2, i)) Then Res(e, j) = CDbl(CH.Arr(2, i)).ToString
						End If

						'counting the points
						If Not IsNothing(Res(e, j)) Then
							k = k + 1 : Res2(j) = CInt(Res2(j)) + 1
						End If
						If jlb > j Then jlb = j
						If jub < j Then jub = j
					End If
				End If
			Next
		Next
		' When no value was found, the untrimmed table holding only time stamps is returned below.
		Dim ObjTreCpy2 As TypeTR
		ObjTreCpy2 = CloneObj(TR_Init) : CH = ObjTreCpy2

		'did we get anything actually ?
		If k = 0 Then Return Res

		'adjusting the vectors
		If jub < m Then
			ReDim Preserve Res(UBound(TR) + 1, jub)
			ReDim Preserve Res2(jub)
		End If
		If jlb > 0 Then
			Call DelColsArray2D(Res, 0, jlb)
			Call DelItemsVect(Res2, 0, jlb)
		End If

		'appropriate outputs for the time stamps in minutes
		If BDT.BalStep < 1440 Then
			' Below daily steps, columns whose count is "0" are dropped.
			m = -1
			For i = 0 To UBound(Res2)
				'eliminating empty items
				If Res2(i) <> "0" Then
					m = m + 1
					For e = 0 To UBound(TR) + 1
						Res(e, m) = Res(e, i)
					Next
				End If
			Next

			'adjusting the vector
			If m > -1 Then
				ReDim Preserve Res(UBound(TR) + 1, m)
			End If
		End If
		ConvertTrendData = Res
	End Function

	Public Function GetTrendMinX() As Date
		'------------------------------------------------------------------------------ 
		'Purpose  :  gets minimum x-value shown on the curve
		'------------------------------------------------------------------------------
		Dim i As Integer, j As Integer, LiableData As Boolean
		Dim TU As Date

		' Only stamps after 1899-12-30 and no later than a year from now count; without any,
		' 1899-12-30 is returned, as in GetTrendMaxX.
		TU = Now.AddYears(1) : LiableData = False
		For i = 0 To UBound(TR)
			For j = UBound(TR(i).Arr, 2) To 0 Step -1
				If Not IsNothing(TR(i).Arr(3, j)) Then
					If CDate(TR(i).Arr(3, j)) <= TU AndAlso CDate(TR(i).Arr(3, j)) > #12/30/1899# Then
						TU = TR(i).Arr(3, j) : LiableData = True
					End If
				End If
			Next
		Next
		If LiableData = False Then TU = #12/30/1899#
		GetTrendMinX = TU
	End Function

	Public Function GetTrendMaxX() As Date
		'------------------------------------------------------------------------------ 
		'Purpose  :  gets maximum x-value shown on the curve
		'------------------------------------------------------------------------------
		Dim i As Integer, j As Integer, LiableData As Boolean
		Dim TU As Date

		TU = #12/30/1899# : LiableData = False
		For i = 0 To UBound(TR)
			For j = UBound(TR(i).Arr, 2) To 0 Step -1
				If Not IsNothing(TR(i).Arr(3, j)) Then
					If CDate(TR(i).Arr(3, j)) >= TU Then
						TU = TR(i).Arr(3, j) : LiableData = True
					End If
				End If
			Next
		Next
		If LiableData = False Then TU = #12/30/1899#
		GetTrendMaxX = TU
	End Function

	''' <summary>
	''' Splits the part of the node name between "[" and "]" at commas into NodeID.
	''' </summary>
	Public Sub MNodeMembers(ByVal MNode As String, ByRef NodeID() As String)
		'------------------------------------------------------------------------------ 
		'Arguments:  node name and vector
		'Purpose  :  get member streams of a mixing node into a vector
		'------------------------------------------------------------------------------
		Dim strTemp As String

		'getting rid of the invalid character
		MNode = OdstranBileZnaky(MNode)

		'resizing and filling in the vector
		ReDim NodeID(0)
		strTemp = GetSubstring(MNode, "[", "]", 0, 0)
		LineDemount(strTemp, NodeID, ",", "")
	End Sub
End Module
End Namespace
