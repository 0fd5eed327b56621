' Query and check functions over the global model data (BDT), its drawing layout (GUI), the target
' table (TRG), the size limits (Max) and the configuration (CFG). The change checks compare the
' current globals with a saved copy field by field and stop at the first difference. The capacity
' checks compare item counts with their limits. The lookups scan the 1-based arrays in a straight
' line and pass the found position back through a ByRef argument. The "free" checks look for
' references in equations, groups, exchangers and stream links, and return False with a message
' when an item is still referenced.
Namespace Torlafen.Net
Partial Module M33_Tests

    ''' <summary>
    ''' Compares the live GUI with a saved copy and returns True at the first differing coordinate.
    ''' ErrMess then names the section where the difference was found. When the saved copy still
    ''' equals GUI_Init, the function returns False without comparing anything.
    ''' </summary>
    Function IsGUIChanged(ByVal GUI_Old As TypeGUI, Optional ByRef ErrMess As String = "") As Boolean

        If GUI_Old.Equals(GUI_Init) Then
            IsGUIChanged = False
            Exit Function
        End If

        Dim i, j As Integer

        ' The result is set to True up front, so every early Exit Function below reports a change
        ' without setting it again.
        IsGUIChanged = True

        ErrMess = "Streams"

        ' Only indices 1 to the current BDT counts are compared, so array slots beyond those
        ' counts are ignored.
        For i = 1 To BDT.Strm.n
            If GUI.SDir(i) <> GUI_Old.SDir(i) Then Exit Function
            If GUI.X1S(i) <> GUI_Old.X1S(i) Then Exit Function
            If GUI.Y1S(i) <> GUI_Old.Y1S(i) Then Exit Function
            ' The point count per stream is compared before the inner loop, so the inner loop
            ' bound GUI.PPL(i) is also valid for GUI_Old.
            If GUI.PPL(i) <> GUI_Old.PPL(i) Then Exit Function
            '
            For j = 1 To GUI.PPL(i)
                If GUI.X1F(i, j) <> GUI_Old.X1F(i, j) Then Exit Function
                If GUI.Y1F(i, j) <> GUI_Old.Y1F(i, j) Then Exit Function
                If GUI.X2F(i, j) <> GUI_Old.X2F(i, j) Then Exit Function
                If GUI.Y2F(i, j) <> GUI_Old.Y2F(i, j) Then Exit Function
            Next j
        Next i

        ErrMess = "Nodes"

        For i = 1 To BDT.Node.n
            If GUI.X1N(i) <> GUI_Old.X1N(i) Then Exit Function
            If GUI.Y1N(i) <> GUI_Old.Y1N(i) Then Exit Function
            If GUI.X2N(i) <> GUI_Old.X2N(i) Then Exit Function
            If GUI.Y2N(i) <> GUI_Old.Y2N(i) Then Exit Function
        Next i

        ErrMess = "Exchangers"

        For i = 1 To BDT.Exch.n
            If GUI.xCTR(i) <> GUI_Old.xCTR(i) Then Exit Function
            If GUI.yCTR(i) <> GUI_Old.yCTR(i) Then Exit Function
            If GUI.rCirc(i) <> GUI_Old.rCirc(i) Then Exit Function
        Next i

        ErrMess = "Descriptions"

        For i = 1 To BDT.Com.n
            If GUI.X1D(i) <> GUI_Old.X1D(i) Then Exit Function
            If GUI.Y1D(i) <> GUI_Old.Y1D(i) Then Exit Function
        Next i

        ErrMess = "Background carpet"

        ' The background image is a single set of scalars, so there is no loop here.
        If GUI.ID <> GUI_Old.ID Then Exit Function
        If GUI.X1I <> GUI_Old.X1I Then Exit Function
        If GUI.Y1I <> GUI_Old.Y1I Then Exit Function
        If GUI.X2I <> GUI_Old.X2I Then Exit Function
        If GUI.Y2I <> GUI_Old.Y2I Then Exit Function

        ' The end is reached only when nothing differed, so ErrMess is cleared and the result
        ' becomes False.
        ErrMess = ""
        IsGUIChanged = False

    End Function

    ''' <summary>
    ''' Compares TRG with a saved copy, and stores the outcome both in TRG.Changed and in the return
    ''' value.
    ''' </summary>
    Function IsTrgChanged(ByVal TRG_Old As TypeTRG) As Boolean

        Dim i As Integer

        ' The flag is preset to True, so each early exit leaves both TRG.Changed and the result as
        ' True.
        TRG.Changed = True

        IsTrgChanged = TRG.Changed

        ' A different row count counts as a change, and this check also keeps the loop from
        ' indexing past the rows of TRG_Old.
        If TRG.n <> TRG_Old.n Then Exit Function

        For i = 1 To TRG.n
            If TRG.ID(i) <> TRG_Old.ID(i) Then Exit Function
            If TRG.VTAB(i) <> TRG_Old.VTAB(i) Then Exit Function
            If TRG.MF(i) <> TRG_Old.MF(i) Then Exit Function
            If TRG.C(i) <> TRG_Old.C(i) Then Exit Function
            If TRG.HF(i) <> TRG_Old.HF(i) Then Exit Function
            If TRG.M(i) <> TRG_Old.M(i) Then Exit Function
            If TRG.T(i) <> TRG_Old.T(i) Then Exit Function
            If TRG.P(i) <> TRG_Old.P(i) Then Exit Function
            If TRG.X(i) <> TRG_Old.X(i) Then Exit Function
            If TRG.Eps(i) <> TRG_Old.Eps(i) Then Exit Function
            If TRG.A(i) <> TRG_Old.A(i) Then Exit Function
            If TRG.HTC(i) <> TRG_Old.HTC(i) Then Exit Function
            If TRG.Q(i) <> TRG_Old.Q(i) Then Exit Function
            If TRG.Re(i) <> TRG_Old.Re(i) Then Exit Function
            If TRG.QMIN(i) <> TRG_Old.QMIN(i) Then Exit Function
            If TRG.PREF(i) <> TRG_Old.PREF(i) Then Exit Function
            If TRG.Delim(i) <> TRG_Old.Delim(i) Then Exit Function
            If TRG.Msrd(i) <> TRG_Old.Msrd(i) Then Exit Function
            If TRG.CALC(i) <> TRG_Old.CALC(i) Then Exit Function
            If TRG.AbsErr(i) <> TRG_Old.AbsErr(i) Then Exit Function
            If TRG.PREF2(i) <> TRG_Old.PREF2(i) Then Exit Function
            If TRG.DELIM2(i) <> TRG_Old.DELIM2(i) Then Exit Function
            ' CSV is compared after SlashAddition is applied to both sides, not as the raw
            ' strings.
            If SlashAddition(TRG.CSV(i)) <> SlashAddition(TRG_Old.CSV(i)) Then Exit Function
        Next i

        ' The end is reached only when every field of every row matched.
        TRG.Changed = False
        IsTrgChanged = TRG.Changed

    End Function

    ''' <summary>
    ''' Returns True if any BDT count is over its Max limit. All seven variable kinds from C through
    ''' A share the single limit Max.NA.
    ''' </summary>
    Function IsTaskTooBig() As Boolean

        IsTaskTooBig = True

        If BDT.Strm.n > Max.NS Then Exit Function
        If BDT.Node.n > Max.NN Then Exit Function
        If BDT.Exch.n > Max.NE Then Exit Function

        If BDT.C.n > Max.NA Then Exit Function
        If BDT.Reac.n > Max.NA Then Exit Function
        If BDT.T.n > Max.NA Then Exit Function
        If BDT.P.n > Max.NA Then Exit Function
        If BDT.X.n > Max.NA Then Exit Function
        If BDT.Eps.n > Max.NA Then Exit Function
        If BDT.A.n > Max.NA Then Exit Function

        If BDT.UDE.n > Max.NUE Then Exit Function

        IsTaskTooBig = False

    End Function

    ''' <summary>
    ''' Tells whether adding ToBeIncr items of the given kind would exceed its limit. For example,
    ''' with Strm.n = 10 and Max.NS = 10, a call with "S" and 1 gives 11 &gt; 10, so the error is
    ''' shown and True is returned. With Strm.n = 9 the call returns False.
    ''' </summary>
    Function IsLimitReached(ByVal TheType As String, Optional ByVal ToBeIncr As Integer = 1) As Boolean

        Dim Lim As Integer = ToBeIncr
        Dim ErrMess As String = ""

        ' The type code is upper-cased, so "eps" and "EPS" match. A code not listed here falls
        ' through to the error message and returns True.
        Select Case UCase$(TheType)
            Case "S"
                If Not (BDT.Strm.n + Lim > Max.NS) Then Return False
            Case "C"
                If Not (BDT.C.n + Lim > Max.NC) Then Return False
            Case "R"
                If Not (BDT.Reac.n + Lim > Max.NA) Then Return False
            Case "F"
                If Not (BDT.F.n + Lim > Max.NA) Then Return False
            Case "T"
                If Not (BDT.T.n + Lim > Max.NA) Then Return False
            Case "P"
                If Not (BDT.P.n + Lim > Max.NA) Then Return False
            Case "X"
                If Not (BDT.X.n + Lim > Max.NA) Then Return False
            Case "EPS"
                If Not (BDT.Eps.n + Lim > Max.NA) Then Return False
            Case "V"
                If Not (BDT.A.n + Lim > Max.NA) Then Return False
            Case "UE", "UDE", "UF"
                If Not (BDT.UDE.n + Lim > Max.NUE) Then Return False
        End Select

        ' The message is shown here before True is returned, so callers only need to act on the
        ' result.
        ErrMess = Msg(168, -1)
        ErrMess = ErrMess & vbCrLf & Msg(422, -1)
        ShowError(ErrMess, GetTaskCapt(False, True))

        Return True

    End Function

    ''' <summary>
    ''' Finds the RNode entry for a node whose InvR flag is 0, and returns its 1-based index in
    ''' RNodePos.
    ''' </summary>
    Function IsReacNode(ByVal NodePos As Integer, ByRef RNodePos As Integer) As Boolean

        Dim i As Integer

        ' RNodePos is cleared first, so it is 0 whenever the function returns False, including on
        ' the NodePos < 1 exit.
        RNodePos = 0

        If NodePos < 1 Then Exit Function

        For i = 1 To BDT.RNode.n
            If (NodePos = BDT.RNode.Node(i) And BDT.RNode.InvR(i) = 0) Then
                RNodePos = i
                Return True
            End If
        Next

        Return False

    End Function

    ''' <summary>
    ''' Same search as IsReacNode, but it matches only entries whose InvR flag is 1.
    ''' </summary>
    Function IsReacNode2(ByVal NodePos As Integer, ByRef RNodePos As Integer) As Boolean

        Dim i As Integer

        RNodePos = 0

        If NodePos < 1 Then Exit Function

        For i = 1 To BDT.RNode.n
            If (NodePos = BDT.RNode.Node(i) And BDT.RNode.InvR(i) = 1) Then
                RNodePos = i
                Return True
            End If
        Next

        Return False

    End Function

    ''' <summary>
    ''' Raises CFG.FractMax and CFG.IncidMax to the largest current point count and node incidence.
    ''' It never lowers them. For example, a largest PPL of 7 against FractMax 5 sets FractMax to 7,
    ''' saves the config and calls RedimPresGUI(IncidMax, 7).
    ''' </summary>
    Sub ResetMaxValues()

        Dim NMax1, NMax2 As Integer

        NMax1 = CInt(GetVectMaxInt(1, GUI.PPL, 0))
        NMax2 = CInt(GetVectMaxInt(1, BDT.Node.nInS, 0))

        ' Nothing is saved or resized when both current maxima already fit.
        If NMax1 <= CFG.FractMax And NMax2 <= CFG.IncidMax Then Exit Sub

        If NMax1 > CFG.FractMax Then
            CFG.FractMax = NMax1
        End If

        If NMax2 > CFG.IncidMax Then
            CFG.IncidMax = NMax2
        End If

        ' A failed save of RECON.CFG only beeps, and the arrays are still resized with the new
        ' limits.
        If Not CFG_ToCommon(PathTo.Conf & "RECON.CFG") Then ErrBeep()

        RedimPresGUI(CFG.IncidMax, CFG.FractMax)

    End Sub

    ''' <summary>
    ''' Returns True and the HNode index of the first heat-node entry whose Node equals NodePos.
    ''' HNodePos is 0 on failure.
    ''' </summary>
    Function IsHeatNode(ByVal NodePos As Integer, ByRef HNodePos As Integer) As Boolean

        Dim i As Integer

        HNodePos = 0

        If NodePos < 1 Then Exit Function

        For i = 1 To BDT.HNode.n
            If NodePos = BDT.HNode.Node(i) Then
                HNodePos = i
                Return True
            End If
        Next

        Return False

    End Function

    ''' <summary>
    ''' Finds the first exchanger that uses StrmPos as its cold stream and returns its index in
    ''' ExchPos. Unlike the node lookups, it has no check for a position below 1.
    ''' </summary>
    Function IsColdStream(ByVal StrmPos As Integer, Optional ByRef ExchPos As Integer = 0) As Boolean

        Dim i As Integer

        ExchPos = 0

        For i = 1 To BDT.Exch.n
            If StrmPos = BDT.Exch.CS(i) Then
                ExchPos = i
                Return True
            End If
        Next

        Return False

    End Function

    ''' <summary>
    ''' Mirror of IsColdStream for the hot-stream column HS.
    ''' </summary>
    Function IsHotStream(ByVal StrmPos As Integer, Optional ByRef ExchPos As Integer = 0) As Boolean

        Dim i As Integer

        ExchPos = 0

        For i = 1 To BDT.Exch.n
            If StrmPos = BDT.Exch.HS(i) Then
                ExchPos = i
                Return True
            End If
        Next

        Return False

    End Function

    ''' <summary>
    ''' Searches every heat node's function table for VarPos in the slot that belongs to the
    ''' variable kind. VarRelPos receives the heat-node index i, not the stream index j.
    ''' </summary>
    Function IsVariableInHN(ByVal TheType As String, ByVal VarPos As Integer, ByRef VarRelPos As Integer) As Boolean

        Dim i, j As Integer
        Dim k As Integer

        VarRelPos = 0

        Select Case UCase$(TheType)
            ' The kind picks the third index of HNode.Func. A kind not listed leaves k at 0, the
            ' same slot as "F".
            Case "F" : k = 0
            Case "T" : k = 1
            Case "P" : k = 2
            Case "X" : k = 3
        End Select

        If VarPos < 1 Then Exit Function

        For i = 1 To BDT.HNode.n
            ' Each heat node is scanned over the incident-stream count of its own node, taken from
            ' BDT.Node.nInS.
            For j = 1 To BDT.Node.nInS(BDT.HNode.Node(i))
                If VarPos = BDT.HNode.Func(i, j, k) Then
                    VarRelPos = i
                    Return True
                End If
            Next j
        Next i

        Return False

    End Function

    ''' <summary>
    ''' Returns True when GetVarUsed reports at least one use of the variable that does not start
    ''' with "UDF". WhereUsed then lists each such use on its own line, as kind followed by the
    ''' quoted name.
    ''' </summary>
    Function IsAccessoryInModel(ByVal VarTP As String, ByVal VarPos As Integer, Optional ByRef WhereUsed As String = "") As Boolean

        Dim n, i As Integer
        Dim Mess As String
        Dim Arr2D(,) As String

        IsAccessoryInModel = False
        Mess = ""
        WhereUsed = ""

        Arr2D = GetVarUsed(VarTP, VarPos, n, False, False)

        If Not IsArrayOK(Arr2D) Or n = 0 Then
            Exit Function
        End If

        For i = 0 To n - 1
            ' InStr returning 1 means the entry's kind begins with "UDF", so that entry neither
            ' counts nor appears in the list.
            If InStr(Arr2D(0, i), "UDF") = 1 Then Continue For
            Mess = Mess & Arr2D(0, i) & " """
            Mess = Mess & Arr2D(1, i) & """" & vbCrLf
            IsAccessoryInModel = True
        Next
        WhereUsed = Mess

    End Function

    ''' <summary>
    ''' Returns True when GetVarUsed finds no use of the variable. Otherwise it builds a
    ''' line-per-use list in Mess, shows it when ShowInfo is set, and returns False.
    ''' </summary>
    Function IsAccessoryFree(
ByVal VarTP As String,
ByVal VarPos As Integer,
ByVal Arr2D(,) As String,
ByRef Mess As String,
ByRef WhereUsed As String,
Optional ByVal ShowInfo As Boolean = True) As Boolean

        Dim n, i As Integer
        Dim HP As String
        Dim Arr As String(,)

        Mess = ""
        WhereUsed = ""

        Arr = GetVarUsed(VarTP, VarPos, n, False, False)

        If Not IsArrayOK(Arr) Or n = 0 Then
            ' When there is exactly one concentration and it is unused, the function returns the
            ' default False, with no message and with Mess and WhereUsed left empty.
            If VarTP = "C" And BDT.C.n = 1 Then Exit Function
            Return True 'Funkce dany_prvek_je_volny
        End If

        For i = 0 To n - 1
            Mess = Mess & Arr(0, i) & "   "
            Mess = Mess & Arr(1, i) & "   "
            ' WhereUsed keeps only the first use, without the trailing line break.
            If i = 0 Then WhereUsed = Mess
            Mess = Mess & vbCrLf
        Next

        ' The list is framed by a heading message and a closing message before it is shown.
        Mess = Msg(2277, -1) & ":" & vbCrLf & vbCrLf & Mess & vbCrLf & Msg(422, -1)

        If ShowInfo Then
            HP = GetVarTypeDesc(VarTP, VarPos)
            ShowError(Mess, HP & ":")
        End If

        Return False

    End Function

    ''' <summary>
    ''' Scans every slot that can reference a user equation and returns False at the first slot that
    ''' uses EqPos. RatePos holds the stream or variable index, ConcPos holds the component index
    ''' for concentration slots, Tp holds a description text and Tp2 holds a kind code such as "S",
    ''' "C", "T" or "EPS".
    ''' </summary>
    Function IsUserEquationFree(ByVal EqPos As Integer,
ByRef RatePos As Integer, ByRef ConcPos As Integer,
Optional ByRef Tp As String = "", Optional ByRef Tp2 As String = "") As Boolean

        Dim i, j As Integer

        RatePos = 0
        ConcPos = 0
        Tp = ""
        Tp2 = ""

        ' An equation position of 0 stands for no equation, so it counts as free at once.
        If EqPos = 0 Then Return True

        For i = 1 To BDT.Strm.n
            ' Tp2 is set before the checks and cleared after them, so it keeps "S" only when the
            ' function returns from inside this loop.
            Tp2 = "S"
            If BDT.SDens(i).UDE = EqPos Then
                RatePos = i
                Tp = Msg(1227, -1)
                Return False
            End If
            If BDT.SVisc(i).UDE = EqPos Then
                RatePos = i
                Tp = Msg(1228, -1)
                Return False
            End If
            If BDT.PrepS(i).UDE = EqPos Then
                RatePos = i
                Tp = ""
                ' For the conversion slot, Tp gets a text only when StS is 1, and otherwise stays
                ' empty.
                If BDT.StS(i) = 1 Then Tp = Msg(1805, -1)   'Prepocet MV
                Return False
            End If
            Tp2 = ""
        Next

        For i = 1 To BDT.Strm.n
            Tp2 = "C"
            ' Concentration slots are checked only for streams with EnS = 0 that are their own MS
            ' entry.
            If BDT.EnS(i) = 0 Then
                If i = BDT.MS(i) Then
                    For j = 1 To BDT.C.n
                        If BDT.PrepC(i, j).UDE = EqPos Then
                            RatePos = i
                            ConcPos = j
                            Tp = Msg(188, -1)
                            Return False
                        End If
                    Next j
                End If
            End If
            Tp2 = ""
        Next

        For i = 1 To BDT.T.n
            If BDT.PrepT(i).UDE = EqPos Then
                RatePos = i
                Tp = Msg(134, -1)
                Tp2 = "T"
                Return False
            End If
        Next

        For i = 1 To BDT.P.n
            If BDT.PrepP(i).UDE = EqPos Then
                RatePos = i
                Tp = Msg(135, -1)
                Tp2 = "P"
                Return False
            End If
        Next

        For i = 1 To BDT.X.n
            If BDT.PrepX(i).UDE = EqPos Then
                RatePos = i
                Tp = Msg(136, -1)
                Tp2 = "X"
                Return False
            End If
        Next

        For i = 1 To BDT.Eps.n
            If BDT.PrepEps(i).UDE = EqPos Then
                RatePos = i
                Tp = Msg(191, -1)
                Tp2 = "EPS"
                Return False
            End If
        Next

        For i = 1 To BDT.A.n
            If BDT.PrepAux(i).UDE = EqPos Then
                RatePos = i
                Tp = Msg(223, -1)
                Tp2 = "V"
                Return False
            End If
        Next

        Return True

    End Function

    ''' <summary>
    ''' Refuses deletion and shows an error when any equation body or any group's Q or HTC list
    ''' refers to the exchanger. Otherwise it asks the user, so True means confirmed by the user and
    ''' not only unreferenced.
    ''' </summary>
    Function IsExchFree(ByVal ExchPos As Integer) As Boolean

        Dim s As String
        Dim i As Integer

        IsExchFree = True

        For i = 1 To BDT.UDE.n
            If IsInUDE(BDT.UDE.Body(i), "E", ExchPos, 0) Then
                ShowError(Msg(1239, -1) & " '" & BDT.UDE.ID(i) & "' !" & vbCrLf & Msg(422, -1), BDT.Exch.ID(ExchPos) & ":")
                IsExchFree = False
                Exit Function
            End If
        Next i

        For i = 1 To BDT.Group.n
            ' Group membership is tested with the exchanger position passed as a trimmed string.
            If IsInGrp(i, "Q", Trim(ExchPos.ToString), "", 0) Then
                ShowError(Msg(1778, -1) & " '" & BDT.Group.ID(i) & "' !" & vbCrLf & Msg(422, -1), BDT.Exch.ID(ExchPos) & ":")
                IsExchFree = False
                Exit Function
            End If
            If IsInGrp(i, "HTC", Trim(ExchPos.ToString), "", 0) Then
                ShowError(Msg(1778, -1) & " '" & BDT.Group.ID(i) & "' !" & vbCrLf & Msg(422, -1), BDT.Exch.ID(ExchPos) & ":")
                IsExchFree = False
                Exit Function
            End If
        Next

        ' The prompt is built from message 325 followed by the exchanger ID and a closing quote.
        s = Msg(325, -1) & BDT.Exch.ID(ExchPos) & "' ?"
        IsExchFree = AnswerIsOK(GetTaskCapt(False, True), s, 1)

    End Function

    ''' <summary>
    ''' Blocks a stream when another stream points to it through MS, or when an exchanger uses it as
    ''' hot or cold stream. It then applies the checks in IsStrmFree2 with their dialogs enabled.
    ''' </summary>
    Function IsStrmFree(ByVal StrmPos As Integer) As Boolean

        'Test jen pro ulozeni v TaskCheck

        Dim i As Integer

        For i = 1 To BDT.Strm.n
            ' The MS(i) <> i test leaves out a stream that is its own MS entry, so only links from
            ' other streams block deletion.
            If (BDT.MS(i) <> i) And (BDT.MS(i) = StrmPos) Then
                ShowError(Msg(1232, -1) & " '" & BDT.Strm.ID(i) & "' !" & vbCrLf & Msg(422, -1), GetTaskCapt(False, True))
                Return False
            End If
        Next

        For i = 1 To BDT.Exch.n
            If BDT.Exch.CS(i) = StrmPos Or BDT.Exch.HS(i) = StrmPos Then
                ShowError(Msg(505, -1) & " '" & BDT.Exch.ID(i) & "' !" & vbCrLf & Msg(422, -1), GetTaskCapt(False, True))
                Return False
            End If
        Next

        'Test na pouziti v dalsich ImpRefed promennych
        If Not IsStrmFree2(StrmPos, "", True) Then Return False

        Return True

    End Function

    ''' <summary>
    ''' Checks a stream against equation bodies, group S and C lists, and ImpRef variables. The
    ''' first hit puts the reason in Mess, shows it if ToShowMess is set, and returns False.
    ''' </summary>
    Function IsStrmFree2(ByVal StrmPos As Integer, ByRef Mess As String, Optional ByVal ToShowMess As Boolean = True) As Boolean

        'Test i na pouziti v dalsich ImpRefed promennych

        Dim i As Integer

        ' The dialog title is built once from the stream ID and shared by every message below.
        Dim Title As String = Msg(132, -1) & " " & BDT.Strm.ID(StrmPos) & ":"

        'UDE
        For i = 1 To BDT.UDE.n
            If IsInUDE(BDT.UDE.Body(i), "S", StrmPos, 0) Then
                Mess = Msg(1238, -1) & " '" & BDT.UDE.ID(i) & "' !"
                If ToShowMess Then ShowError(Mess & vbCrLf & Msg(422, -1), Title)
                Return False
            End If
        Next

        'Skupiny
        For i = 1 To BDT.Group.n
            If IsInGrp(i, "S", Trim(StrmPos.ToString), "", 0) Then
                Mess = Msg(1772, -1) & " '" & BDT.Group.ID(i) & "' !"
                If ToShowMess Then ShowError(Mess & vbCrLf & Msg(422, -1), Title)
                Return False
            End If
            If IsInGrp(i, "C", Trim(StrmPos.ToString), "", 0) Then
                Mess = Msg(1772, -1) & " '" & BDT.Group.ID(i) & "' !"
                If ToShowMess Then ShowError(Mess & vbCrLf & Msg(422, -1), Title)
                Return False
            End If
        Next

        'ImpRefed Job variables
        If IsInImpRef("S", StrmPos, "", True) Then Return False

        ' Mess is left unchanged when the stream is free.
        Return True

    End Function

    ''' <summary>
    ''' True when some other stream names StrmPos as its MS entry. This is the same test as the
    ''' first loop of IsStrmFree, but without a message.
    ''' </summary>
    Function IsStrmMS(ByVal StrmPos As Integer) As Boolean

        Dim i As Integer

        For i = 1 To BDT.Strm.n
            If (BDT.MS(i) <> i) And (BDT.MS(i) = StrmPos) Then Return True
        Next

        Return False

    End Function

    ''' <summary>
    ''' Only exchangers with BAL = 1 are considered, so a stream attached only to other exchangers
    ''' gives False.
    ''' </summary>
    Function IsStrmHE(ByVal StrmPos As Integer) As Boolean

        Dim i As Integer

        For i = 1 To BDT.Exch.n
            If BDT.Exch.BAL(i) = 1 Then
                If BDT.Exch.CS(i) = StrmPos Or BDT.Exch.HS(i) = StrmPos Then Return True
            End If
        Next

        Return False

    End Function

    ''' <summary>
    ''' True when either end node of the stream, SN1 or SN2, has BaN = 1, and the model also has at
    ''' least one node.
    ''' </summary>
    Function IsStrmN(ByVal StrmPos As Integer) As Boolean

        If BDT.Node.BaN(BDT.SN1(StrmPos)) = 1 Then Return (BDT.Node.n > 0)
        If BDT.Node.BaN(BDT.SN2(StrmPos)) = 1 Then Return (BDT.Node.n > 0)
        Return False

    End Function

End Module
End Namespace
