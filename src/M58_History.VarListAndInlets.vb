' Builds the list of quantities that history records, and finds the streams that enter or leave a
' node. ListHistVars sizes a five-column object array to an upper bound, appends rows through
' EnhanceH2 using a shared row counter, and then trims the array to the filled rows. Row order
' follows the fixed section order below. FindInlets and FindOutlets split a node's signed stream
' list by sign.
Namespace Torlafen.Net
Partial Module M58_History
    
    Public Sub ListHistVars(ByRef HistArr As Object(,))

        Dim nVarH As Integer
        ' Upper bound on appended rows; e.g. 3 streams, 2 components, nStS 0 and nothing else
        ' gives 9, so rows 0 to 9 exist for the 3 flow and 6 concentration rows.
        nVarH = BDT.Strm.n * (1 + BDT.C.n + BDT.nStS) + BDT.T.n + BDT.P.n + BDT.X.n + BDT.Eps.n + BDT.A.n + BDT.nViA
        nVarH = nVarH + 2 * BDT.Exch.n + BDT.RNode.n * BDT.Reac.n + GetQminCount() + 2 * BDT.Node.n
        ReDim HistArr(nVarH, 4)
        ' k is the last filled row; -1 makes EnhanceH2 write the first row at 0.
        Dim k As Integer = -1
        Dim i, iC, iV, J, JS, iExch, iEps, iRTP, iRNode, iNd, iR, [iN] As Integer
        Dim RType, txt As String
        [iN] = -1
        Try
            ' txt names the current section so the error message shows where a failure occurred.
            txt = "Streams"
            For i = 1 To BDT.Strm.n
                ' One flow row per stream: EnS streams use tabHFlows, StS streams use "M" unless
                ' the ID contains "&PZ" (then no row), and the rest use tabMFlows.
                If BDT.EnS(i) = 1 Then
                    EnhanceH2(tabHFlows, i, BDT.Strm.ID(i), 0, "", k, HistArr)
                ElseIf BDT.StS(i) = 1 Then
                    If InStr(BDT.Strm.ID(i), "&PZ") = 0 Then
                        EnhanceH2("M", i, BDT.Strm.ID(i), 0, "", k, HistArr)
                    Else
                        'EnhanceH2ize mass flow of main TPZ stream only
                    End If
                Else
                    EnhanceH2(tabMFlows, i, BDT.Strm.ID(i), 0, "", k, HistArr)
                End If
            Next
            txt = "Concentrations"
            For i = 1 To BDT.Strm.n
                ' Only streams with EnS 0 get one row per component, again skipping StS streams
                ' whose ID contains "&PZ".
                If BDT.EnS(i) = 0 Then
                    For iC = 1 To BDT.C.n  'Compositions for all available components
                        If BDT.EnS(i) = 1 Then
                            'nothing
                        ElseIf BDT.StS(i) = 1 Then
                            If InStr(BDT.Strm.ID(i), "&PZ") = 0 Then
                                EnhanceH2("C", i, BDT.Strm.ID(i), iC, BDT.C.ID(iC), k, HistArr)
                            Else
                                'EnhanceH2ze mass flow of main TPZ stream only
                            End If
                        Else
                            EnhanceH2("C", i, BDT.Strm.ID(i), iC, BDT.C.ID(iC), k, HistArr)
                        End If
                    Next
                End If
            Next
            txt = "Variables"
            For iV = 1 To BDT.T.n
                If InStr(BDT.T.ID(iV), "&PZ") = 0 Then
                    EnhanceH2("T", iV, BDT.T.ID(iV), 0, "", k, HistArr)
                End If
            Next
            For iV = 1 To BDT.P.n
                If InStr(BDT.P.ID(iV), "&PZ") = 0 Then
                    EnhanceH2("P", iV, BDT.P.ID(iV), 0, "", k, HistArr)
                End If
            Next

            For iV = 1 To BDT.X.n
                EnhanceH2("X", iV, BDT.X.ID(iV), 0, "", k, HistArr)
            Next
            For iRough = 1 To BDT.Eps.n
                EnhanceH2(tabRougs, iRough, BDT.Eps.ID(iRough), 0, "", k, HistArr)
            Next

            For iA = 1 To BDT.A.n
                EnhanceH2("V", iA, BDT.A.ID(iA), 0, "", k, HistArr)
            Next
            txt = "Exchangers"
            ' Two passes place all HTC rows before all Q rows.
            For iExch = 1 To BDT.Exch.n
                EnhanceH2("HTC", iExch, BDT.Exch.ID(iExch), 0, "", k, HistArr)
            Next
            For iExch = 1 To BDT.Exch.n
                EnhanceH2("Q", iExch, BDT.Exch.ID(iExch), 0, "", k, HistArr)
            Next

            txt = "Reaction extents"
            For iRNode = 1 To BDT.RNode.n
                iNd = BDT.RNode.Node(iRNode)
                iR = BDT.RNode.NR(iRNode)
                For [iS] = 1 To iR
                    iC = BDT.RNode.Reac(iRNode, [iS])
                    ' The node index and name form the entry, and the reaction index and name form
                    ' the sub-entry.
                    EnhanceH2(tabRExtent, iNd, BDT.Node.ID(iNd), iC, BDT.Reac.ID(iC), k, HistArr)
                Next
            Next

            txt = "Statuses"
            For J = 1 To GetQminCount()
                JS = J
                Dim SName As String = GetQminName(JS, 0)
                ' The QMin position found by name, not J, goes into the row.
                Dim SPos As Integer = GetVarPos(tabQMin, SName, "")
                EnhanceH2(tabQMin, SPos, SName, 0, "", k, HistArr)
            Next

            txt = "Node imbalances"
            For i = 1 To BDT.Node.n
                Dim stPos As Integer = FirstNonEnStrm(i, 0)
                ' Nodes where FirstNonEnStrm is positive get two rows, sub-index 1 and 2.
                If stPos > 0 Then
                    EnhanceH2(tabImbal, i, BDT.Node.ID(i), 1, "", k, HistArr)
                    EnhanceH2(tabImbal, i, BDT.Node.ID(i), 2, "", k, HistArr)
                End If
            Next

            txt = "Redim array"
            RedimPreserveObj2(HistArr, k, HistArr.GetUpperBound(1))

        Catch ex As Exception
            ErrBeep()
            MsgBox(txt & vbCrLf & ex.Message, MsgBoxStyle.Critical, "SaveHistRec")
        Finally
        End Try
        Exit Sub

    End Sub
    ''' <summary>
    ''' Row layout: type code, index, name, sub-index, sub-name. n is incremented first, so row n+1
    ''' must already exist.
    ''' </summary>
    Public Sub EnhanceH2(ByVal QTP As String, ByVal QID As Integer, ByVal QNM As String, ByVal CID As Integer, ByVal CNM As String, ByRef n As Integer, ByRef HistArr As Object(,))
        n = n + 1
        'Save new HistRec
        HistArr(n, 0) = QTP
        HistArr(n, 1) = QID
        HistArr(n, 2) = QNM
        HistArr(n, 3) = CID
        HistArr(n, 4) = CNM
    End Sub
    Public Sub FindInlets(ByVal NodePos As Integer, ByRef Strm() As String, Optional ByRef IStrmIdx() As Integer = Nothing)
        ReDim IStrmIdx(0)
        Dim i, [iS], Isn, k As Integer, c As String
        k = -1
        ' Positive entries are inlets, and IStrmIdx keeps each one's 1-based list position; e.g.
        ' entries {4, -7, 2} give the IDs of streams 4 and 2 with positions {1, 3}. With no
        ' inlets, Strm is left as passed and IStrmIdx holds a single 0.
        For i = 1 To BDT.Node.nInS(NodePos)
            [iS] = BDT.Node.InS(NodePos, i)
            If [iS] > 0 Then
                k = k + 1
                ReDim Preserve Strm(k)
                Strm(k) = BDT.Strm.ID(Math.Abs([iS]))
                ReDim Preserve IStrmIdx(k)
                IStrmIdx(k) = i
            End If
        Next
    End Sub
    Public Sub FindOutlets(ByVal NodePos As Integer, ByRef Strm() As String, Optional ByRef IStrmIdx() As Integer = Nothing)
        ReDim IStrmIdx(0)
        Dim i, [iS], Isn, k As Integer, c As String
        k = -1
        ' Negative entries are outlets, found by absolute value; {4, -7, 2} gives stream 7's ID at
        ' position {2}.
        For i = 1 To BDT.Node.nInS(NodePos)
            [iS] = BDT.Node.InS(NodePos, i)
            If [iS] < 0 Then
                k = k + 1
                ReDim Preserve Strm(k)
                Strm(k) = BDT.Strm.ID(Math.Abs([iS]))
                ReDim Preserve IStrmIdx(k)
                IStrmIdx(k) = i
            End If
        Next
    End Sub
End Module
End Namespace
