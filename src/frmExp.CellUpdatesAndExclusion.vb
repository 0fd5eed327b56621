' Writes edits from the export-tag grid rows back into the BDT model, and keeps track of which
' variable kinds are excluded from export. Rate rows are held in Rate2D and concentration rows in
' Conc2D, and both use one column layout: 0 identifies the item, 1 is TP, 2 the value, 3 the
' error, 5 the description and 6 the unit. Each Update_ method picks the BDT vector that matches
' PAR.VarTP, and the UpdateC_ methods write into two-dimensional arrays indexed by a rate position
' and the form-level L_ConcPos. UpdateC_VAL and UpdateC_ERR expect L_ConcPos to be already set for
' the same row, as UpdateC_TP and UpdateC_Ref do. ExcludeVariables and ExcludeVariablesC store a
' check box state in L_OutOfExp, rebuild the grid array and flag the excluded rows through
' MarkExcluded.
Namespace Torlafen.Net
Partial Public Class frmExp
    Inherits System.Windows.Forms.Form

    Private Sub Update_TP(RatePos As Integer, intRow As Integer)
        Dim Tp As String

        'Read the TP column from the grid and update the Ratetp in BDT
        Tp = Rate2D(intRow, 1)

        ' RE, Q, HTC, IMB and QMIN have no TP vector here, so the edit is dropped for them, as it
        ' is for any other VarTP code.
        Select Case PAR.VarTP
            Case "S" : BDT.Strm.Tp(RatePos) = Tp
            Case "T" : BDT.T.Tp(RatePos) = Tp
            Case "P" : BDT.P.Tp(RatePos) = Tp
            Case "X" : BDT.X.Tp(RatePos) = Tp
            Case "EPS" : BDT.Eps.Tp(RatePos) = Tp
            Case "V" : BDT.A.Tp(RatePos) = Tp
            Case "RE"
            Case "Q"
            Case "HTC"
            Case "IMB"
            Case "QMIN"
        End Select
    End Sub

    Private Sub UpdateC_TP(RatePos As Integer, intRow As Integer)
        Dim Tp As String

        'Read the TP column from the grid and update the Ratetp in BDT
        If RatePos < 1 Then Exit Sub
        If PAR.VarTP <> "S" Then Exit Sub
        If RatePos <> BDT.MS(RatePos) Then Exit Sub     'needs to be solved and not tagged
        Tp = Conc2D(intRow, 1)
        ' L_ConcPos is kept at form level because UpdateC_VAL and UpdateC_ERR reuse it for this
        ' row and do not look the component up again.
        L_ConcPos = GetVectorIdx(1, Conc2D(intRow, 0), BDT.C.ID)

        BDT.C.Tp(RatePos, L_ConcPos) = Tp
    End Sub

    Private Sub Update_VAL(RatePos As Integer, intRow As Integer)
        Dim Val As Double, ValStr As String

        ValStr = Rate2D(intRow, 2)
        ' Text that IsAppDbl rejects leaves the model unchanged, so a bad value in the grid has no
        ' effect.
        If IsAppDbl(ValStr, Val) Then

            Select Case PAR.VarTP
                Case "S" : BDT.Strm.InV(RatePos) = Val
                Case "T" : BDT.T.InV(RatePos) = Val
                Case "P" : BDT.P.InV(RatePos) = Val
                Case "X" : BDT.X.InV(RatePos) = Val
                Case "EPS" : BDT.Eps.InV(RatePos) = Val
                Case "V" : BDT.A.InV(RatePos) = Val
                Case "RE"
                Case "Q"
                Case "HTC"
                Case "IMB"
                Case "QMIN"
            End Select
        End If
    End Sub

    Private Sub UpdateC_VAL(RatePos As Integer, intRow As Integer)
        Dim Val As Double, ValStr As String

        If RatePos < 1 Then Exit Sub
        If RatePos <> BDT.MS(RatePos) Then Exit Sub     'needs to be solved and not tagged
        ValStr = Conc2D(intRow, 2)
        If IsAppDbl(ValStr, Val) Then
            ' Negative concentrations are refused without notice, while zero is accepted;
            ' L_ConcPos is not recomputed here and must already point at this row's component.
            If Val >= 0 Then
                BDT.C.InV(RatePos, L_ConcPos) = Val
            End If
        End If
    End Sub

    Private Sub Update_ERR(RatePos As Integer, intRow As Integer)
        Dim Err As Double, ErrStr As String

        ErrStr = Trim(Rate2D(intRow, 3))
        ' Or does not short-circuit, so IsAppDbl still runs for a blank cell, and whatever it
        ' leaves in Err is stored. The typed sign is dropped and the sign comes only from a
        ' trailing %: '-2' is stored as 2, and '2%' is stored as -2 if MinusChar's result parses
        ' to 2, so a negative MErr marks a percentage error.
        If ErrStr = "" Or IsAppDbl(MinusChar(ErrStr, "%"), Err) Then
            Err = Math.Abs(Err)                        'Absolute value should be put in BDT
            If ErrStr.EndsWith("%") Then
                Err = -Err
            End If

            Select Case PAR.VarTP
                Case "S" : BDT.Strm.MErr(RatePos) = Err
                Case "T" : BDT.T.MErr(RatePos) = Err
                Case "P" : BDT.P.MErr(RatePos) = Err
                Case "X" : BDT.X.MErr(RatePos) = Err
                Case "EPS" : BDT.Eps.MErr(RatePos) = Err
                Case "V" : BDT.A.MErr(RatePos) = Err
                Case "RE"
                Case "Q"
                Case "HTC"
                Case "IMB"
                Case "QMIN"
            End Select
        End If
    End Sub

    Private Sub UpdateC_ERR(RatePos As Integer, intRow As Integer)
        Dim Err As Double, ErrStr As String

        If RatePos < 1 Then Exit Sub
        If RatePos <> BDT.MS(RatePos) Then Exit Sub     'needs to be solved and not tagged
        ErrStr = Trim(Conc2D(intRow, 3))
        ' Uses the same sign encoding as Update_ERR and writes at the L_ConcPos left by the
        ' earlier column updates for this row.
        If ErrStr = "" Or IsAppDbl(MinusChar(ErrStr, "%"), Err) Then
            Err = Math.Abs(Err)                        'Absolute value should be put in BDT
            If ErrStr.EndsWith("%") Then
                Err = -Err
            End If
            BDT.C.MErr(RatePos, L_ConcPos) = Err
        End If
    End Sub

    Private Sub Update_Ref(RatePos As Integer, intRow As Integer)
        Dim Target As String
        Dim Ref As String, Uni As String
        Dim UniTrq As String
        Dim Desc As String
        Dim AuxTP As String

        ' Storing the row's position in L_RatePos lets GetConcPos, GetConcText, SetButtonsC and
        ' IsImpCCellEnabled work on this rate row afterwards.
        L_RatePos = GetRatePos(intRow)
        Target = BDT.ExpTarget
        Desc = Rate2D(intRow, 5)
        Uni = Rate2D(intRow, 6)
        ' A blank unit is the variable's task unit, as the export tags listing shows it.
        If Trim(Uni) = "" Then Uni = GetVarUnit(PAR.VarTP, RatePos)
        Ref = ""
        ' For V rows a unit of '1' counts as missing, and a unit that AuxUnitFromDesc derives from
        ' the row's identifier replaces it whenever one is returned.
        If PAR.VarTP = "V" AndAlso Uni = "1" Then       'Missing units: check if it is an auxiliary unit
            AuxTP = ""
            UniTrq = AuxUnitFromDesc(Rate2D(intRow, 0), "", AuxTP)
            If UniTrq <> "" Then Uni = UniTrq
        End If
        Uni = GetLongUnit(Uni)
        ' With a description the tag becomes Desc[UNIT], e.g. 'FT101' with a long unit 'kg/h'
        ' gives 'FT101[KG/H]', and the unit is written back to Rate2D and grid cell 6. A blank
        ' description passes an empty Ref and writes no unit back.
        If Trim(Desc) <> "" Then
            Ref = Desc & "[" & UCase(Uni) & "]"
            Rate2D(intRow, 6) = Uni
            grdImp.Rows(intRow).Cells(6).Value = Uni
        End If
        SetVarExpRef(PAR.VarTP, RatePos, 0, Ref)
        SetButtons()
    End Sub

    Private Sub UpdateC_Ref(RatePos As Integer, intRow As Integer)
        Dim RNodePos As Integer
        Dim Target As String
        Dim Ref As String, Uni As String
        Dim Desc As String

        If RatePos < 1 Then Exit Sub
        ' The concentration index comes from a different source per type: RE looks up the reaction
        ' at this node, IMB takes the number in column 0 directly (non-numeric text gives 0), and
        ' other types look up the component only for a solved, untagged stream.
        If PAR.VarTP = "RE" Then
            L_ConcPos = GetVarPos("RE", BDT.Node.ID(RatePos), Conc2D(intRow, 0))
        ElseIf PAR.VarTP = "IMB" Then
            L_ConcPos = CInt(Val(Conc2D(intRow, 0)))
        Else
            If RatePos <> BDT.MS(RatePos) Then Exit Sub     'needs to be solved and not tagged
            L_ConcPos = GetVarPos("C", "", Conc2D(intRow, 0))
        End If
        Target = BDT.ExpTarget
        Desc = Conc2D(intRow, 5)
        Uni = Conc2D(intRow, 6)
        Ref = ""
        ' A blank unit is replaced by the type's default and stored in Conc2D, but the grid cell
        ' is not updated; for IMB only indices 1 and 2 have a default, so other indices keep the
        ' blank.
        If Trim(Uni) = "" Then
            If PAR.VarTP = "RE" Then                        'Prepare unit to fill the Concunit column in the grid
                Uni = GetRExtentUnit(BDT.U.Flow)
            ElseIf PAR.VarTP = "IMB" Then
                If L_ConcPos = 1 Then
                    Uni = GetRExtentUnit(BDT.U.Flow)
                ElseIf L_ConcPos = 2 Then
                    Uni = "%"
                End If
            Else
                Uni = BDT.U.Conc
            End If
            Conc2D(intRow, 6) = Uni
        End If
        If Trim(Desc) <> "" Then
            Ref = Desc & "[" & UCase(Uni) & "]"
        End If
        ' RE tags are stored per reaction node; IMB tags are not stored at all, and only a beep is
        ' given.
        If PAR.VarTP = "RE" Then
            RNodePos = GetRNodePos(BDT.Node.ID(RatePos))
            BDT.RNode.ExpTagRE(RNodePos, L_ConcPos) = Ref
        ElseIf PAR.VarTP = "IMB" Then
            ErrBeep()
        Else
            BDT.C.ExpTag(RatePos, L_ConcPos) = Ref
        End If
        SetButtonsC()
    End Sub

    Public Function IsImpCellEnabled(RowIdx As Integer, ColIdx As Integer) As Boolean

        ' Before application version 3 no cell is editable; otherwise column 0 and column 4 are
        ' never editable, and column 7 and above are not either.
        If TSK.AppVersion < 3 Then Return False

        Select Case PAR.VarTP
            Case "RE", "IMB" : Return False          'Not exported to Excel
            ' These types only allow the description and unit columns, 5 and 6.
            Case "Q", "HTC", "QMIN" : Return ColIdx > 4 And ColIdx < 7
            Case Else : Return ColIdx > 0 And ColIdx <> 4 And ColIdx < 7
        End Select
    End Function

    Public Function IsImpCCellEnabled(RowIdxC As Integer, ColIdxC As Integer) As Boolean

        If TSK.AppVersion < 3 Then Return False
        Select Case PAR.VarTP
            Case "S"
                ' Uses the form-level L_RatePos and not RowIdxC, so the result depends on the rate
                ' position last stored there.
                If L_RatePos <> BDT.MS(L_RatePos) Then Return False     'Conc must be solved and untagged
                Return ColIdxC > 0 And ColIdxC <> 4 And ColIdxC < 7
            Case "RE", "IMB" : Return ColIdxC > 4 And ColIdxC < 7
            Case Else : Return ColIdxC > 0 And ColIdxC <> 4 And ColIdxC < 7
        End Select

    End Function

    Public Function GetRatePos(RowIdx As Integer) As Integer

        Dim RatePos As Integer = 0
        Dim NodePos As Integer

        ' Returns 0 for a row past the end of Rate2D or with a blank identifier. For RE the
        ' identifier names a node and the result is that node's position in the RNode list; for
        ' IMB it is the node position itself.
        If RowIdx <= Rate2D.GetUpperBound(0) AndAlso Rate2D(RowIdx, 0) <> "" Then
            If PAR.VarTP = "RE" Then
                NodePos = GetVarPos("N", Rate2D(RowIdx, 0), "")
                RatePos = GetRNodePos(BDT.Node.ID(NodePos))
            ElseIf PAR.VarTP = "IMB" Then
                RatePos = GetVarPos("N", Rate2D(RowIdx, 0), "")
            Else
                RatePos = GetVarPos(PAR.VarTP, Rate2D(RowIdx, 0), "")
            End If
        End If
        Return RatePos
    End Function

    Public Function GetConcPos(RowIdx As Integer) As Integer

        Dim ConcPos As Integer = 0

        ' Returns 0 when no rate row is current or the identifier is blank; IMB rows always map to
        ' index 1, and types other than S, RE and IMB always give 0.
        If L_RatePos > 0 AndAlso Conc2D(RowIdx, 0) <> "" Then
            If PAR.VarTP = "S" Then
                ConcPos = GetVarPos("C", "", Conc2D(RowIdx, 0))
            ElseIf PAR.VarTP = "RE" Then
                ConcPos = GetVarPos("RE", BDT.Node.ID(L_RatePos), Conc2D(RowIdx, 0))
            ElseIf PAR.VarTP = "IMB" Then
                ConcPos = 1
            End If
        End If

        Return ConcPos
    End Function

    'Get the text for the caption next to concunit
    Public Function GetConcText() As String
        Dim ConcText As String

        ConcText = ""
        ' Types other than S, RE and IMB get an empty caption.
        If PAR.VarTP = "S" Then
            ConcText = GetConcLabelCaption(L_RatePos, False)
        ElseIf PAR.VarTP = "RE" Then
            ConcText = GetReacCaption(L_RatePos)
        ElseIf PAR.VarTP = "IMB" Then
            ConcText = GetImbalCaption(L_RatePos)
        End If

        Return ConcText
    End Function

    Public Sub SetButtons()

        'Set default status of buttons Rate
        If Not Grid_RowIsSet(grdImp, L_RowIdx, L_ColIdx) Then Exit Sub

    End Sub

    Public Sub SetButtonsC()

        'Set default status of buttons Conc
        If BDT.EnS(L_RatePos) = 1 Then Exit Sub
        If TSK.AppVersion < 3 Then Exit Sub
        If Not L_ConcUsed Then Exit Sub
        If Not Grid_RowIsSet(grdImpC, L_RowIdxC, L_ColIdxC) Then Exit Sub

    End Sub

    Public Sub ExcludeVariables(Idx As Integer, ByRef ArrR(,) As String)

        Dim Var As String
        Dim VarPos As Integer
        Dim Rates2D(,) As String

        ' RE and IMB rows are never excluded, so their check boxes have no effect here; the
        ' blank-VarTP guard is what MarkExcluded relies on while it sets the check boxes.
        If PAR.VarTP = "" Then Exit Sub
        If PAR.VarTP = "RE" Then Exit Sub
        If PAR.VarTP = "IMB" Then Exit Sub

        Var = ""
        Select Case PAR.VarTP
            Case "S"
                ' The three stream check boxes map to VarTP.MF, VarTP.HF and VarTP.M, in the same
                ' order MarkExcluded uses for free, fixed and tagged streams.
                Select Case Idx
                    Case 0 : Var = VarTP.MF
                    Case 1 : Var = VarTP.HF
                    Case 2 : Var = VarTP.M
                End Select
            Case Else
                Var = PAR.VarTP
        End Select
        VarPos = GetVarVectorIdx(0, Var, G_OutOfExp)      'Get the type of variable in G_OutOfExp position
        ' The flag is kept per variable kind, not per row, so one check box excludes every row of
        ' that kind; the array is then rebuilt and re-marked so the flag column reflects the
        ' change.
        L_OutOfExp(VarPos) = If(chkExclVariable(Idx).Checked, 1, 0)
        Rates2D = New String(-1, -1) {}
        RetrieveRates(False, PAR.VarTP, PAR.VarIdx, ArrR, Rates2D, False)
        MarkExcluded(PAR.VarTP, ArrR)
        FillRows(grdImp, ArrR)
    End Sub

    Public Sub ExcludeVariablesC(Idx As Integer, ByRef ArrC(,) As String)

        Dim VarTPC As String
        Dim VarPos As Integer
        Dim Concs2D(,) As String

        If Not L_ConcUsed Then Exit Sub
        If PAR.VarTP = "" Then Exit Sub

        VarTPC = ""
        Select Case PAR.VarTP
            Case "S" : VarTPC = VarTP.C
            Case "RE" : VarTPC = VarTP.Re
            Case "IMB"
        End Select
        VarPos = GetVarVectorIdx(0, VarTPC, G_OutOfExp)      'Get the type of variable in G_OutOfExp position
        ' Concentrations use the single chkExclVariableC, and the array is rebuilt for the rate
        ' row in L_RatePos.
        L_OutOfExp(VarPos) = If(chkExclVariableC.Checked, 1, 0)
        Concs2D = New String(-1, -1) {}
        RetrieveConcs(False, PAR.VarTP, L_RatePos, ArrC, Concs2D)
        MarkExcludedC(PAR.VarTP, ArrC)
        FillRows(grdImpC, ArrC)
    End Sub

    'Marks the variables out of export with x in an extra column at the end of Arr
    Public Sub MarkExcluded(QTP As String, ByRef ArrR(,) As String)

        Dim i As Integer, RatePos As Integer, VarPos As Integer
        Dim ColCnt As Integer
        Dim Vars(0) As Boolean
        Dim QTP2 As String

        ' ColCnt is the old column count, which after the ReDim is the index of the new last
        ' column; ReDim Preserve can only grow the last dimension, so the flag has to go at the
        ' end.
        ColCnt = ArrR.GetUpperBound(1) + 1
        ReDim Preserve ArrR(ArrR.GetUpperBound(0), ColCnt)

        Select Case QTP
            Case "S" 'Streams
                ReDim Vars(2)
                VarPos = -1
                For i = 0 To ArrR.GetUpperBound(0)
                    ArrR(i, ColCnt) = "0"
                    VarPos = -1
                    RatePos = GetVarPos(QTP, ArrR(i, 0), "")
                    ' Each stream row is classed as fixed (EnS), tagged (StS) or free and takes
                    ' the flag of its class. A Vars entry is only set when a row of that class
                    ' exists, so the check box of an absent class ends up cleared.
                    If BDT.EnS(RatePos) = 1 Then                                                        'Fixed streams
                        VarPos = GetVarVectorIdx(0, VarTP.HF, G_OutOfExp)
                        Vars(1) = L_OutOfExp(VarPos) <> 0
                    ElseIf BDT.StS(RatePos) = 1 Then                                                    'Tagged streams
                        ' Tagged streams whose ID contains &PZ leave VarPos at -1 and so are never
                        ' flagged.
                        If InStr(BDT.Strm.ID(RatePos), "&PZ") = 0 Then                                      'Normal tagged streams
                            VarPos = GetVarVectorIdx(0, VarTP.M, G_OutOfExp)
                            Vars(2) = L_OutOfExp(VarPos) <> 0
                        Else                                                                                'gas tagged streams
                            'This comment applies for imported streams with GasPZ: they will not be imported (although tagged),
                            'but kept fixed as "0.0"
                        End If
                    Else                                                                                'free streams
                        VarPos = GetVarVectorIdx(0, VarTP.MF, G_OutOfExp)
                        Vars(0) = L_OutOfExp(VarPos) <> 0
                    End If
                    If VarPos < 0 Then
                        ArrR(i, ColCnt) = (0).ToString
                    Else
                        ArrR(i, ColCnt) = L_OutOfExp(VarPos).ToString
                    End If
                Next
            Case "T", "P", "X", "EPS", "V" 'Temp, press, pvapour, viscosity and so on
                ' Every row of these types shares one flag, so an L_OutOfExp value of 1 marks all
                ' of them.
                VarPos = GetVarVectorIdx(0, QTP, G_OutOfExp)
                Vars(0) = L_OutOfExp(VarPos) <> 0
                For i = 0 To ArrR.GetUpperBound(0)
                    ArrR(i, ColCnt) = L_OutOfExp(VarPos).ToString
                Next
            Case "RE", "Q", "HTC", "IMB" 'Reacts, others
                Vars(0) = False
                For i = 0 To ArrR.GetUpperBound(0)
                    ArrR(i, ColCnt) = "0"
                Next
            Case "QMIN" 'Min flow
                VarPos = GetVarVectorIdx(0, QTP, G_OutOfExp)
                Vars(0) = L_OutOfExp(VarPos) <> 0
                ' Only the first row receives the flag for QMIN.
                ArrR(0, ColCnt) = L_OutOfExp(VarPos).ToString
        End Select

        'Flag the variables
        For i = 0 To ArrR.GetUpperBound(0)
            ' Any nonzero flag becomes 'x' and zero becomes blank, e.g. '1' gives 'x'.
            VarPos = CInt(Val(ArrR(i, ColCnt)))
            If VarPos = 0 Then
                ArrR(i, ColCnt) = ""
            Else
                ArrR(i, ColCnt) = "x"
            End If
        Next
        QTP2 = QTP
        ' PAR.VarTP is blanked while the check boxes are set, so any call to ExcludeVariables or
        ' ExcludeVariablesC made meanwhile exits at its blank-VarTP guard; it is then restored
        ' from QTP. Only streams size Vars to three, so other types set chkExclVariable(0) alone.
        PAR.VarTP = ""
        For i = 0 To UBound(Vars)
            chkExclVariable(i).Checked = Vars(i)
        Next
        PAR.VarTP = QTP

    End Sub

End Class
End Namespace
