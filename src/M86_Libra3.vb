' Small standalone helpers with no shared state: two busy-wait delays that keep calling
' APP_DoEvents, fixed-width number formatting, a previous-month date, a file copy, form teardown,
' tab-order assignment and a solver for monic cubics. FormatCell delegates to RoundNumber, whose
' result then goes through PutDot and RemoveEndingDot. SolveCubicEquation depends on the private
' degree-based ArcCosD and CosD below it.
Imports System.IO
Namespace Torlafen.Net
Module M86_Libra3



    Sub Cekacka(MiliSeconds As Integer)
        Dim TickEnd As Integer
        ' The deadline is in Environment.TickCount milliseconds, and APP_DoEvents runs on each
        ' pass until the counter reaches it.
        TickEnd = Environment.TickCount + MiliSeconds
        Do While TickEnd > Environment.TickCount
            APP_DoEvents()
        Loop
    End Sub

    Sub FillCell(ByRef Obj As Object, intCol As Integer, intRow As Integer, strVal As String)
        ErrBeep()
    End Sub

    Function FormatCell(dblVal As Double) As String
        ' Scale 1 and width 9 keep the value unchanged and right-aligned in nine characters. If
        ' RoundNumber gives back "***", the full CStr text is used instead.
        FormatCell = RoundNumber(dblVal, 1, 9)
        If FormatCell = "***" Then FormatCell = CStr(dblVal)
    End Function

    Function PreviousMonth(DateD As Date) As Date
        ' DateSerial wraps month 0, so a January input becomes the first day of December of the
        ' prior year.
        PreviousMonth = DateSerial(Year(DateD), Month(DateD) - 1, 1)
    End Function

    ' ****************************************************************************************
    ' Function RoundNumber - Rounds a double if the number > intMaxLen
    ' Parameters
    '   dblVal      The number to round
    '   intCount    divide dblVal by this value
    '   intMaxLen   max length of result
    ' Return value
    '   String      the result
    Function RoundNumber(ByVal dblVal As Double, intCount As Integer, intMaxLen As Integer) As String
        Dim strRound As String
        Dim strFormat As String
        Dim dblVal2 As Double
        Dim intDot As Integer

        On Error GoTo ErrOff

        RoundNumber = ""
        ' A divisor below 1 returns the empty string. An error after this line also jumps to
        ' ErrOff and leaves the empty string.
        If intCount < 1 Then Exit Function

        dblVal2 = dblVal / intCount

        ' Each tenfold drop below 0.01 adds one decimal, up to ten decimals. Values at or below
        ' 1e-9 keep "0.000", so 0.005 becomes 0.0050.
        strFormat = "0.000"
        If Math.Abs(dblVal2) > 0.01 Then
            strFormat = "0.000"
        Else
            If Math.Abs(dblVal2) > 0.001 Then
                strFormat = "0.0000"
            Else
                If Math.Abs(dblVal2) > 0.0001 Then
                    strFormat = "0.00000"
                Else
                    If Math.Abs(dblVal2) > 0.00001 Then
                        strFormat = "0.000000"
                    Else
                        If Math.Abs(dblVal2) > 0.000001 Then
                            strFormat = "0.0000000"
                        Else
                            If Math.Abs(dblVal2) > 0.0000001 Then
                                strFormat = "0.00000000"
                            Else
                                If Math.Abs(dblVal2) > 0.00000001 Then
                                    strFormat = "0.000000000"
                                Else
                                    If Math.Abs(dblVal2) > 0.000000001 Then
                                        strFormat = "0.0000000000"
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
        strRound = Format(dblVal2, strFormat)

        ' Width 9 with 123456789012 overflows even as an integer. intDot is 4, drops to 3 above
        ' 1e9 for the two-digit exponent, and "0.000E+0" gives 1.235E+11.
        If Len(strRound) > intMaxLen Then
            If Math.Abs(dblVal2) > 0.01 Then
                strFormat = "0"
                strRound = Format(dblVal2, strFormat)

                If Len(strRound) > intMaxLen Then
                    intDot = intMaxLen - 5
                    If dblVal2 < 0 Then intDot = intDot - 1
                    If Math.Abs(dblVal2) > 1000000000 Then intDot = intDot - 1
                    If Math.Abs(dblVal2) > 1000000000000000.0# Then intDot = intDot - 2

                    If intDot >= 0 Then
                        strFormat = "0." & "".PadLeft(intDot, "0"c) & "E+0"
                        strRound = Format(dblVal2, strFormat)
                    Else
                        strRound = "***"
                    End If
                End If
            Else
                ' For small values such as 0.000123456 at width 6, intDot is 1, and "0.0E+0" gives
                ' 1.2E-4.
                intDot = intMaxLen - 5
                If dblVal2 < 0 Then intDot = intDot - 1
                If intDot >= 0 Then
                    strFormat = "0." & "".PadLeft(intDot, "0"c) & "E+0"
                    strRound = Format(dblVal2, strFormat)
                Else
                    strRound = "0"
                End If
            End If
        End If
        strRound = PutDot(strRound)
        strRound = RemoveEndingDot(strRound)
        ' Padding on the left right-aligns the text to exactly intMaxLen characters. Longer text
        ' loses its leftmost characters.
        RoundNumber = Right(Space(intMaxLen) & strRound, intMaxLen)
ErrOff:
    End Function

    ' ****************************************************************************************
    ' Function KopirujSoubor
    ' ****************************************************************************************
    Function KopirujSoubor(Zdrojovy As String, Cilovy As String, Flag As Integer, Chyba As String) As Boolean

        ' A missing source returns False without trying the copy.
        If File.Exists(Zdrojovy) = False Then
            KopirujSoubor = False
            Exit Function
        End If

        Try
            ' Opening and closing the source checks that it can be read before File.Copy
            ' overwrites the target. Any exception here returns False.
            Dim Fstream As FileStream = File.OpenRead(Zdrojovy)
            Fstream.Close()
            File.Copy(Zdrojovy, Cilovy, True)
            KopirujSoubor = True
        Catch ex As Exception
            If Flag <> 0 Then
            End If
            KopirujSoubor = False
        End Try

    End Function

    Sub UnloadForm(ByRef Formik As Form)
        On Error GoTo ErrOff
        Formik.Close()
        Formik.Dispose()
        Exit Sub
ErrOff:
        ' If Close raises an error, the form is still disposed.
        Formik.Dispose()
    End Sub

    Sub Object_TabIndex(ByRef Frm As System.Windows.Forms.Form, ByRef Obj() As System.Windows.Forms.TextBox, _
        ByVal intInitNumb As Integer)

        Dim i As Integer
        Dim intTemp As Integer
        On Error Resume Next
        intTemp = intInitNumb - 1
        ' Tab indexes run consecutively from intInitNumb across the array bounds, so 5 with three
        ' boxes gives 5, 6 and 7. Resume Next skips a failing element, but its number is still
        ' used.
        For i = Obj.GetLowerBound(0) To Obj.GetUpperBound(0)
            intTemp = intTemp + 1
            Obj(i).TabIndex = intTemp
        Next
    End Sub

    'Uses Cardano's method to solve a cubic
    'equation of the form ax^3 + bx^2 + cx + d = 0
    'It is assumed here that a = 1, so b, c, and d
    'are the parameters inputted.
    'Only real roots are returned. If there is just
    'one real root, x1, x2 and x3 all get its value.

    'Program requirements: ArcCosD, and CosD functions.

    Sub SolveCubicEquation(ByVal b As Double, ByVal C As Double, ByVal D As Double, ByRef X1 As Double, ByRef X2 As Double, ByRef X3 As Double)

        Dim Rho As Double
        Dim Q As Double
        Dim R As Double
        Dim delta As Double
        Dim Theta As Double
        Dim rCbrt As Double
        Dim rExp As Double

        'Perform some initial calculations
        Rho = b / 3.0#
        ' Rho shifts x by b/3 to remove the square term. Q and R are the depressed cubic's
        ' coefficients, and delta's sign separates one real root from three.
        Q = (3.0# * C - b * b) / 9.0#
        R = (2.0# * b ^ 3 / 27.0# - b * C / 3.0# + D) / 2.0#
        delta = Q ^ 3 + R ^ 2
        ' rCbrt takes R's sign. When Q is 0 it is 0, and Theta becomes a non-finite Double without
        ' an exception; that branch does not use it.
        rCbrt = If(R < 0.0#, -1.0#, 1.0#) * System.Math.Sqrt(System.Math.Abs(Q))
        Theta = R / rCbrt ^ 3

        'First case: Q > 0
        If Q > 0.0# Then

            ' Exp(r)-Exp(-r) is twice sinh. For b=0, c=3, d=-4, Q=1, R=-2, rCbrt=-1 and Theta=2,
            ' which yields X1=1.
            rExp = Math.Log(Theta + System.Math.Sqrt(Theta ^ 2 + 1.0#)) / 3.0#
            X1 = -rCbrt * (System.Math.Exp(rExp) - System.Math.Exp(-rExp)) - Rho
            X2 = X1
            X3 = X1
            'Second case: Q < 0
        ElseIf Q < 0.0# Then

            'There are three real roots in this case
            If delta <= 0.0# Then

                ' For b=0, c=-3, d=0, Q=-1, R=0, rCbrt=1 and Theta=0. ArcCosD gives 90, so rExp is
                ' 30, and the roots are -1.732, 1.732 and 0.
                rExp = ArcCosD(Theta) / 3.0#
                X1 = -2.0# * rCbrt * CosD(rExp) - Rho
                X2 = 2.0# * rCbrt * CosD(60.0# - rExp) - Rho
                X3 = 2.0# * rCbrt * CosD(60.0# + rExp) - Rho
            Else
                'Two of the roots are complex; only one
                'is purely real.
                rExp = System.Math.Log(Theta + System.Math.Sqrt(Theta ^ 2 - 1.0#)) / 3.0#
                X1 = -rCbrt * (System.Math.Exp(rExp) + System.Math.Exp(-rExp)) - Rho
                X2 = X1
                X3 = X1

            End If
            'Third case: Q = 0
        ElseIf Q = 0.0# Then

            'Only the real root is returned in this case.
            If (R < 0.0#) Then

                ' The cube root is taken of 2|R| and given the opposite sign of R, so d=-8 with
                ' b=c=0 gives 2.
                X1 = System.Math.Pow((2.0# * System.Math.Abs(R)), 1.0# / 3.0#) - Rho
                X2 = X1
                X3 = X1
            Else
                X1 = -System.Math.Pow((2.0# * System.Math.Abs(R)), 1.0# / 3.0#) - Rho
                X2 = X1
                X3 = X1

            End If

        End If

    End Sub

    'Convenience functions that do the calculations
    'for arccosine and cosine in degrees

    Private Function ArcCosD(ByVal A As Double) As Double

        'Equivalent to Atn(-A/Sqr(-A * A + 1)) + 2 * Atn(1)
        Dim Temp As Double
        ' The arccosine is found as pi/2 minus the arctangent of A over sqrt(1-A²), then divided
        ' by the degree-to-radian constant.
        Temp = 1.570796327 - System.Math.Atan(A / System.Math.Sqrt(1.0# - A * A))
        ArcCosD = Temp / 0.0174532925

    End Function

    Private Function CosD(ByVal A As Double) As Double
        CosD = System.Math.Cos(A * 0.0174532925)
    End Function

    Sub Wait(ByVal seconds As Single)
        ' The deadline uses wall-clock Now, so fractional seconds are allowed.
        Dim expirationTime As Date = Now.AddSeconds(seconds)
        Do Until Now >= expirationTime
            APP_DoEvents()
        Loop
    End Sub

End Module
End Namespace
