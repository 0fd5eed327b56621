' Searches one- and two-dimensional arrays for an entry, edits arrays by deleting or inserting
' elements, rows or columns, and converts dates and times to and from "DD.MM.YYYY" and "HH:MM:SS"
' strings. Each search walks forward or backward from a start index and compares upper-cased text,
' either exactly or with the VB Like pattern operator. On failure a search returns the start index
' minus one, so callers must compare against that value rather than a fixed -1. The GetRow…,
' GetCol…, DelVectorItems, DelArrayRows and DelArrayCols routines only forward to the routine that
' does the work. The date parsers report Success by formatting the parsed date again with
' GetAppDate and comparing the result with the input text.
Namespace Torlafen.Net
Partial Module M82_Libra

	''' <summary>
	''' Scans from UBound down to StartAt, so the highest matching index wins. Both sides are
	''' upper-cased, so the Like pattern ignores case. Example: {"a","Bx","by"} with "b*" and
	''' StartAt 0 checks index 2 first, and "BY" Like "B*" returns 2.
	''' </summary>
	Public Function GetVectorLastIdx_Like(StartAt As Integer, TheName As String, ByVal TheVect() As String) As Integer
		'Find Last Item in Vector which is like TheName and return its index; 
		'return StartAt - 1 as failure 
		Dim i As Integer
		If IsArrayOK(TheVect) Then
			For i = UBound(TheVect) To StartAt Step -1
				If UCase(TheVect(i)) Like UCase(TheName) Then Return i
			Next
		End If
		' The failure value follows StartAt, so StartAt 0 gives -1 and StartAt 1 gives 0.
		Return StartAt - 1
	End Function

	''' <summary>
	''' The forward scan uses an exact Date =, so the time of day must match as well as the day.
	''' </summary>
	Public Function GetDateVectorIdx(StartAt As Integer, TheDate As Date, ByVal DateVect() As Date) As Integer
		'Find first Item in DateVector which equals TheDate and return its index; 
		'return StartAt - 1 as failure 
		Dim i As Integer
		If IsArrayOK(DateVect) Then
			For i = StartAt To UBound(DateVect)
				If DateVect(i) = TheDate Then Return i
			Next i
		End If
		Return StartAt - 1
	End Function

	' in Use von class_Namen_Funktionsliste
	' Suchen in der 2. Dimension der Matrix(array 2D); die erste Dimension wird nach TheName durchsucht, wenn ColIdx = Colindex der Matrix
	' die letzte zuerst
	Public Function GetRowLastIdx(StartRow As Integer, TheName As String, ByVal TheArray(,) As String, ColIdx As Integer) As Integer
		Return GetArrayLastIdx(StartRow, TheName, TheArray, ColIdx)
	End Function
	''' <summary>
	''' Exact case-insensitive match in column ColIdx, scanning rows from the last one back to
	''' StartRow. There is no IsArrayOK guard, so the array and ColIdx must already be valid.
	''' </summary>
	Public Function GetArrayLastIdx(StartRow As Integer, TheName As String, ByVal TheArray(,) As String, ColIdx As Integer) As Integer
		Dim i As Integer
		' Presetting the failure value means that a loop which ends without a match returns
		' StartRow - 1.
		GetArrayLastIdx = StartRow - 1
		' TheName is ByVal, so upper-casing it once here leaves the caller's string unchanged and
		' avoids repeating the work on every row.
		TheName = UCase(TheName)
		For i = UBound(TheArray, 1) To StartRow Step -1
			If UCase(TheArray(i, ColIdx)) = TheName Then
				GetArrayLastIdx = i
				Exit Function
			End If
		Next
	End Function

	' in Use von class_Namen_Funktionsliste
	' Suchen in der 2. Dimension der Matrix(array 2D); die erste Dimension wird nach TheName durchsucht, wenn ColIdx = Colindex der Matrix
	Public Function GetRowIdx(StartRow As Integer, TheName As String, ByVal TheArray(,) As String, ColIdx As Integer) As Integer
		'FindItemPositionArray2D
		Return GetArrayIdx(StartRow, TheName, TheArray, ColIdx)
	End Function
	''' <summary>
	''' The loop counter is the function's own name, so Return GetArrayIdx returns the current row.
	''' ColIdx defaults to the first column.
	''' </summary>
	Public Function GetArrayIdx(StartRow As Integer, TheName As String, ByVal TheArray(,) As String, Optional ColIdx As Integer = 0) As Integer
		If IsArrayOK(TheArray) Then
			For GetArrayIdx = StartRow To UBound(TheArray, 1)
				' Appending "" turns a Nothing cell or name into a string before UCase, so a
				' Nothing cell compares equal to a Nothing or empty TheName.
				If UCase(TheArray(GetArrayIdx, ColIdx) & "") = UCase(TheName & "") Then Return GetArrayIdx
			Next GetArrayIdx
		End If
		Return StartRow - 1
	End Function
	Public Function GetRowIdx_Like(StartRow As Integer, TheName As String, ByVal TheArray(,) As String, ColIdx As Integer) As Integer
		'FindItemPositionArray2D
		Return GetArrayIdx_Like(StartRow, TheName, TheArray, ColIdx)
	End Function
	''' <summary>
	''' Like-pattern version of the forward row search. The cell is upper-cased into anItem and the
	''' pattern is upper-cased once, so matching ignores case. Unlike GetArrayIdx, it does not check
	''' IsArrayOK first.
	''' </summary>
	Public Function GetArrayIdx_Like(StartRow As Integer, TheName As String, ByVal TheArray(,) As String, ColIdx As Integer) As Integer
		Dim i As Integer
		Dim anItem As String
		GetArrayIdx_Like = StartRow - 1
		TheName = UCase(TheName)
		For i = StartRow To UBound(TheArray, 1)
			anItem = UCase(TheArray(i, ColIdx))
			If anItem Like TheName Then
				GetArrayIdx_Like = i
				Exit Function
			End If
		Next
		GetArrayIdx_Like = StartRow - 1
	End Function
	Public Function GetColIdx(StartCol As Integer, TheName As String, ByVal TheArray(,) As String, RowIdx As Integer) As Integer
		Return GetArrayIdx2(StartCol, TheName, TheArray, RowIdx)
	End Function
	''' <summary>
	''' Searches the second dimension: it walks the columns of the single row RowIdx from StartCol
	''' to the last column and returns the first exact case-insensitive match.
	''' </summary>
	Public Function GetArrayIdx2(StartCol As Integer, TheName As String, ByVal TheArray(,) As String, RowIdx As Integer) As Integer
		Dim j As Integer
		If IsArrayOK(TheArray) Then
			For j = StartCol To UBound(TheArray, 2)
				If UCase(TheArray(RowIdx, j)) = UCase(TheName) Then Return j
			Next
		End If
		Return StartCol - 1
	End Function

	Public Function GetColIdx_Like(StartCol As Integer, TheName As String, ByVal TheArray(,) As String, RowIdx As Integer) As Integer
		'FindItemPositionArray2D_Like
		Return GetArrayIdx2_Like(StartCol, TheName, TheArray, RowIdx)
	End Function
	Public Function GetArrayIdx2_Like(StartCol As Integer, TheName As String, ByVal TheArray(,) As String, RowIdx As Integer) As Integer
		Dim j As Integer
		' Exit For keeps either this failure value or the matched j as the result.
		GetArrayIdx2_Like = StartCol - 1
		If IsArrayOK(TheArray) Then
			For j = StartCol To UBound(TheArray, 2)
				If UCase(TheArray(RowIdx, j)) Like UCase(TheName) Then
					GetArrayIdx2_Like = j
					Exit For
				End If
			Next
		End If
	End Function

	Public Function GetColLastIdx_Like(StartCol As Integer, TheName As String, ByVal TheArray(,) As String, RowIdx As Integer) As Integer
		'FindItemPositionArray2D_Like
		Return GetArrayLastIdx2_Like(StartCol, TheName, TheArray, RowIdx)
	End Function

	''' <summary>
	''' Like-pattern column search in row RowIdx that runs from the last column back to StartCol, so
	''' the rightmost match is returned.
	''' </summary>
	Public Function GetArrayLastIdx2_Like(StartCol As Integer, TheName As String, ByVal TheArray(,) As String, RowIdx As Integer) As Integer
		Dim j As Integer
		GetArrayLastIdx2_Like = StartCol - 1
		If IsArrayOK(TheArray) Then
			For j = UBound(TheArray, 2) To StartCol Step -1
				If UCase(TheArray(RowIdx, j)) Like UCase(TheName) Then
					GetArrayLastIdx2_Like = j
					Exit For
				End If
			Next
		End If
	End Function

	''' <summary>
	''' IC is clamped to the range from 0 to the number of items from FirstIdx to the end. Later
	''' items are shifted left by IC, and the tail is then cut off. Example: UBound 5, FirstIdx 2,
	''' ItemCount 1 copies items 3..5 to 2..4 and leaves UBound 4. ItemCount 10 clamps to 4, the
	''' loop is skipped, and UBound becomes 1.
	''' </summary>
	Public Sub DelItemsVect(ByRef Vect() As String, ByVal FirstIdx As Integer, Optional ItemCount As Integer = 1)
		'1.) Delete Vector/array Items from FirstIdx to UBound(Vect)
		'returns UBound(Vect) = FirstIdx - 1

		'2. Delete ItemCount Items from Vect from FirstIdx
		Dim i As Integer
		Dim IC As Integer = ItemCount
		If IC < 0 Then IC = 0
		If IC > UBound(Vect) - FirstIdx + 1 Then IC = UBound(Vect) - FirstIdx + 1
		For i = FirstIdx To UBound(Vect) - IC
			Vect(i) = Vect(i + IC)
		Next
		' This case is reached only when everything from index 0 onward is removed. The array then
		' becomes a single default element rather than empty.
		If UBound(Vect) - IC < 0 Then
			ReDim Vect(0)
		Else
			ReDim Preserve Vect(UBound(Vect) - IC)
		End If
	End Sub
	''' <summary>
	''' Overload resolution on the array's element type picks the matching DelItemsVect.
	''' </summary>
	Public Sub DelVectorItems(ByRef Vect() As Integer, FirstIdx As Integer, Optional ItemCount As Integer = 1)
		DelItemsVect(Vect, FirstIdx, ItemCount)
	End Sub
	Public Sub DelVectorItems(ByRef Vect() As String, FirstIdx As Integer, Optional ItemCount As Integer = 1)
		DelItemsVect(Vect, FirstIdx, ItemCount)
	End Sub
	''' <summary>
	''' Same shift-left-then-shrink algorithm as the String overload, for Double arrays. The
	''' Integer, Boolean and Date versions below repeat it.
	''' </summary>
	Public Sub DelItemsVect(ByRef Vect() As Double, ByVal FirstIdx As Integer, Optional ItemCount As Integer = 1)
		Dim i As Integer
		Dim IC As Integer = ItemCount
		If IC < 0 Then IC = 0
		If IC > UBound(Vect) - FirstIdx + 1 Then IC = UBound(Vect) - FirstIdx + 1
		For i = FirstIdx To UBound(Vect) - IC
			Vect(i) = Vect(i + IC)
		Next
		If UBound(Vect) - IC < 0 Then
			ReDim Vect(0)
		Else
			ReDim Preserve Vect(UBound(Vect) - IC)
		End If
	End Sub
	Public Sub DelItemsVect(ByRef Vect() As Integer, ByVal FirstIdx As Integer, Optional ItemCount As Integer = 1)
		Dim i As Integer
		Dim IC As Integer = ItemCount
		If IC < 0 Then IC = 0
		If IC > UBound(Vect) - FirstIdx + 1 Then IC = UBound(Vect) - FirstIdx + 1
		For i = FirstIdx To UBound(Vect) - IC
			Vect(i) = Vect(i + IC)
		Next
		If UBound(Vect) - IC < 0 Then
			ReDim Vect(0)
		Else
			ReDim Preserve Vect(UBound(Vect) - IC)
		End If
	End Sub
	Public Sub DelItemsVect(ByRef Vect() As Boolean, ByVal FirstIdx As Integer, Optional ItemCount As Integer = 1)
		Dim i As Integer
		Dim IC As Integer = ItemCount
		If IC < 0 Then IC = 0
		If IC > UBound(Vect) - FirstIdx + 1 Then IC = UBound(Vect) - FirstIdx + 1
		For i = FirstIdx To UBound(Vect) - IC
			Vect(i) = Vect(i + IC)
		Next
		If UBound(Vect) - IC < 0 Then
			ReDim Vect(0)
		Else
			ReDim Preserve Vect(UBound(Vect) - IC)
		End If
	End Sub
	Public Sub DelDatesVect(ByRef Vect() As Date, ByVal FirstIdx As Integer, Optional ItemCount As Integer = 1)
		Dim i As Integer
		Dim IC As Integer = ItemCount
		If IC < 0 Then IC = 0
		If IC > UBound(Vect) - FirstIdx + 1 Then IC = UBound(Vect) - FirstIdx + 1
		For i = FirstIdx To UBound(Vect) - IC
			Vect(i) = Vect(i + IC)
		Next i
		If UBound(Vect) - IC < 0 Then
			ReDim Vect(0)
		Else
			ReDim Preserve Vect(UBound(Vect) - IC)
		End If
	End Sub
	''' <summary>
	''' Widens the last dimension by InsCount, which plain ReDim Preserve allows. Columns from
	''' FirstCol onward move right, and the gap is then blanked. Example: columns 0..3, FirstCol 1,
	''' InsCount 2 gives ColUB 5 and copies 3→5, 2→4, 1→3, then clears columns 1 and 2.
	''' </summary>
	Public Sub InsColsArray2D(ByRef Arr2D(,) As String, ByVal FirstCol As Integer, Optional ByVal InsCount As Integer = 1)
		'insert Columns, maximum: until last column , count: InsCount
		If Not IsArrayOK(Arr2D) Then Exit Sub
		If InsCount < 1 Then Exit Sub

		Dim RowLB, ColUB As Integer

		Dim ColIdx As Integer
		Dim RowIdx As Integer

		Dim RowUB As Integer
		Dim ColLB As Integer
		RowLB = LBound(Arr2D, 1)
		ColLB = LBound(Arr2D, 2)
		RowUB = UBound(Arr2D, 1)
		ColUB = UBound(Arr2D, 2)

		' A FirstCol past the end is pulled back to the last column, so the blank columns land
		' before that last column rather than after it.
		If FirstCol > ColUB Then FirstCol = ColUB
		ColUB = ColUB + InsCount

		ReDim Preserve Arr2D(RowUB, ColUB)

		' Copying from the rightmost column backwards stops a column from being overwritten before
		' it has been moved.
		For ColIdx = ColUB - InsCount To FirstCol Step -1
			For RowIdx = RowLB To RowUB
				Arr2D(RowIdx, ColIdx + InsCount) = Arr2D(RowIdx, ColIdx)
			Next
		Next

		For ColIdx = FirstCol To FirstCol + InsCount - 1
			For RowIdx = RowLB To RowUB
				Arr2D(RowIdx, ColIdx) = ""
			Next
		Next
	End Sub
	''' <summary>
	''' Rows are the first dimension, and ReDim Preserve can resize only the last dimension, so the
	''' smaller row bound is handed to RedimPreserveStr2. Example: rows 0..4, FirstRow 1, RowCount 2
	''' copies row 3→1 and row 4→2, then keeps rows 0..2.
	''' </summary>
	Public Sub DelRowsArray2D(ByRef Arr2D(,) As String, ByVal FirstRow As Integer, Optional ByVal RowCount As Integer = 1)
		'arr2D(Row,Col)
		If Not IsArrayOK(Arr2D) Then Exit Sub

		'1.) Delete Array Rows from FirstRow to UBound(Arr2D,1)
		'returns UBound(Arr2D) = FirstRow - 1

		'2. Delete RowCount Rows from Arr2D from FirstRow
		Dim i As Integer
		Dim j As Integer
		Dim IC As Integer
		IC = RowCount
		If IC < 0 Then IC = 0
		If IC > UBound(Arr2D, 1) - FirstRow + 1 Then IC = UBound(Arr2D, 1) - FirstRow + 1
		For i = FirstRow To UBound(Arr2D, 1) - IC
			For j = LBound(Arr2D, 2) To UBound(Arr2D, 2)
				Arr2D(i, j) = Arr2D(i + IC, j)
			Next
		Next
		' Without Preserve, all contents are discarded. The result is a single blank row with the
		' same column bound.
		If UBound(Arr2D, 1) - IC < 0 Then
			ReDim Arr2D(0, UBound(Arr2D, 2))
		Else
			RedimPreserveStr2(Arr2D, UBound(Arr2D, 1) - IC, UBound(Arr2D, 2))
		End If
	End Sub
	''' <summary>
	''' Double version of the row deletion, resized through RedimPreserveDbl2.
	''' </summary>
	Public Sub DelRowsArray2D(ByRef Arr2D(,) As Double, ByVal FirstRow As Integer, Optional RowCount As Integer = 1)
		'arr2D(Row,Col)
		If Not IsArrayOK(Arr2D) Then Exit Sub
		Dim i As Integer
		Dim j As Integer
		Dim IC As Integer
		IC = RowCount
		If IC < 0 Then IC = 0
		If IC > UBound(Arr2D, 1) - FirstRow + 1 Then IC = UBound(Arr2D, 1) - FirstRow + 1
		For i = FirstRow To UBound(Arr2D, 1) - IC
			For j = LBound(Arr2D, 2) To UBound(Arr2D, 2)
				Arr2D(i, j) = Arr2D(i + IC, j)
			Next
		Next
		If UBound(Arr2D, 1) - IC < 0 Then
			ReDim Arr2D(0, UBound(Arr2D, 2))
		Else
			RedimPreserveDbl2(Arr2D, UBound(Arr2D, 1) - IC, UBound(Arr2D, 2))
		End If
	End Sub
	Public Sub DelArrayRows(ByRef Arr2D(,) As String, ByVal FirstRow As Integer, Optional ByVal RowCount As Integer = 1)
		DelRowsArray2D(Arr2D, FirstRow, RowCount)
	End Sub

	Public Sub DelArrayRows(ByRef Arr2D(,) As Double, ByVal FirstRow As Integer, Optional RowCount As Integer = 1)
		DelRowsArray2D(Arr2D, FirstRow, RowCount)
	End Sub
	''' <summary>
	''' Object version of the same row shift, resized through RedimPreserveObj2.
	''' </summary>
	Public Sub DelArrayRows(ByRef Arr2D(,) As Object, ByVal FirstRow As Integer, Optional RowCount As Integer = 1)
		'arr2D(Row,Col)
		If Not IsArrayOK(Arr2D) Then Exit Sub
		Dim i As Integer
		Dim j As Integer
		Dim IC As Integer
		IC = RowCount
		If IC < 0 Then IC = 0
		If IC > UBound(Arr2D, 1) - FirstRow + 1 Then IC = UBound(Arr2D, 1) - FirstRow + 1
		For i = FirstRow To UBound(Arr2D, 1) - IC
			For j = LBound(Arr2D, 2) To UBound(Arr2D, 2)
				Arr2D(i, j) = Arr2D(i + IC, j)
			Next
		Next
		If UBound(Arr2D, 1) - IC < 0 Then
			ReDim Arr2D(0, UBound(Arr2D, 2))
		Else
			RedimPreserveObj2(Arr2D, UBound(Arr2D, 1) - IC, UBound(Arr2D, 2))
		End If
	End Sub

	''' <summary>
	''' Mirror of InsColsArray2D for rows. The row dimension is first, so the enlarged bounds go to
	''' RedimPreserveStr2 instead of ReDim Preserve. A FirstRow beyond the end is clamped to the
	''' last row, and rows are copied bottom-up so none is overwritten before it moves.
	''' </summary>
	Public Sub InsRowsArray2D(ByRef Arr2D(,) As String, ByVal FirstRow As Integer, Optional InsCount As Integer = 1)
		'insert rows until last row , count: insrows
		If Not IsArrayOK(Arr2D) Then Exit Sub
		If InsCount < 1 Then Exit Sub

		Dim ColLB, RowUB As Integer

		Dim ColIdx As Integer
		Dim RowIdx As Integer

		Dim ColUB As Integer
		Dim RowLB As Integer
		RowLB = LBound(Arr2D, 1)
		ColLB = LBound(Arr2D, 2)
		RowUB = UBound(Arr2D, 1)
		ColUB = UBound(Arr2D, 2)

		If FirstRow > RowUB Then FirstRow = RowUB
		RowUB = RowUB + InsCount

		RedimPreserveStr2(Arr2D, RowUB, ColUB)

		For RowIdx = RowUB - InsCount To FirstRow Step -1
			For ColIdx = ColLB To ColUB
				Arr2D(RowIdx + InsCount, ColIdx) = Arr2D(RowIdx, ColIdx)
			Next
		Next

		For RowIdx = FirstRow To FirstRow + InsCount - 1
			For ColIdx = ColLB To ColUB
				Arr2D(RowIdx, ColIdx) = ""
			Next
		Next
	End Sub

	''' <summary>
	''' Columns are the last dimension, so plain ReDim Preserve can shrink them. This routine has no
	''' IsArrayOK guard. Example: columns 0..4, FirstCol 3, ColCount 5 clamps IC to 2, copies
	''' nothing, and keeps columns 0..2.
	''' </summary>
	Public Sub DelColsArray2D(ByRef Arr2D(,) As String, ByVal FirstCol As Integer, Optional ByVal ColCount As Integer = 1)
		'1.) Delete Array Cols from FirstCol until UBound(Arr2D,2)
		'returns UBound(Arr2D,2) = FirstCol - 1

		'2. Delete ItemCount cols from Arr2D from FirstCol
		Dim i As Integer
		Dim j As Integer
		Dim IC As Integer
		IC = ColCount
		If IC < 0 Then IC = 0
		If IC > UBound(Arr2D, 2) - FirstCol + 1 Then IC = UBound(Arr2D, 2) - FirstCol + 1
		For i = LBound(Arr2D, 1) To UBound(Arr2D, 1)
			For j = FirstCol To UBound(Arr2D, 2) - IC
				Arr2D(i, j) = Arr2D(i, j + IC)
			Next
		Next
		If UBound(Arr2D, 2) - IC < 0 Then
			ReDim Arr2D(UBound(Arr2D, 1), 0)
		Else
			ReDim Preserve Arr2D(UBound(Arr2D, 1), UBound(Arr2D, 2) - IC)
		End If
	End Sub
	Public Sub DelColsArray2D(ByRef Arr2D(,) As Object, ByVal FirstCol As Integer, Optional ByVal ColCount As Integer = 1)
		'1.) Delete Array Cols from FirstCol until UBound(Arr2D,2)
		'returns UBound(Arr2D,2) = FirstCol - 1

		'2. Delete ItemCount cols from Arr2D from FirstCol
		Dim i As Integer
		Dim j As Integer
		Dim IC As Integer
		IC = ColCount
		If IC < 0 Then IC = 0
		If IC > UBound(Arr2D, 2) - FirstCol + 1 Then IC = UBound(Arr2D, 2) - FirstCol + 1
		For i = LBound(Arr2D, 1) To UBound(Arr2D, 1)
			For j = FirstCol To UBound(Arr2D, 2) - IC
				Arr2D(i, j) = Arr2D(i, j + IC)
			Next
		Next
		If UBound(Arr2D, 2) - IC < 0 Then
			ReDim Arr2D(UBound(Arr2D, 1), 0)
		Else
			ReDim Preserve Arr2D(UBound(Arr2D, 1), UBound(Arr2D, 2) - IC)
		End If
	End Sub

	Public Sub DelArrayCols(ByRef Arr2D(,) As String, ByVal FirstCol As Integer, Optional ByVal ColCount As Integer = 1)
		DelColsArray2D(Arr2D, FirstCol, ColCount)
	End Sub
	''' <summary>
	''' Produces a fixed ten-character text for four-digit years, with day and month padded to two
	''' digits, for example day 5 becoming "05". GetWinDate and GetWinDateOld rely on this exact
	''' form for their Success check.
	''' </summary>
	Public Function GetAppDate(ByVal WinDate As Date) As String
		Dim D As String = Format(WinDate.Day, "00")
		Dim M As String = Format(WinDate.Month, "00")
		Dim Y As String = Format(WinDate.Year, "0000")
		GetAppDate = D & "." & M & "." & Y
	End Function
	''' <summary>
	''' With blnEndDate True, an exact midnight is written as 24:00:00 of the previous day, so an
	''' end time stays on the day it closes. The year uses "00", which still prints four digits for
	''' years of 1000 and above.
	''' </summary>
	Public Function GetAppDateTime(ByVal WinDate As Date, Optional blnEndDate As Boolean = True) As String
		Try

			Dim aDay As String
			Dim aMon As String
			Dim aYea As String
			Dim aHou As String
			Dim aMin As String
			Dim aSec As String

			aHou = WinDate.Hour.ToString("00")
			aMin = WinDate.Minute.ToString("00")
			aSec = WinDate.Second.ToString("00")

			If blnEndDate Then
				If aHou & aMin & aSec = "000000" Then
					'24:00:00 am letzten Tag
					WinDate = WinDate.AddDays(-1)
					aHou = "24"
				End If
			End If

			aDay = WinDate.Day.ToString("00")
			aMon = WinDate.Month.ToString("00")
			aYea = WinDate.Year.ToString("00")

			GetAppDateTime = aDay & "." & aMon & "." & aYea & " " & aHou & ":" & aMin & ":" & aSec
		Catch
			' Reached, for example, when AddDays(-1) would step before the earliest Date value.
			GetAppDateTime = "00.00.0000 00:00:00"
		End Try
	End Function

	Public Function GetAppDateTimeShort(ByVal WinDate As Date, Optional blnEndDate As Boolean = True) As String
		Dim aDateTime As String = GetAppDateTime(WinDate, blnEndDate)
		' The first 16 characters are "DD.MM.YYYY HH:MM", so this drops the ":SS" part, including
		' the 24:00 form.
		aDateTime = Left(aDateTime, 16)
		Return aDateTime
	End Function
	''' <summary>
	''' "HH" is the 24-hour clock. With ZeroMinute, the default, the minutes are shown as 00, so a
	''' time with minute 37 displays as the full hour.
	''' </summary>
	Public Function GetAppHour(WinTime As Date, Optional ByVal ZeroMinute As Boolean = True) As String
		Dim h As String = Format(WinTime, "HH")
		Dim m As String

		If ZeroMinute Then
			m = "00"
		Else
			m = Format(WinTime, "mm")
		End If
		Return h & ":" & m
	End Function
	''' <summary>
	''' Unlike GetAppDateTime, this has no 24:00 case, so midnight gives "00:00:00".
	''' </summary>
	Public Function GetAppTime(WinDate As Date) As String
		Dim h As String = Format(Hour(WinDate), "00")
		Dim m As String = Format(DateAndTime.Minute(WinDate), "00")
		Dim s As String = Format(DateAndTime.Second(WinDate), "00")
		Return h & ":" & m & ":" & s
	End Function

	''' <summary>
	''' Reads fixed positions 1-2, 4-5 and 7-10. DateSerial rolls out-of-range parts forward, so day
	''' 31 of month 4 becomes the first of month 5. The reformatted text then differs from the
	''' input, Success stays False, and the rolled date is still returned.
	''' </summary>
	Public Function GetWinDateOld(DD_MM_YYYY As String, Optional ByRef Success As Boolean = True) As Date
		' 18.02.1962
		' 12345678
		'
		Success = False
		Try
			Dim d As Integer
			Dim m As Integer
			Dim y As Integer
			Dim TheDate As Date

			d = Val(Mid(DD_MM_YYYY, 1, 2))
			m = Val(Mid(DD_MM_YYYY, 4, 2))
			y = Val(Mid(DD_MM_YYYY, 7, 4))
			TheDate = DateSerial(y, m, d)
			Success = (DD_MM_YYYY = GetAppDate(TheDate))

			Return TheDate

		Catch
			' For a Date, CDate(Nothing) is the default Date value.
			Return CDate(Nothing)
		End Try
	End Function
	''' <summary>
	''' Only the hour text is checked as numeric. Minutes are read from positions 4-5 without a
	''' check, and seconds are always 0.
	''' </summary>
	Public Function GetWinTimeOld(strAppTime As String, ByRef Success As Boolean) As Date
		'12:33:23

		Success = True
		Dim strHou As String = Mid$(strAppTime, 1, 2)
		If Not IsNumeric(strHou) Then Success = False
		Dim strMin As String = Mid$(strAppTime, 4, 2)
		Dim aHou As Integer = Val(strHou)
		Dim aMin As Integer = Val(strMin)
		Dim aSec As Integer = 0
		Return TimeSerial(aHou, aMin, aSec)

	End Function

	''' <summary>
	''' The input is padded or cut to 10 characters and "-" is turned into ".". ReDim s(3) makes
	''' sure indices 1..3 exist even when fewer parts were split. Success needs the text to equal
	''' GetAppDate output exactly, so "DD-MM-YYYY" passes but shorter input, which carries trailing
	''' spaces, fails.
	''' </summary>
	Public Function GetWinDate(ByVal DD_MM_YYYY As String, ByRef Success As Boolean) As Date
		'this method always returns a correct date

		Dim s() As String = {}
		Dim pos As Integer
		Try
			Success = False
			DD_MM_YYYY = Left(DD_MM_YYYY & Space(10), 10)
			DD_MM_YYYY = ReplaceCode(DD_MM_YYYY, "-", ".")
			LineDemount(DD_MM_YYYY, s, ".", "")
			pos = 3
			ReDim Preserve s(pos)

			Dim DD As Integer = Val(s(1))
			Dim MM As Integer = Val(s(2))
			Dim YY As Integer = Val(s(3))
			' A first part above 99 is taken to be the year and the third part the day, so
			' year-first strings still parse. The Success comparison then always fails for them.
			If DD > 99 Then
				YY = Val(s(1))
				DD = Val(s(3))
			End If


			Dim TheDate As Date = DateSerial(YY, MM, DD)

			Success = DD_MM_YYYY = GetAppDate(TheDate)

			Return TheDate

		Catch ex As Exception
			Return CDate(Nothing)
		End Try
	End Function
	''' <summary>
	''' "." is accepted in place of ":", so "7.45" gives hour 7 and minute 45. The seconds text is
	''' split out but unused, since aSec stays 0. Success checks only that the hour part is numeric.
	''' </summary>
	Public Function GetWinTime(strAppTime As String, ByRef Success As Boolean) As Date
		Dim UB As Integer
		Dim strHou As String
		Dim strMin As String
		Dim strSec As String
		Dim s() As String = {}
		strAppTime = ReplaceCode(strAppTime, ".", ":")
		LineDemount(strAppTime, s, ":", "")
		UB = UBound(s)
		Success = True
		strHou = ""
		If UB > 0 Then strHou = s(1)
		If UB > 1 Then strMin = s(2)
		If UB > 2 Then strSec = s(3)

		If Not IsNumeric(strHou) Then Success = False
		Dim aHou As Integer = Val(strHou)
		Dim aMin As Integer = Val(strMin)
		Dim aSec As Integer = 0

		Return TimeSerial(aHou, aMin, aSec)

	End Function

End Module
End Namespace
