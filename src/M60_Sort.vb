Namespace Torlafen.Net
Module M60_Sort
''' <summary>
''' Sorts Pole in place between low and high inclusive with a random pivot value d, then recurses on
''' the two sides. The scans compare strings with the VB &lt; and &gt; operators.
''' </summary>
Sub QuickSort(ByVal low As Integer, ByVal high As Integer, ByRef Pole() As String)
Dim a, b, c As Integer
    Dim d As String

    a = low
    b = high

    ' Choosing the pivot index at random keeps already sorted input from always giving the worst
    ' split.
    c = RandInt(low, high)
    d = Pole(c)
    Do
        ' Each scan stops on an element equal to d, so runs of duplicates are still swapped and
        ' spread over both sides.
        Do While Pole(a) < d
            a = a + 1
        Loop
        Do While Pole(b) > d
            b = b - 1
        Loop
        ' Using <= means a and b also step when they meet on the same element, so the outer loop
        ' is sure to end with a > b.
        If a <= b Then
            Swap(Pole(a), Pole(b))
            a = a + 1
            b = b - 1
        End If
    Loop Until a > b
    ' On exit every element in low..b is not above d and every element in a..high is not below d,
    ' so only these two ranges still need sorting.
    If low < b Then QuickSort(low, b, Pole)
    If a < high Then QuickSort(a, high, Pole)
End Sub
Function RandInt(ByVal Lower As Integer, ByVal Upper As Integer) As Integer

    ' Rnd gives a value in [0, 1), so the result lies in Lower..Upper inclusive. For example,
    ' Lower 3 and Upper 7 give Int(0..4.99) + 3, which is 3..7.
    RandInt = CInt(Int(Rnd() * (Upper - Lower + 1)) + Lower)

End Function

''' <summary>
''' Binary search on Bufer, which must be sorted ascending between low and high. A hit returns the
''' index. A miss returns a negative code: with Bufer {10,20,30,40} over 0..3, searching for 50
''' gives -4, 35 gives -3, 25 gives -2 and 5 gives -1.
''' </summary>
Public Function SeekCislo(ByVal low As Integer, ByVal high As Integer, ByRef Bufer() As Integer, ByVal Cislo As Integer) As Integer
Dim Stred As Integer

    ' The four end checks settle every case where low = high. They also leave the search in the
    ' state Bufer(low) < Cislo < Bufer(high).
    If Cislo > Bufer(high) Then
        SeekCislo = -(high + 1)

        Exit Function

    ElseIf Cislo < Bufer(low) Then
        SeekCislo = -1

        Exit Function

    ElseIf Cislo = Bufer(low) Then
        SeekCislo = low

        Exit Function

    ElseIf Cislo = Bufer(high) Then
        SeekCislo = high

        Exit Function
    End If

    Do
        ' low and high act as exclusive bounds here, so the loop stops once they are neighbours,
        ' with no element left between them.
        Stred = (high + low) \ 2

        If Cislo < Bufer(Stred) Then
            high = Stred

        ElseIf Cislo > Bufer(Stred) Then
            low = Stred
        Else
            Return Stred
        End If

    Loop Until (high - low - 1) = 0

    ' Tracing 25 over {10,20,30,40}: Stred goes 1 then 2, and the loop stops with high - low = 1.
    ' Bufer(2) = 30 is not below 25, so the result is -2.
    If Bufer(Stred) < Cislo Then

        SeekCislo = -(Stred + 1)
    Else
        SeekCislo = -Stred
    End If

End Function
'-------------------------------------------------------------------------------
' se najde index à dle (ByRef intSortPos) bude zaznamenáno, kam ukazuje aktuální item ze setøíïìného pole
'/##spec/trida/funkce/proc/132 Spravna hlavicka.
Sub SortArray(ByVal intStart As Integer, ByVal strOrigArr(,) As String, ByRef intSortPos() As Integer, ByVal Idx As Integer)
'/##spec/trida/funkce/premenne/36 Popis.
    Dim intRow, intRec As Integer    'IntDimension - rozmìr pole                                  '/##spec/trida/funkce/premenne/39 Popis.
    Dim strCopyArr() As String                                                              '/##spec/trida/funkce/premenne/40 Popis.
    Dim strArrToSort() As String                                                            '/##spec/trida/funkce/premenne/41 Popis.
    Dim blnUsed() As Boolean
    Dim intSortedArr As Integer                                                             '/##spec/trida/funkce/premenne/42 Popis.

    ' For a two-dimensional array, UBound with no rank gives the last row index.
    intSortedArr = UBound(strOrigArr)
    ReDim strCopyArr(intSortedArr)
    ReDim strArrToSort(intSortedArr)
    ReDim blnUsed(intSortedArr)
    ' The caller's intSortPos is replaced with one slot per row. If intStart is past the last row,
    ' the sub exits with every slot left at zero.
    ReDim intSortPos(intSortedArr)

    If intStart > intSortedArr Then Exit Sub
    'Setøídit
    For intRow = 0 To intSortedArr
        strArrToSort(intRow) = strOrigArr(intRow, Idx)
        strCopyArr(intRow) = strOrigArr(intRow, Idx)
    Next

    ' Only the copy of column Idx from row intStart onward is sorted. strCopyArr keeps the
    ' original order and is used to look up rows.
    QuickSort(intStart, UBound(strOrigArr), strArrToSort)

    For intRow = intStart To UBound(strOrigArr)
        ' intSortPos(r) becomes the original row whose key lands at sorted position r. Rows before
        ' intStart are not filled.
        intSortPos(intRow) = FindUnusedIdx(intStart, strArrToSort(intRow), strCopyArr, blnUsed)
        ' The matched copy entry is marked as used so that a later equal value cannot map back to the
        ' same original row.
        blnUsed(intSortPos(intRow)) = True
    Next

End Sub

''' <summary>
''' Linear scan for the first unmarked entry equal to strValue. Because it is called once per row,
''' the whole mapping takes quadratic time. If no such entry exists, it returns intStart.
''' </summary>
Private Function FindUnusedIdx(ByVal intStart As Integer, ByVal strValue As String, ByVal strArr() As String, ByVal blnUsed() As Boolean) As Integer
    Dim i As Integer
    For i = intStart To UBound(strArr)
        If Not blnUsed(i) AndAlso strArr(i) = strValue Then Return i
    Next
    Return intStart
End Function
'-------------------------------------------------------------------------------
' do (ByRef intSortPos ) se zaznamená index, kam ukazuje aktuální item ze setøíïeného pole
Sub SortVector(ByVal intStart As Integer, ByVal strOrig() As String, ByRef intSortPos() As Integer)
'/##spec/trida/funkce/premenne/43 Popis.
    Dim intRow As Integer                                                                   '/##spec/trida/funkce/premenne/44 Popis.
    Dim strVectToSort() As String                                                           '/##spec/trida/funkce/premenne/46 Popis.
    Dim intSortedVect As Integer
    'Naplnìní polí pro tøídìní
    intSortedVect = UBound(strOrig)
    ReDim strVectToSort(intSortedVect)
    ReDim intSortPos(intSortedVect)

    If intStart > intSortedVect Then Exit Sub

    For intRow = 0 To intSortedVect
        strVectToSort(intRow) = strOrig(intRow)
    Next

    ' The copy is sorted, so strOrig keeps its order, and GetItemPosition can be given the
    ' unsorted values to match against.
    QuickSort(intStart, UBound(strOrig), strVectToSort)

    For intRow = intStart To UBound(strOrig)
        intSortPos(intRow) = GetItemPosition(intStart, strVectToSort(intRow), strOrig)
    Next

End Sub
'-------------------------------------------------------------------------------
Sub ReorderArray(ByVal intStart As Integer, ByVal strOrig(,) As String, ByVal intSortPos() As Integer, ByRef strNew(,) As String, ByVal Idx As Integer)
'/##spec/trida/funkce/premenne/47 Popis.
    Dim intRow, intCol As Integer                                                           '/##spec/trida/funkce/premenne/48 Popis.
    Dim intSortedArr, Dimension As Integer                                                  '/##spec/trida/funkce/premenne/49 Popis.

    intSortedArr = UBound(strOrig)
    'Pøipadná úprava pole
    If intStart < 0 Then intStart = 0
    ' intStart is clamped into 0..last row, so strNew always has at least one row.
    If intStart > intSortedArr Then intStart = intSortedArr
    'Zji-tìní dimenze pole
    Dimension = UBound(strOrig, 2)
    'Seøazení pole do nového seøazeného pole
    ReDim strNew(intSortedArr - intStart, Dimension)
    For intRow = intStart To intSortedArr
        For intCol = 0 To Dimension
            ' Row indices shift down by intStart. For example, with rows 0..4 and intStart 2,
            ' strNew has 3 rows, and strNew(0, c) comes from original row intSortPos(2).
            strNew(intRow - intStart, intCol) = strOrig(intSortPos(intRow), intCol)
        Next
    Next

End Sub
'-------------------------------------------------------------------------------
Sub ReorderVector(ByVal intStart As Integer, ByVal strOrig() As String, ByVal intSortPos() As Integer, ByRef strNew() As String)
    Dim intRow, intSortedVect As Integer                                                                   '/##spec/trida/funkce/premenne/51 Popis.

    intSortedVect = UBound(strOrig)
    'Pøipadná úprava pole
    If intStart < 0 Then intStart = 0
    If intStart > intSortedVect Then intStart = intSortedVect

    'Seøazení pole do nového seøazeného pole
    ReDim strNew(intSortedVect - intStart)
    For intRow = intStart To intSortedVect
        ' Same shift as the array version: slot 0 of strNew takes the element mapped from position
        ' intStart.
        strNew(intRow - intStart) = strOrig(intSortPos(intRow))
    Next
End Sub
'-------------------------------------------------------------------------------
Sub SortAndOrderArray(ByVal intStart As Integer, ByRef strArray(,) As String, Optional ByVal Idx As Integer = 0)
'/##spec/trida/funkce/premenne/52 Popis.
    Dim intRow, intCol, intSortedArr, intDimension As Integer    '/##spec/trida/funkce/premenne/53 Popis.
    Dim intSortPos() As Integer                                                             '/##spec/trida/funkce/premenne/54 Popis.
    Dim strOrderArr(,) As String                                                            '/##spec/trida/funkce/premenne/55 Popis.

    ' Empty placeholders only; SortArray and ReorderArray redimension both arrays.
    ReDim intSortPos(-1)
    ReDim strOrderArr(-1, -1)

    SortArray(intStart, strArray, intSortPos, Idx)
    ReorderArray(intStart, strArray, intSortPos, strOrderArr, Idx)

    intSortedArr = UBound(strOrderArr)
    intDimension = UBound(strOrderArr, 2)
    ' strArray is rebuilt from the reordered rows, so rows before intStart are dropped. For
    ' example, 4 rows with intStart 1 come back as 3 sorted rows.
    ReDim strArray(intSortedArr, intDimension)

    For intRow = 0 To intSortedArr
        For intCol = 0 To intDimension
            strArray(intRow, intCol) = strOrderArr(intRow, intCol)
        Next
    Next

End Sub
'-------------------------------------------------------------------------------
Sub SortAndOrderVector(ByVal intStart As Integer, ByRef strArray() As String)
'/##spec/trida/funkce/premenne/56 Popis.
    Dim intRow, intSortedVect As Integer       '/##spec/trida/funkce/premenne/57 Popis.
    Dim intSortPos() As Integer                                                             '/##spec/trida/funkce/premenne/58 Popis.
    Dim strOrderVect() As String                                                            '/##spec/trida/funkce/premenne/59 Popis.

    If intStart = 0 Then
        ' With no prefix to skip, the framework sort is used in place. It compares strings with
        ' its default comparer instead of the VB < operator, and it keeps every element.
        Array.Sort(strArray)
        Exit Sub
    End If

    ReDim intSortPos(-1)
    ReDim strOrderVect(-1)

    ' For a nonzero intStart the vector is mapped and rebuilt, so, as in the array path, elements
    ' before intStart are not kept.
    SortVector(intStart, strArray, intSortPos)
    ReorderVector(intStart, strArray, intSortPos, strOrderVect)

    intSortedVect = UBound(strOrderVect)
    ReDim strArray(intSortedVect)

    For intRow = 0 To intSortedVect
        strArray(intRow) = strOrderVect(intRow)
    Next

End Sub
'-------------------------------------------------------------------------------
Public Function SeekSort(ByVal low As Integer, ByVal high As Integer, ByRef Pole() As String, ByVal KOD As String) As Integer
Dim Stred As Integer

    If KOD > Pole(high) Then
        SeekSort = -(high + 1)

        Exit Function

    ElseIf KOD < Pole(low) Then
        SeekSort = -1

        Exit Function

    ElseIf KOD = Pole(low) Then
        SeekSort = low

        Exit Function

    ElseIf KOD = Pole(high) Then
        SeekSort = high

        Exit Function
    End If

    Do
        Stred = (high + low) \ 2

        If KOD < Pole(Stred) Then
            high = Stred

        ElseIf KOD > Pole(Stred) Then
            low = Stred
        Else
            Return Stred
        End If

    Loop Until (high - low - 1) = 0

    If Pole(Stred) < KOD Then
        SeekSort = -(Stred + 1)

    Else
        SeekSort = -Stred
    End If

End Function
End Module
End Namespace
