Namespace Torlafen.Net
Partial Module M05_Common

    '******************************************************************
    'Purpose: Retrives the version of executable that is required for the version of data
    'Inputs:  intVersionBDT-> The version of data
    'Outputs: GetRequiredVersionEXE-> The required version of executable
    '******************************************************************
    Public Function GetRequiredVersionEXE(ByVal intVersionBDT As Integer) As Integer
        Dim Ret As Integer

        ' Cases are tested top-down and the first match wins, so thresholds must stay in
        ' descending order. 8104 falls to 8003, and anything below 5000, including zero or
        ' negative, gives 4000.
        Select Case intVersionBDT
            Case Is >= 11001
                Ret = 11001
            Case Is >= 10300
                Ret = 10300
            Case Is >= 10200
                Ret = 10200
            Case Is >= 10004
                Ret = 10004
            Case Is >= 10000
                Ret = 10000
            Case Is >= 8202
                Ret = 8202
            Case Is >= 8106
                Ret = 8106
            Case Is >= 8105
                Ret = 8105
            Case Is >= 8003
                Ret = 8003
            Case Is >= 8000
                Ret = 8000
            Case Is >= 7600
                Ret = 7600
            Case Is >= 7500
                Ret = 7500
            Case Is >= 7400
                Ret = 7400
            Case Is >= 7300
                Ret = 7300
            Case Is >= 7200
                Ret = 7200
            Case Is >= 7100
                Ret = 7100
            Case Is >= 7000
                Ret = 7000
            Case Is >= 6000
                Ret = 6000
            Case Is >= 5000
                Ret = 5000
            Case Else
                Ret = 4000
        End Select

        GetRequiredVersionEXE = Ret
    End Function

    '******************************************************************
    'Purpose: Sets the color of stream in flowsheet
    'Inputs:  StrmPos-> The position of stream
    'Outputs: -
    '******************************************************************
    Public Sub SetColor_Strm(ByVal StrmPos As Integer)
        ' Abs lets a negative position reset that stream to the background colour and stop at the
        ' next line. Position 0 also resets and stops there.
        BDT.SColor(Math.Abs(StrmPos)) = CFG.BColor
        If StrmPos < 1 Then Exit Sub
        BDT.SColor(StrmPos) = GetStrmColor(StrmPos)
        ' The zero-flow colour applies only once the model is solved. G_ZeroFlowC sets it for
        ' every stream, otherwise only for streams whose OutV tests as zero.
        If Not BDT.Solved Then Exit Sub
        If G_ZeroFlowC Then BDT.SColor(StrmPos) = CFG.SColorZF
        If IsEQZero(BDT.Strm.OutV(StrmPos)) Then BDT.SColor(StrmPos) = CFG.SColorZF
    End Sub

    '******************************************************************
    'Purpose: Retrives the color of stream according to its type
    'Inputs:  StrmPos-> The position of stream
    'Outputs: GetStrmColor-> The color of stream
    '******************************************************************
    Public Function GetStrmColor(ByVal StrmPos As Integer) As Integer
        Dim Ret As Integer = 0

        ' The order sets priority: a stream flagged both EnS and HyS gets SColorH, and SColorM
        ' only goes to a stream whose MS entry points to itself.
        If BDT.EnS(StrmPos) = 1 Then
            Ret = CFG.SColorH
        ElseIf BDT.HyS(StrmPos) = 1 Then
            Ret = CFG.SColorHy
        ElseIf BDT.MS(StrmPos) = StrmPos Then
            Ret = CFG.SColorM
        Else
            Ret = CFG.SColorD
        End If

        GetStrmColor = Ret
    End Function

    '******************************************************************
    'Purpose: This Sub resposible to handle any error in code and notify to user
    'Inputs:  proc (the name of procedure that error occurred in that)
    'Outputs: -
    '******************************************************************
    Public Sub QuitProcess(ByVal proc As String)       '2.4.9
        Dim msg As String

        ' Err.Number and Err.Description are read below, so this must be called while Err still
        ' holds the failing error. Resume and On Error statements reset it.
        msg = M11_DESC2.Msg(805, -1) & "  "    'Execution of the procedure
        msg = msg & proc & vbCrLf & vbCrLf   'Was interrupted because of error
        msg = msg & M11_DESC2.Msg(806, -1) & "  "    'Error Number
        msg = msg & Err.Number & vbCrLf
        msg = msg & M11_DESC2.Msg(807, -1) & "  "    'Error Description
        msg = msg & Err.Description & vbCrLf & vbCrLf
        msg = msg & vbCrLf & M11_DESC2.Msg(1507, -1) 'The Project should be reloaded. 

        Call ShowError(msg, GetTaskCapt(False, True))
    End Sub

    '******************************************************************
    'Purpose: Retrives the name of the first free variable
    'Inputs:  TheType->The type of variable
    '         TheName->The name that is free for variable
    'Outputs:  -
    '******************************************************************
    Public Sub FreeName(ByVal TheType As String, ByRef TheName As String)         '2.2.1.8
        ' The search for a free name starts at n + 1. Type codes are matched exactly and
        ' case-sensitively, and an unknown code leaves TheName as passed in.
        Select Case TheType
            Case "C"
                TheName = GetFreeName("C", BDT.C.ID, BDT.C.n + 1)
            Case "R"
                TheName = GetFreeName("R", BDT.Reac.ID, BDT.Reac.n + 1)
            Case "F"
                TheName = GetFreeName("F", BDT.F.ID, BDT.F.n + 1)
            Case "S"
                TheName = GetFreeName("S", BDT.Strm.ID, BDT.Strm.n + 1)
            Case "T"
                TheName = GetFreeName("T", BDT.T.ID, BDT.T.n + 1)
            Case "P"
                TheName = GetFreeName("P", BDT.P.ID, BDT.P.n + 1)
            Case "X"
                TheName = GetFreeName("X", BDT.X.ID, BDT.X.n + 1)
            Case "EPS"
                TheName = GetFreeName("EPS", BDT.Eps.ID, BDT.Eps.n + 1)
            Case "V"
                TheName = GetFreeName("V", BDT.A.ID, BDT.A.n + 1)
            Case "SRC"
                TheName = GetFreeName("SRC", src.ID, src.n + 1)
        End Select
    End Sub


    '******************************************************************
    'Purpose: Changes the name of variables during import and edit ID
    'Inputs:  TheType->The type of variable
    '         TheName->The name that is modified
    'Outputs:  -
    '******************************************************************
    Public Sub PutName(ByVal TheType As String, ByVal TheName As String)       '2.2.1.8
        ' Writes into the last counted slot (index n), so the new item must already be counted
        ' before it is renamed. There is no "S" case, so stream IDs are not changed here.
        Select Case TheType
            Case "C"
                BDT.C.ID(BDT.C.n) = TheName
            Case "R"
                BDT.Reac.ID(BDT.Reac.n) = TheName
            Case "F"
                BDT.F.ID(BDT.F.n) = TheName
            Case "T"
                BDT.T.ID(BDT.T.n) = TheName
            Case "P"
                BDT.P.ID(BDT.P.n) = TheName
            Case "X"
                BDT.X.ID(BDT.X.n) = TheName
            Case "EPS"
                BDT.Eps.ID(BDT.Eps.n) = TheName
            Case "V"
                BDT.A.ID(BDT.A.n) = TheName
            Case "SRC"
                src.ID(src.n) = TheName
        End Select
    End Sub

    '******************************************************************
    'Purpose: This procedure, caues to close all form relative to target
    'Inputs:  -
    'Outputs: -
    '******************************************************************
    Public Sub CloseTargets() '2.2.6.26
        TRG = CType(CloneObj(TRG_Init), TypeTRG)
        ' Set after the reset so the value taken from TRG_Init does not overwrite it.
        TRG.n_Old = -1
    End Sub

    '******************************************************************
    'Purpose: Rerives the target error for represent
    'Inputs:  TheType->Type of target specified
    '         TheErr->The error of target
    'Outputs:  ErrStr->The target error that rerived for represent
    '******************************************************************
    Public Function GetErrStr(ByVal TheType As String, ByVal TheErr As Double) As String
        Dim ErrStr As String

        ' Only type ValTP.M gets text, compared after upper-casing TheType. All other types give
        ' "".
        If UCase(TheType) = ValTP.M Then
            If IsGEZero(TheErr) Then
                ' Commas become dots so the output does not depend on the culture's decimal
                ' separator.
                ErrStr = CStr(TheErr.ToString.Replace(","c, "."c))
                ErrStr = GetAdjustedStr(ErrStr, 14)
            Else
                ' A negative error is shown as its magnitude followed by "%", so -2.5 is built
                ' from "2.5" plus "%". A non-negative error has no sign or unit.
                ErrStr = CStr(Math.Abs(TheErr).ToString.Replace(","c, "."c))
                ErrStr = GetAdjustedStr(ErrStr, 14) & "%"
            End If
        Else
            ErrStr = ""
        End If

        GetErrStr = ErrStr
    End Function

    '******************************************************************
    'Purpose: This procedure caues to rerive the heater ID or heater node ID
    '         for represent in report
    'Inputs:  strHNode-> type of data user request, heater node ID or heater ID?
    'Outputs: GetHNodePos-> the desired ID (the node ID or heater ID?)
    '******************************************************************
    Public Function GetHNodePos(ByVal strHNode As String) As Integer
        Dim Ret As Integer, i As Integer

        Ret = 0
        ' Returns the position within the HNode list, not within Node. The match ignores case, the
        ' first match wins and 0 means not found.
        For i = 1 To BDT.HNode.n
            If UCase(strHNode) = UCase(BDT.Node.ID(BDT.HNode.Node(i))) Then Ret = i : Exit For
        Next i

        GetHNodePos = Ret
    End Function

    '******************************************************************
    'Purpose: This procedure zones data of flowesheet in alphabetical order
    'Inputs:  -
    'Outputs: -
    '******************************************************************
    Public Sub SortStreams()            '2.4.6
        Dim i As Integer, s As TypeBDT
        ' With no streams SPOS is left as it was.
        If BDT.Strm.n < 1 Then Return
        s = New TypeBDT
        s = CType(CloneObj(BDT), TypeBDT)
        ' Only the clone's ID array is sorted, so BDT keeps its order and SPOS maps sorted rank to
        ' original position. IDs "B", "A", "C" at 1 to 3 give SPOS = 2, 1, 3.
        System.Array.Sort(s.Strm.ID)
        ReDim SPOS(BDT.Strm.n)
        For i = 1 To BDT.Strm.n
            ' IndexOf returns the first match, so a repeated ID maps every copy to the same
            ' position.
            SPOS(i) = System.Array.IndexOf(BDT.Strm.ID, s.Strm.ID(i))
        Next i
        s = CType(CloneObj(BDT_Init), TypeBDT)
    End Sub

    '******************************************************************
    'Purpose: Changes lines of variables and CELL$ according to new position of streams in BDT after re-arrangment of streams
    'Inputs:  strFormula-> The formula that should be checked (before re-arrangment of streams)
    '         StrmPos-> The current position of specified stream for re arrangment in BDT 
    '         StrmPos2-> The new position of specified stream in BDT
    'Outputs: ChangeStrmIdxUE->variable of stream that has been changed according to counter
    '******************************************************************
    Public Function ChangeStrmIdxUE(ByVal strFormula As String, ByVal StrmPos As Integer, ByVal StrmPos2 As Integer) As String
        Dim Answer As String, Head As String, StrVar As String
        Dim Ret As String, strType As String, strDat As String, strSubIdx As String
        Dim V As Integer, PB As Integer, PE As Integer, NewPB As Integer, NewPE As Integer, PP As Integer

        Dim strD As String = strFormula
        ' The formula is trimmed and upper-cased before scanning, so the returned text is always
        ' upper case and type letters match only as "S" and "C".
        Answer = UCase(Trim(strD))
        ' An empty or blank formula leaves the return value unset, so the caller gets Nothing
        ' rather than "".
        If Answer = "" Then Exit Function
        Head = ""
        ' Each pass takes the text between "[" and "<" as the type and the text between "<" and
        ' ">" as the index, rebuilds that token and continues after it. The loop ends when either
        ' part is missing, and the rest is appended unchanged at 287.
        Do
            Ret = GetSubstring(Answer, "[", "<", PB, 0)
            If Ret = "" Then Exit Do

            Dim strE As String = Answer
            StrVar = GetSubstring(strE, "<", ">", NewPB, NewPE)
            If StrVar = "" Then Exit Do

            strType = Ret : strSubIdx = StrVar
            PP = InStr(StrVar, ":")

            If strType = "S" Then
                ' Only the leading number of a stream index is compared. Moving stream 3 to 7
                ' turns "[S<3>]" into "[S<7>]".
                V = CInt(Val(StrVar))
                If StrmPos = V Then strSubIdx = Trim(StrmPos2.ToString)
            ElseIf strType = "C" Then
                ' A component index has the form stream:component. Only the stream part is
                ' replaced and the ":" tail is kept, so "[C<3:2>]" becomes "[C<7:2>]". Other types
                ' pass through unchanged.
                V = CInt(Val(Left(StrVar, PP - 1)))
                If StrmPos = V Then
                    strSubIdx = Trim(StrmPos2.ToString) & Mid(StrVar, PP)
                End If
            End If

            Head = Head & Left(Answer, PB - 1) & "[" & strType & "<" & strSubIdx & ">]"
            Answer = Mid(Answer, NewPE + 1)
        Loop

        If Answer <> "" Then Head = Head & Answer
        ChangeStrmIdxUE = Head
    End Function

    '******************************************************************
    'Purpose: Changes the variables within different members of current group
    'Inputs:  GroupPos->Specifies the position of group that different members are within that
    '         QTP->Type of variable
    '         QID->ID of variable within table of group
    '         CID->ID of component within table of group
    '         VarPos->The current position of variable within BDT
    '         VarPos2->The new position of variable within BDT
    'Outputs: -
    '******************************************************************
    Public Sub ChangeVarIdxGrp(ByVal GroupPos As Integer, ByVal QTP As String, ByVal QID As String, ByVal CID As String, ByVal VarPos As Integer, ByVal VarPos2 As Integer) '2.8.7
        Dim NGM As Integer, i As Integer
        ' Nothing is changed for a group position below 1, a blank type or an old position of
        ' zero.
        If GroupPos < 1 Then Exit Sub
        If Trim(QTP) = "" Then Exit Sub
        If VarPos = 0 Then Exit Sub

        NGM = GetNGM(GroupPos)

        For i = 1 To NGM
            ' Member column 0 holds the type and is matched exactly, case included.
            If BDT.Group.Memb(GroupPos, i, 0) = QTP Then
                Select Case QTP
                    Case "C", "RE"
                        ' For "C" and "RE" members QID takes precedence. When it is set only
                        ' column 1 is re-indexed, otherwise column 2. With neither set the whole
                        ' group is left unchanged.
                        If QID = "" And CID = "" Then Exit Sub
                        If QID <> "" Then
                            If Val(BDT.Group.Memb(GroupPos, i, 1)) = VarPos Then BDT.Group.Memb(GroupPos, i, 1) = Trim(VarPos2.ToString)
                        ElseIf CID <> "" Then
                            If Val(BDT.Group.Memb(GroupPos, i, 2)) = VarPos Then BDT.Group.Memb(GroupPos, i, 2) = Trim(VarPos2.ToString)
                        Else
                            Continue For
                        End If
                    Case Else
                        ' Other types keep their index in column 1 only. The comparison is
                        ' numeric, so a stored "03" matches 3 and is rewritten.
                        If Val(BDT.Group.Memb(GroupPos, i, 1)) = VarPos Then BDT.Group.Memb(GroupPos, i, 1) = Trim(VarPos2.ToString)
                End Select
            End If
        Next i
    End Sub

    '******************************************************************
    'Purpose: Cares to rerive the appropriate format for formating on value
    'Inputs:  dblVal-> The value that want to be formated
    'Outputs: GetFormat-> The appropriate format for value
    '******************************************************************
    Public Function GetFormat(ByVal dblVal As Double, Optional ByVal Zero As Double = 0.00001) As String
        GetFormat = "0"
        If Math.Abs(dblVal) <= Zero Then Exit Function

        ' Bands are tested top-down, and a magnitude at or below Zero gives "0". 12.34 uses "00.0"
        ' and prints "12.3", 0.05 uses "0.0000" and prints "0.0500", and values from 100 up to 1E7
        ' print as whole numbers. The last case is reached only when Zero is below 1E-9.
        Select Case Math.Abs(dblVal)
            Case Is >= 1000000000.0
                GetFormat = "0000E+00"
            Case Is >= 100000000.0
                GetFormat = "0000E+0"
            Case Is >= 10000000.0
                GetFormat = "0000E+0"
            Case Is >= 100.0
                GetFormat = "0"
            Case Is >= 10.0
                GetFormat = "00.0"
            Case Is >= 1.0
                GetFormat = "0.00"
            Case Is >= 0.1
                GetFormat = "0.000"
            Case Is >= 0.01
                GetFormat = "0.0000"
            Case Is >= 0.001
                GetFormat = "0.00000"
            Case Is >= 0.000000001
                GetFormat = "0.000E+0"
            Case Else
                GetFormat = "0.000E+00"
        End Select
    End Function

    '******************************************************************
    'Purpose: Cares to rerive the appropriate format for formating
    'Inputs:  dblVal-> The value that want to be formated
    'Outputs: GetFormat4-> The appropriate format for value
    '******************************************************************
    Public Function GetFormat4(ByVal dblVal As Double, Optional ByVal Zero As Double = 0.00001) As String
        GetFormat4 = "0"
        If Math.Abs(dblVal) <= Zero Then Exit Function

        ' Same banding with one more decimal in most bands: 12.346 uses "0.00" and prints "12.35",
        ' and whole numbers start at 1000.
        Select Case Math.Abs(dblVal)
            Case Is >= 1000000000.0
                GetFormat4 = "0000E+00"
            Case Is >= 10000000.0
                GetFormat4 = "0000E+0"
            Case Is >= 1000.0
                GetFormat4 = "0"
            Case Is >= 100.0
                GetFormat4 = "0.0"
            Case Is >= 10.0
                GetFormat4 = "0.00"
            Case Is >= 1.0
                GetFormat4 = "0.000"
            Case Is >= 0.1
                GetFormat4 = "0.0000"
            Case Is >= 0.01
                GetFormat4 = "0.00000"
            Case Is >= 0.001
                GetFormat4 = "0.000000"
            Case Is >= 0.000000001
                GetFormat4 = "0.0000E+0"
            Case Else
                GetFormat4 = "0.000E+00"
        End Select
    End Function

    '******************************************************************
    'Purpose: Rounds value to 1 digit
    'Inputs:  dblVal-> The value that want to be codified
    'Outputs: Round-> The rounded value
    '******************************************************************
    Public Function Round(ByVal dblVal As Double) As String
        ' Returns formatted text, not a Double, with GetFormat choosing the number of decimals.
        Dim strFmt As String = GetFormat(dblVal, 0.00001)
        Round = PutDot(Format$(dblVal, strFmt))
    End Function

    '******************************************************************
    'Purpose: Rounds value to 4 digits
    'Inputs:  dblVal-> The value that want to be codified
    'Outputs: Round4-> The rounded value
    '******************************************************************
    Public Function Round4(ByVal dblVal As Double) As String
        Dim strFmt As String = GetFormat4(dblVal, 0.00001)
        Round4 = PutDot(Format$(dblVal, strFmt))
    End Function

    '******************************************************************
    'Purpose: Rounds the literal value, based y specified digits
    'Inputs:  DVal-> the literal value that want to be rounded
    '         iPrecision->the digits that value should be rounded based that
    'Outputs: RoundAdv-> The rounded value
    '******************************************************************
    Public Function RoundAdv(ByVal DVal As Double, Optional ByVal iPrecision As Integer = 0) As Double '2.0
        Dim i As Integer, lsRet As String, LeadZero As Double, CurNum As String, lsDouble As String, NegVal As Boolean, lsDec As String
        Dim Ret As Double

        ' Any non-negative precision is handled entirely by FmtVal and returns from here. The
        ' string work below only runs for negative precision.
        If iPrecision >= 0 Then
            lsDouble = Trim(FmtVal(DVal, 20, iPrecision, "", 0))
            Ret = CDbl(lsDouble)
            GoTo FinExit
        End If

        ' Str gives exponent notation for very large or very small magnitudes, which the digit
        ' slicing below cannot split, so those values come back unchanged.
        If InStr(Trim(Str(DVal)), "E") > 0 Then
            Ret = DVal
            GoTo FinExit
        End If

        'convert dobule to string to process more easily
        lsDouble = Trim(Str(DVal))

        'Extract integer part
        If InStr(1, lsDouble, ".") = 0 Then
            If iPrecision >= 0 Then
                Ret = DVal
                GoTo FinExit
            End If
            lsRet = lsDouble
            lsDec = ""
        Else
            ' Str always writes a period as decimal point whatever the culture, so splitting on
            ' "." matches its output.
            lsRet = Mid(lsDouble, 1, InStr(1, lsDouble, ".") - 1)
            lsDec = Mid(lsDouble, InStr(1, lsDouble, "."))
        End If

        If DVal < 0.0# Then NegVal = True

        If iPrecision >= 0 Then
            If Len(lsDec) > iPrecision + 1 Then
                CurNum = Mid(lsDec, iPrecision + 2, 1)
                Select Case CurNum
                    Case "0", "1", "2", "3", "4"
                        lsDec = Mid(lsDec, 1, iPrecision + 1)
                    Case "5", "6", "7", "8", "9"
                        LeadZero = 0.1
                        If iPrecision < 1 Then LeadZero = 1
                        For i = 1 To iPrecision - 1
                            LeadZero = 0.1 * LeadZero
                        Next
                        lsDec = Trim(Str(Val(Mid(lsDec, 1, iPrecision + 1)) + LeadZero))
                        If Mid(lsDec, 1, 1) = "1" Then
                            If NegVal Then
                                lsRet = Trim(Str(Val(lsRet) - 1))
                            Else
                                lsRet = Trim(Str(Val(lsRet) + 1))
                            End If
                            lsDec = ""
                        Else
                            lsDec = "." & Mid(lsDec, 2)
                        End If
                    Case Else
                End Select
            End If
        Else
            ' Negative precision rounds the integer part to tens, hundreds and so on, half away
            ' from zero, and drops the decimals. 1250 with -2 gives 1300, and -1250 gives -1300.
            lsRet = lsDouble
            If InStr(1, lsDouble, ".") > 0 Then lsRet = Mid(lsDouble, 1, InStr(1, lsDouble, ".") - 1)
            lsDec = ""
            ' With fewer characters than places to clear, the integer part is kept unchanged, so
            ' 45 with -3 stays 45.
            If Len(lsRet) >= (0 - iPrecision) Then
                CurNum = Mid(lsRet, Len(lsRet) + iPrecision + 1, 1)

                Select Case CurNum
                    Case "0", "1", "2", "3", "4"
                        lsRet = Mid(lsRet, 1, Len(lsRet) + iPrecision) & New String("0"c, 0 - iPrecision)
                    Case "5", "6", "7", "8", "9"
                        LeadZero = 1.0#
                        For i = -1 To iPrecision Step -1
                            LeadZero = LeadZero * 10
                        Next i
                        If NegVal Then LeadZero = -LeadZero
                        lsRet = Mid(lsRet, 1, Len(lsRet) + iPrecision) & New String("0"c, 0 - iPrecision)
                        lsRet = Trim(Str(Val(lsRet) + LeadZero))
                    Case Else
                End Select
            End If
        End If

        'Reassemble newly rounded value
        Ret = Val(lsRet & lsDec)
        'truncation error
        If Ret = 0 Then GoTo FinExit
        ' Puts the sign back when the digit work left a positive result for a negative input. A
        ' zero result is returned as is.
        If NegVal = True And Ret > 0# Then Ret = -1 * Ret

FinExit:
        RoundAdv = Ret
        Exit Function
    End Function

    '******************************************************************
    'Purpose: Rounds a value to a certain number of digits
    'Inputs:  dblVal-> the number to be rounded off
    '         sigfig-> the number of digits desired after rounding
    'Outputs: RoundOff-> The rounded value
    '******************************************************************
    Public Function RoundOff(ByVal dblVal As Double, ByVal sigfig As Integer) As Double    '2.4.6
        Dim Sg As Integer, Fac As Double

        Sg = Math.Sign(dblVal)
        Fac = 1.0
        ' Zero skips the scaling because Log(0) is minus infinity. The sign is removed first
        ' because Log of a negative number is NaN, and it is restored at 532.
        If Sg <> 0 Then
            Dim lngLog As Double = Math.Log(10.0)
            dblVal = (Sg * dblVal)
            ' Scales so the first sigfig digits sit left of the point. For 1234.5 with sigfig 2,
            ' Floor(Log10) is 3, Fac is 0.01 and the result is 1200. Math.Round rounds halves to
            ' even, so 2500 with sigfig 1 gives 2000, not 3000.
            Fac = 10.0 ^ (sigfig - Math.Floor(Math.Log(dblVal) / lngLog) - 1.0)
            dblVal = (Sg * dblVal)
        End If
        RoundOff = Math.Round(dblVal * Fac) / Fac
    End Function

    '******************************************************************
    'Purpose: This procedure caues to rerive the regenerator node ID or regenerator ID
    '         for represent in report
    'Inputs:  strRNode-> type of data user request, regenerator node ID or regenerator ID?
    'Outputs: GetRNodePos-> the desired ID (the node ID or regenerator ID?)
    '******************************************************************
    Public Function GetRNodePos(ByVal strRNode As String) As Integer
        Dim Ret As Integer, i As Integer

        Ret = 0
        ' Returns the position within the RNode list, not within Node. The match ignores case, the
        ' first match wins and 0 means not found.
        For i = 1 To BDT.RNode.n
            If UCase(strRNode) = UCase(BDT.Node.ID(BDT.RNode.Node(i))) Then Ret = i : Exit For
        Next i

        GetRNodePos = Ret
    End Function

    '******************************************************************
    'Purpose: Rerives the font size of streams in flowsheet
    'Inputs:  FSize-> The size of font on flowsheet
    'Outputs: GetStrmFSize->The appropriate size for font
    '******************************************************************
    Public Function GetStrmFSize(ByVal FSize As Integer) As Single  '2.1.2.[O3]
        ' 3 is added to FSize before scaling by the mean zoom factor. FSize 7 at FactX = FactY =
        ' 1.5 gives 15.
        GetStrmFSize = LimitFSize(CSng((3 + FSize) * (ZM.FactX + ZM.FactY) / 2.0#))
    End Function

    '******************************************************************
    'Purpose: This procedure controls that font size should be vary, 
    '         dependent on rate of zoom-in or zoom-out
    'Inputs:  FSize-> Font size of requester procedure
    'Outputs:  LimitFSize-> Font size should be vary, dependent on rate of zoom-in or zoom-out
    '******************************************************************
    Public Function LimitFSize(ByVal FSize As Single) As Single         '2.1.2.[O3]
        ' The floor keeps the size positive, as a GDI+ Font rejects a size of zero or less.
        If FSize < 0.01 Then
            LimitFSize = 0.01
        ElseIf FSize > 2160 Then
            LimitFSize = 2160
        Else
            LimitFSize = FSize
        End If
    End Function

    '******************************************************************
    'Purpose: Rerives the font size of nodes in flowsheet
    'Inputs:  FSize-> The size of font on flowsheet
    'Outputs: GetNodeFSize->The appropriate size for font
    '******************************************************************
    Public Function GetNodeFSize(ByVal FSize As Single) As Single        '2.1.2.[O2]
        ' Node text uses three times FSize with no offset. FSize 2 at zoom 1 gives 6.
        GetNodeFSize = LimitFSize(CSng(3.0F * FSize * (ZM.FactX + ZM.FactY) / 2.0#))
    End Function

End Module
End Namespace
