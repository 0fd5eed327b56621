Option Strict Off
Option Explicit On

Namespace Torlafen.Net
Partial Module M33_Tests

    ''' <summary>
    ''' True when any UDE in use refers to the stream at StrmPos in any form that IsInUDE checks for
    ''' type S.
    ''' </summary>
    Public Function IsStrmUDE(ByVal StrmPos As Integer) As Boolean

        Dim i, nUDE, nu As Integer
        '
        nUDE = BDT.UDE.n
        For i = 1 To nUDE
            ' Only slots with Used = 1 are searched; the other slots are skipped.
            If BDT.UDE.Used(i) = 1 Then
                ' Reset on each pass because IsInUDE can write back through its ByRef argument (it
                ' does for type N). For "S" the value is not read.
                nu = 0
                If IsInUDE(BDT.UDE.Body(i), "S", StrmPos, nu) Then
                    '
                    Return True
                End If
            End If
        Next i
        '
        Return False

    End Function

    Public Function IsNodeFree(ByVal NodePos As Integer) As Boolean
        '----------------------------------------------
        ' To test if a node is free
        '-------------------------------
        ' Arguments:
        '     NodePos       :I      Index of node in Node collection
        '     IsNodeFree  :O      True if free
        '--- History ---------------------------------------------
        '2009-01-18. Created.
        '---------------------------------------------------------
        Dim Msg_Renamed As String
        Dim IsFree As Boolean

        IsFree = True
        '

        If NodePos > 0 AndAlso BDT.Node.nInS(NodePos) > 0 Then
            ' A node with nInS above zero is refused with a message. AndAlso keeps nInS from being
            ' indexed for positions below 1.
            Msg_Renamed = Msg(50, -1) + " " + BDT.Node.ID(NodePos) + ": " + vbCrLf + Msg(316, -1)
            ShowError(Msg_Renamed, GetTaskCapt(False, True))
            IsFree = False
        Else
            ' Positions below 1 are refused without any message.
            If NodePos < 1 Then
                IsFree = False
            Else
                ' IsRNodeFree is checked first, so the confirmation is shown only when it passes.
                If Not IsRNodeFree(NodePos, True) Then
                    IsFree = False
                Else
                    Msg_Renamed = Msg(317, -1) + " '" + BDT.Node.ID(NodePos) + "' ?"
                    ' The answer to the confirmation decides the result, so declining returns
                    ' False.
                    IsFree = AnswerIsOK(GetTaskCapt(False, True), Msg_Renamed, 1)
                End If
            End If
        End If
        '
        Return IsFree

    End Function

    Public Function GetFreeName(ByVal TheType As String, ByVal Vect() As String,
                                 ByVal Index As Integer) As String
        '--- Purpose: returns a free name of a given type
        '    ("M21" for instance) which is unique among names
        '    in Vect(), excluding name at Index.
        '--- Arguments:
        '    TheType:  Request type of unique name
        '    Vect():   Vector of strings grouping the name
        '              of all elements of given type.
        '    Index:    Index of name to exclude from check
        '--- Dimensions:
        '    Vect(0:n) where n <= element count
        '--- History:
        '2002-06-17. Created.
        '2002-09-29. Revised, if max count is adequate, not
        '            incremented, after deletion of alternate.
        '2002-11-28. Revised with GetVectorIdx() of Libra3.
        '2005-11-14. Adapted from ShapeNo2() from OPSIM.
        '---------------------------------------------------

        Dim i, iMax As Integer
        Dim X As Double
        Dim Digits(0) As String

        GetFreeName = ""
        iMax = 0

        For i = 1 To UBound(Vect)
            ' The prefix match ignores case. Index 0 of Vect is not scanned. Index plays no part
            ' in this scan; only IsNameUnique uses it.
            If InStr(UCase(Vect(i)), UCase(TheType)) = 1 Then
                Dim n1 = Mid(Vect(i), Len(TheType) + 1)
                If IsAppDbl(n1, X) Then
                    If X < Max.NS + 1 Then
                        iMax = CInt(X)
                        ' Only whole, positive numbers below Max.NS + 1 mark a slot. "M2.5" is
                        ' skipped because CInt gives 2, which differs from 2.5.
                        If iMax = X And iMax > 0 Then
                            If iMax > UBound(Digits) Then
                                ' Digits grows to the highest number seen. Each number is stored
                                ' at its own index, so gaps stay empty.
                                ReDim Preserve Digits(iMax)
                            End If
                            Digits(iMax) = iMax.ToString
                        End If
                    End If
                End If
            End If
        Next i

        Dim D1 = UBound(Digits)
        ' One extra slot past the highest number guarantees an empty candidate. For M1, M2 and M4
        ' the first try is M3. For M1 and M2 it is M3 from the added slot.
        ReDim Preserve Digits(D1 + 1)

        For i = 1 To UBound(Digits)
            If Digits(i) = "" Then
                GetFreeName = TheType & i

                ' A candidate that fails IsNameUnique is passed over, but it stays the return
                ' value if no later one passes.
                If IsNameUnique(TheType & i, TheType, Index, False) Then
                    Exit For
                End If

            End If
        Next i

    End Function

    Public Function GetFreeName2(ByVal StartID As String,
                                 ByVal CurrID() As String,
                                 ByVal nID As Integer) As String
        Dim i, idx As Integer
        Dim Res, ID As String
        '
        ID = ""
        '
        For i = 1 To nID + 1
            ' Trying nID + 1 names means one is free whenever CurrID holds no more than nID of
            ' them. With S1 to S3 taken and nID = 3, S4 is returned.
            ID = StartID & i
            idx = GetVectorIdx(1, ID, CurrID)
            ' A GetVectorIdx result of 0 is taken as the ID being absent from CurrID.
            If idx = 0 Then
                Res = ID
                GoTo FIN
            End If
        Next i
        '
        ErrBeep()
        '
FIN:    GetFreeName2 = Res
        '
    End Function

    Public Function IsFileNameFree(ByVal JustName As String,
           Optional NoWarning As Boolean = False) As Boolean
        '--- Purpose: Tests if a file name is free to use as
        '    a build-complete file name.
        '--- Argument:
        '    JustName:  File name without path and extension
        '    IsFileNameFree:  False if file name is reserved.
        '--- History:
        '1996-09-25. Created.
        '---------------------------------------------------

        Dim Msg_Renamed As String
        Dim UName As String
        '
        UName = UCase(Trim(BaseName(JustName)))
        ' The base name is compared after trimming and upper-casing. Any name ending in "@V" is
        ' also reserved.
        If UName = "RECON" Or UName = "REPORT" Or UName = "RUSER" Or
           UName = "TEMPOR" Or Right(UName, 2) = "@V" Then
            ' NoWarning only hides the message; the name is still refused.
            If Not NoWarning Then
                Msg_Renamed = Msg(940, -1) + vbCrLf +
                    "    RECON" + vbCrLf +
                    "    REPORT" + vbCrLf + vbCrLf + Msg(941, -1)
                ShowError(Msg_Renamed, "")
            End If
            Return False
        End If
        '
        Return True
        '
    End Function

    ''' <summary>
    ''' Only the digits 0-9 and the letters A-Z and a-z pass. Backspace (8), space and punctuation
    ''' return False.
    ''' </summary>
    Public Function IsLetter(ByVal KeyCode As Integer) As Boolean
        '--- Purpose: tests if KeyCode argument is a letter
        '    or a figure.
        '--- Arguments:
        '    KeyCode:   Argument of KeyPress() event procedure
        '    IsLetter:  True if argument is a letter or figure.
        '--- History:
        '1994-02-23. Created.
        '---------------------------------------------------
        If Chr(KeyCode) Like "[0-9]" Or
           Chr(KeyCode) Like "[A-Z]" Or
           Chr(KeyCode) Like "[a-z]" Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function IsValueTextOK(ByVal TheText As String) As Boolean
        '--- Purpose: return false if there is an error in
        '    the given text formatted as a value quantity.
        '--- Argument:
        '    TheText : String to test. Examples "1.3", "E5"
        '              accepted input: numbers and blank
        '              (no scale factor or effort variable)
        '--- History:
        '2004-08-27. Created.
        '2007-02-02. Accepts "3E5+5" this type
        '2014-02-24. Revised and simplified.
        '---------------------------------------------------
        Dim n, Pos1, Pos2 As Integer
        Dim Value As Double
        '
        TheText = TheText.ToUpper
        '
        n = TheText.Length - 1
        If n = 0 Then
            'Initialize with nul input string
            Return True
        End If

        ' Text that is no number yet may hold only what a number is typed with, so "-." or "1E"
        ' pass on the way to "-.5" or "1E5" while a word fails.
        If Not IsAppDbl(TheText, Value) AndAlso TheText Like "*[!0-9.,E+ -]*" Then
            Return False
        End If
        '
        n = 0
        ' The text was upper-cased above, so "e" counts as "E" here. More than one "." or more
        ' than one "E" rejects the text.
        n = GetCharCount(TheText, ".", 0)
        If n > 1 Then
            Return False
        End If
        '
        n = GetCharCount(TheText, "E", 0)
        If n > 1 Then
            Return False
        End If
        '
        Pos1 = 0
        Pos2 = 0
        '
        Pos1 = TheText.IndexOf("+"c)
        Pos2 = TheText.LastIndexOf("+"c)
        ' A "+" is allowed as a leading sign, after "E", or both. "+3E+5" passes with "E+" at
        ' index 2, while "3+5" fails because it has no "E+".
        Select Case GetCharCount(TheText, "+", 0)
            Case 0
                'No test required
            Case 1
                If Pos1 > 0 Then
                    Pos1 = TheText.IndexOf("E+")
                    If Pos1 < 1 Then
                        Return False
                    End If
                End If
            Case 2
                If Pos1 > 0 Then
                    Return False
                Else
                    Pos2 = TheText.IndexOf("E+")
                    ' With two signs the first is at index 0, so "E+" must start at index 2 or
                    ' later. "+E+5" fails with "E+" at index 1.
                    If Pos2 < 2 Then
                        Return False
                    End If
                End If
            Case Else
                Return False
        End Select
        '
        Pos1 = TheText.IndexOf("-"c)
        Pos2 = TheText.LastIndexOf("-"c)
        ' The same rules apply to "-". "-2.5E-3" passes with "E-" at index 4, while "2-3" fails.
        Select Case GetCharCount(TheText, "-", 0)
            Case 0
                'No test required
            Case 1
                If Pos1 > 0 Then
                    Pos1 = TheText.IndexOf("E-")
                    If Pos1 < 1 Then
                        Return False
                    End If
                End If
            Case 2
                If Pos1 > 0 Then
                    Return False
                Else
                    Pos2 = TheText.IndexOf("E-")
                    If Pos2 < 2 Then
                        Return False
                    End If
                End If
            Case Else
                Return False
        End Select
        '
        Return True
        '
    End Function

    Public Function IsErrorTextOK(ByVal TheText As String) As Boolean
        '--- Purpose: Return False if there is an error in the
        '    given text positive value, with or without a
        '    terminating percent sign.
        '--- Arguments:
        '    TheText : String to test.
        '    Example: "3.5%"
        '             accepted input: numbers and percent sign.
        '--- Note: Spaces are removed by the container function
        '    MdfColIfOK
        '--- History:
        '2013-10-23. Created in support of
        '    ioTF() TF column or ioCI() CI column.
        '---------------------------------------------------
        Dim Len_Renamed, Pos1, Pos2 As Integer
        Dim X As Double
        '
        Len_Renamed = TheText.Length - 1
        If Len_Renamed < 0 OrElse TheText = "." Then
            'Initialize with nul input string, or the point that starts ".5"
            Return True
        End If

        Pos1 = TheText.IndexOf("%"c)
        Pos2 = TheText.LastIndexOf("%"c)

        ' Without "%" the whole text must parse through IsAppDbl and pass IsGEZero.
        If Pos1 < 0 Then
            Return IsAppDbl(TheText, X) AndAlso IsGEZero(X)
        Else
            ' Only one "%" is allowed, and it must be the last character. "3.5%" passes, while
            ' "3%5" and "3.5%%" fail.
            If Pos2 <> Pos1 Then
                Return False
            Else
                If Pos2 < Len_Renamed Then
                    Return False
                Else
                    ' The sign is removed before parsing, so "3.5%" is checked as 3.5.
                    Return IsAppDbl(TheText.Replace("%", ""), X) AndAlso
                    IsGEZero(X)
                End If

            End If
        End If
        '
    End Function

    ''' <summary>
    ''' Returns True on the first reference found. The tests within a type only add matches, so
    ''' their order affects speed, not the result.
    ''' </summary>
    Public Function IsInUDE(ByVal strFormula As String,
                            ByVal VarTP As String, ByVal VarPos As Integer,
                            Optional ByRef RNodePos As Integer = 0) As Boolean
        '--- Purpose: returns a boolean value that tells if a
        '    particular variable is used in a given UDE.
        '--- Arguments:
        '    strFormula: UDE's computer formula
        '    VarTP:        Variable's identification number
        '                  type (S for stream, C for compo)
        '    VarPos:       Variable's position in variable
        '                  collection (see above)
        '    isInUDE:      Value that returns boolean result
        '--- Functions called:
        '    IsInUDE2
        '    IsInUDE3
        '    IsInUDE4
        '    IsInUDE5
        '--- History:
        '1994-08-20. Created, renamed IsVarInUDE from PC-CAPE
        '2013-04-22. Modified to handle skimmed formula
        '---------------------------------------------------

        If VarTP = "MF" Then VarTP = "S"
        If VarTP = "HF" Then VarTP = "S"
        If VarTP = "M" Then VarTP = "S"
        '
        Select Case VarTP
            ' MF, HF and M were folded into S above, so every stream quantity goes through this
            ' branch, which searches each of those tags.
            Case "S"
                '
                If IsSFlowInUDE(strFormula, VarPos) Then
                    Return True
                End If
                ' Exact patterns end in ">]" and prefix patterns end in ":". So stream 5 does not
                ' match "[S<55>]" or "[C<55:".
                If InStr(1, strFormula, "[S<" & VarPos & ">]") > 0 Then
                    Return True
                End If
                If InStr(1, strFormula, "[MF<" & VarPos & ">]") > 0 Then
                    Return True
                End If
                If InStr(1, strFormula, "[HF<" & VarPos & ">]") > 0 Then
                    Return True
                End If
                If InStr(1, strFormula, "[M<" & VarPos & ">]") > 0 Then
                    Return True
                End If

                ' A component reference whose first argument is this stream counts as a use of the
                ' stream.
                If InStr(1, strFormula, "[C<" & VarPos & ":") > 0 Then
                    Return True
                End If
                If IsInUDE3(strFormula, VarPos) Then
                    Return True
                End If
                If InStr(1, strFormula, "[SP2<" & VarPos & ">]") > 0 Then
                    Return True
                End If
                If InStr(1, strFormula, "[P2<" & VarPos & ">]") > 0 Then
                    Return True
                End If
                If IsInUDE4(strFormula, "S", VarPos) Then
                    Return True
                End If
                If IsInUDE5(strFormula, "S", "[#", VarPos) Then
                    Return True
                End If
            Case "C"
                If IsInUDE2(strFormula, "[C<", VarPos, 2) Then
                    'Ex. x=2*C<3:5>.
                    Return True
                End If
                If IsInUDE4(strFormula, "C", VarPos) Then
                    Return True
                End If
            Case "T"
                If InStr(1, strFormula, "[T<" & VarPos & ">]") > 0 Then
                    Return True
                End If
                If InStr(1, strFormula, "[SP<" & VarPos & ">]") > 0 Then
                    Return True
                End If
                If InStr(1, strFormula, "[WD2<" & VarPos & ":") > 0 Then
                    Return True
                End If
                If InStr(1, strFormula, "[WD3<" & VarPos & ":") > 0 Then
                    Return True
                End If
                If InStr(1, strFormula, "[WD4<" & VarPos & ":") > 0 Then
                    Return True
                End If
                If InStr(1, strFormula, "[WD5<" & VarPos & ":") > 0 Then
                    Return True
                End If

                If InStr(1, strFormula, "[WE2<" & VarPos & ":") > 0 Then
                    Return True
                End If
                If InStr(1, strFormula, "[WE3<" & VarPos & ":") > 0 Then
                    Return True
                End If
                If InStr(1, strFormula, "[WE4<" & VarPos & ":") > 0 Then
                    Return True
                End If
                If InStr(1, strFormula, "[WE5<" & VarPos & ":") > 0 Then
                    Return True
                End If

                If IsInUDE2(strFormula, "[EM<", VarPos, 2) Then
                    Return True
                End If
                If IsInUDE2(strFormula, "[F<", VarPos, 2) Then
                    Return True
                End If
                If IsInUDE2(strFormula, "[F2<", VarPos, 3) Then
                    Return True
                End If
                If IsInUDE2(strFormula, "[D<", VarPos, 3) Then
                    Return True
                End If
                'ST
                If IsInUDE2(strFormula, "[LMTD<", VarPos, 1) Then
                    Return True
                End If
                'HST
                If IsInUDE2(strFormula, "[LMTD<", VarPos, 2) Then
                    Return True
                End If
                'XConst
                If IsInUDE2(strFormula, "[LMTD<", VarPos, 3) Then
                    Return True
                End If
                'XVar
                If IsInUDE2(strFormula, "[LMTD<", VarPos, 4) Then
                    Return True
                End If
                'ST
                If IsInUDE2(strFormula, "[LMTD2<", VarPos, 1) Then
                    Return True
                End If
                'HST
                If IsInUDE2(strFormula, "[LMTD2<", VarPos, 2) Then
                    Return True
                End If
                'XConst
                If IsInUDE2(strFormula, "[LMTD2<", VarPos, 3) Then
                    Return True
                End If
                'XVar
                If IsInUDE2(strFormula, "[LMTD2<", VarPos, 4) Then
                    Return True
                End If
                'ST
                If IsInUDE2(strFormula, "[AMTD<", VarPos, 1) Then
                    Return True
                End If
                'HST
                If IsInUDE2(strFormula, "[AMTD<", VarPos, 2) Then
                    Return True
                End If
                'XConst
                If IsInUDE2(strFormula, "[AMTD<", VarPos, 3) Then
                    Return True
                End If
                'XVar
                If IsInUDE2(strFormula, "[AMTD<", VarPos, 4) Then
                    Return True
                End If
                '
                If IsInUDE4(strFormula, "T", VarPos) Then
                    Return True
                End If
                If IsInUDE2(strFormula, "[&", VarPos, 1) Then
                    Return True
                End If
                If IsInUDE2(strFormula, "[~", VarPos, 1) Then
                    Return True
                End If
                If IsInUDE5(strFormula, "T", "[#", VarPos) Then
                    Return True
                End If
            Case "P"
                If InStr(1, strFormula, "[P<" & VarPos & ">]") > 0 Then
                    Return True
                End If
                If InStr(1, strFormula, "[ST<" & VarPos & ">]") > 0 Then
                    Return True
                End If
                If InStr(1, strFormula, "[WD1<" & VarPos & ":") > 0 Then
                    Return True
                End If
                If IsInUDE2(strFormula, "[WD3<", VarPos, 2) Then
                    Return True
                End If
                If IsInUDE2(strFormula, "[WD4<", VarPos, 2) Then
                    Return True
                End If
                If IsInUDE2(strFormula, "[WD5<", VarPos, 2) Then
                    Return True
                End If
                If InStr(1, strFormula, "[WE1<" & VarPos & ":") > 0 Then
                    Return True
                End If
                If IsInUDE2(strFormula, "[WE3<", VarPos, 2) Then
                    Return True
                End If
                If IsInUDE2(strFormula, "[WE4<", VarPos, 2) Then
                    Return True
                End If
                If IsInUDE2(strFormula, "[WE5<", VarPos, 2) Then
                    Return True
                End If
                If IsInUDE2(strFormula, "[F<", VarPos, 3) Then
                    Return True
                End If
                If IsInUDE2(strFormula, "[F2<", VarPos, 4) Then
                    Return True
                End If
                If IsInUDE2(strFormula, "[D<", VarPos, 4) Then
                    Return True
                End If
                If IsInUDE4(strFormula, "P", VarPos) Then
                    Return True
                End If
                If IsInUDE5(strFormula, "P", "[#", VarPos) Then
                    Return True
                End If
                If InStr(1, strFormula, "[XPS<" & VarPos & ":") > 0 Then
                    Return True
                End If
                If InStr(1, strFormula, "[TPS<" & VarPos & ":") > 0 Then
                    Return True
                End If
                If InStr(1, strFormula, "[HPS<" & VarPos & ":") > 0 Then
                    Return True
                End If
            Case "X"
                If InStr(1, strFormula, "[X<" & VarPos & ">]") > 0 Then
                    Return True
                End If
                If IsInUDE2(strFormula, "[F<", VarPos, 4) Then
                    Return True
                End If
                If IsInUDE2(strFormula, "[WD1<", VarPos, 2) Then
                    Return True
                End If
                If IsInUDE2(strFormula, "[WD2<", VarPos, 2) Then
                    Return True
                End If
                If IsInUDE2(strFormula, "[WE1<", VarPos, 2) Then
                    Return True
                End If
                If IsInUDE2(strFormula, "[WE2<", VarPos, 2) Then
                    Return True
                End If
                If IsInUDE2(strFormula, "[D<", VarPos, 5) Then
                    Return True
                End If
                If IsInUDE2(strFormula, "[F2<", VarPos, 5) Then
                    Return True
                End If
                If IsInUDE4(strFormula, "X", VarPos) Then
                    Return True
                End If
                If IsInUDE5(strFormula, "X", "[#", VarPos) Then
                    Return True
                End If
                If IsInUDE2(strFormula, "[XPS<", VarPos, 2) Then
                    Return True
                End If
                If IsInUDE2(strFormula, "[TPS<", VarPos, 2) Then
                    Return True
                End If
                If IsInUDE2(strFormula, "[HPS<", VarPos, 2) Then
                    Return True
                End If
            Case "EPS"
                If InStr(1, strFormula, "[EPS<" & VarPos & ">]") > 0 Then
                    Return True
                End If
                If IsInUDE4(strFormula, "EPS", VarPos) Then
                    Return True
                End If
            Case "V"
                If InStr(1, strFormula, "[V<" & VarPos & ">]") > 0 Then
                    Return True
                End If
                If IsInUDE4(strFormula, "V", VarPos) Then
                    Return True
                End If
                If IsInUDE2(strFormula, "[@", VarPos, 1) Then
                    Return True
                End If
                If IsInUDE5(strFormula, "V", "[#", VarPos) Then
                    Return True
                End If
            Case "F"
                ' A position of zero or below is never searched for type F.
                If VarPos > 0 Then
                    If IsInUDE2(strFormula, "[EM<", VarPos, 1) Then
                        Return True
                    End If
                End If
            Case "R"
                Dim Vaup = VarPos 'argument reference
                ' For type R the node comes from the caller's RNodePos and the variable from
                ' VarPos, matching "[NR<node:var>]". Callers must set RNodePos first, since the
                ' default 0 only matches node 0.
                If InStr(1, strFormula, "[NR<" & RNodePos & ":" & Vaup & ">]") > 0 Then
                    Return True
                End If
                If IsInUDE4(strFormula, "R", VarPos) Then
                    Return True
                End If
            Case "N"
                ' For type N the position is written back through the ByRef RNodePos, so the
                ' caller's variable changes. The search then matches "[NR<node:" whatever variable
                ' follows.
                RNodePos = VarPos 'argument reference
                If InStr(1, strFormula, "[NR<" & RNodePos & ":") > 0 Then
                    Return True
                End If
                If IsInUDE4(strFormula, "N", VarPos) Then
                    Return True
                End If
            Case "E"
                If InStr(1, strFormula, "[Q<" & VarPos & ">]") > 0 Then
                    Return True
                End If
                If InStr(1, strFormula, "[HTC<" & VarPos & ">]") > 0 Then
                    Return True
                End If
            ' UE, UDE and UF all look for the same "[UE<n>]" reference.
            Case "UE", "UDE", "UF"
                If InStr(1, strFormula, "[UE<" & VarPos & ">]") > 0 Then
                    Return True
                End If
            ' Unknown types fall through and return False.
            Case Else
        End Select
        '
        Return False
        '
    End Function

    ''' <summary>
    ''' Searches every occurrence of strFunc and compares argument ArgPos inside its "&lt;...&gt;"
    ''' with VarPos. Stops at the first match.
    ''' </summary>
    Public Function IsInUDE2(ByVal strCode As String, ByVal strFunc As String,
                             ByVal VarPos As Integer, ByVal ArgPos As Integer) As Boolean
        '--- Purpose: tests if a variable is used in a
        '    User-Defined Expression. This function is used
        '    by IsInUDE procedure.
        '--- Arguments:
        '    strCode:    UDE formula with or without 2-braces
        '    strFunc:    String used in the UDE
        '    VarPos:       Position of variable in collection
        '    ArgPos:       Position of argument to compare
        '2008-01-18. Adapted to handle gap arguments.
        '2013-04-08. Numbering in 2-braces arguments starts
        '    at 1 like in BDT.Common() binary data table.
        '    Before 2013-04-08 had to start at 2.
        '---------------------------------------------------
        Dim Pos, pb, pe As Integer
        Dim Args() As String
        Args = New String() {}
        IsInUDE2 = False
        Do
            Pos = InStr(1, strCode, strFunc)
            '
            If Pos = 0 Then
                Exit Do
            End If
            '
            strCode = Mid(strCode, Pos)
            Dim Parse = GetSubstring(strCode, "<", ">", pb, pe)
            '
            LineDemount(Parse, Args, ":", "")
            '
            If ArgPos > UBound(Args) Then
                ' A reference with fewer arguments than ArgPos is padded. The missing argument is
                ' Nothing and Val reads it as 0, so it only matches VarPos 0.
                ReDim Preserve Args(ArgPos)
            End If
            '
            If Val(Args(ArgPos)) = VarPos Then
                IsInUDE2 = True
                Exit Do
            Else
                ' The search resumes at pb inside the cut text. pb must lie past position 1, or
                ' the same occurrence is found again and the loop does not end.
                strCode = Mid(strCode, pb)
            End If
            '
        Loop
        '
    End Function

    Public Function IsInUDE3(ByVal strFormula As String, ByVal StrmPos As Integer) As Boolean
        '--- Purpose: Tests if a stream variable is used in
        '    the formula of a given UDE.
        '--- Arguments:
        '    strFormula: Formula of UDE
        '    StrmPos:    Index of stream variable
        '--- History:
        '2002-08-07. Updated for special TF case, Data Loss
        '    Alternative.
        '2003-02-02. Updated for new DLAlt structure.
        '            Used on error release version 3.3.4.
        '2013-05-27. Adapted to handle number instead of name.
        '2013-09-11. Ok with SSTS Batch Sizing.
        '    Ok with Validation.
        '---------------------------------------------------
        IsInUDE3 = True
        ' The result is preset True, so each Exit Function below reports a match. Only falling
        ' through to the end gives False.
        If InStr(1, strFormula, "[D<" & StrmPos & ":") > 0 Then Exit Function
        If InStr(1, strFormula, "[D2<" & StrmPos & ":") > 0 Then Exit Function
        If InStr(1, strFormula, "[F2<" & StrmPos & ":") > 0 Then Exit Function
        ' MW is matched up to ">" only, without "]".
        If InStr(1, strFormula, "[MW<" & StrmPos & ">") > 0 Then Exit Function
        '
        IsInUDE3 = False
    End Function

End Module
End Namespace
