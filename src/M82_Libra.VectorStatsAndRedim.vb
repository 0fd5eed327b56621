' Grows string vectors and 2-D arrays, reverses vectors, summarises numeric vectors, and makes
' random file names and passwords. The append helpers treat a blank last slot as free and fill it
' before growing. EnhanceArray adds rows through RedimPreserveStr2, because ReDim Preserve can
' only resize the last dimension. GetAgrValue routes to the GetVect* functions, and GetVectSD
' calls GetVectAvg to get both the mean and the count. Most statistics overloads skip entries that
' fail IsAppDbl or IsValMissing, and report the number used through Count. RandomString,
' GetPassword and GetRandomName all draw from RandomNumber, which reads the shared SecureRng.
Imports System.Text
Imports System.Security.Cryptography

Namespace Torlafen.Net
Partial Module M82_Libra

    ''' <summary>
    ''' One generator is shared by every RandomNumber call rather than created per call.
    ''' </summary>
    Private ReadOnly SecureRng As RandomNumberGenerator = RandomNumberGenerator.Create()

    ''' <summary>
    ''' Writes ThePlus into column Idx of the last row, adding a row only when that cell already
    ''' holds text. The other columns of a new row start as Nothing, which Trim treats as blank.
    ''' </summary>
    Public Sub EnhanceArray(ByRef TheList(,) As String, ThePlus As String, Idx As Integer)
        Dim Uy As Integer

        ThePlus = Trim(ThePlus)
        If ThePlus = "" Then Exit Sub

        ' For example, rows 0..2 where row 2 is blank in column Idx: Uy stays 2 and the cell is
        ' overwritten. If that cell is filled, Uy becomes 3 and a fourth row is added.
        Uy = UBound(TheList, 1)
        If Not Trim(TheList(Uy, Idx)) = "" Then Uy = Uy + 1
        ' The column bound is passed unchanged, so only the row count grows.
        RedimPreserveStr2(TheList, Uy, UBound(TheList, 2))
        TheList(Uy, Idx) = ThePlus

    End Sub

    ''' <summary>
    ''' Appends a trimmed, non-empty value, reusing a blank last slot. For example, {"a",""} plus
    ''' "b" gives {"a","b"}, while {"a","c"} plus "b" gives {"a","c","b"}.
    ''' </summary>
    Public Sub EnhanceVector(ByRef TheList() As String, ThePlus As String)

        ThePlus = Trim(ThePlus) : If ThePlus = "" Then Exit Sub

        Dim Ur As Integer

        ' A vector that fails IsArrayOK becomes one blank slot, which the next line fills.
        If Not IsArrayOK(TheList) Then : ReDim TheList(0) : End If
        Ur = UBound(TheList) : If Not Trim(TheList(Ur)) = "" Then Ur += 1
        ReDim Preserve TheList(Ur)
        TheList(Ur) = ThePlus
    End Sub


    ''' <summary>
    ''' Appends PlusItem only if no existing entry matches it, ignoring case and surrounding spaces.
    ''' So " abc" is rejected when "ABC" is present.
    ''' </summary>
    Public Sub EnhanceVectorU(ByRef UniqueVect() As String, PlusItem As String)
        Dim Uy As Integer, Lr As Integer, Ur As Integer

        ' The array is set up before the empty-item exit, so even a blank PlusItem leaves
        ' UniqueVect allocated with at least one slot.
        If Not IsArrayOK(UniqueVect) Then : ReDim UniqueVect(0) : End If
        Uy = UBound(UniqueVect)
        ' An upper bound of -1 means zero elements, so one blank slot is added for the last-slot
        ' test to read.
        If Uy = -1 Then
            ReDim UniqueVect(0) : UniqueVect(0) = "" : Uy = 0
        End If

        PlusItem = Trim(PlusItem)
        If PlusItem = "" Then Exit Sub
        Lr = LBound(UniqueVect) : Ur = UBound(UniqueVect)
        For Uy = Lr To Ur
            If UCase(Trim(UniqueVect(Uy))) = UCase(PlusItem) Then Exit Sub
        Next
        Uy = UBound(UniqueVect) : If Not Trim(UniqueVect(Uy)) = "" Then Uy = Uy + 1
        ReDim Preserve UniqueVect(Uy)
        UniqueVect(Uy) = PlusItem
    End Sub

    ''' <summary>
    ''' Reverses in place by pairing index i with Ub - i, which assumes a lower bound of 0.
    ''' </summary>
    Public Sub ReverseVector(Vector() As String)
        If Not IsArrayOK(Vector) Then Exit Sub
        Dim i As Integer, Ub As Integer, Nx As Integer
        ' With Ub = 4, Nx = 2 and the pairs are (0,4), (1,3) and (2,2); the middle element is
        ' paired with itself. With Ub = 3, the pairs are (0,3) and (1,2).
        Ub = UBound(Vector) : Nx = Ub \ 2
        For i = 0 To Nx
            Swap(Vector(i), Vector(Ub - i))
        Next
    End Sub

    ''' <summary>
    ''' Integer twin of the String overload, with the same pairing.
    ''' </summary>
    Public Sub ReverseVector(Vector() As Integer)
        If Not IsArrayOK(Vector) Then Exit Sub
        Dim i As Integer, Ub As Integer, Nx As Integer
        Ub = UBound(Vector) : Nx = Ub \ 2
        For i = 0 To Nx
            Swap(Vector(i), Vector(Ub - i))
        Next
    End Sub

    ''' <summary>
    ''' Joins the parts into one statement with a leading space. For example, GetSql("", "T", "")
    ''' returns " SELECT * FROM T". An empty ActFrom yields "", and an empty ActWhere leaves out the
    ''' WHERE clause.
    ''' </summary>
    Public Function GetSql(ActSelect As String, ActFrom As String, ActWhere As String) As String

        If ActFrom = "" Then : Return "" : End If

        If ActSelect = "" Then ActSelect = "*"

        Dim sSql As String
        sSql = ""
        sSql = sSql & " SELECT " & ActSelect
        sSql = sSql & " FROM " & ActFrom
        If Not ActWhere = "" Then : sSql = sSql & " WHERE " & ActWhere : End If
        Return sSql
    End Function

    ''' <summary>
    ''' Shortens a path by keeping the drive prefix, the file name and as many trailing folders as
    ''' fit, with "...\" marking the cut. Paths with no drive letter or leading "\\" come back
    ''' unchanged.
    ''' </summary>
    Public Function LimitFileName(FullName As String, MaxLen As Integer) As String
        LimitFileName = FullName
        ' Limits under 8, and names already short enough, return FullName untouched through the
        ' function-name return value.
        If MaxLen < 8 Then Exit Function
        If Len(FullName) <= MaxLen Then Exit Function

        Dim FilePath As String, BaseNameExt As String, DriveLett As String

        FilePath = BasePath(FullName)
        BaseNameExt = BaseName(FullName) & BaseExt(FullName)

        Dim Ux As Integer
        ' A colon in position 2 means a drive like "C:", so the prefix is 3 characters ("C:\").
        ' Otherwise a leading "\\" gives a 2-character prefix.
        Ux = InStr(FullName, ":") : If Ux = 2 Then
            Ux = 3
        Else
            Ux = InStr(FullName, "\\")
            If Ux = 1 Then Ux = 2
        End If
        If Ux = 0 Then Exit Function

        DriveLett = Left(FullName, Ux)
        FullName = Mid(FullName, Ux + 1)

        Dim Words() As String, Ix As Integer
        ReDim Words(-1)
        LineDemount(FullName, Words, "\", "")

        ' An upper bound of 1 leaves nothing to shorten. Otherwise the last word is dropped,
        ' because BaseNameExt already supplies the file name.
        Ux = UBound(Words) : If Ux = 1 Then Exit Function
        Ux = Ux - 1
        ReDim Preserve Words(Ux)

        ' The budget now covers only the part after the drive prefix.
        MaxLen = MaxLen - Len(DriveLett)

        FullName = BaseNameExt

        ' Builds from the innermost folder outward and stops at index 1, so Words(0) is never
        ' prepended. For "C:\aa\bbbb\cc\file.txt" with MaxLen 12, the budget is 9 and
        ' "cc\file.txt" (11) is too long, so the result is "C:\...\file.txt".
        For Ix = Ux To 1 Step -1
            Dim TheName As String
            TheName = Words(Ix) & "\" & FullName
            If Not Len(TheName) > MaxLen Then
                FullName = TheName
            Else
                FullName = "...\" & FullName
                Exit For
            End If
        Next

        Return DriveLett & FullName

    End Function

    ''' <summary>
    ''' Tries names made of ThePath, six digits, "~~" and TheExt until FilePresent reports the name
    ''' unused; there is no limit on attempts. ThePath is joined as given, so any separator must
    ''' already be on it.
    ''' </summary>
    Public Function GetRandomName(ThePath As String, TheExt As String) As String
        Dim retName As String
        Do
            retName = ThePath & RandomNumber(100000, 999999).ToString & "~~" & TheExt
            If Not FilePresent(retName) Then Exit Do

        Loop
        Return retName
    End Function

    ''' <summary>
    ''' Returns a value from min up to max - 1; max is excluded. For example, RandomNumber(0, 26)
    ''' yields 0..25, and RandomNumber(100000, 999999) always gives six digits. Four random bytes
    ''' form a UInt32, which is reduced modulo the range.
    ''' </summary>
    Private Function RandomNumber(min As Integer, max As Integer) As Integer
        If max <= min Then Return min
        Dim bytes(3) As Byte
        SecureRng.GetBytes(bytes)
        Dim value As UInteger = BitConverter.ToUInt32(bytes, 0)
        Return min + CInt(value Mod CUInt(max - min))
    End Function
    ''' <summary>
    ''' Each character is 65 plus 0..25, an uppercase letter A–Z, lowercased afterwards when
    ''' lowerCase is True.
    ''' </summary>
    Private Function RandomString(size As Integer, lowerCase As Boolean) As String
        Dim builder As New StringBuilder()
        Dim ch As Char
        For i As Integer = 0 To size - 1
            ch = Convert.ToChar(65 + RandomNumber(0, 26))
            builder.Append(ch)
        Next

        If lowerCase Then
            Return builder.ToString().ToLower()
        End If
        Return builder.ToString()
    End Function

    ''' <summary>
    ''' Always 10 characters: 4 lowercase letters, a number from 1000 to 9998, then 2 uppercase
    ''' letters.
    ''' </summary>
    Public Function GetPassword() As String
        Dim builder As New StringBuilder()
        builder.Append(RandomString(4, True))
        builder.Append(RandomNumber(1000, 9999))
        builder.Append(RandomString(2, False))
        Return builder.ToString()
    End Function

    ''' <summary>
    ''' Dispatches on an exact, case-sensitive AgrFun. MAX and MIN receive the String array through
    ''' the Object() overloads. blnSuccess turns True once the array passes IsArrayOK, even if no
    ''' entry is numeric.
    ''' </summary>
    Public Function GetAgrValue(StartAt As Integer, AgrFun As String, blnLastVal As Boolean, vntMVal() As String, ByRef blnSuccess As Boolean) As String
        Dim a As Integer, result As String = ""
        blnSuccess = False
        If Not IsArrayOK(vntMVal) Then
            Return ""
        End If
        Select Case AgrFun
            Case "AVG"
                result = GetVectAvg(StartAt, vntMVal).ToString
            Case "MAX"
                result = GetVectMax(StartAt, vntMVal).ToString
            Case "MIN"
                result = GetVectMin(StartAt, vntMVal).ToString
            Case "SUM"
                result = GetVectSum(StartAt, vntMVal).ToString
            Case Else
                ' For an unknown function, the last-value path passes UBound as the start, so
                ' StartAt is ignored and the scan runs back from the end.
                If blnLastVal Then
                    a = UBound(vntMVal)
                    result = GetVectLast(a, vntMVal)
                Else
                    result = GetVectAvg(StartAt, vntMVal).ToString
                End If
        End Select

        blnSuccess = True
        ' Appending "" turns a Nothing result, as GetVectLast returns when all entries are blank,
        ' into "" before trimming.
        Return (result + "").Trim()
    End Function

    ''' <summary>
    ''' The first accepted value seeds MaxVal. With no accepted values, or an array failing
    ''' IsArrayOK, the result is the Double default 0; in the failing case Count is left as the
    ''' caller passed it.
    ''' </summary>
    Public Function GetVectMax(StartAt As Integer, vntVal() As Object, Optional ByRef Count As Integer = 0) As Double
        If Not IsArrayOK(vntVal) Then Exit Function

        Dim ax As Integer, sVal As Double, MaxVal As Double
        Count = 0

        For ax = StartAt To UBound(vntVal)
            If IsAppDbl(vntVal(ax), sVal) Then
                If Count = 0 Then MaxVal = sVal
                If MaxVal < sVal Then MaxVal = sVal
                Count = Count + 1
            End If
        Next

        If Count > 0 Then : Return MaxVal
        Else : Exit Function
        End If
    End Function

    ''' <summary>
    ''' Unlike the Object overload, this returns 8.0E+29 when nothing is counted and 0 when the
    ''' array fails IsArrayOK.
    ''' </summary>
    Public Function GetVectMax(StartAt As Integer, dblVal() As Double, Optional ByRef Count As Integer = 0) As Double

        Dim ax As Integer, MaxVal As Double

        If Not IsArrayOK(dblVal) Then Return 0
        Count = 0
        For ax = StartAt To UBound(dblVal)
            If Not IsValMissing(dblVal(ax)) Then
                If Count = 0 Then MaxVal = dblVal(ax)
                If MaxVal < dblVal(ax) Then MaxVal = dblVal(ax)
                Count = Count + 1
            End If
        Next

        If Count > 0 Then : Return MaxVal
        Else : Return 8.0E+29
        End If
    End Function

    Public Function GetVectMaxInt(StartAt As Integer, vntVal() As Integer, Optional ByRef Count As Integer = 0) As Double

        Dim ax As Integer, sVal As Double, MaxVal As Double
        If Not IsArrayOK(vntVal) Then Return 0
        Count = 0
        For ax = StartAt To UBound(vntVal)
            ' An Integer element is never Nothing, so every element from StartAt is counted. Count
            ' stays 0 only when StartAt exceeds UBound, and the result is then 0.
            If Not IsNothing(vntVal(ax)) Then
                sVal = vntVal(ax)
                If Count = 0 Then MaxVal = sVal
                If MaxVal < sVal Then MaxVal = sVal
                Count = Count + 1
            End If
        Next

        If Count > 0 Then : Return MaxVal
        Else : Exit Function
        End If
    End Function

    ''' <summary>
    ''' Mirrors the Object GetVectMax with the comparison reversed, and returns 0 when nothing
    ''' parses.
    ''' </summary>
    Public Function GetVectMin(StartAt As Integer, vntVal() As Object, Optional ByRef Count As Integer = 0) As Double
        If Not IsArrayOK(vntVal) Then Exit Function

        Dim ax As Integer, sVal As Double, MinVal As Double
        Count = 0

        For ax = StartAt To UBound(vntVal)
            If IsAppDbl(vntVal(ax), sVal) Then
                If Count = 0 Then MinVal = sVal
                If MinVal > sVal Then MinVal = sVal
                Count = Count + 1
            End If
        Next

        If Count > 0 Then : Return MinVal
        Else : Exit Function
        End If
    End Function

    Public Function GetVectMin(StartAt As Integer, sngVal() As Single, Optional ByRef Count As Integer = 0) As Single
        ' IsArray rather than IsArrayOK guards this overload; the no-value result is the Single
        ' 8.0E+29F.
        If Not IsArray(sngVal) Then Exit Function
        Dim ax As Integer, MinVal As Single

        Count = 0
        For ax = StartAt To UBound(sngVal)
            If Not IsValMissing(sngVal(ax)) Then
                If Count = 0 Then MinVal = sngVal(ax)
                If MinVal > sngVal(ax) Then MinVal = sngVal(ax)
                Count = Count + 1
            End If
        Next

        If Count > 0 Then : Return MinVal
        Else : Return 8.0E+29F
        End If


    End Function

    Public Function GetVectMin(StartAt As Integer, dblVal() As Double, Optional ByRef Count As Integer = 0) As Double
        If Not IsArrayOK(dblVal) Then Exit Function
        Dim ax As Integer, MinVal As Double

        Count = 0
        For ax = StartAt To UBound(dblVal)
            If Not IsValMissing(dblVal(ax)) Then
                If Count = 0 Then MinVal = dblVal(ax)
                If MinVal > dblVal(ax) Then MinVal = dblVal(ax)
                Count = Count + 1
            End If
        Next

        If Count > 0 Then : Return MinVal
        Else : Return 8.0E+29
        End If

    End Function

    ''' <summary>
    ''' Averages only entries IsAppDbl accepts. For example, {"2","x","4"} gives Sum 6, Count 2 and
    ''' a result of 3; with none accepted the result is 0.
    ''' </summary>
    Public Function GetVectAvg(StartAt As Integer, vntVal() As String, Optional ByRef Count As Integer = 0) As Double
        If Not IsArrayOK(vntVal) Then Return 0
        Dim ax As Integer, Sum As Double, sngVal As Double
        Count = 0
        For ax = StartAt To UBound(vntVal)
            If IsAppDbl(vntVal(ax), sngVal) Then : Sum += sngVal : Count = Count + 1 : End If
        Next

        If Count > 0 Then : Return Sum / Count
        Else : Exit Function
        End If
    End Function

    ''' <summary>
    ''' With no non-missing values, the result is 8.0E+29, not 0.
    ''' </summary>
    Public Function GetVectAvg(StartAt As Integer, dblVal() As Double, Optional ByRef Count As Integer = 0) As Double
        Dim ax As Integer, Sum As Double
        If Not IsArrayOK(dblVal) Then Exit Function
        Count = 0
        For ax = StartAt To UBound(dblVal)
            If Not IsValMissing(dblVal(ax)) Then : Sum += dblVal(ax) : Count = Count + 1 : End If
        Next

        If Count > 0 Then : Return Sum / Count
        Else : Return 8.0E+29
        End If
    End Function

    ''' <summary>
    ''' Adds only parseable entries; with none accepted the result is 0.
    ''' </summary>
    Public Function GetVectSum(StartAt As Integer, vntVal() As String, Optional ByRef Count As Integer = 0) As Double

        If Not IsArrayOK(vntVal) Then Return 0
        Dim ax As Integer, Sum As Double, sngVal As Double
        Count = 0
        For ax = StartAt To UBound(vntVal)
            If IsAppDbl(vntVal(ax), sngVal) Then
                Sum += sngVal : Count = Count + 1
            End If
        Next

        If Count > 0 Then : Return Sum
        Else : Exit Function
        End If
    End Function

    ''' <summary>
    ''' Adds every element with Integer arithmetic, so a total outside the Integer range raises
    ''' OverflowException under VB's default checked arithmetic.
    ''' </summary>
    Public Function GetVectSum(StartAt As Integer, vntVal() As Integer, Optional ByRef Count As Integer = 0) As Integer
        If Not IsArrayOK(vntVal) Then Return 0
        Dim ax As Integer, Sum As Integer
        Count = 0
        For ax = StartAt To UBound(vntVal)
            Sum = Sum + vntVal(ax) : Count = Count + 1
        Next

        If Count > 0 Then : Return Sum
        Else : Exit Function
        End If
    End Function

    ''' <summary>
    ''' Adds every element from StartAt with no IsValMissing filter, unlike the Double Avg, Min and
    ''' Max.
    ''' </summary>
    Public Function GetVectSum(StartAt As Integer, vntVal() As Double, Optional ByRef Count As Integer = 0) As Double
        If Not IsArrayOK(vntVal) Then Return 0
        Dim ax As Integer, Sum As Double

        Count = 0
        For ax = StartAt To UBound(vntVal)
            Sum += vntVal(ax) : Count = Count + 1
        Next

        If Count > 0 Then : Return Sum
        Else : Exit Function
        End If
    End Function

    ''' <summary>
    ''' Scans backward from StartAt to the lower bound for the first non-blank entry and sets Posit
    ''' to its index. Posit ends below LBound, and the result is Nothing, when every entry is blank.
    ''' </summary>
    Public Function GetVectLast(StartAt As Integer, vntVal() As String, Optional ByRef Posit As Integer = -1) As String
        Dim ix As Integer, Val As Double, v As String = ""

        Posit = StartAt - 1

        If Not IsArrayOK(vntVal) Then Exit Function

        Posit = LBound(vntVal) - 1

        For ix = StartAt To LBound(vntVal) Step -1
            If Not (vntVal(ix) + "").Trim() = "" Then
                v = (vntVal(ix) + "").Trim()
                Posit = ix
                Exit For
            End If
        Next

        If Posit < LBound(vntVal) Then Exit Function

        ' Text that IsAppDbl parses is returned through Double.ToString, so its formatting follows
        ' that conversion rather than the original text.
        If (IsAppDbl(v, Val)) Then
            Return Val.ToString
        Else
            Return v
        End If

    End Function

    ''' <summary>
    ''' Sample standard deviation with an n-1 divisor over entries IsAppDbl accepts. Count is ByVal
    ''' here, so the count GetVectAvg fills stays local. For 2, 4 and 6 the mean is 4, the squared
    ''' deviations sum to 8, 8/2 = 4, and the result is 2.
    ''' </summary>
    Public Function GetVectSD(StartAt As Integer, vntVal() As String, Optional Count As Integer = 0) As Double

        Dim ax As Integer, Valor As Double, Sum As Double, Prom As Double
        If Not IsArrayOK(vntVal) Then Return 0
        Prom = GetVectAvg(StartAt, vntVal, Count)
        ' Fewer than two usable values give 0 and avoid dividing by zero.
        If Count <= 1 Then Return 0
        For ax = StartAt To UBound(vntVal)
            If IsAppDbl(vntVal(ax), Valor) Then
                Sum += ((Valor - Prom) ^ 2)
            End If
        Next
        GetVectSD = Math.Sqrt(Sum / (Count - 1))
    End Function

    ''' <summary>
    ''' The Count check runs before the mean is used, so the 8.0E+29 no-value average never enters
    ''' the sum.
    ''' </summary>
    Public Function GetVectSD(StartAt As Integer, dblVal() As Double, Optional Count As Integer = 0) As Double

        Dim ax As Integer, Sum As Double, Prom As Double
        If Not IsArrayOK(dblVal) Then Return 0
        Prom = GetVectAvg(StartAt, dblVal, Count)
        If Count <= 1 Then Return 0
        For ax = StartAt To UBound(dblVal)
            If Not IsValMissing(dblVal(ax)) Then
                Sum += ((dblVal(ax) - Prom) ^ 2)
            End If
        Next
        GetVectSD = Math.Sqrt(Sum / (Count - 1))
    End Function

    ''' <summary>
    ''' Resizes both dimensions of a 2-D array while keeping the overlapping cells, which ReDim
    ''' Preserve cannot do for the first dimension. Cells outside the old bounds get default values.
    ''' </summary>
    Public Sub RedimPreservePrepC(ByRef PrepC(,) As TypePrep, ByVal iBound As Integer, ByVal jBound As Integer)
        ' Errors are suppressed only while the old bounds are read. A Nothing array becomes (0,0),
        ' and its old bounds stay 0.
        On Error Resume Next
        Dim iOldL As Integer, iOldU As Integer, jOldL As Integer, jOldU As Integer
        If PrepC Is Nothing Then
            ReDim PrepC(0, 0)
        Else
            iOldL = LBound(PrepC, 1)
            iOldU = UBound(PrepC, 1)
            jOldL = LBound(PrepC, 2)
            jOldU = UBound(PrepC, 2)
        End If
        Err.Number = 0 : On Error GoTo 0
        ' New bounds below the old lower bounds leave the array unresized.
        If (iBound < iOldL) Then Exit Sub
        If (jBound < jOldL) Then Exit Sub
        ' TempArr takes a copy because the ReDim below clears PrepC. For example, growing
        ' (0..2,0..1) to (4,1) copies 6 cells back, and rows 3–4 stay at their defaults.
        Dim i As Integer, j As Integer, TempArr(iOldU, jOldU) As TypePrep
        For i = iOldL To iOldU
            For j = jOldL To jOldU
                TempArr(i, j) = PrepC(i, j)
            Next j
        Next i
        ReDim PrepC(iBound, jBound)
        ' Clipping to the new bounds makes shrinking copy back only the cells that still fit.
        If (iOldU > iBound) Then iOldU = iBound
        If (jOldU > jBound) Then jOldU = jBound
        For i = iOldL To iOldU
            For j = jOldL To jOldU
                PrepC(i, j) = TempArr(i, j)
            Next j
        Next i
        Erase TempArr
    End Sub

    ''' <summary>
    ''' Same copy-and-clip resize as RedimPreservePrepC, for Date cells.
    ''' </summary>
    Public Sub RedimPreserve2(ByRef Arr2D(,) As Date, ByVal iBound As Integer, ByVal jBound As Integer)
        On Error Resume Next
        Dim iOldL As Integer, iOldU As Integer, jOldL As Integer, jOldU As Integer
        If Arr2D Is Nothing Then
            ReDim Arr2D(0, 0)
        Else
            iOldL = LBound(Arr2D, 1)
            iOldU = UBound(Arr2D, 1)
            jOldL = LBound(Arr2D, 2)
            jOldU = UBound(Arr2D, 2)
        End If
        Err.Number = 0 : On Error GoTo 0
        If (iBound < iOldL) Then Exit Sub
        If (jBound < jOldL) Then Exit Sub
        Dim i As Integer, j As Integer, TempArr(iOldU, jOldU) As Date
        For i = iOldL To iOldU
            For j = jOldL To jOldU
                TempArr(i, j) = Arr2D(i, j)
            Next j
        Next i
        ReDim Arr2D(iBound, jBound)
        If (iOldU > iBound) Then iOldU = iBound
        If (jOldU > jBound) Then jOldU = jBound
        For i = iOldL To iOldU
            For j = jOldL To jOldU
                Arr2D(i, j) = TempArr(i, j)
            Next j
        Next i
        Erase TempArr
    End Sub

    ''' <summary>
    ''' Same copy-and-clip resize for Double cells.
    ''' </summary>
    Public Sub RedimPreserveDbl2(ByRef Arr2D(,) As Double, ByVal iBound As Integer, ByVal jBound As Integer)
        On Error Resume Next
        Dim iOldL As Integer, iOldU As Integer, jOldL As Integer, jOldU As Integer
        If Arr2D Is Nothing Then
            ReDim Arr2D(0, 0)
        Else
            iOldL = LBound(Arr2D, 1)
            iOldU = UBound(Arr2D, 1)
            jOldL = LBound(Arr2D, 2)
            jOldU = UBound(Arr2D, 2)
        End If
        Err.Number = 0 : On Error GoTo 0
        If (iBound < iOldL) Then Exit Sub
        If (jBound < jOldL) Then Exit Sub
        Dim i As Integer, j As Integer, TempArr(iOldU, jOldU) As Double
        For i = iOldL To iOldU
            For j = jOldL To jOldU
                TempArr(i, j) = Arr2D(i, j)
            Next j
        Next i
        ReDim Arr2D(iBound, jBound)
        If (iOldU > iBound) Then iOldU = iBound
        If (jOldU > jBound) Then jOldU = jBound
        For i = iOldL To iOldU
            For j = jOldL To jOldU
                Arr2D(i, j) = TempArr(i, j)
            Next j
        Next i
        Erase TempArr
    End Sub

    ''' <summary>
    ''' Same copy-and-clip resize for Single cells.
    ''' </summary>
    Public Sub RedimPreserveSng2(ByRef Arr2D(,) As Single, ByVal iBound As Integer, ByVal jBound As Integer)
        On Error Resume Next
        Dim iOldL As Integer, iOldU As Integer, jOldL As Integer, jOldU As Integer
        If Arr2D Is Nothing Then
            ReDim Arr2D(0, 0)
        Else
            iOldL = LBound(Arr2D, 1)
            iOldU = UBound(Arr2D, 1)
            jOldL = LBound(Arr2D, 2)
            jOldU = UBound(Arr2D, 2)
        End If
        Err.Number = 0 : On Error GoTo 0
        If (iBound < iOldL) Then Exit Sub
        If (jBound < jOldL) Then Exit Sub
        Dim i As Integer, j As Integer, TempArr(iOldU, jOldU) As Single
        For i = iOldL To iOldU
            For j = jOldL To jOldU
                TempArr(i, j) = Arr2D(i, j)
            Next j
        Next i
        ReDim Arr2D(iBound, jBound)
        If (iOldU > iBound) Then iOldU = iBound
        If (jOldU > jBound) Then jOldU = jBound
        For i = iOldL To iOldU
            For j = jOldL To jOldU
                Arr2D(i, j) = TempArr(i, j)
            Next j
        Next i
        Erase TempArr
    End Sub
    ''' <summary>
    ''' Same resize for Object cells. References are copied back, so the objects themselves are
    ''' shared, not cloned.
    ''' </summary>
    Public Sub RedimPreserveObj2(ByRef Arr2D(,) As Object, ByVal iBound As Integer, ByVal jBound As Integer)
        On Error Resume Next
        Dim iOldL As Integer, iOldU As Integer, jOldL As Integer, jOldU As Integer
        If Arr2D Is Nothing Then
            ReDim Arr2D(0, 0)
        Else
            iOldL = LBound(Arr2D, 1)
            iOldU = UBound(Arr2D, 1)
            jOldL = LBound(Arr2D, 2)
            jOldU = UBound(Arr2D, 2)
        End If
        Err.Number = 0 : On Error GoTo 0
        If (iBound < iOldL) Then Exit Sub
        If (jBound < jOldL) Then Exit Sub
        Dim i As Integer, j As Integer, TempArr(iOldU, jOldU) As Object
        For i = iOldL To iOldU
            For j = jOldL To jOldU
                TempArr(i, j) = Arr2D(i, j)
            Next j
        Next i
        ReDim Arr2D(iBound, jBound)
        If (iOldU > iBound) Then iOldU = iBound
        If (jOldU > jBound) Then jOldU = jBound
        For i = iOldL To iOldU
            For j = jOldL To jOldU
                Arr2D(i, j) = TempArr(i, j)
            Next j
        Next i
        Erase TempArr
    End Sub

    ''' <summary>
    ''' Same resize for String cells, used by EnhanceArray to add a row. New cells are Nothing,
    ''' which EnhanceArray's Trim test treats as blank.
    ''' </summary>
    Public Sub RedimPreserveStr2(ByRef Arr2D(,) As String, ByVal iBound As Integer, ByVal jBound As Integer)
        On Error Resume Next
        Dim iOldL As Integer, iOldU As Integer, jOldL As Integer, jOldU As Integer
        If Arr2D Is Nothing Then
            ReDim Arr2D(0, 0)
        Else
            iOldL = LBound(Arr2D, 1)
            iOldU = UBound(Arr2D, 1)
            jOldL = LBound(Arr2D, 2)
            jOldU = UBound(Arr2D, 2)
        End If
        Err.Number = 0 : On Error GoTo 0
        If (iBound < iOldL) Then Exit Sub
        If (jBound < jOldL) Then Exit Sub
        Dim i As Integer, j As Integer, TempArr(iOldU, jOldU) As String
        For i = iOldL To iOldU
            For j = jOldL To jOldU
                TempArr(i, j) = Arr2D(i, j)
            Next j
        Next i
        ReDim Arr2D(iBound, jBound)
        If (iOldU > iBound) Then iOldU = iBound
        If (jOldU > jBound) Then jOldU = jBound
        For i = iOldL To iOldU
            For j = jOldL To jOldU
                Arr2D(i, j) = TempArr(i, j)
            Next j
        Next i
        Erase TempArr

    End Sub

End Module
End Namespace
