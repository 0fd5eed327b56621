' String, numeric-tolerance and array helpers shared across the program. The substring extractors
' search with 1-based InStr positions on a trimmed copy and return the delimiter positions through
' ByRef arguments, and VectOfSubstrings walks a string by calling GetSubstring repeatedly and
' cutting at the returned LastPos. Every zero and sign test goes through IsEQZero, which reads and
' may overwrite the shared tolerance SLV.EpsA. The IsArrayOK overloads guard the transposition and
' conversion functions. The matrix routines report failure through an optional ByRef flag instead
' of throwing.
Imports System.Globalization
Imports System.IO
Imports System.Runtime.CompilerServices

Namespace Torlafen.Net
Partial Module M82_Libra

    ''' <summary>
    ''' Module-level state read and written only by RunningInVB; it stays Nothing until the first
    ''' call and afterwards holds the value that later calls return.
    ''' </summary>
    Private cz As Object

    ''' <summary>
    ''' Repeats ReplaceCode with two spaces and one space until a pass leaves the length unchanged,
    ''' then trims; the result goes back through the ByRef argument.
    ''' </summary>
    Public Sub ReduceMultispaces(ByRef code As String)

        While True
            Dim LenCode As Integer = Len(code)
            code = ReplaceCode(code, Space(2), Space(1))
            ' The unchanged length is the only exit from the loop.
            If LenCode = Len(code) Then Exit While
        End While
        code = Trim(code)

    End Sub

    ''' <summary>
    ''' Vect is reset to one element, which is left as Nothing, and found substrings are stored from
    ''' index 1, so UBound(Vect) equals the number found. With empty trimmed input, no InitChar, or
    ''' no LastChar after it, the sub exits with only that empty slot.
    ''' </summary>
    Public Sub VectOfSubstrings(ByVal strOrigString As String,
                                        ByVal InitChar As String,
                                        ByVal LastChar As String,
                                        ByRef Vect As String())

        ReDim Vect(0)
        Dim strWorkString As String
        Dim SubS As String
        Dim InitPos As Integer
        Dim LastPos As Integer

        strWorkString = Trim(strOrigString)
        If strWorkString = "" Then Exit Sub

        InitPos = InStr(strWorkString, InitChar)
        If InitPos = 0 Then Exit Sub

        LastPos = InStr(InitPos, strWorkString, LastChar)
        If LastPos = 0 Then Exit Sub

        Dim j As Integer = 0

        Do

            ' GetSubstring searches the working string from its start and sets LastPos to one past
            ' the closing delimiter. An empty result ends the loop, and an adjacent pair such as
            ' "[]" also yields "" and ends extraction there.
            SubS = GetSubstring(strWorkString, InitChar, LastChar, InitPos, LastPos)
            If SubS = "" Then Exit Do
            j = j + 1
            ReDim Preserve Vect(j)
            Vect(j) = SubS
            ' Drops everything up to and including the closing delimiter. For "[a][b]": "a" is
            ' found with LastPos 4, the rest is "[b]", then "b" with LastPos 4, the rest is "",
            ' and the next call returns "", ending the loop.
            strWorkString = Mid(strWorkString, LastPos)

        Loop

    End Sub

    ''' <summary>
    ''' Returns the text between the first InitChar and the first LastChar found from that position.
    ''' InitPos and LastPos are zeroed first, so they stay 0 on any failure; they are 1-based in the
    ''' trimmed string, and LastPos points one past the closing delimiter.
    ''' </summary>
    Public Function GetSubstring(ByVal strOrigString As String,
                             ByVal InitChar As String,
                             ByVal LastChar As String,
                             Optional ByRef InitPos As Integer = 0,
                             Optional ByRef LastPos As Integer = 0) As String

        InitPos = 0
        LastPos = 0

        Dim str As String = Trim(strOrigString)

        If str = "" Then Return ""

        Dim Pos1 As Integer
        Dim Pos2 As Integer

        Pos1 = InStr(str, InitChar)
        If Pos1 = 0 Then Return ""

        Pos2 = InStr(Pos1, str, LastChar)
        If Pos2 = 0 Then Return ""

        InitPos = Pos1
        LastPos = Pos2 + 1
        ' For "x(abc)y" with "(" and ")": Pos1 is 2 and Pos2 is 6, so the result is Mid(str, 3, 3)
        ' = "abc", with InitPos 2 and LastPos 7.
        Return Mid(str, Pos1 + Len(InitChar), Pos2 - Pos1 - Len(InitChar))

    End Function

    ''' <summary>
    ''' Takes the last occurrence of InitChar and the first LastChar after it, which gives the
    ''' innermost pair at the rightmost opening. The early exits return Nothing rather than "", and
    ''' Nothing still compares equal to "" in VB.
    ''' </summary>
    Public Function GetDeepSubstring(strOrigString As String,
                                     ByVal InitChar As String,
                                     ByVal LastChar As String,
                                     ByRef InitPos As Integer,
                                     ByRef LastPos As Integer) As String

        InitPos = 0
        LastPos = 0

        Dim str As String = Trim(strOrigString)
        If str = "" Then Exit Function

        Dim Pos1 As Integer
        Dim Pos2 As Integer
        Dim Pos3 As Integer

        Pos1 = InStr(str, InitChar)
        Pos3 = Pos1
        If Pos1 = 0 Then Exit Function

        ' The search restarts one past each hit and keeps the latest position in Pos3, so after
        ' the loop Pos3 is the last InitChar in the string.
        If Pos1 > 0 Then Pos1 = Pos1 + 1
        Do
            Pos1 = InStr(Pos1, str, InitChar)
            If Pos1 = 0 Then Exit Do
            Pos3 = Pos1
            Pos1 = Pos1 + 1
        Loop

        ' For "a(b(c)d)": Pos3 is 4 and Pos2 is 6, so the result is "c", with InitPos 4 and
        ' LastPos 7.
        Pos2 = InStr(Pos3, str, LastChar)
        If Pos2 = 0 Then Exit Function

        InitPos = Pos3
        LastPos = Pos2 + 1
        Return Mid(str, Pos3 + Len(InitChar), Pos2 - Pos3 - Len(InitChar))

    End Function

    ''' <summary>
    ''' Pairs the first InitChar with the last LastChar after it, giving the outermost span. For
    ''' "a(b(c)d)": Pos3 is 2 and the loop ends with Pos2 8, so the result is Mid(str, 3, 5) =
    ''' "b(c)d" and LastPos is 9.
    ''' </summary>
    Public Function GetShallowSubstring(strOrigString As String,
                                             ByVal InitChar As String,
                                             ByVal LastChar As String,
                                             Optional ByRef InitPos As Integer = 0,
                                             Optional ByRef LastPos As Integer = 0) As String

        InitPos = 0
        LastPos = 0

        Dim str As String = Trim(strOrigString)
        If str = "" Then Exit Function

        Dim Pos1 As Integer
        Dim Pos2 As Integer
        Dim Pos3 As Integer

        Pos1 = InStr(str, InitChar)
        Pos3 = Pos1
        If Pos1 = 0 Then Exit Function

        If Pos1 > 0 Then Pos1 = Pos1 + 1
        Pos2 = 0
        Do
            Pos1 = InStr(Pos1, str, LastChar)
            If Pos1 = 0 Then Exit Do
            Pos2 = Pos1
            Pos1 = Pos1 + 1
        Loop

        ' Pos2 stays 0 when no LastChar follows the opening, and the function then returns
        ' Nothing.
        If Pos2 = 0 Then Exit Function

        InitPos = Pos3
        LastPos = Pos2 + 1
        Return Mid(str, Pos3 + Len(InitChar), Pos2 - Pos3 - Len(InitChar))

    End Function

    ''' <summary>
    ''' Returns the text between the first two occurrences of one delimiter; the +1 offsets treat
    ''' the delimiter as one character. InitPos and LastPos are not reset on failure, and LastPos
    ''' here is the second delimiter itself, not one past it. For "'ab'cd" with "'", the result is
    ''' "ab", with positions 1 and 4.
    ''' </summary>
    Public Function GetSubstring2(ByVal strString As String,
                                  DelimChar As String,
                                  ByRef InitPos As Integer,
                                  ByRef LastPos As Integer) As String

        Dim str As String = Trim(strString)
        If str = "" Then Exit Function

        Dim FirstPos As Integer
        Dim SecondPos As Integer

        FirstPos = InStr(str, DelimChar)
        If FirstPos = 0 Then Exit Function

        SecondPos = InStr(FirstPos + 1, str, DelimChar)
        If SecondPos = 0 Then Exit Function

        InitPos = FirstPos
        LastPos = SecondPos

        Return Mid(str, FirstPos + 1, SecondPos - FirstPos - 1)

    End Function

    ''' <summary>
    ''' Splits a duration in seconds into hours, minutes and remaining seconds by integer division;
    ''' negative input gives "??:??:??". For 3725 the values are 1, 2 and 5.0, so Format yields
    ''' "05.0" for the seconds, which goes through PutDot and is appended to "01:02:".
    ''' </summary>
    Public Function GetTimeString(DifInSec As Double) As String

        GetTimeString = ""
        If DifInSec < 0 Then GetTimeString = "??:??:??" : Exit Function

        Dim hs As Integer = DifInSec \ 3600
        Dim min As Integer = (DifInSec - hs * 3600) \ 60
        Dim sec As Double = DifInSec - hs * 3600 - min * 60

        Dim FormatString As String
        ' Seconds below 1 get three decimals and seconds from 1 upward get one; the >= 100 case
        ' drops the decimals.
        Select Case Math.Abs(sec)
            Case Is >= 100
                FormatString = "00"
            Case Is >= 10
                FormatString = "00.0"
            Case Is >= 1
                FormatString = "00.0"
            Case Is >= 0.001
                FormatString = "00.000"
            Case Else
                FormatString = "00.000"
        End Select

        Dim sSec As String = PutDot(Format(sec, FormatString))

        Return Format(hs, "00") & ":" & Format(min, "00") & ":" & sSec

    End Function

    ''' <summary>
    ''' Each IsArrayOK overload returns True only when the array is not Nothing and its first
    ''' element (index 0, (0,0) or (0,0,0)) can be read. An array with any zero-length dimension
    ''' throws on that read and returns False.
    ''' </summary>
    Public Function IsArrayOK(Arr As DateTime()) As Boolean
        Try
            If IsNothing(Arr) Then Return False
            If Not IsArray(Arr) Then Return False
            Dim dx = Arr(0)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function IsArrayOK(Arr As DateTime(,)) As Boolean
        Try
            If IsNothing(Arr) Then Return False
            If Not IsArray(Arr) Then Return False
            Dim dx = Arr(0, 0)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function IsArrayOK(Arr As Double()) As Boolean
        Try
            If IsNothing(Arr) Then Return False
            If Not IsArray(Arr) Then Return False
            Dim dx = Arr(0)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    Public Function IsArrayOK(Arr As Double(,)) As Boolean
        Try
            If IsNothing(Arr) Then Return False
            If Not IsArray(Arr) Then Return False
            Dim dx = Arr(0, 0)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function IsArrayOK(Arr As Integer()) As Boolean
        Try
            If IsNothing(Arr) Then Return False
            If Not IsArray(Arr) Then Return False
            Dim dx = Arr(0)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function IsArrayOK(Arr As Integer(,)) As Boolean
        Try
            If IsNothing(Arr) Then Return False
            If Not IsArray(Arr) Then Return False
            Dim dx = Arr(0, 0)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    Public Function IsArrayOK(Arr As Object()) As Boolean
        Try
            If IsNothing(Arr) Then Return False
            If Not IsArray(Arr) Then Return False
            Dim dx = Arr(0)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function IsArrayOK(Arr As Object(,)) As Boolean
        Try
            If IsNothing(Arr) Then Return False
            If Not IsArray(Arr) Then Return False
            Dim dx = Arr(0, 0)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' The three-dimensional Object overload follows the same rule with index (0,0,0).
    ''' </summary>
    Public Function IsArrayOK(Arr As Object(,,)) As Boolean
        Try
            If IsNothing(Arr) Then Return False
            If Not IsArray(Arr) Then Return False
            Dim dx = Arr(0, 0, 0)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The String(,) argument reaches the Object(,) overload of IsArrayOK through array covariance.
    ''' Failure returns a 0-by-0 array. The bounds are swapped, so UBounds (1,2) become (2,1), and
    ''' each element is trimmed; Trim turns Nothing into "".
    ''' </summary>
    Public Function GetTranspArray(OrigArr2D As String(,)) As String(,)

        If IsArrayOK(OrigArr2D) = False Then Return New String(-1, -1) {}

        Dim i As Integer
        Dim j As Integer
        Dim maxI As Integer = UBound(OrigArr2D, 1)
        Dim maxJ As Integer = UBound(OrigArr2D, 2)
        Dim TranspArr2D(maxJ, maxI) As String

        For i = 0 To UBound(OrigArr2D, 2)
            For j = 0 To UBound(OrigArr2D, 1)
                TranspArr2D(i, j) = Trim(OrigArr2D(j, i))
            Next
        Next

        Return TranspArr2D

    End Function

    ''' <summary>
    ''' Same transposition for Object(,), copying each element reference without trimming.
    ''' </summary>
    Public Function GetTranspArray(OrigArr2D As Object(,)) As Object(,)

        If IsArrayOK(OrigArr2D) = False Then Return New Object(-1, -1) {}

        Dim i As Integer
        Dim j As Integer
        Dim maxI As Integer = UBound(OrigArr2D, 1)
        Dim maxJ As Integer = UBound(OrigArr2D, 2)
        Dim TranspArr2D(maxJ, maxI) As Object

        For i = 0 To UBound(OrigArr2D, 2)
            For j = 0 To UBound(OrigArr2D, 1)
                TranspArr2D(i, j) = OrigArr2D(j, i)
            Next
        Next

        Return TranspArr2D

    End Function

    ''' <summary>
    ''' Same transposition for Double(,); a failed check returns an empty 0-by-0 Double array.
    ''' </summary>
    Public Function GetTranspArray(OrigArr2D As Double(,)) As Double(,)

        If IsArrayOK(OrigArr2D) = False Then Return New Double(-1, -1) {}

        Dim i As Integer
        Dim j As Integer
        Dim maxI As Integer = UBound(OrigArr2D, 1)
        Dim maxJ As Integer = UBound(OrigArr2D, 2)
        Dim TranspArr2D(maxJ, maxI) As Double

        For i = 0 To UBound(OrigArr2D, 2)
            For j = 0 To UBound(OrigArr2D, 1)
                TranspArr2D(i, j) = OrigArr2D(j, i)
            Next
        Next

        Return TranspArr2D

    End Function

    ''' <summary>
    ''' Keeps the original shape, with no transposition despite the local name. Nothing and DBNull
    ''' cells become "" and every other cell becomes its ToString text; a failed IsArrayOK returns
    ''' the empty 0-by-0 array.
    ''' </summary>
    Public Function ArrayToString(OrigArr2D As Object(,)) As String(,)
        Dim i As Integer
        Dim j As Integer

        Dim TranspArr2D(-1, -1) As String

        If IsArrayOK(OrigArr2D) = False Then Return TranspArr2D

        Dim maxI As Integer = UBound(OrigArr2D, 1)
        Dim maxJ As Integer = UBound(OrigArr2D, 2)
        ReDim TranspArr2D(maxI, maxJ)

        For i = 0 To maxI
            For j = 0 To maxJ
                TranspArr2D(i, j) = ""

                If IsNothing(OrigArr2D(i, j)) Then Continue For
                If OrigArr2D(i, j).Equals(DBNull.Value) Then Continue For

                TranspArr2D(i, j) = OrigArr2D(i, j).ToString
            Next
        Next

        Return TranspArr2D

    End Function

    ''' <summary>
    ''' Sets Enabled on each control in the form's own Controls collection. On Error Resume Next
    ''' lets one failing control be skipped while the rest are still set.
    ''' </summary>
    Public Sub ApplyEnabled(ByVal Frm As Form, ByVal blnValue As Boolean)

        If Frm.Controls Is Nothing Then Exit Sub

        On Error Resume Next

        Dim ctrl As Control

        For Each ctrl In Frm.Controls
            ctrl.Enabled = blnValue
        Next

        On Error GoTo 0

    End Sub
    ''' <summary>
    ''' Tolerance test against the shared SLV.EpsA. When its Str text trims to "0", the tolerance is
    ''' set to 1e-14 for every later call; with that value, 5e-15 counts as zero.
    ''' </summary>
    Public Function IsEQZero(dblVal As Double) As Boolean
        On Error Resume Next
        If Trim(Str(SLV.EpsA)) = "0" Then SLV.EpsA = 0.00000000000001
        Return (Math.Abs(dblVal) < Math.Abs(SLV.EpsA))

    End Function

    Public Function IsLTZero(dblVal As Double) As Boolean

        Return (GetSgn(dblVal) < 0)

    End Function

    Public Function IsLEZero(dblVal As Double) As Boolean

        Return (GetSgn(dblVal) <= 0)

    End Function

    Public Function IsGTZero(dblVal As Double) As Boolean

        Return (GetSgn(dblVal) > 0)

    End Function

    Public Function IsGEZero(dblVal As Double) As Boolean

        Return (GetSgn(dblVal) >= 0)

    End Function

    ''' <summary>
    ''' Maps values within the tolerance to 0 before Math.Sign, so the IsLT/LE/GT/GE tests treat
    ''' them as zero. For example, -5e-15 gives IsLTZero False and IsLEZero True.
    ''' </summary>
    Public Function GetSgn(dblVal As Double) As Integer

        If IsEQZero(dblVal) Then Return 0

        Return Math.Sign(dblVal)

    End Function

    Public Function IsNonZero(Value As Double) As Boolean
        Return Not IsEQZero(Value)
    End Function

    ''' <summary>
    ''' Rounds both values to ValidDigits significant digits, clamped to 1 through 8, in exponential
    ''' form, then tests their difference against the tolerance. With 5, Fmt is "0.0000E+000", so
    ''' 1.234571 and 1.234569 both become 1.2346 and the result is False.
    ''' </summary>
    Public Function IsNonZero(Value1 As Double, Value2 As Double, Optional ValidDigits As Integer = 5) As Boolean

        If ValidDigits < 1 Then ValidDigits = 1
        If ValidDigits > 8 Then ValidDigits = 8

        Dim Fmt As String = "0.0000000"
        Fmt = Fmt.Substring(0, ValidDigits + 1) & "E+000"

        Dim x As String = Value1.ToString(Fmt, CultureInfo.InvariantCulture).Replace(","c, "."c)
        Dim y As String = Value2.ToString(Fmt, CultureInfo.InvariantCulture).Replace(","c, "."c)

        ' Val parses only a period as the decimal separator, which the invariant format supplies.
        Value1 = Val(x)
        Value2 = Val(y)

        Dim Dif As Double = Value1 - Value2

        Return Not IsEQZero(Dif)

    End Function

    ''' <summary>
    ''' Case-insensitive comparison after trimming; UCase and Trim turn Nothing into "", so Nothing,
    ''' "" and "  " are all equal.
    ''' </summary>
    Public Function IsSameStr(String1 As String, String2 As String) As Boolean
        String1 = UCase(Trim(String1))
        String2 = UCase(Trim(String2))

        Return String1 = String2
    End Function

    Public Function IsDiffStr(String1 As String, String2 As String) As Boolean
        Return Not IsSameStr(String1, String2)
    End Function

    ''' <summary>
    ''' Requires the column bound of A to equal the row bound of B, assuming both start at 0. For
    ''' UBounds (1,2) and (2,3), a 2x3 matrix times a 3x4 matrix, result is sized (1,3). On a
    ''' mismatch the sub exits with blnSuccess False and result unchanged; runtime errors jump to
    ''' L0.
    ''' </summary>
    Public Sub MultiplyMatrices(MatrixA As Double(,), MatrixB As Double(,), ByRef result As Double(,), Optional ByRef blnSuccess As Boolean = True)

        ' Multiply two matrices: result=MatrixA x MatrixB

        On Error GoTo L0

        blnSuccess = False
        If UBound(MatrixA, 2) <> UBound(MatrixB, 1) Then Exit Sub

        Dim i, j, k As Integer
        Dim dblSum As Double

        Dim ia As Integer = UBound(MatrixA, 1)
        Dim jb As Integer = UBound(MatrixB, 2)
        Dim kab As Integer = UBound(MatrixA, 2)
        ReDim result(ia, jb)

        dblSum = 0

        For i = 0 To ia
            For j = 0 To jb

                For k = 0 To kab
                    dblSum = dblSum + MatrixA(i, k) * MatrixB(k, j)
                Next

                ' Resultant value of each component
                result(i, j) = dblSum
                ' Resets the accumulator so each cell sums only its own row and column products.
                dblSum = 0
            Next
        Next

' Reached both after normal completion, where Err.Number is 0 and blnSuccess becomes True, and
' from the error handler.
L0:

        blnSuccess = (Err.Number = 0)

    End Sub

    ''' <summary>
    ''' An empty matrix exits with blnSuccess False. Inside the Try, an error calls ErrBeep and
    ''' leaves blnSuccess False, though Result may already be redimensioned and partly filled.
    ''' </summary>
    Public Sub TransposeMatrix(Matrix As Double(,), ByRef Result As Double(,), Optional ByRef blnSuccess As Boolean = True)

        ' Transpose a Matrix.

        blnSuccess = False

        If Matrix.Length = 0 Then Exit Sub

        Try

            Dim i As Integer
            Dim j As Integer
            Dim ix As Integer = UBound(Matrix, 1)
            Dim jx As Integer = UBound(Matrix, 2)

            ReDim Result(jx, ix)

            For i = 0 To ix
                For j = 0 To jx
                    Result(j, i) = Matrix(i, j)
                Next
            Next

            blnSuccess = True

        Catch ex As Exception

            ErrBeep()

        End Try

    End Sub

    ''' <summary>
    ''' String version of the same transpose, with the same empty-input and error handling.
    ''' </summary>
    Public Sub TransposeMatrix(Matrix As String(,), ByRef Result As String(,), Optional ByRef blnSuccess As Boolean = True)

        ' Transpose a Matrix.

        blnSuccess = False

        If Matrix.Length = 0 Then Exit Sub

        Try

            Dim i As Integer
            Dim j As Integer
            Dim ix As Integer = UBound(Matrix, 1)
            Dim jx As Integer = UBound(Matrix, 2)

            ReDim Result(jx, ix)

            For i = 0 To ix
                For j = 0 To jx
                    Result(j, i) = Matrix(i, j)
                Next
            Next

            blnSuccess = True

        Catch ex As Exception

            ErrBeep()

        End Try

    End Sub

    ''' <summary>
    ''' Object version of the same transpose; elements are copied as references.
    ''' </summary>
    Public Sub TransposeMatrix(Matrix As Object(,), ByRef Result As Object(,), Optional ByRef blnSuccess As Boolean = True)

        ' Transpose a Matrix.

        blnSuccess = False

        If Matrix.Length = 0 Then Exit Sub

        Try

            Dim i As Integer
            Dim j As Integer
            Dim ix As Integer = UBound(Matrix, 1)
            Dim jx As Integer = UBound(Matrix, 2)

            ReDim Result(jx, ix)

            For i = 0 To ix
                For j = 0 To jx
                    Result(j, i) = Matrix(i, j)
                Next
            Next

            blnSuccess = True

        Catch ex As Exception

            ErrBeep()

        End Try

    End Sub

    ''' <summary>
    ''' Both bounds must match or the sub exits with blnSuccess False and result unchanged; runtime
    ''' errors jump to L0, which sets the flag from Err.Number.
    ''' </summary>
    Public Sub SubtractMatrices(MatrixA As Double(,), MatrixB As Double(,), ByRef result As Double(,), Optional ByRef blnSuccess As Boolean = True)

        ' Subtract two matrices: result = MatrixA - MatrixB

        On Error GoTo L0

        blnSuccess = False
        If UBound(MatrixA, 1) <> UBound(MatrixB, 1) Then Exit Sub
        If UBound(MatrixA, 2) <> UBound(MatrixB, 2) Then Exit Sub

        ReDim result(UBound(MatrixA, 1), UBound(MatrixA, 2))
        Dim i As Integer
        Dim j As Integer

        For i = 0 To UBound(MatrixA, 1)
            For j = 0 To UBound(MatrixA, 2)
                result(i, j) = MatrixA(i, j) - MatrixB(i, j)
            Next
        Next

L0:

        blnSuccess = (Err.Number = 0)

    End Sub

    ''' <summary>
    ''' Returns True only in builds compiled with DEBUG. On the first call cz becomes 1 and the
    ''' Assert argument is evaluated; the nested call sees 1, resets cz to 0 and returns False, and
    ''' the outer decrement leaves -1, so CBool gives True. Without DEBUG, cz stays Nothing and
    ''' CBool gives False. Later calls return the stored value without rechecking.
    ''' </summary>
    Public Function RunningInVB() As Boolean

        Dim X As Boolean = True

#If DEBUG Then
        If IsNothing(cz) Then
            cz = 1 : Debug.Assert(RunningInVB() Or X) : cz = CInt(cz) - 1
        ElseIf CInt(cz) = 1 Then
            cz = 0
        End If
#End If

        Return CBool(cz)

    End Function

    ''' <summary>
    ''' Tries to open the file for read with FileShare.None. Any exception, including a missing file
    ''' or a bad path, reports True, and a stream that did open is closed in Finally.
    ''' </summary>
    Public Function IsFileOpen(excelPath As String) As Boolean

        Dim blnOpen As Boolean = False
        Dim fs As FileStream = Nothing

        Try
            fs = File.Open(excelPath, FileMode.Open, FileAccess.Read, FileShare.None)
        Catch ex As Exception
            blnOpen = True
        Finally
            If Not IsNothing(fs) Then fs.Close()
        End Try

        Return blnOpen

    End Function

End Module

End Namespace
