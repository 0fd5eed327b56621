' Helpers for parsing dates from text, counting, stripping, replacing and joining strings, copying
' arrays, taking minima, maxima and averages, reading numbers from culture-dependent text, and
' dropping COM or DataSet references. The methods share no state. Some call each other: IsItDate
' prepares its text with ReplaceCode, IsAppInt, IsAppShort and IsAppSng all parse through IsAppDbl
' and then ValueIsDouble, and GetRstColumn hands its work to GetColValues. The Dbl variants of the
' min, max and average functions treat Double.MinValue as a missing value rather than as a number.
Imports System.Drawing.Imaging
Imports System.Windows.Forms
Imports System.Drawing
Imports Microsoft.Office.Interop
Imports System.Globalization

Namespace Torlafen.Net
Partial Module M82_Libra

    ''' <summary>
    ''' Reads a day.month.year stamp with an optional time after it. Both "-" and "." are accepted
    ''' as separators. Any parse or range failure inside the Try returns Date.MinValue with Success
    ''' False. For example, "24-09-2024 12-03-15" becomes "24.09.2024 12.03.15", which gives the
    ''' date parts 24, 09 and 2024 and the time "12:03:15".
    ''' </summary>
    Public Function GetWinDateTime(ByVal DD_MM_YYYY_hh_mm_ss As String,
Optional ByRef Success As Boolean = True) As Date
        Dim strDD_MM_YYYY_hh_mm_ss As String = DD_MM_YYYY_hh_mm_ss
        Dim strDatum() As String
        Dim intDay, intMonth, intYear As Integer
        Dim strTime As String
        Dim intHour, intMinute, intSecond As Integer

        ' The result starts as MinValue and Success as False, so every early failure reports the
        ' same way.
        GetWinDateTime = Date.MinValue
        Success = False
        ' napriklad FK100_2107_20240924_120315.DIF
        strDD_MM_YYYY_hh_mm_ss = strDD_MM_YYYY_hh_mm_ss.Replace("-"c, "."c)
        ' Only the first 10 characters hold the date. If they split into fewer than three parts,
        ' the index reads below throw and land in the Catch.
        strDatum = Left$(strDD_MM_YYYY_hh_mm_ss, 10).Split(".")
        Try
            intDay = Val(strDatum(0))
            intMonth = Val(strDatum(1))
            intYear = Val(strDatum(2))
            ' A first part above 31 together with a third part below 32 is read as year first. For
            ' "2024.09.24", 2024 > 31 and 24 < 32, so year and day go through Swap.
            If Val(strDatum(0)) > 31 AndAlso Val(strDatum(2)) < 32 Then
                Swap(intYear, intDay)
            End If
            ' The Date constructor throws on an impossible day or month, so such input ends in the
            ' Catch rather than rolling over.
            GetWinDateTime = New Date(intYear, intMonth, intDay)
            If strDD_MM_YYYY_hh_mm_ss.Length > 11 Then
                ' The time starts after the character that separates it from the date, which is
                ' character 12 when counted from 1.
                strTime = strDD_MM_YYYY_hh_mm_ss.Substring(11)
                strTime = strTime.Replace(".", ":")
                strDatum = Left$(strTime, 10).Split(":")
                ' The time parts are padded to three entries, so "12:03" leaves the seconds entry
                ' empty instead of failing on the index.
                ReDim Preserve strDatum(2)
                intHour = Val(strDatum(0))
                intMinute = Val(strDatum(1))
                intSecond = Val(strDatum(2))
                ' The time is added in three separate steps, so an hour, minute or second value
                ' that is out of range carries into the next unit instead of throwing.
                GetWinDateTime = DateAdd(DateInterval.Hour, intHour, GetWinDateTime)
                GetWinDateTime = DateAdd(DateInterval.Minute, intMinute, GetWinDateTime)
                GetWinDateTime = DateAdd(DateInterval.Second, intSecond, GetWinDateTime)
            End If
            Success = True
        Catch
            GetWinDateTime = Date.MinValue
        End Try
    End Function

    ''' <summary>
    ''' Reads fixed positions of a YYYYMMDD string. Characters 1 to 4 give the year, 5 to 6 the
    ''' month and 7 to 8 the day.
    ''' </summary>
    Public Function ConvertMilitDate(ByVal YYYYMMDD As String,
      ByRef Success As Boolean) As Date

        Dim intDay, intMonth, intYear As Integer
        Dim DenCas As Date

        Success = False
        intDay = Val(Mid$(YYYYMMDD, 7, 2))
        intMonth = Val(Mid$(YYYYMMDD, 5, 2))
        intYear = Val(Mid$(YYYYMMDD, 1, 4))
        ' DateSerial rolls out-of-range parts forward. "20240230" becomes 1 March 2024, and that
        ' rolled date is still returned.
        DenCas = DateSerial(intYear, intMonth, intDay)
        ConvertMilitDate = DenCas
        ' Comparing each part with the built date detects the rollover. Only an exact match
        ' reaches the Else branch and sets Success. On a mismatch Success stays False.
        If intDay <> DenCas.Day Or
           intMonth <> Month(DenCas) Or
           intYear <> Year(DenCas) Then
        Else
            Success = True
        End If
    End Function

    Public Function IsItDate(ByVal strVal As String, ByRef Datum As Date) As Boolean
        If strVal = "" Then Return False
        ' Any conversion error jumps to L0. Datum then keeps whatever value it had before the
        ' call.
        On Error GoTo L0
        ' A "T" date-time separator becomes a space and a "+" offset sign gets a space before it,
        ' so CDate can read ISO-like stamps.
        strVal = ReplaceCode(strVal, "T", " ")
        strVal = ReplaceCode(strVal, "+", " +")
        Datum = CDate(strVal)
L0:
        ' The result is True only if no step raised an error. Err.Clear stops the error state from
        ' reaching the caller.
        IsItDate = (Err.Number = 0)
        Err.Clear()
    End Function

    ''' <summary>
    ''' Creates every missing folder on a backslash path, parent first.
    ''' </summary>
    Public Sub PathCreate(ByVal ThePath As String)

        Dim i As Integer
        Dim DirName As String
        Dim strPath() As String

        If Trim(ThePath) = "" Then Exit Sub
        ' After LineDemount, strPath(1) is used as the drive segment and entries from index 2
        ' onward as the folders.
        LineDemount(ThePath, strPath, "\", "")
        If strPath(1) <> "" Then ChDrive(Left$(strPath(1), 1))
        DirName = strPath(1) & "\"
        ' DirName grows one level at a time. "C:\a\b" checks "C:\a\" and then "C:\a\b\", creating
        ' each level that is absent. Empty segments from doubled or trailing backslashes are
        ' skipped.
        For i = 2 To UBound(strPath)
            If strPath(i) <> "" Then
                DirName = DirName & strPath(i) & "\"
                If Not PathPresent(DirName) Then MkDir(DirName)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the first row from StartAt onward whose cell in column jCol matches TheItem.
    ''' </summary>
    Public Function GetMatr2Like(
    ByVal StartAt As Integer,
    ByVal TheItem As String,
    ByVal TheArray(,) As String,
    ByVal jCol As Integer) As Integer
        ' rozsíření na zkracenou polozku i pole - první pozice
        ' kde se nalezena aspon zacátek textu

        Dim i As Integer
        ' StartAt - 1 means nothing was found. It is also the result when an error occurs, for
        ' example when jCol is out of range.
        GetMatr2Like = StartAt - 1
        On Error GoTo L0
        For i = StartAt To UBound(TheArray)
            ' TheItem acts as a Like pattern, so wildcards such as "*" apply: "ABC*" matches "
            ' abcdef ". Trimming and UCase make the match ignore case and outer spaces.
            If Trim(UCase(TheArray(i, jCol))) Like Trim(UCase(TheItem)) Then
                GetMatr2Like = i
                Exit For
            End If
        Next
        On Error GoTo 0
        Exit Function
L0:
        GetMatr2Like = StartAt - 1

    End Function

    ''' <summary>
    ''' Compares one character at a time, so a TheChar longer than one character never matches and
    ''' the result is 0. Repet receives the same count.
    ''' </summary>
    Public Function GetCharCount(ByVal TheText As String,
ByVal TheChar As String,
    Optional ByRef Repet As Integer = 0) As Integer

        Dim i As Integer

        GetCharCount = 0
        For i = 1 To Len(TheText)
            If Mid$(TheText, i, 1) = TheChar Then
                GetCharCount = GetCharCount + 1
            End If
        Next
        Repet = GetCharCount
    End Function

    ''' <summary>
    ''' Counts matches that do not overlap. After a match the position jumps past it, so "aaaa"
    ''' searched for "aa" counts 2. Empty text or an empty search string returns 0.
    ''' </summary>
    Public Function OccurCount(ByVal strText As String,
      ByVal strChr As String) As Integer
        ' vysledek: pocet vyskytu dane polozky v textu

        Dim intPos As Integer

        If strText = "" Then OccurCount = 0 : Exit Function
        If strChr = "" Then OccurCount = 0 : Exit Function
        Dim charLen As Integer = Len(strChr)

        OccurCount = 0
        intPos = 1
        Do
            If Mid$(strText, intPos, charLen) = strChr Then
                intPos = intPos + charLen
                OccurCount = OccurCount + 1
            Else
                intPos = intPos + 1
            End If
            If intPos > Len(strText) Then Exit Do
        Loop
    End Function

    ''' <summary>
    ''' Returns the 1-based position of the first match, or 0 if there is none.
    ''' </summary>
    Public Function GetCharFirst(ByVal TheText As String,
ByVal TheChar As String) As Integer

        Dim i As Integer

        GetCharFirst = 0
        For i = 1 To Len(TheText)
            If Mid$(TheText, i, 1) = TheChar Then
                GetCharFirst = i
                Exit For
            End If
        Next
    End Function

    ''' <summary>
    ''' Scans the whole text and keeps overwriting the position, so the last match wins. Returns 0
    ''' if there is none.
    ''' </summary>
    Public Function GetCharLast(ByVal TheText As String,
ByVal TheChar As String) As Integer

        Dim i As Integer

        GetCharLast = 0
        For i = 1 To Len(TheText)
            If Mid$(TheText, i, 1) = TheChar Then
                GetCharLast = i
            End If
        Next
    End Function

    ''' <summary>
    ''' Copies the elements into a newly allocated array, so later writes to the target cells do not
    ''' reach the source.
    ''' </summary>
    Public Sub CopyMatr(ByVal SrcArr(,) As String,
 ByRef TrgArr(,) As String)
        Dim i, j As Integer

        ' When IsArrayOK rejects the source, the target just receives the same reference and
        ' nothing is copied.
        If Not IsArrayOK(SrcArr) Then
            TrgArr = SrcArr : Exit Sub
        End If
        ReDim TrgArr(UBound(SrcArr, 1), UBound(SrcArr, 2))
        For i = LBound(SrcArr, 1) To UBound(SrcArr, 1)
            For j = LBound(SrcArr, 2) To UBound(SrcArr, 2)
                TrgArr(i, j) = SrcArr(i, j)
            Next j
        Next i

    End Sub

    ''' <summary>
    ''' Has no check on the source, so a Nothing source throws at UBound. Object elements are copied
    ''' as references.
    ''' </summary>
    Public Sub CopyMatr(ByVal SrcArr(,) As Object,
 ByRef TrgArr(,) As Object)
        Dim i, j As Integer

        ReDim TrgArr(UBound(SrcArr, 1), UBound(SrcArr, 2))
        For i = 0 To UBound(SrcArr, 1)
            For j = 0 To UBound(SrcArr, 2)
                TrgArr(i, j) = SrcArr(i, j)
            Next j
        Next i
    End Sub

    Public Sub CopyMatr(ByVal SrcArr(,) As Double,
 ByRef TrgArr(,) As Double)
        Dim i, j As Integer

        ReDim TrgArr(UBound(SrcArr, 1), UBound(SrcArr, 2))
        For i = 0 To UBound(SrcArr, 1)
            For j = 0 To UBound(SrcArr, 2)
                TrgArr(i, j) = SrcArr(i, j)
            Next j
        Next i
    End Sub

    ''' <summary>
    ''' Copies the rows from InitRow to LastRow into a target re-based at row 0. For a source with
    ''' UBound 9, InitRow 3 and LastRow 20, LastRow is clamped to 9, and source rows 3 to 9 become
    ''' target rows 0 to 6.
    ''' </summary>
    Public Sub CopyMatr(ByVal SrcArr(,) As Object,
 ByRef TrgArr(,) As Object, ByVal InitRow As Integer,
   ByVal LastRow As Integer)
        Dim rowCount As Integer = UBound(SrcArr, 1)
        Dim colCount As Integer = UBound(SrcArr, 2)
        Dim rows, cols As Integer
        Dim i, j As Integer

        ' Only LastRow is clamped to the source size, so InitRow must not be larger than the
        ' source's last row index.
        If InitRow < 0 Then InitRow = 0
        If LastRow < InitRow Then
            LastRow = InitRow
        ElseIf LastRow > rowCount Then
            LastRow = rowCount
        End If
        rows = LastRow - InitRow
        cols = colCount
        ReDim TrgArr(rows, cols)
        For i = 0 To rows
            For j = 0 To colCount
                TrgArr(i, j) = SrcArr(InitRow + i, j)
            Next j
        Next i
    End Sub

    Public Sub CopyVect(ByVal SrcVect() As String,
ByRef TrgVect() As String)

        ' The target gets the same upper bound, and Array.Copy fills every element. An empty
        ' source yields an empty target.
        ReDim TrgVect(UBound(SrcVect))
        Array.Copy(SrcVect, TrgVect, SrcVect.Length)
    End Sub

    Public Sub CopyVect(ByVal SrcVect() As Integer,
ByRef TrgVect() As Integer)

        ReDim TrgVect(UBound(SrcVect))
        Array.Copy(SrcVect, TrgVect, SrcVect.Length)
    End Sub

    Public Sub CopyVect(ByVal SrcVect() As Double,
ByRef TrgVect() As Double)

        ReDim TrgVect(UBound(SrcVect))
        Array.Copy(SrcVect, TrgVect, SrcVect.Length)
    End Sub

    ''' <summary>
    ''' Copies only indices 1 to Numb and leaves index 0 alone. The target must already hold at
    ''' least Numb + 1 elements.
    ''' </summary>
    Public Sub VectCopyStr(ByVal OrigVect() As String,
ByRef CopyVect() As String, ByVal Numb As Integer)
        Dim k As Integer
        For k = 1 To Numb
            CopyVect(k) = OrigVect(k)
        Next k
    End Sub

    Public Sub VectCopyDbl(ByVal OrigVect() As Double,
ByRef CopyVect() As Double, ByVal Numb As Integer)
        Dim k As Integer

        ' A target is allocated only when IsArrayOK rejects it. An existing target that is too
        ' short is not resized.
        If Not IsArrayOK(CopyVect) Then ReDim CopyVect(Numb)
        For k = 1 To Numb
            CopyVect(k) = OrigVect(k)
        Next k
    End Sub

    ''' <summary>
    ''' Deletes "." and "," from the text except at intDelimPos. Other characters that are not
    ''' digits, such as "-", are kept.
    ''' </summary>
    Public Function RemoveNonDigits(ByVal strText As String,
ByVal intDelimPos As Integer) As String
        Dim intPos As Integer
        Dim strChar As String

        RemoveNonDigits = strText
        If strText = "" Then Exit Function
        intPos = 1
        Do
            strChar = Mid$(strText, intPos, 1)
            ' intDelimPos is compared against positions in the text as it shrinks. In "1.234,56"
            ' with intDelimPos 6, deleting "." moves the "," to position 5, so the "," is deleted
            ' as well and the result is "123456".
            If Not IsNumeric(strChar) And intPos <> intDelimPos Then
                If strChar = "." Or strChar = "," Then
                    strText = Left$(strText, intPos - 1) & Mid$(strText, intPos + 1)
                    ' The position stays the same because the next character has just moved into
                    ' it.
                    intPos = intPos + 0
                Else
                    intPos = intPos + 1
                End If
            Else
                intPos = intPos + 1
            End If
            If intPos > Len(strText) Then Exit Do
        Loop

        RemoveNonDigits = strText
    End Function

    ''' <summary>
    ''' Formats 10 / 3 in the current culture, so the second character of "3.333…" or "3,333…" is
    ''' that culture's decimal separator.
    ''' </summary>
    Public Function GetDelim() As String
        Dim strVal As String = (10 / 3).ToString
        Return strVal.Substring(1, 1)
    End Function

    Public Sub CloseObject(ByRef Obj As Excel.Application)

        If Obj Is Nothing Then Exit Sub
        ' The release failing is ignored. The Finally block still clears the caller's reference
        ' and forces a collection and the pending finalizers.
        Try                             ' usuneme z pameti Excel Instance
            Runtime.InteropServices.Marshal.ReleaseComObject(Obj)
        Catch
        Finally
            Obj = Nothing
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End Try
    End Sub

    Public Sub CloseObject(ByRef Obj As Object)
        If Obj Is Nothing Then Exit Sub
        M50_Excel.ReleaseObject(Obj)
    End Sub
    ''' <summary>
    ''' Only clears the caller's reference to the DataSet.
    ''' </summary>
    Public Sub CloseObject(ByRef DS As DataSet)
        If DS Is Nothing Then Exit Sub
        DS = Nothing
    End Sub

    Public Function GetRstColumn(ByVal Dst As DataSet, ByVal strCol As String) As String()

        ' překopírovaná např.z FilterDBJoin. Použiji nadřízenou rutinu
        ' Prebytečné argumenty zruším a ponechám jen to co při omezeném výpočtu GetColValues s nimi souvisí

        Return GetColValues(Dst, strCol)
    End Function

#Region "miniFunkce Math"
    Public Function GetMax(ByVal ParamArray Value() As Integer) As Integer
        Dim i As Integer
        ' With ParamArray, an empty call or an empty array returns 0 instead of throwing.
        If Value.Length <= 0 Then Return 0
        GetMax = Value(0)
        For i = 1 To Value.GetUpperBound(0)
            If GetMax < Value(i) Then GetMax = Value(i)
        Next
    End Function

    Public Function GetMax(ByVal ParamArray Value() As Single) As Single
        Dim i As Integer
        If Value.Length <= 0 Then Return 0
        GetMax = Value(0)
        For i = 1 To Value.GetUpperBound(0)
            If GetMax < Value(i) Then GetMax = Value(i)
        Next
    End Function

    Public Function GetMax(ByVal ParamArray Value() As Double) As Double
        Dim i As Integer
        If Value.Length <= 0 Then Return 0
        GetMax = Value(0)
        For i = 1 To Value.GetUpperBound(0)
            If GetMax < Value(i) Then GetMax = Value(i)
        Next
    End Function

    Public Function GetMaxInt(ByVal ParamArray Value() As Integer) As Integer
        Dim i As Integer
        If Value.Length <= 0 Then Return 0
        GetMaxInt = Value(0)
        For i = 1 To Value.GetUpperBound(0)
            If GetMaxInt < Value(i) Then GetMaxInt = Value(i)
        Next
    End Function

    ''' <summary>
    ''' Double.MinValue marks a missing value. Value(0) is taken as the start even when it is
    ''' MinValue, and any real value later replaces it. If every value is MinValue, the result is
    ''' MinValue.
    ''' </summary>
    Public Function GetMaxDbl(ByVal ParamArray Value() As Double) As Double
        Dim i As Integer
        If Value.Length <= 0 Then Return 0
        GetMaxDbl = Value(0)
        For i = 1 To Value.GetUpperBound(0)
            If Not Value(i).Equals(Double.MinValue) Then
                If GetMaxDbl < Value(i) Then GetMaxDbl = Value(i)
            End If
        Next
    End Function

    Public Function GetMin(ByVal ParamArray Value() As Integer) As Integer
        Dim i As Integer
        If Value.Length <= 0 Then Return 0
        GetMin = Value(0)
        For i = 1 To Value.GetUpperBound(0)
            If GetMin > Value(i) Then GetMin = Value(i)
        Next
    End Function

    Public Function GetMin(ByVal ParamArray Value() As Single) As Single
        Dim i As Integer
        If Value.Length <= 0 Then Return 0
        GetMin = Value(0)
        For i = 1 To Value.GetUpperBound(0)
            If GetMin > Value(i) Then GetMin = Value(i)
        Next
    End Function

    Public Function GetMin(ByVal ParamArray Value() As Double) As Double
        Dim i As Integer
        If Value.Length <= 0 Then Return 0
        GetMin = Value(0)
        For i = 1 To Value.GetUpperBound(0)
            If GetMin > Value(i) Then GetMin = Value(i)
        Next
    End Function

    Public Function GetMinInt(ByVal ParamArray Value() As Integer) As Integer
        Dim i As Integer
        If Value.Length <= 0 Then Return 0
        GetMinInt = Value(0)
        For i = 1 To Value.GetUpperBound(0)
            If GetMinInt > Value(i) Then GetMinInt = Value(i)
        Next
    End Function

    Public Function GetMinDbl(ByVal ParamArray Value() As Double) As Double
        Dim i As Integer
        If Value.Length <= 0 Then Return 0
        GetMinDbl = Value(0)
        For i = 1 To Value.GetUpperBound(0)
            If Not Value(i).Equals(Double.MinValue) Then
                ' The OrElse lets a real value replace a missing starting value.
                ' GetMinDbl(MinValue, 5, 3) moves to 5 and then to 3.
                If GetMinDbl > Value(i) OrElse GetMinDbl.Equals(Double.MinValue) Then GetMinDbl = Value(i)
            End If
        Next
    End Function

    ''' <summary>
    ''' Averages only the values that are not MinValue. (2, MinValue, 4) gives 6 / 2 = 3.
    ''' </summary>
    Public Function GetAvgDbl(ByVal ParamArray Value() As Double) As Double
        Dim i As Integer
        Dim valSum As Double
        Dim cnt As Integer
        If Value.Length <= 0 Then Return 0
        valSum = 0
        For i = 0 To Value.GetUpperBound(0)
            If Not Value(i).Equals(Double.MinValue) Then
                cnt = cnt + 1
                valSum = valSum + Value(i)
            End If
        Next
        ' When every value is missing, the count is raised to 1, so the result is 0 / 1 = 0 and
        ' there is no division by zero.
        If cnt < 1 Then cnt = 1
        GetAvgDbl = valSum / cnt
    End Function

    ''' <summary>
    ''' Nothing on either side counts as absent. DBNull is not Nothing, so it reaches CDbl like any
    ''' other value. The sum comes back as a boxed Double.
    ''' </summary>
    Public Function AddUp(ByVal vntSum As Object,
   ByVal vntAddendum As Object) As Object
        If IsNothing(vntSum) And IsNothing(vntAddendum) Then Return Nothing
        If IsNothing(vntSum) Then Return vntAddendum
        If IsNothing(vntAddendum) Then Return vntSum
        Return CDbl(vntSum) + CDbl(vntAddendum)
    End Function
#End Region ' miniFunkce Math


    Public Function IsAppInt(ByVal strVal As String,
  ByRef intAppVal As Integer) As Boolean

        Dim dblAppVal As Double

        If IsAppDbl(strVal, dblAppVal) Then
            ' The implicit narrowing rounds half to even, so "2.5" gives 2 and "3.5" gives 4. A
            ' value beyond the Integer range throws.
            intAppVal = dblAppVal
            Return True
        Else : Return False
        End If
    End Function

    Public Function IsAppShort(ByVal strVal As String,
  ByRef shortAppVal As Short) As Boolean

        Dim dblAppVal As Double

        If IsAppDbl(strVal, dblAppVal) Then
            ' Uses the same rounding, but any value outside the Short range throws.
            shortAppVal = dblAppVal
            Return True
        Else : Return False
        End If
    End Function

    Public Function IsAppSng(ByVal strVal As String,
  ByRef sngAppVal As Single) As Boolean

        Dim dblAppVal As Double

        If IsAppDbl(strVal, dblAppVal) Then
            ' Narrowing to Single can lose precision but does not throw.
            sngAppVal = dblAppVal
            Return True
        Else : Return False
        End If
    End Function

    Public Function IsAppDbl(ByVal strVal As String,
  Optional ByRef dblAppVal As Double = 0) As Boolean

        Return ValueIsDouble(strVal, dblAppVal)
    End Function

    ''' <summary>
    ''' Boxed numeric types are converted directly. Every other type is read through its trimmed
    ''' text. On any failure the result is False, with dbl left at 0 or at the value TryParse
    ''' leaves.
    ''' </summary>
    Public Function ValueIsDouble(ByVal obj As Object,
  ByRef dbl As Double) As Boolean

        Dim strVal As String

        dbl = 0
        If obj Is Nothing OrElse IsDBNull(obj) Then Return False

        ' Pokud je objekt již double, vráti True

        If TypeOf obj Is Double Then
            dbl = CType(obj, Double)
            Return True
        End If

        ' Pokud je to jiný číselný typ, převede ho
        If TypeOf obj Is Single Then
            dbl = Convert.ToDouble(obj)
            Return True
        End If

        If TypeOf obj Is Integer OrElse TypeOf obj Is Long Then
            dbl = Convert.ToDouble(obj)
            Return True
        End If

        If TypeOf obj Is Int16 OrElse TypeOf obj Is Byte Then
            dbl = Convert.ToDouble(obj)
            Return True
        End If

        ' Pokud je to text, zkusí ho převést
        ' text je převzat z AppFCT

        strVal = obj.ToString.Trim

        ' Text without a comma is parsed with the invariant culture, where "." is the decimal
        ' point. Text with a comma uses the current culture, so "1,5" gives 1.5 under a
        ' comma-decimal culture. Under a point-decimal culture, NumberStyles.Any reads the comma
        ' as a thousands separator and gives 15.
        If strVal.IndexOf(",") < 0 Then
            Return Double.TryParse(strVal, System.Globalization.NumberStyles.Any,
System.Globalization.CultureInfo.InvariantCulture, dbl)
        Else
            Return Double.TryParse(strVal, System.Globalization.NumberStyles.Any,
System.Globalization.CultureInfo.CurrentCulture, dbl)
        End If
    End Function

    ''' <summary>
    ''' Returns an Object: a boxed Double, or DBNull.Value when the value is missing or cannot be
    ''' parsed. Types not listed, such as Short or Decimal, go through the text path.
    ''' </summary>
    Public Function ToDoubleSafe(ByVal value As Object) As Object
        ' Có kiểu dữ liệu double (hoặc chuỗi hợp lệ), thì mới convert
        ' v - a - sin vracela .. pokud nesplnuje, vrací DbNull.Value ,
        ' pokud je pro plnění NULL = .. hotovo
        Dim strVal As String
        Dim dblVal As Double

        ' Pokud giá trị rỗng hoặc DBNull thì trả về DBNull.Value
        If value Is Nothing OrElse IsDBNull(value) Then Return DBNull.Value

        ' Pokud đã là Double thì giữ nguyên
        If TypeOf value Is Double Then Return CDbl(value)

        ' Pokud là kiểu khác (ví dụ Single, Integer) thì cũng convert
        If TypeOf value Is Single OrElse TypeOf value Is Integer OrElse TypeOf value Is Long Then
            Return Convert.ToDouble(value)
        End If

        ' Pokud là chuỗi thì thử convert
        strVal = value.ToString.Trim

        If strVal Is Nothing OrElse strVal.Trim = "" Then Return DBNull.Value

        ' Text without a comma is tried with the invariant culture first. Text with a comma is
        ' tried with the current culture first, then with the invariant culture, where
        ' NumberStyles.Any allows "," as a thousands separator.
        If strVal.IndexOf(",") < 0 AndAlso Double.TryParse(strVal, System.Globalization.NumberStyles.Any,
System.Globalization.CultureInfo.InvariantCulture, dblVal) Then
            Return dblVal
        ElseIf Double.TryParse(strVal, System.Globalization.NumberStyles.Any,
  System.Globalization.CultureInfo.CurrentCulture, dblVal) Then
            Return dblVal
        ElseIf Double.TryParse(strVal, System.Globalization.NumberStyles.Any,
System.Globalization.CultureInfo.InvariantCulture, dblVal) Then
            Return dblVal
        End If

        ' Nếu không convert được thì Return DBNull.Value
        Return DBNull.Value
    End Function

    ''' <summary>
    ''' Feeds the year and month to DaysInMonth, so February 2024 gives 29.
    ''' </summary>
    Public Function GetMonthDays(ByVal ActDate As Date) As Integer
        Return Date.DaysInMonth(ActDate.Year, ActDate.Month)
    End Function

    Public Function PlusChar(ByVal strVal As String, Optional ByVal LastChar As String = ".") As String
        ' když chybí poslední tečka (čárka), doplníme ji
        Dim sgn As String

        ' Only the first character of LastChar counts. An empty LastChar becomes a single space.
        sgn = Left$(LastChar & " ", 1)
        strVal = Trim(strVal)
        ' Empty or blank input returns just the sign. "abc" becomes "abc." and "abc." stays the
        ' same.
        If strVal = "" Then
            PlusChar = sgn
        ElseIf Right$(strVal, 1) = sgn Then
            PlusChar = strVal
        Else
            PlusChar = strVal & sgn
        End If
    End Function

    Public Function MinusChar(ByVal strVal As String, Optional ByVal LastChar As String = ".") As String
        ' když končí tečkou, čárkou..., odstraní se i to

        Dim sgn As String

        ' Removes at most one trailing sign, so "a.." becomes "a.". The text is trimmed first, so
        ' a space sign never matches.
        sgn = Left$(LastChar & " ", 1)
        strVal = Trim(strVal)
        If strVal = "" Then
            MinusChar = ""
        ElseIf Right$(strVal, 1) = sgn Then
            MinusChar = Left$(strVal, Len(strVal) - 1)
        Else
            MinusChar = strVal
        End If
    End Function

    ''' <summary>
    ''' Returns the index of the first checked button, or -1 when none is checked or IsArrayOK
    ''' rejects the array.
    ''' </summary>
    Public Function GetOptIdx(ByVal Opt() As RadioButton) As Integer

        Dim i As Integer

        On Error Resume Next
        GetOptIdx = -1
        If Not IsArrayOK(Opt) Then
            Exit Function
        End If
        For i = 0 To Opt.Length - 1
            If Opt(i).Checked Then
                GetOptIdx = i
                Exit For
            End If
        Next
    End Function

    ''' <summary>
    ''' While the checked button is disabled, checks the one before it, wrapping from index 0 to the
    ''' last index. For example, with index 0 checked but disabled and four buttons, index 3 is
    ''' tried next.
    ''' </summary>
    Public Sub SetEnabledOpt(ByVal Opt() As RadioButton,
ByVal Idx As Integer)
        Dim i0, i1 As Integer
        i0 = GetOptIdx(Opt)
        Do
            i1 = GetOptIdx(Opt)
            ' The loop stops when nothing is checked, when an enabled button is checked, or when
            ' it has stepped all the way back to the starting index i0.
            If i1 < 0 OrElse Opt(i1).Enabled Then Exit Do
            i1 = i1 - 1
            If i1 < 0 Then i1 = Opt.GetUpperBound(0)
            Opt(i1).Checked = True
            If i1 = i0 Then Exit Do
        Loop

    End Sub

    ''' <summary>
    ''' Also returns the ordinal day of ActDate through intDayPos. 1 February lies 31 days after 1
    ''' January, so it gives 32.
    ''' </summary>
    Public Function Jan1st(ByVal ActDate As Date,
  Optional ByRef intDayPos As Integer = 0) As Date
        ' vrací datum 1.1.act.year
        ' a pořadové č. dne na předávaném datu

        Dim intActYear As Integer
        Dim dtmJan1 As Date

        intActYear = Year(ActDate)
        dtmJan1 = DateSerial(intActYear, 1, 1)
        intDayPos = CInt(DateDiff(DateInterval.Day, dtmJan1,
     ActDate) + 1)
        Jan1st = dtmJan1
    End Function

    Public Function GetInterpol(ByVal vntY1 As Double, ByVal vntY2 As Double,
          ByVal vntX1 As Double, ByVal vntX2 As Double,
          ByVal vntActX As Double) As Double
        ' jen mini matika. Interpolace Y, potřebuju-li zjistit mezilehlou hodnotu

        GetInterpol = vntY1
        ' Equal X values would divide by zero, so Y1 is returned unchanged.
        If vntX2 - vntX1 = 0 Then Exit Function
        ' Linear interpolation that also extrapolates outside the X1 to X2 range. With Y1 = 10, Y2
        ' = 20, X1 = 0, X2 = 4 and ActX = 1, the result is 10 + 1/4 × 10 = 12.5.
        GetInterpol = vntY1 + (vntActX - vntX1) /
         (vntX2 - vntX1) * (vntY2 - vntY1)
    End Function

    ' 20210527 překopírovaná z Recon.Net AppFce

    Public Function JoinStrings(ByVal strDelim As String,
  ByVal ParamArray vntPar() As String) As String
        Dim i As Integer
        Dim strItem, strVal As String

        strVal = ""
        For i = 0 To UBound(vntPar)
            ' Appending "" turns a Nothing entry into an empty string. Trimmed empty items are
            ' skipped, so (" a", "", "b ") joined with "-" gives "a-b".
            strItem = Trim(vntPar(i) & "")
            If strItem <> "" Then
                If strVal <> "" Then strVal = strVal & strDelim
                strVal = strVal & strItem
            End If
        Next i
        JoinStrings = strVal
    End Function

    Public Function JoinStrings(ByVal StartPos As Integer, ByVal strDelim As String,
    ByVal ParamArray vntPar() As Object) As String
        ' technologie jako JoinStrings2 (Excel modul) 
        ' je možná s daty v jednom řádku začínající sl. StartPos (standardně od 0)
        ' nyní rozšíření ke sloučení textových částí do vety

        Dim i As Integer
        Dim strVal, strItem As String

        strVal = ""
        strItem = ""
        ' Items before StartPos are ignored. Each remaining item must not be Nothing, because
        ' ToString is called on it.
        For i = StartPos To UBound(vntPar)
            strItem = vntPar(i).ToString.Trim
            If strItem <> "" Then
                If strVal <> "" Then strVal = strVal & strDelim
                strVal = strVal & strItem
            End If
        Next i
        JoinStrings = strVal
    End Function

    Public Function JoinStrings(ByVal StartPos As Integer, ByVal strDelim As String,
    ByVal ParamArray vntPar() As Integer) As String
        ' technologie jako JoinStrings2 (Excel modul) 
        ' je možná s daty v jednom řádku začínající sl. StartPos (standardně od 0)
        ' nyní rozšíření ke sloučení textových částí do vety

        Dim i As Integer
        Dim strVal, strItem As String

        strVal = ""
        strItem = ""
        ' An Integer never gives empty text, so every item from StartPos onward is joined.
        ' StartPos 1 with 5, 6, 7 and "," gives "6,7".
        For i = StartPos To UBound(vntPar)
            strItem = vntPar(i).ToString.Trim
            If strItem <> "" Then
                If strVal <> "" Then strVal = strVal & strDelim
                strVal = strVal & strItem
            End If
        Next i
        JoinStrings = strVal
    End Function

    Public Function JoinStrings2(ByVal strDelim As String,
  ByRef vntPar() As String) As String
        Dim i As Integer
        Dim strItem, strVal As String

        ' Works like the String ParamArray version but takes an array, and returns "" when
        ' IsArrayOK rejects it.
        If Not IsArrayOK(vntPar) Then Return ""
        strVal = ""
        For i = 0 To UBound(vntPar)
            strItem = Trim(vntPar(i) & "")
            If strItem <> "" Then
                If strVal <> "" Then strVal = strVal & strDelim
                strVal = strVal & strItem
            End If
        Next i
        JoinStrings2 = strVal
    End Function

    Public Function JoinStrings3(ByVal strDelim As String,
    ByRef vntPar() As String) As String
        Dim i As Integer
        Dim curItem, strVal As String

        If Not IsArrayOK(vntPar) Then Return ""
        strVal = ""
        ' Empty items are kept and still get a delimiter, except at the start. The delimiter is
        ' added only once the result is non-empty, so {"", "a", "", "b"} with "," gives "a,,b".
        For i = 0 To UBound(vntPar)
            curItem = Trim(vntPar(i) & "")
            If strVal <> "" Then strVal = strVal & strDelim
            strVal = strVal & curItem
        Next i
        JoinStrings3 = strVal
    End Function

    Public Function OdstranBileZnaky(ByVal strOld As String) As String
        ' odstranení znaků, které jsou 31 nebo méně (32 je mezera)

        Dim i, vysl As Integer
        Dim zk As String

        OdstranBileZnaky = ""
        ' Keeps only characters whose Asc code is above 31, which drops control characters such as
        ' tab, CR and LF.
        For i = 1 To strOld.Length
            zk = Mid$(strOld, i, 1)
            vysl = Asc(zk)
            If vysl > 31 Then OdstranBileZnaky = OdstranBileZnaky & zk
        Next i
    End Function

    Public Function ReplaceCode(ByVal strText As String,
    ByVal strOldChr As String, Optional ByVal strNewChr As String = "") As String

        Dim intPos, IntOldLen, intNewLen As Integer
        ReplaceCode = strText
        If strText = "" Then Exit Function
        If strOldChr = "" Then Exit Function
        intNewLen = Len(strNewChr)
        IntOldLen = Len(strOldChr)
        intPos = 1
        Do
            ' After a replacement, the position moves past the new text, so the inserted text is
            ' never scanned again. Replacing "+" with " +" in "a+b" gives "a +b" and does not
            ' loop. When the new text is empty, the position stays put because the next character
            ' has moved into it.
            If Mid$(strText, intPos, IntOldLen) = strOldChr Then
                strText = Left$(strText, intPos - 1) & strNewChr &
           Mid$(strText, intPos + IntOldLen)
                intPos = intPos + intNewLen
            Else
                intPos = intPos + 1
            End If
            If intPos > Len(strText) Then Exit Do
        Loop
        ReplaceCode = strText
    End Function

End Module
End Namespace
