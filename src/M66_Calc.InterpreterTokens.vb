' Reads tokens from a calculator formula string: a numeric literal, a sign, or an identifier. Each
' routine reads upper-cased characters with Mid from a shared 1-based position, UkazatelFunkce.
' That position is passed ByRef, so it moves past whatever the routine consumed. Spaces are
' skipped. When a routine stops at an operator or parenthesis, it steps the position back one so
' the caller's next read sees that delimiter. Reading stops once the position passes the
' module-level DelkaFunkce.
Imports Spire.Xls
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports Oracle.ManagedDataAccess.Client
Imports System.Drawing.Printing
Imports Torlafen.Net.Chyby
Imports Torlafen.Net.Ftext


Namespace Torlafen.Net
Partial Module M66_Calc
    Public Structure TypIdentifikator
        Dim Jm As String
        Dim Hod As Double
    End Structure
    ''' <summary>
    ''' Unary and Factorial share the value 10, so the two members compare equal, and None is the
    ''' highest at 11.
    ''' </summary>
    Private Enum Precedence
        None = 11
        Unary = 10
        Factorial = 10
        Power = 9
        Times = 8
        Div = 7
        IntDiv = 6
        Modulus = 5
        Plus = 4
    End Enum

    ''' <summary>
    ''' Appends a numeric literal to z, allowing one decimal point and an E or D exponent with at
    ''' most one sign right after the letter. For example, "12.5E-3*2" read from position 1 gives z
    ''' = "12.5E-3", leaves the position on the "*" at 8 and sets EofNum = -1. EofNum = -1 marks a
    ''' normal end, at a delimiter or at the end of the formula. ErrNum = -1 marks a stray
    ''' character, and z then holds only what was read before it.
    ''' </summary>
    Public Sub Cislo2(ByRef z As String, ByVal strFormula As String, ByVal TypZnam As String, ByRef UkazatelFunkce As Integer, ByRef EofNum As Integer, ByVal ExpZapis As Integer, ByRef ErrNum As Integer, Optional ByVal EndChar As String = ")")
        'ExpZapis-musi byt neplatna hodnota,funguje jako Boolean
        Dim ExistujeDes As Integer
        Dim ExistujePlusMinus As Boolean
        Dim Znak As String
        ExistujeDes = 0

        Do
            ' Running past the end of the formula counts as a normal end of the literal, not as an
            ' error.
            If UkazatelFunkce > DelkaFunkce Then
                EofNum = -1
                Exit Do
            End If
            Dim Znak2 As String
            Znak2 = UCase(Mid(strFormula, UkazatelFunkce, 1))
            UkazatelFunkce = UkazatelFunkce + 1
            Select Case Znak2

                Case "E", "D"
                    If ExpZapis <> 0 Then ErrNum = -1
                    ExistujeDes = -1
                    ExpZapis = -1
                    z = z & Znak2
                    ExistujePlusMinus = False
                    ' The exponent is read in its own loop and always ends the whole literal, so
                    ' nothing after it is read as part of the mantissa.
                    Do
                        If UkazatelFunkce > DelkaFunkce Then
                            EofNum = -1
                            Exit Do
                        End If
                        Znak = UCase(Mid(strFormula, UkazatelFunkce, 1))
                        UkazatelFunkce = UkazatelFunkce + 1
                        Select Case Znak
                            ' A decimal point is never allowed inside the exponent.
                            Case "."
                                ErrNum = -1
                                Exit Do
                            Case "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"
                                z = z & Znak
                            Case "+", "-"
                                ' A sign after the exponent's sign or digits ends the exponent and is
                                ' left for the caller, so "1E+2-3" reads as "1E+2".
                                If ExistujePlusMinus = True Or Right(z, 1) <> Znak2 Then
                                    UkazatelFunkce = UkazatelFunkce - 1
                                    EofNum = -1
                                    Exit Do
                                Else
                                    ExistujePlusMinus = True
                                    z = z & Znak
                                End If
                            Case " "
                            Case EndChar
                                UkazatelFunkce = UkazatelFunkce - 1
                                EofNum = -1
                                Exit Do
                            Case ")", "^", "*", "/"
                                UkazatelFunkce = UkazatelFunkce - 1
                                EofNum = -1
                                Exit Do
                            Case Else
                                ErrNum = -1
                                Exit Do
                        End Select
                    Loop
                    Exit Do

                Case "."
                    ' A second point, as in "1.2.3", or a nonzero ExpZapis sets ErrNum.
                    If ExistujeDes <> 0 Or ExpZapis <> 0 Then
                        ErrNum = -1
                        Exit Do
                    End If

                    ExistujeDes = -1
                    z = z & Znak2

                Case "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"
                    z = z & Znak2

                Case " "

                ' EndChar is ")" by default and lets the caller end the literal at one more
                ' character besides the operators below.
                Case EndChar
                    UkazatelFunkce = UkazatelFunkce - 1
                    EofNum = -1
                    Exit Do

                ' Unlike inside the exponent, a sign here always ends the literal, so "2-3" yields
                ' "2".
                Case ")", "^", "*", "/", "+", "-"
                    UkazatelFunkce = UkazatelFunkce - 1
                    EofNum = -1
                    Exit Do

                Case Else
                    ErrNum = -1
                    Exit Do

            End Select
        Loop

        ' TypZnam is put in front only after scanning, so it never affects the decimal-point or
        ' exponent checks.
        If TypZnam <> "" Then z = TypZnam & z
    End Sub

    ''' <summary>
    ''' Skips spaces. When z is "+" or "-", the first non-space character is consumed as well;
    ''' otherwise the position is left on it. EofNum is set only if the position is already past
    ''' DelkaFunkce on entry. Inside the loop, a read past the end returns an empty string, which
    ''' ends the loop.
    ''' </summary>
    Public Sub Znamenko(ByRef z As String, ByVal strFormula As String, ByRef UkazatelFunkce As Integer, ByRef EofNum As Integer)
        Dim Znak As String

        If UkazatelFunkce > DelkaFunkce Then EofNum = -1 : Exit Sub

        Do
            Znak = UCase(Mid(strFormula, UkazatelFunkce, 1))
            UkazatelFunkce = UkazatelFunkce + 1
            Select Case Znak
                Case " "
                Case Else
                    If z <> "+" And z <> "-" Then UkazatelFunkce = UkazatelFunkce - 1
                    Exit Do
            End Select
        Loop
    End Sub

    ''' <summary>
    ''' Appends every non-space character to z until an operator or parenthesis, which is left
    ''' unread, so "SIN (X)" gives "SIN" with the position on "(". Reaching the end of the formula
    ''' returns without setting any flag, unlike Cislo2.
    ''' </summary>
    Public Sub Identifikator(ByRef z As String, ByVal strFormula As String, ByRef UkazatelFunkce As Integer)
        Dim Znak As String

        Do
            If UkazatelFunkce > DelkaFunkce Then Exit Sub

            Znak = UCase(Mid(strFormula, UkazatelFunkce, 1))
            UkazatelFunkce = UkazatelFunkce + 1

            Select Case Znak
                Case " "
                Case ")", "(", "^", "*", "/", "+", "-"
                    UkazatelFunkce = UkazatelFunkce - 1
                    Exit Do
                Case Else
                    z = z & Znak
            End Select

        Loop
    End Sub

End Module
End Namespace
