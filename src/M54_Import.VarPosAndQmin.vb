' Resolves variable type codes and identifiers to positions and counts in the BDT lists and
' related lists, stores measurement errors, builds columns of missing values, and maps a table of
' QMIN entries kept in two orderings. GetVarPos picks a lookup helper by type code, and for QMIN
' it goes through GetQminIdx, which scans GetQminName from 1 until it gets an empty name.
' GetQminName and GetQminDesc2 each return, through a ByRef argument, the matching index in the
' other ordering. The scan and count functions rely on each table having no gaps, since the first
' empty string ends them.
Namespace Torlafen.Net
Partial Module M54_Import

    ''' <summary>
    ''' The result is set only in the Case branches, so a type code with no branch returns 0.
    ''' </summary>
    Public Function GetVarPos(ByVal VarTP As String, ByVal VarID As String, Optional ByVal VarID2 As String = "") As Integer

        Select Case VarTP
            'StreamTP
            Case "S", "MF", "HF", "M"
                GetVarPos = GetItemPosition(1, VarID, BDT.Strm.ID)

                'Microscopic variables
            Case "C"
                ' Composition lookups search by VarID2, not VarID.
                GetVarPos = GetVectorIdx(1, VarID2, BDT.C.ID)
            Case "T"
                GetVarPos = GetItemPosition(1, VarID, BDT.T.ID)
            Case "P"
                GetVarPos = GetItemPosition(1, VarID, BDT.P.ID)
            Case "X"
                GetVarPos = GetVectorIdx(1, VarID, BDT.X.ID)
            Case "EPS"
                GetVarPos = GetVectorIdx(1, VarID, BDT.Eps.ID)
            Case "V"
                GetVarPos = GetItemPosition(1, VarID, BDT.A.ID)
            Case "E", "Q", "HTC"
                GetVarPos = GetVectorIdx(1, VarID, BDT.Exch.ID)
            Case "QMIN"
                GetVarPos = GetQminIdx(VarID)

                'Variables
            Case "N"
                GetVarPos = GetItemPosition(1, VarID, BDT.Node.ID)
            Case "RN"
                GetVarPos = GetRNodePos(VarID)
            Case "IMB" 'No ReacID
                ' IMB resolves against the node list exactly as N does.
                GetVarPos = GetItemPosition(1, VarID, BDT.Node.ID)
            Case "R"
                GetVarPos = GetVectorIdx(1, VarID, BDT.Reac.ID)
            Case "NR", "RE"
                ' Two steps: the reaction node position found from VarID is passed with VarID2 to
                ' GetNReacPos, and that second result replaces the first.
                GetVarPos = GetRNodePos(VarID)
                GetVarPos = GetNReacPos(GetVarPos, VarID2)
            Case "F"
                GetVarPos = GetVectorIdx(1, VarID, BDT.F.ID)

                'IntHF - HF lateral integration
            Case "F2" 'Optional check
                Dim NewVarID As String = VarID
                ' An identifier with no parenthesized part gets the pattern "*(*)" appended, so
                ' the Like-based search accepts any suffix ending in parentheses; for example
                ' "ABC" becomes "ABC*(*)", which matches "ABC1(2)".
                If Not NewVarID Like "*(*)" Then NewVarID = VarID & "*(*)"
                GetVarPos = GetVectorIdx_Like(1, NewVarID, IHF2.ID)
            Case "F4" 'Optional check
                Dim NewVarID As String = VarID
                If Not NewVarID Like "*(*)" Then NewVarID = VarID & "*(*)"
                GetVarPos = GetVectorIdx_Like(1, NewVarID, IHF4.ID)
            Case "F3" 'Optional check
                Dim NewVarID As String = VarID
                If Not NewVarID Like "*(*)" Then NewVarID = VarID & "*(*)"
                GetVarPos = GetVectorIdx_Like(1, NewVarID, IHF3.ID)

            Case "UE", "UDE", "UF"
                GetVarPos = GetVectorIdx(1, VarID, BDT.UDE.ID)

                'Complementary variables
            Case "SP"
                ' These complementary codes search the T, P, Strm, C and A lists with GetVectorIdx
                ' rather than GetItemPosition.
                GetVarPos = GetVectorIdx(1, VarID, BDT.T.ID)
            Case "ST"
                GetVarPos = GetVectorIdx(1, VarID, BDT.P.ID)
            Case "MW"
                GetVarPos = GetVectorIdx(1, VarID, BDT.Strm.ID)
            Case "MWC"
                GetVarPos = GetVectorIdx(1, VarID, BDT.C.ID)
            Case "@"
                GetVarPos = GetVectorIdx(1, VarID, BDT.A.ID)

                'Stream identifiers
            Case "&"
                GetVarPos = GetVectorIdx(1, VarID, BDT.T.ID)
            Case "~"
                GetVarPos = GetVectorIdx(1, VarID, BDT.T.ID)

            ' "#" only beeps, and the result stays 0.
            Case "#"
                ErrBeep()
        End Select
    End Function

    ''' <summary>
    ''' Maps a database index from 1 to 10 to a short name, and sets Idx to the same entry's
    ''' position in the GetQminDesc2 ordering, for example 9 gives "QMIN2" and Idx 2. Indices 2 and
    ''' 5 have no such position, so Idx stays 0. Any other index returns "", which ends the scan
    ''' loops.
    ''' </summary>
    Public Function GetQminName(ByVal DtbIdx As Integer, Optional ByRef Idx As Integer = 0) As String
        Idx = 0
        Select Case DtbIdx
            Case 1
                GetQminName = "QMIN"
                Idx = 1
            Case 2
                GetQminName = "CHI"
            Case 3
                GetQminName = "IT"
                Idx = 3
            Case 4
                GetQminName = "STAT"
                Idx = 4
            Case 5
                GetQminName = "FREE"
            Case 6
                GetQminName = "RED"
                Idx = 6
            Case 7
                GetQminName = "UO"
                Idx = 7
            Case 8
                GetQminName = "VARI"
                Idx = 8
            Case 9
                GetQminName = "QMIN2"
                Idx = 2
            Case 10
                GetQminName = "INDEP"
                Idx = 5
            Case Else
                GetQminName = ""
        End Select
        ' Trims and uppercases the name, so callers compare normalized text.
        GetQminName = GetQminName.Trim.ToUpper
    End Function

    ''' <summary>
    ''' Case-insensitive linear scan over GetQminName: "qmin2" matches at i = 9. If no name matches,
    ''' the result is never assigned and is 0.
    ''' </summary>
    Public Function GetQminIdx(ByVal TheName As String) As Integer
        Dim i As Integer = 1
        Dim X As String
        Do
            X = GetQminName(i)
            If X = "" Then Exit Do
            If UCase(X) = UCase(TheName) Then
                GetQminIdx = i
                Exit Do
            End If
            i = i + 1
        Loop
    End Function

    ''' <summary>
    ''' Same scan over GetQminDesc2, so it matches the message text from Msg rather than the short
    ''' names, and it returns a position in the eight-entry ordering.
    ''' </summary>
    Public Function GetQminIdx2(ByVal TheName As String) As Integer
        Dim i As Integer = 1
        Dim X As String
        Do
            X = GetQminDesc2(i)
            If X = "" Then Exit Do
            If UCase(X) = UCase(TheName) Then
                GetQminIdx2 = i
                Exit Do
            End If
            i = i + 1
        Loop
    End Function

    ''' <summary>
    ''' Description for each database index in the GetQminName order. Index 3 uses a different
    ''' message here than its counterpart in GetQminDesc2.
    ''' </summary>
    Public Function GetQminDesc(ByVal Idx As Integer) As String
        Select Case Idx
            Case 1
                GetQminDesc = Msg(555, -1)
            Case 2
                GetQminDesc = Msg(1117, -1)
            Case 3
                GetQminDesc = Msg(1125, -1)
            Case 4
                GetQminDesc = Msg(1621, -1)
            Case 5
                GetQminDesc = Msg(2027, -1)
            Case 6
                GetQminDesc = Msg(2028, -1)
            Case 7
                GetQminDesc = Msg(2029, -1)
            Case 8
                GetQminDesc = Msg(2051, -1)
            Case 9
                GetQminDesc = Msg(18, -1)
            Case 10
                GetQminDesc = Msg(1030, -1)
            Case Else
                GetQminDesc = ""
        End Select
        GetQminDesc = GetQminDesc.Trim
    End Function

    ''' <summary>
    ''' Second ordering of eight entries. DtbIdx returns the database index, which reverses
    ''' GetQminName's Idx: position 2 gives 9 and position 5 gives 10.
    ''' </summary>
    Public Function GetQminDesc2(ByVal Idx As Integer, Optional ByRef DtbIdx As Integer = 0) As String
        DtbIdx = 0
        Select Case Idx
            Case 1
                GetQminDesc2 = Msg(555, -1)
                DtbIdx = 1
            Case 2
                GetQminDesc2 = Msg(18, -1)
                DtbIdx = 9
            Case 3
                GetQminDesc2 = Msg(1600, -1)
                DtbIdx = 3
            Case 4
                GetQminDesc2 = Msg(1621, -1)
                DtbIdx = 4
            Case 5
                GetQminDesc2 = Msg(1214, -1)
                DtbIdx = 10
            Case 6
                GetQminDesc2 = Msg(286, -1)
                DtbIdx = 6
            Case 7
                GetQminDesc2 = Msg(2029, -1)
                DtbIdx = 7
            Case 8
                GetQminDesc2 = Msg(2051, -1)
                DtbIdx = 8
            Case Else
                GetQminDesc2 = ""
        End Select
        GetQminDesc2 = GetQminDesc2.Trim
    End Function

    ''' <summary>
    ''' Counts names until the first empty one; with cases 1 to 10 this returns 10.
    ''' </summary>
    Public Function GetQminCount() As Integer
        Dim i As Integer = 1
        Dim X As String
        Do
            X = GetQminName(i)
            If X = "" Then
                GetQminCount = i - 1
                Exit Do
            End If
            i = i + 1
        Loop
    End Function

    ''' <summary>
    ''' Returns 8 when every message text is non-empty, because an empty Msg result would end the
    ''' count early.
    ''' </summary>
    Public Function GetQminCount2() As Integer
        Dim i As Integer = 1
        Dim X As String
        Do
            X = GetQminDesc2(i)
            If X = "" Then
                GetQminCount2 = i - 1
                Exit Do
            End If
            i = i + 1
        Loop
    End Function

    ''' <summary>
    ''' Returns the n of the list that GetVarPos searches for the same code. Codes with no branch
    ''' here, such as F4, IMB or QMIN, return 0.
    ''' </summary>
    Public Function GetVarCount(ByVal VarTP As String) As Integer
        Select Case VarTP
            'Streams
            Case "S", "MF", "HF", "M"
                GetVarCount = BDT.Strm.n

            'Microscopic variables
            Case "C"
                GetVarCount = BDT.C.n
            Case "T"
                GetVarCount = BDT.T.n
            Case "P"
                GetVarCount = BDT.P.n
            Case "X"
                GetVarCount = BDT.X.n
            Case "EPS"
                GetVarCount = BDT.Eps.n
            Case "V"
                GetVarCount = BDT.A.n
            Case "E", "Q", "HTC"
                GetVarCount = BDT.Exch.n

                'Macroscopic variables
            Case "R", "NR", "RE"
                GetVarCount = BDT.Reac.n
            Case "UE", "UDE", "UF"
                GetVarCount = BDT.UDE.n
            Case "N"
                GetVarCount = BDT.Node.n
            Case "RN"
                GetVarCount = BDT.RNode.n
            Case "F"
                GetVarCount = BDT.F.n
            Case "F2"
                GetVarCount = IHF2.n
            Case "F3"
                GetVarCount = IHF3.n
        End Select
    End Function

    ''' <summary>
    ''' Writes dblErr into the MErr array of the list chosen by VarTP. E, Q, HTC, NR, RE, UDE, QMIN
    ''' and unlisted codes store nothing.
    ''' </summary>
    Public Sub SetVarError(ByVal VarTP As String, ByVal Idx As Integer, ByVal Idx2 As Integer, ByVal dblErr As Double)
        Select Case VarTP
            'StreamTP
            Case "S", "MF", "HF", "M"
                BDT.Strm.MErr(Idx) = dblErr

                'Microscopic variables
            Case "C"
                ' Composition errors are stored only when BDT.MS(Idx) equals Idx, and they use
                ' Idx2 as the second index of the two-dimensional MErr.
                If Idx = BDT.MS(Idx) Then
                    BDT.C.MErr(Idx, Idx2) = dblErr
                End If
            Case "T"
                BDT.T.MErr(Idx) = dblErr
            Case "P"
                BDT.P.MErr(Idx) = dblErr
            Case "X"
                BDT.X.MErr(Idx) = dblErr
            Case "EPS"
                BDT.Eps.MErr(Idx) = dblErr
            Case "V"
                BDT.A.MErr(Idx) = dblErr
            Case "E", "Q"

            Case "HTC"

                'Variables
            Case "NR", "RE"
                Exit Sub
            Case "UDE"
                Exit Sub

                'Variables
            Case "QMIN"

        End Select
    End Sub

    ''' <summary>
    ''' Adds a column of missing values to Arr2D for variable (i, j), with one row per value. A
    ''' column is added only when the value type is ValTP.n or when TypesMNF forces it.
    ''' </summary>
    Public Sub AppendNonmeasInputValue(ByVal VarTP As String, _
                                       ByVal i As Integer, _
                                       ByVal j As Integer, _
                                       ByRef Arr2D(,) As String, _
                                       Optional ByVal TypesMNF As Boolean = False)

        ' An unusable array is reset to 9 rows and 1 empty column, so UBound calls further down
        ' stay valid.
        If IsArrayOK(Arr2D) = False Then ReDim Arr2D(8, 0)

        Dim Idx As Integer
        Dim ValType As String

        Dim Mis() As Object

        Dim xCol As Integer

        ValType = GetValType(VarTP, i, j)
        If ValType = ValTP.n Or TypesMNF Then

            'the 3rd column dimension only contains non-fixed used in the HST. 
            'Extensive parameters are appended incrementally. This operation for intensive parameters is expected.
            xCol = UBound(Arr2D, 2)

            ' A blank first cell means the single column is still unused, so it is reset and
            ' reused instead of appended to. Otherwise ReDim Preserve grows the last dimension,
            ' the only one it may change: (8, 2) becomes (8, 3).
            If Arr2D.Length = 0 OrElse Arr2D(0, 0) = "" Then
                ReDim Arr2D(8, 0) '= 9 number of measured variables
            Else
                ReDim Preserve Arr2D(UBound(Arr2D, 1), xCol + 1)
            End If

            xCol = UBound(Arr2D, 2)
            ' Each element of Mis goes into row Idx of the new last column.
            Mis = GetMissValues(VarTP, i, j)

            For Idx = 0 To UBound(Mis)
                Arr2D(Idx, xCol) = (Mis(Idx))
            Next

        End If


    End Sub

End Module
End Namespace
