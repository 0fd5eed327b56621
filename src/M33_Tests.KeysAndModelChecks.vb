' Holds checks on the shared BDT network data that run before or during model calculation. It also
' holds keyboard filters for input fields and queries of the history database. The splitter tests
' compare the BDT.MS values of a node's input streams that are not yet marked in BDT.EnS.
' IsSplitterOld2 sets marks only for the duration of the call and restores them before it returns.
' The availability checks call calculation routines with error flags and turn failures into
' messages or numeric codes, and IsHNodeModelAvailable can also append every failure to a file.
' The key filters change KeyAscii or KeyCode in place, setting it to 0 to swallow a key.
Namespace Torlafen.Net
Partial Module M33_Tests

    ''' <summary>
    ''' Groups the node's unmarked input streams by equal BDT.MS value and returns True when the
    ''' streams that join an earlier group are at least as many as the groups themselves; MCount
    ''' returns the number of groups.
    ''' </summary>
    Function IsSplitterOld2(NodePos As Integer, ByRef MCount As Integer) As Boolean

        Dim k As Integer, FirstPos As Integer = 0, i As Integer, WasFirst As Boolean
        Dim j As Integer, StrmPos_k As Integer, StrmPos_j As Integer
        Dim SameCount As Integer, CMix As Integer
        Dim EnS() As Integer

        IsSplitterOld2 = False
        ' A node with BaN 0 is never a splitter; on this and the next early exit MCount is left
        ' untouched.
        If BDT.Node.BaN(NodePos) = 0 Then Exit Function

        ' The return value is used as a position in the node's input list, with 0 meaning every
        ' input is already marked in BDT.EnS, so nothing is left to group.
        WasFirst = (FirstNonEnStrm(NodePos, FirstPos) = 0)
        If WasFirst Then Exit Function

        On Error GoTo ComErr
        ' Grouping sets marks in BDT.EnS, so they are copied aside first; both the normal path and
        ' any runtime error reach ComErr, which copies them back, so the caller sees its marks
        ' unchanged.
        ReDim EnS(0) : CopyVect(BDT.EnS, EnS)

        '   Ověří, který je první nezpracovaný vstupní proud
        StrmPos_k = 0
        With BDT.Node
            ' CMix starts as the node's input count and is later forced to 0 to make the result
            ' False.
            CMix = .nInS(NodePos) : MCount = 0

            '   nadefinuje pole opakující se složení initializaci 0
            SameCount = 0

            ' Each pass takes the first still-unmarked input as a group head, marks every later
            ' unmarked input with the same MS, then marks the head; each pass marks at least one
            ' stream, so CMix passes are enough.
            For i = 1 To CMix

                '   Ověří, který je první nezpracovaný vstupní proud
                FirstPos = FirstNonEnStrm(NodePos, StrmPos_k)
                If StrmPos_k = 0 Then
                    ' No unmarked input on the first pass means nothing was grouped, and CMix 0
                    ' forces False.
                    If i = 1 Then CMix = 0
                    Exit For

                Else
                    '   Zvyšuje počet nezpracovaných vstupních proudů
                    '   o jeden
                    MCount += 1

                    '   Vyhledá proudy, které mají stejné složení jako
                    '   proud StrmPos_k
                    For j = FirstPos + 1 To CMix
                        ' InS entries are signed, so Abs gives the stream position used to index
                        ' EnS and MS.
                        StrmPos_j = Math.Abs(.InS(NodePos, j))
                        If BDT.EnS(StrmPos_j) = 0 Then
                            '   Nezpracovaný vstupní proud, kontrola
                            '   podle skupen
                            If BDT.MS(StrmPos_k) = BDT.MS(StrmPos_j) Then
                                ' Marking the match here stops a later pass from taking it as a
                                ' new group head.
                                BDT.EnS(StrmPos_j) = 1 : SameCount += 1
                            End If
                        End If
                    Next j

                    ' The head is marked after the search so FirstNonEnStrm skips it on the next
                    ' pass.
                    BDT.EnS(StrmPos_k) = 1

                End If
            Next i


            '   tento test je potřeba pro přesné Resist. pokud nějaký ze vstupních proudů
            '   předtím nebyl počítán v této proceduře,
            '   tedy nepatří do XmlParStrmSplitter
            For k = 1 To CMix
                StrmPos_k = Math.Abs(.InS(NodePos, k))
                ' Any input still unmarked after grouping forces CMix 0 and therefore False.
                If BDT.EnS(StrmPos_k) = 0 Then CMix = 0 : Exit For
            Next

            ' Example: MS values A,A,B,B give MCount 2 and SameCount 2, so True; A,A,B give 2 and
            ' 1, so False; four equal values give 1 and 3, so True.
            If CMix > 0 And MCount > 0 And SameCount >= MCount Then
                IsSplitterOld2 = True
            End If

        End With

' Reached by falling through as well as on error, so the saved marks are always restored.
ComErr:

        CopyVect(EnS, BDT.EnS)

    End Function

    ''' <summary>
    ''' Returns True when every unmarked input of the node has the same BDT.MS as the first unmarked
    ''' one, without setting any marks; a single unmarked input also gives True, while BaN 0 or no
    ''' unmarked input gives the default False.
    ''' </summary>
    Function IsSplitterOld(NodePos As Integer) As Boolean

        Dim StrmPos_Prev As Integer, StrmPos_k As Integer, k As Integer
        Dim IStrm_Prev As Integer

        If BDT.Node.BaN(NodePos) = 0 Then Exit Function

        '   Ověří, který je první nezpracovaný vstupní proud
        IStrm_Prev = FirstNonEnStrm(NodePos, StrmPos_Prev)
        If IStrm_Prev = 0 Then Exit Function

        '   Vyhledá proudy, které nemají stejné složení jako
        '   proud StrmPos_Prev
        With BDT.Node
            ' The scan starts after the first unmarked input's list position and stops at the
            ' first unmarked stream with a different MS; marked streams are ignored whatever their
            ' MS.
            For k = IStrm_Prev + 1 To .nInS(NodePos)
                StrmPos_k = Math.Abs(.InS(NodePos, k))
                If BDT.EnS(StrmPos_k) = 0 Then
                    '   Nezpracovaný vstupní proud, kontrola
                    '   podle skupen
                    If BDT.MS(StrmPos_Prev) <> BDT.MS(StrmPos_k) Then
                        Return False
                    End If
                End If
            Next

            Return True

        End With

    End Function

    ''' <summary>
    ''' Returns the longest string length from index 1 upward, so element 0 is never measured; with
    ''' upper bound 0 the result is 0. Example: "AB" and "XYZ" at indices 1 and 2 give 3.
    ''' </summary>
    Function GetActMaxLength(ByRef VectID() As String) As Integer

        Dim i As Integer, Length As Integer

        GetActMaxLength = 0
        For i = 1 To UBound(VectID)
            Length = Len(VectID(i))
            If GetActMaxLength < Length Then GetActMaxLength = Length
        Next i

    End Function

    ''' <summary>
    ''' Filters one typed key for a field kind given by TypeNm, compared case-insensitively: an
    ''' accepted key passes unchanged or rewritten, and a rejected key becomes 0, mostly with
    ''' ErrBeep. Backspace and Enter always pass, and an unrecognised TypeNm filters nothing.
    ''' </summary>
    Sub AllowedKeys(TypeNm As String, ByRef KeyAscii As Integer)

        If KeyAscii = 8 Then Exit Sub
        If KeyAscii = 13 Then Exit Sub

        Select Case UCase(TypeNm)

            Case "TP", "TYPE"
                ' The key is upper-cased before the test, so a lowercase f arrives as 70 and
                ' passes.
                KeyAscii = Asc(UCase(Chr(KeyAscii)))
                Select Case KeyAscii
                    Case 70, 78, 77 ' F, N, M
                    ' Esc and Tab are swallowed without a beep, unlike the other rejected keys.
                    Case 27, 9      ' Esc a Tab
                        KeyAscii = 0
                    Case Else
                        KeyAscii = 0
                        ErrBeep()
                End Select

            Case "TPZ", "ZTYPE"
                ' Same rule as the TP kind, with Z added.
                KeyAscii = Asc(UCase(Chr(KeyAscii)))
                Select Case KeyAscii
                    Case 70, 78, 77, 90 ' F, N, M, Z
                    Case 27, 9      ' Esc a Tab
                        KeyAscii = 0
                    Case Else
                        KeyAscii = 0
                        ErrBeep()
                End Select

            Case "I", "INTEGER"
                Select Case KeyAscii
                    ' Digits only, so signs and separators are refused.
                    Case 48 To 57   ' cifry
                    Case Else
                        KeyAscii = 0
                        ErrBeep()
                End Select

            Case "V", "VALUE"
                Select Case KeyAscii
                    ' Signed decimal: a comma is turned into a period, so typing 1,5 yields 1.5.
                    Case 48 To 57, 46, 43, 45   ' 0 až 9, tečka, +, -
                    Case 44                     ' desetinná čárka se mění na tečku
                        KeyAscii = 46
                    Case Else
                        KeyAscii = 0
                        ErrBeep()
                End Select

            Case "E", "ERROR"
                Select Case KeyAscii
                    ' Like the VALUE kind but with no signs and with % allowed.
                    Case 48 To 57, 46, 37   ' 0 až 9, tečka, %
                    Case 44                 ' desetinná čárka se mění na tečku
                        KeyAscii = 46
                    Case Else
                        KeyAscii = 0
                        ErrBeep()
                End Select

            Case "CN", "CNAME"
                Select Case KeyAscii
                    ' Letters are forced to upper case; parentheses, hyphen and underscore pass
                    ' unchanged, and a space or any other key is rejected.
                    Case 48 To 57, 65 To 90, 97 To 122   ' 0 až 9, A až Z, a až z
                        KeyAscii = Asc(UCase(Chr(KeyAscii)))
                    Case 40, 41, 45 '  (,), -
                    Case 95         '  podtržítko
                    Case 32         '  mezera
                        KeyAscii = 0 '  v názvu nesmí být mezera
                        ErrBeep()
                    Case Else
                        KeyAscii = 0
                        ErrBeep()
                End Select

            Case "N", "NAME"
                Select Case KeyAscii
                    ' Upper-cased letters and digits, plus - _ . $ % and backslash, are allowed.
                    Case 48 To 57, 65 To 90, 97 To 122   ' 0 až 9, A až Z, a až z
                        KeyAscii = Asc(UCase(Chr(KeyAscii)))
                    Case 45, 95, 46     '  -, _, .
                    Case 36, 37, 92     '  $, %, \
                    Case 32         '  mezera
                        KeyAscii = 0 '  v názvu nesmí být mezera
                        ErrBeep()
                    Case Else
                        KeyAscii = 0
                        ErrBeep()
                End Select

            Case "T", "DESC"
                Select Case KeyAscii
                    ' Every key passes; only a double quote is replaced by an apostrophe.
                    Case 34
                        KeyAscii = 39 ' Uvozovky měním za apostrof
                End Select

            Case "T2", "DESC2"
                Select Case KeyAscii
                    ' The apostrophe is the one refused key.
                    Case 39
                        KeyAscii = 0
                        ErrBeep()
                End Select

            Case "G", "GROUP"
                Select Case KeyAscii
                    ' Everything except < and > passes.
                    Case 60, 62
                        KeyAscii = 0
                        ErrBeep()
                End Select

            Case "D", "DATE"
                Select Case KeyAscii
                    ' Digits and period only, so dates are typed with period separators.
                    Case 48 To 57, 46   ' 0 až 9, desetinná tečka,
                    Case Else
                        KeyAscii = 0
                        ErrBeep()
                End Select

            Case "SF"
                Select Case KeyAscii
                    ' Exponent notation: a lowercase e is upper-cased, so 1e5 is typed as 1E5.
                    Case 48 To 57, 69, 43, 45, 46 'Numbers, E, +, -, .
                    Case 101                      'e se mění na E
                        KeyAscii = 69
                    Case Else
                        KeyAscii = 0
                        ErrBeep()
                End Select

        End Select

    End Sub

    ''' <summary>
    ''' Calls ProvideFHeat and maps its error code: 0 gives True with Mess empty, while 1 and any
    ''' other code each give False with a message built from message-table entries.
    ''' </summary>
    Function IsRHeatAvail(ByRef Mess As String) As Boolean

        Dim ErrNum As Integer

        IsRHeatAvail = True : Mess = ""

        ProvideFHeat(ErrNum, 0)

        Select Case ErrNum
            Case 0
                IsRHeatAvail = True
            Case 1
                Mess = Msg(2016, -1) & "!"
                GoTo EndFunct
            Case Else
                Mess = Msg(2017, -1) & ": " & LCase(Msg(1934, -1)) & "!"
                GoTo EndFunct
        End Select

        Exit Function

EndFunct:
        IsRHeatAvail = False

    End Function

    '   Funkce ověří, že reakce nepatří do uživatelské rovnice (UDE), chemické
    '   rovnováhy (Equil), skupiny reakcí (Group)
    Function IsRNodeReacFree(RNodePos As Integer, NReacPos As Integer) As Boolean

        Dim k As Integer, ReacPos As Integer, ErrMess As String, TextPart1 As String

        ' Only the first conflict found is shown through ShowError; a reaction found in a UDE ends
        ' the function before the group check, so it never produces two messages.
        IsRNodeReacFree = True

        For k = 1 To BDT.UDE.n
            ' UDE bodies are matched on the RNodePos and NReacPos pair, while the group check uses
            ' the global reaction index stored in that slot.
            If IsInUDE(BDT.UDE.Body(k), "R", NReacPos, RNodePos) Then
                '   Reakce patří do uživatelské rozšířené rovnice
                ErrMess = Msg(1244, -1) & " '" & BDT.UDE.ID(k) & "' !"
                ErrMess &= vbCrLf & Msg(422, -1)
                TextPart1 = Msg(105, -1) & " '" & BDT.Reac.ID(BDT.RNode.Reac(RNodePos, NReacPos)) & "':"
                ShowError(ErrMess, TextPart1)
                IsRNodeReacFree = False
                Exit Function
            End If
        Next

        '   Ověří, že reakce nepatří do skupiny reakcí
        ReacPos = BDT.RNode.Reac(RNodePos, NReacPos)
        For k = 1 To BDT.Group.n
            ' Groups are searched by kind "RE" with the reaction index as text, so reaction 12 is
            ' looked up as "12".
            If IsInGrp(k, "RE", "", Trim(ReacPos.ToString), 0) Then
                '   Reakce difuzního děje patří do skupiny reakcí
                ErrMess = Msg(467, -1) & " '" & BDT.Group.ID(k) & "' !"
                ErrMess &= vbCrLf & Msg(422, -1)
                TextPart1 = BDT.Reac.ID(ReacPos) & ":"
                ShowError(ErrMess, TextPart1)
                IsRNodeReacFree = False
                Exit For
            End If
        Next

    End Function

    ''' <summary>
    ''' Uses the same error mapping as IsRHeatAvail, but for the element table ELM.
    ''' </summary>
    Function IsElemAvail(ByRef Mess As String) As Boolean

        Dim ErrNum As Integer

        Mess = ""

        ' ProvideELM runs only while ELM is empty; with elements already loaded ErrNum stays 0
        ' and the result is True.
        If ELM.n = 0 Then ProvideELM(ErrNum)

        Select Case ErrNum
            Case 0
                IsElemAvail = True
            Case 1
                Mess = Msg(2016, -1) & "!"
                GoTo EndFunct
            Case Else
                Mess = Msg(1718, -1) & ": " & LCase(Msg(1934, -1)) & "!"
                GoTo EndFunct
        End Select

        Exit Function

EndFunct:
        IsElemAvail = False

    End Function

    ''' <summary>
    ''' Checks that the heat node's input stream enthalpies, and in balance mode SLV.BilSlo 1 also
    ''' formation and reaction heats, can be computed. With strFile empty the first failure ends the
    ''' check; otherwise each failure is appended to strFile with InfoMess and the node name, and
    ''' checking goes on. The result is True only when ErrMess, which holds the last failure, is
    ''' blank. A node with BaN 0 counts as available.
    ''' </summary>
    Function IsHNodeModelAvailable(HNodePos As Integer, strFile As String, ByRef ErrMess As String, Optional ByVal InfoMess As String = "") As Boolean

        Dim k As Integer, IStrm_k As Integer, StrmPos_k As Integer
        Dim NodePos As Integer, ReacNodePos As Integer, RNodePos As Integer, InvStrm As Integer
        Dim NodeMess As String, ReacNode As Boolean, CalcErr As Boolean
        Dim Fi As Double, Comp As Integer

        ErrMess = ""

        With BDT

            NodePos = .HNode.Node(HNodePos)

            If .Node.BaN(NodePos) = 0 Then Return True

            NodeMess = Msg(50, -1) & " " & .Node.ID(NodePos) & ": "

            ReacNode = IsReacNode2(NodePos, RNodePos)

            '   Ověří dostupnost modelů přes entalpie
            For IStrm_k = 1 To .Node.nInS(.HNode.Node(HNodePos))
                InvStrm = Math.Sign(.Node.InS(.HNode.Node(HNodePos), IStrm_k)) '   <0 pokud proud do uzlu vstupuje
                StrmPos_k = Math.Abs(.Node.InS(.HNode.Node(HNodePos), IStrm_k))

                ' Streams with zero flow skip the enthalpy test.
                If IsNonZero(GetStrmFlow(StrmPos_k, False)) Then
                    Fi = GetEnthHNS(HNodePos, StrmPos_k, IStrm_k, False, CalcErr)
                    '   Nelze spočítat některou z entalpií
                    If CalcErr Then
                        ErrMess = Msg(132, -1) & " " & BDT.Strm.ID(StrmPos_k) & " - " & Msg(1648, -1)
                        ' Without a log file the stream loop ends here, so ErrMess keeps this
                        ' first error.
                        If strFile = "" Then Exit For
                        AppendToFile(strFile, InfoMess & NodeMess & ErrMess)
                    End If
                End If

                If SLV.BilSlo = 1 Then
                    ' Formation heats are tried per component only on a reaction node with
                    ' RNode.ReH 1, and only for inputs not marked in BDT.EnS.
                    If ReacNode AndAlso BDT.RNode.ReH(RNodePos) = 1 AndAlso BDT.EnS(StrmPos_k) = 0 Then

                        '   Reakční režim, výpočet reakčního tepla
                        For Comp = 1 To .C.n
                            Fi = GetFHeat(StrmPos_k, Comp, CalcErr, False)
                            If CalcErr Then
                                ErrMess = Msg(1649, -1)
                                ' This Exit leaves only the component loop; the check after that
                                ' loop then leaves the stream loop too.
                                If strFile = "" Then Exit For
                                AppendToFile(strFile, InfoMess & NodeMess & ErrMess)
                            End If
                        Next

                        ' ErrMess may also hold an enthalpy error logged earlier, so in file mode
                        ' any earlier failure ends the stream loop once a stream reaches this
                        ' branch.
                        If Trim(ErrMess) <> "" Then Exit For

                    End If
                End If

            Next IStrm_k

            If SLV.BilSlo = 1 Then

                '   Ověří dostupnost reakčního tepla

                If Not ReacNode AndAlso Trim(ErrMess) = "" Then
                    If .Reac.n > 0 Then
                        If IsReacNode(.HNode.Node(HNodePos), ReacNodePos) Then
                            '   Pokud je uzel reakční, pak reakční teplo
                            '   ještě nevypočítaného jednoduchého reaktoru
                            ReDim SLV.RExt(.RNode.n, .Reac.n)
                            For k = 1 To .RNode.NR(ReacNodePos)
                                ' Slots holding 0 or a negative reaction index are skipped.
                                If .RNode.Reac(ReacNodePos, k) > 0 Then
                                    '   Některý ze proudů není dosud vypočítán,
                                    '   adukt nelze vypočítat
                                    Fi = GetRHeat(ReacNodePos, k, CalcErr)
                                    If CalcErr Then
                                        ErrMess = Msg(105, -1) & " " & .Reac.ID(.RNode.Reac(ReacNodePos, k)) & " - Can't calculate reaction heat"
                                        If strFile = "" Then Exit For
                                        AppendToFile(strFile, InfoMess & NodeMess & ErrMess)
                                    End If
                                End If
                            Next

                        End If
                    End If

                End If

            End If

        End With

        IsHNodeModelAvailable = (Trim(ErrMess) = "")

    End Function

    ''' <summary>
    ''' Enforces the maximum length from GetMaxLength; a MaxLen below 1 means no limit. A name
    ''' longer than MaxLen is cut and returned through NewName, and the key is swallowed with a
    ''' beep, so MaxLen 8 and a 9-character name give its first 8 characters. TheName is passed by
    ''' value, so only NewName carries the shortened text back.
    ''' </summary>
    Sub AllowedLength_Up(NameType As String, TheName As String, ByRef NewName As String, ByRef KeyAscii As Integer)

        Dim MaxLen As Integer

        MaxLen = GetMaxLength(NameType)
        If MaxLen < 1 Then Exit Sub

        If KeyAscii = 8 Then Exit Sub   '   Backspace
        If KeyAscii = 13 Then Exit Sub   '   Enter
        If KeyAscii = 27 Then Exit Sub   '   Esc

        If Len(TheName) > MaxLen Then
            TheName = Left(TheName, MaxLen) : NewName = TheName
            KeyAscii = 0
            ErrBeep()
        End If

    End Sub

    Sub Text_KeyUp(ByRef txtBox As TextBox, DownTxt As String, ByRef KeyCode As Integer)

        ' When IsValueTextOK rejects the text, the box is reset to DownTxt with the caret at its
        ' end, and KeyCode is set to 0.
        If IsValueTextOK(txtBox.Text) = False Then
            ErrBeep()
            KeyCode = 0
            txtBox.Text = DownTxt
            txtBox.SelectionStart = Len(txtBox.Text)
            txtBox.SelectionLength = 0
        End If

    End Sub

    ''' <summary>
    ''' Returns True only when the history is open and the first column of row 1 from the
    ''' GetHistHighestDateSQL query is non-empty; a closed history or a missing dataset gives the
    ''' default False. The query and its result are left in HDB.Sql and HDB.Dst.
    ''' </summary>
    Function HasHist2Data() As Boolean

        Dim OldLast As String, i As Integer

        If IsHistOpen() Then
            HDB.Sql = GetHistHighestDateSQL()
            HDB.Dst = GetHistSnap(HDB.Sql, i)
            If IsNothing(HDB.Dst) Then Exit Function
            OldLast = GetRowValues(HDB.Dst, 1)(0)
            If OldLast <> "" Then Return True
        End If

    End Function

    ''' <summary>
    ''' Returns True when the first value of row 1 from the GetHist4CountSQL query parses above 0;
    ''' Val turns non-numeric text into 0. The history is closed whenever it was open, even if no
    ''' dataset came back.
    ''' </summary>
    Function HasHist4Data() As Boolean

        Dim Count As Integer = 0

        If IsHistOpen() Then
            HDB.Sql = GetHist4CountSQL()
            HDB.Dst = GetHistSnap(HDB.Sql, 0)
            If IsNothing(HDB.Dst) = False Then
                Dim RowVals() As String = GetRowValues(HDB.Dst, 1)
                ' A Nothing row leaves Count at 0, giving False.
                If RowVals IsNot Nothing Then Count = CInt(Val(RowVals(0)))
            End If
            CloseHistory(True)
        End If

        Return Count > 0

    End Function

    '   Ověří, že je proud dostupný pro modelové výpočty
    Function IsStrmModelAvailable(StrmPos As Integer, ByRef ErrNum As Integer) As Boolean

        Dim StrmPos_i As Integer, Comp As Integer, FrictFact As Double
        Dim Flow As Double, Conc As Double, Conc_1 As Double, CalcErr As Boolean
        Dim UdeBody As String, ResE As String

        ' ErrNum reports the failure found: 13 for flow, 14 for a component concentration, 15 for
        ' evaluating the prepared UDE and 12 for the friction drop, with 0 meaning available. The
        ' flow and concentration checks run for every stream and return False at once.
        ErrNum = 0
        StrmPos_i = StrmPos

        '****************
        '   BUNĚK
        '****************
        CalcFlowCor(StrmPos, Flow, CalcErr, False, False)
        If CalcErr Then
            ErrNum = 13 : Exit Function '   Problém s objemovým tokem
        End If

        With BDT
            '   Ověří, že je možné spočítat koncentrace
            For Comp = 1 To .C.n
                CalcConcCor(StrmPos, Comp, Conc, Conc_1, CalcErr, False, False)
                If CalcErr Then
                    ErrNum = 14 : Exit Function '   Problém s koncentrací některé složky
                End If
            Next

            ' Streams marked in BDT.EnS need no further test; StS streams check their UDE, and all
            ' other streams are treated as pipes.
            If .EnS(StrmPos_i) = 1 Then
            ElseIf .StS(StrmPos_i) = 1 Then

                '***************************
                '   PROUD NEUMÍSTĚNÝ V POTRUBÍ
                '***************************

                '   Přiřazení chyby ve složení
                If .PrepS(StrmPos_i).UDE > 0 Then
                    ' The UDE body is evaluated, with white space stripped, only while that UDE's
                    ' Used flag is 0; any nonzero code from PutValues is reported as 15.
                    If BDT.UDE.Used(.PrepS(StrmPos_i).UDE) = 0 Then
                        '   Pravá strana UDE
                        UdeBody = OdstranBileZnaky(.UDE.Body(.PrepS(StrmPos_i).UDE))
                        ResE = PutValues(UdeBody, False, False, True, ErrNum, "")
                        If ErrNum <> 0 Then ErrNum = 15
                    End If
                End If

            Else
                '*********
                '   POTRUBÍ
                '*********
                If .HyS(StrmPos_i) = 1 Then

                    '****************************
                    '   Hydraulika, vstupní hrana
                    '****************************

                    If .PRPipe(StrmPos_i) = 1 Then
                        ' Only hydraulic streams with PRPipe 1 are tested, by computing a friction
                        ' drop with zero arguments; only the error flag counts.
                        FrictFact = GetFrictDrop(StrmPos_i, 0, 0, 0, 0, 0, CalcErr)
                        If CalcErr Then ErrNum = 12
                    End If

                End If
            End If

            '   Pokud došlo k chybě, pak proud není dostupný
            IsStrmModelAvailable = (ErrNum = 0)

        End With

    End Function

    ''' <summary>
    ''' Tests whether the two ends of a pipe stream allow compatible models, returning False when a
    ''' code is set: 16 viscosity not computable, 7 wetness or density mismatch, 4 a short node at
    ''' either end, 8 models of opposite sign. ErrNum is passed by value, so the code only decides
    ''' the result. EnS or StS streams, PRPipe pipes, and hydraulic pipes whose density and
    ''' viscosity are both given pass.
    ''' </summary>
    Function IsStrmModelCompatible(StrmPos As Integer, ErrNum As Integer) As Boolean

        Dim StrmPos_i As Integer, Sim As Integer, Fi As Integer
        Dim Sem As Integer, Dens As Double, Dens_1 As Double, Cs As Double
        Dim Ce As Double, PropL As Integer, X As Double, X_1 As Double
        Dim ShortNode As Boolean, ShortNode_1 As Boolean, PhFlow As Double, FlowErr As Boolean
        Dim HNodePos As Integer, IStrmPos As Integer, Kin As Double
        Dim Wetn_1 As Double, Wetn As Double, VisC As Double, T1 As Double
        Dim VisC_1 As Double, T2 As Double, P1 As Double, P2 As Double
        Dim VisErr As Boolean, VisErr_1 As Boolean

        StrmPos_i = StrmPos
        ErrNum = 0
        IsStrmModelCompatible = True

        '****************
        '   BUNĚK
        '****************
        With BDT

            If .EnS(StrmPos_i) = 1 Then
            ElseIf .StS(StrmPos_i) = 1 Then
            Else
                '*********
                '   POTRUBÍ
                '*********

                If .HyS(StrmPos_i) = 1 Then
                    '****************************
                    '   Hydraulika, vstupní hrana
                    '****************************

                    If .PRPipe(StrmPos_i) = 1 Then
                    ElseIf (.SDens(StrmPos_i).Var > 0 Or .SDens(StrmPos_i).UDE > 0) AndAlso (.SVisc(StrmPos_i).Var > 0 Or .SVisc(StrmPos_i).UDE > 0) Then
                    Else
                        '   Definování viskozity v závislosti na teplotě parametry L & C
                        ParamsHyS(StrmPos, PropL, T1, T2, P1, P2, 0, 0, X, False)
                        ' Reached only for hydraulic pipes without PRPipe where density or
                        ' viscosity has neither a variable nor a UDE. Each end is evaluated with
                        ' its own temperature and pressure.
                        VisC = GetStrmVisc(StrmPos_i, PropL, T1, P1, X, Wetn, Dens, VisErr, False)
                        VisC_1 = GetStrmVisc(StrmPos_i, PropL, T2, P2, X_1, Wetn_1, Dens_1, VisErr_1, False)
                        If VisErr Or VisErr_1 Then ErrNum = 16
                        ' Once a viscosity error has set 16 the mismatch tests are skipped. With
                        ' PropL negative the wetness gap may not exceed 0.05; otherwise the two
                        ' densities may differ at most by factor 2, so 1.0 and 2.5 give 7.
                        If ErrNum <> 0 Then
                        ElseIf PropL < 0 Then
                            ' Example: wetness values of 0.30 and 0.40 differ by 0.10 and give
                            ' code 7.
                            If Math.Abs(Wetn - Wetn_1) > 0.05 Then ErrNum = 7
                        ElseIf Dens / Dens_1 > 2 Or Dens_1 / Dens > 2 Then
                            ErrNum = 7
                        End If
                    End If
                Else
                    '***************************
                    '   Termodynamika, přes entalpie
                    '***************************

                    If IsLEZero(.SDiam(StrmPos).Val) Then Exit Function
                    ' A density given by a variable or UDE, like a non-positive diameter before
                    ' it, ends the test with the initial True.
                    If .SDens(StrmPos).Var > 0 Or .SDens(StrmPos).UDE > 0 Then Exit Function
                    ShortNode = False
                    ShortNode_1 = False
                    CalcFlowCor(StrmPos, PhFlow, FlowErr, False, False)

                    ' Only ends that are heat nodes are evaluated; at any other end Cs or Ce stays
                    ' 0 and its ShortNode flag stays False, so the model-sign test is skipped.
                    If IsHeatNode(.SN1(StrmPos_i), HNodePos) Then
                        '****************
                        '   Vstupní uzel
                        '****************
                        IStrmPos = GetIStrmPos(.Strm.ID(StrmPos_i), .SN1(StrmPos_i))
                        ' Supplies Cs and ShortNode for the start end; Sim comes from ParamsS, or
                        ' from GetFakeModel on the node's Fi when ParamsS gives 0.
                        Kin = GetKineticHNS(HNodePos, StrmPos_i, IStrmPos, PhFlow, Cs, ShortNode, False)
                        ParamsHN(HNodePos, IStrmPos, False, Fi, 0, 0, 0, 0, 0, 0)
                        ParamsS(StrmPos_i, Sim, 0, 0, 0, False, False)
                        If Sim = 0 Then Sim = GetFakeModel(Fi)
                    End If

                    If IsHeatNode(.SN2(StrmPos_i), HNodePos) Then
                        '****************
                        '   Výstupní uzel
                        '****************
                        IStrmPos = GetIStrmPos(.Strm.ID(StrmPos_i), .SN2(StrmPos_i))
                        ' Does the same for the end node, filling Ce, ShortNode_1 and Sem.
                        Kin = GetKineticHNS(HNodePos, StrmPos_i, IStrmPos, PhFlow, Ce, ShortNode_1, False)
                        ParamsHN(HNodePos, IStrmPos, False, Fi, 0, 0, 0, 0, 0, 0)
                        ParamsS(StrmPos_i, Sem, 0, 0, 0, False, False)
                        If Sem = 0 Then Sem = GetFakeModel(Fi)
                    End If

                    '   Pokud jsou rychlosti přibližně stejné, pak výpočetní modely
                    '   musí být pro obě stejné, jinak to nejde.
                    If ShortNode Or ShortNode_1 Then ErrNum = 4
                    ' The sign test runs after the short-node test, so it can replace 4 with 8.
                    ' For example, Sim 1 and Sem -1 give a product of -1 and code 8, while a model
                    ' of 0 gives 0 and passes.
                    If IsGTZero(Cs) And IsGTZero(Ce) Then
                        If (Sim * Sem) < 0 Then
                            '   Výpočet není možný, jeden rovnovážný
                            '   druhý přes entalpie
                            ErrNum = 8
                        End If
                    End If

                End If
            End If

            IsStrmModelCompatible = (ErrNum = 0)

        End With

    End Function

End Module
End Namespace
