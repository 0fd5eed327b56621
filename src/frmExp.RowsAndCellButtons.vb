' Handles the grids and checkboxes of the frmExp form. It colours grdImpC cells by their enabled
' state and sets the exclusion checkboxes from PAR.VarTP and the TRG entry at L_TrgPos. It also
' loads a DataGridView from a 2D string array, validates such arrays, copies Conc2D rows back into
' BDT, and handles button-cell clicks in grdImp (backed by Rate2D) and grdImpC (backed by Conc2D).
' The click handlers pass their request through SEL: they set SEL.DstTP and SEL.SelID, open
' frmSelec or frmHTC, read SEL.SelID back, and write it to both the array and the grid cell. The
' arrays, SEL and L_RatePos are state shared by these methods.
Namespace Torlafen.Net
Partial Public Class frmExp
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' When disabled, every cell takes the form's BackColor and the grid switches to whole-row
    ''' selection. When enabled, a cell is white only if IsImpCCellEnabled(R, C) returns True and
    ''' otherwise takes the form colour, and single-cell selection comes back. The unqualified
    ''' BackColor inside the With block is the form's property, not the grid's.
    ''' </summary>
    Public Sub UpdateGridC(GrdEnabled As Boolean)

        Dim R As Integer
        With Me.grdImpC
            If GrdEnabled = False Then
                For R = 0 To .Rows.Count - 1
                    For C = 0 To .Columns.Count - 1
                        .Rows(R).Cells(C).Style.BackColor = BackColor
                    Next
                Next
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            Else
                For R = 0 To .Rows.Count - 1
                    For C = 0 To .Columns.Count - 1
                        If IsImpCCellEnabled(R, C) = False Then
                            .Rows(R).Cells(C).Style.BackColor = BackColor
                        Else
                            .Rows(R).Cells(C).Style.BackColor = Color.White
                        End If
                    Next
                Next
                .SelectionMode = DataGridViewSelectionMode.CellSelect
            End If
        End With
    End Sub

    ''' <summary>
    ''' Checkboxes 1 and 2 are hidden first, so only flow type "S" ends up with three visible boxes.
    ''' Those boxes are labelled MF, HF and M. Every other type reuses box 0 and shows the type code
    ''' itself.
    ''' </summary>
    Public Sub UpdateVarCheckboxes()
        chkExclVariable(1).Visible = False
        chkExclVariable(2).Visible = False
        If PAR.VarTP <> "S" Then
            chkExclVariable(0).Text = PAR.VarTP
            chkExclVariable(0).Enabled = True
        Else
            chkExclVariable(1).Visible = True
            chkExclVariable(2).Visible = True
            chkExclVariable(0).Text = VarTP.MF
            chkExclVariable(1).Text = VarTP.HF
            chkExclVariable(2).Text = VarTP.M
            ' Box 0 is enabled only if streams remain after removing the nEnS and nStS counts. For
            ' example, n=10, nEnS=3 and nStS=2 leave 5, so the box is enabled; n=5 with the same
            ' counts leaves 0, so it is disabled.
            chkExclVariable(0).Enabled = (BDT.Strm.n - BDT.nEnS - BDT.nStS) > 0
            chkExclVariable(1).Enabled = BDT.nEnS > 0
            chkExclVariable(2).Enabled = BDT.nStS > 0
        End If
        ' With no target position, only the labels and enablement above apply. Otherwise, each
        ' empty TRG field forces its checkbox checked and disabled. This method never unchecks a
        ' box and never re-enables chkExclValue0 to chkExclValue2.
        If L_TrgPos = 0 Then Exit Sub
        If TRG.Msrd(L_TrgPos) = "" Then
            chkExclValue0.Checked = True
            chkExclValue0.Enabled = False
        End If
        If TRG.CALC(L_TrgPos) = "" Then
            chkExclValue1.Checked = True
            chkExclValue1.Enabled = False
        End If
        If TRG.AbsErr(L_TrgPos) = "" Then
            chkExclValue2.Checked = True
            chkExclValue2.Enabled = False
        End If
        ' Each case ties one variable type to the TRG field tested for box 0; the VarTP.V case
        ' tests TRG.A. VarTP.s tests three fields, one for each of the three boxes.
        Select Case PAR.VarTP
            Case VarTP.s
                If TRG.MF(L_TrgPos) = "" Then
                    chkExclVariable(0).Checked = True
                    chkExclVariable(0).Enabled = False
                End If
                If TRG.HF(L_TrgPos) = "" Then
                    chkExclVariable(1).Checked = True
                    chkExclVariable(1).Enabled = False
                End If
                If TRG.M(L_TrgPos) = "" Then
                    chkExclVariable(2).Checked = True
                    chkExclVariable(2).Enabled = False
                End If
            Case VarTP.T
                If TRG.T(L_TrgPos) = "" Then
                    chkExclVariable(0).Checked = True
                    chkExclVariable(0).Enabled = False
                End If
            Case VarTP.P
                If TRG.P(L_TrgPos) = "" Then
                    chkExclVariable(0).Checked = True
                    chkExclVariable(0).Enabled = False
                End If
            Case VarTP.X
                If TRG.X(L_TrgPos) = "" Then
                    chkExclVariable(0).Checked = True
                    chkExclVariable(0).Enabled = False
                End If
            Case VarTP.Eps
                If TRG.Eps(L_TrgPos) = "" Then
                    chkExclVariable(0).Checked = True
                    chkExclVariable(0).Enabled = False
                End If
            Case VarTP.V
                If TRG.A(L_TrgPos) = "" Then
                    chkExclVariable(0).Checked = True
                    chkExclVariable(0).Enabled = False
                End If
            Case VarTP.HTC
                If TRG.HTC(L_TrgPos) = "" Then
                    chkExclVariable(0).Checked = True
                    chkExclVariable(0).Enabled = False
                End If
            Case VarTP.Q
                If TRG.Q(L_TrgPos) = "" Then
                    chkExclVariable(0).Checked = True
                    chkExclVariable(0).Enabled = False
                End If
            Case VarTP.Re
                If TRG.Re(L_TrgPos) = "" Then
                    chkExclVariable(0).Checked = True
                    chkExclVariable(0).Enabled = False
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Rebuilds Grd with one row per array row and one cell per array column, so the grid needs at
    ''' least as many columns as Arr2D. Boolean-typed cells get Val(text) &lt;&gt; 0: "1" gives
    ''' True, while "0" or "" gives False.
    ''' </summary>
    Public Sub FillRows(Grd As DataGridView, Arr2D(,) As String)
        Grd.BackgroundColor = Me.BackColor
        If IsArrayOK(Arr2D) = False Then Exit Sub
        With Grd
            ' L_RatePos is held at -1 while Rows.Clear runs and is restored afterwards. Any code
            ' that reads it during events raised by the clear therefore sees -1 instead of the
            ' current position.
            Dim RatePos As Integer = L_RatePos
            L_RatePos = -1
            .Rows.Clear()
            L_RatePos = RatePos
        End With
        ' Appending "" turns a Nothing cell into an empty string before Trim. A blank first cell
        ' means the array is treated as empty, and the grid is left cleared with no rows.
        If (Arr2D(0, 0) + "").Trim = "" Then Exit Sub

        For Row = 0 To Arr2D.GetUpperBound(0)
            Dim iRow As Integer = Grd.Rows.Add()
            Dim Row1 As DataGridViewRow = Grd.Rows(iRow)
            For Col = 0 To Arr2D.GetUpperBound(1)
                If Row1.Cells(Col).ValueType Is GetType(Boolean) Then
                    Row1.Cells(Col).Value = Val(Arr2D(Row, Col)) <> 0
                Else
                    Row1.Cells(Col).Value = Arr2D(Row, Col)
                End If
                Row1.Cells(Col).Style.Alignment = DataGridViewContentAlignment.MiddleLeft
                Row1.Cells(Col).Style.BackColor = Color.White
                Select Case Col
                    Case 0
                        Row1.Cells(Col).Style.BackColor = Me.BackColor
                        Row1.Cells(Col).ReadOnly = True
                    Case 1
                        Row1.Cells(Col).ReadOnly = True
                        Row1.Cells(Col).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    Case 2, 3
                        Row1.Cells(Col).Style.Alignment = DataGridViewContentAlignment.MiddleRight
                    Case 4
                        Row1.Cells(Col).Style.BackColor = Me.BackColor
                        Row1.Cells(Col).Style.Alignment = DataGridViewContentAlignment.MiddleLeft
                    Case 6
                        Row1.Cells(Col).ReadOnly = True
                        Row1.Cells(Col).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    Case 7
                        Row1.Cells(Col).Style.BackColor = Me.BackColor
                        Row1.Cells(Col).ReadOnly = True
                        Row1.Cells(Col).Value = Arr2D(Row, Col) <> ""
                    Case Else
                        Row1.Cells(Col).Style.Alignment = DataGridViewContentAlignment.MiddleLeft
                End Select
                ' Applied after the Select, so for AppVersion below 3 every cell ends with the
                ' form colour, overriding the white set above.
                If TSK.AppVersion < 3 Then Row1.Cells(Col).Style.BackColor = Me.BackColor
            Next Col
            Row1 = Nothing
        Next Row
        Grd.ScrollBars = ScrollBars.Vertical
    End Sub

    ''' <summary>
    ''' Writes each of the BDT.C.n rows of Conc2D into BDT.C for stream StrmPos. Each row's variable
    ''' slot comes from GetVarPos with the name in column 0. Stream 0 is skipped, as is any stream
    ''' whose BDT.MS entry differs from its own index. The columns are: 1 type, 2 value, 3 error,
    ''' and 4 to 6 the tag block.
    ''' </summary>
    Private Sub AcceptConcs(StrmPos As Integer)
        Dim i As Integer
        Dim VarPos As Integer
        Dim DVal As Double
        Dim J As Integer
        If StrmPos = 0 Then Exit Sub
        If StrmPos <> BDT.MS(StrmPos) Then Exit Sub
        For i = 0 To BDT.C.n - 1
            VarPos = GetVarPos("C", "", Conc2D(i, 0))
            J = 1
            BDT.C.Tp(StrmPos, VarPos) = Conc2D(i, J)
            J = 2
            ' The stored value changes only when the text parses. Non-numeric text leaves the
            ' previous InV entry in place.
            If IsAppDbl(Conc2D(i, J), DVal) Then BDT.C.InV(StrmPos, VarPos) = DVal
            J = 3
            ' J - 2 is column 1, so GetErrVal receives the row's type text together with its error
            ' text.
            BDT.C.MErr(StrmPos, VarPos) = GetErrVal(Conc2D(i, J - 2), Conc2D(i, J))
            J = 4
            ' A blank tag in column 5 clears columns 4 to 6 and the ExpTag entry. Otherwise an
            ' empty unit defaults to BDT.U.Conc, and ExpTag is stored as tag[unit]; tag "T1" with
            ' unit "u", for instance, gives "T1[u]".
            If Trim(Conc2D(i, J + 1)) = "" Then
                Conc2D(i, J) = ""
                Conc2D(i, J + 1) = ""
                Conc2D(i, J + 2) = ""
                BDT.C.ExpTag(StrmPos, VarPos) = ""
            Else
                If Conc2D(i, J + 2) = "" Then
                    Conc2D(i, J + 2) = BDT.U.Conc
                End If
                BDT.C.ExpTag(StrmPos, VarPos) = Conc2D(i, J + 1) + "[" + Conc2D(i, J + 2) + "]"
            End If
        Next i

    End Sub

    ''' <summary>
    ''' Applies the same tag rule to reaction rows of node NodePos. The node's ID locates the RNode
    ''' slot, which also supplies the row count NR. Each row's variable comes from GetVarPos("RE",
    ''' node ID, name), and an empty unit defaults to GetRExtentUnit(BDT.U.Flow).
    ''' </summary>
    Private Sub AcceptReacs(NodePos As Integer)
        Dim i As Integer
        Dim VarPos As Integer
        If NodePos = 0 Then Exit Sub
        Dim RPos As Integer = GetRNodePos(BDT.Node.ID(NodePos))
        For i = 0 To BDT.RNode.NR(RPos) - 1
            VarPos = GetVarPos("RE", BDT.Node.ID(NodePos), Conc2D(i, 0))
            If Trim(Conc2D(i, 5)) = "" Then
                Conc2D(i, 4) = ""
                Conc2D(i, 5) = ""
                Conc2D(i, 6) = ""
                BDT.RNode.ExpTagRE(RPos, VarPos) = ""
            Else
                If Conc2D(i, 6) = "" Then
                    Conc2D(i, 6) = GetRExtentUnit(BDT.U.Flow)
                End If
                BDT.RNode.ExpTagRE(RPos, VarPos) = Conc2D(i, 5) + "[" + Conc2D(i, 6) + "]"
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Applies the blank-tag rule to Conc2D row i, which is 0 as declared, and defaults the unit to
    ''' BDT.U.Flow. Nothing is written to BDT, and ErrBeep always runs when NodePos is nonzero.
    ''' </summary>
    Private Sub AcceptImbals(NodePos As Integer)
        Dim i As Integer
        If NodePos = 0 Then Exit Sub
        If Trim(Conc2D(i, 5)) = "" Then
            Conc2D(i, 4) = ""
            Conc2D(i, 5) = ""
            Conc2D(i, 6) = ""
        Else
            If Conc2D(i, 6) = "" Then
                Conc2D(i, 6) = BDT.U.Flow
            End If
        End If
        ErrBeep()
    End Sub

    ''' <summary>
    ''' Checks every row using the last three of K columns, where K is the grid's column count or
    ''' MaxColCount when that is positive. Column K-3 holds the value type, K-2 the value and K-1
    ''' the error; with K=8 these are columns 5, 6 and 7. The first bad row stops the loop, and its
    ''' message is built in S.
    ''' </summary>
    Public Sub CheckData(Grd As DataGridView, Arr2D(,) As String, ByRef Success As Boolean, Optional MaxColCount As Integer = 0)
        Dim I As Integer
        Dim J As Integer
        Dim K As Integer = Grd.Columns.Count
        Dim DVal As Double
        Dim IsOK As Boolean
        Dim S As String
        Dim ValType As String
        Success = False
        If MaxColCount > 0 Then K = MaxColCount
        For I = 0 To UBound(Arr2D, 1)
            J = K - 3 ' ValTP
            ValType = UCase(Trim(Arr2D(I, J)))
            If Not IsValTpProper(ValType) Then
                S = Grd.Columns(0).HeaderText + " '" + Arr2D(I, 0) + "':" + vbNewLine
                S += Msg(3, -1) + Grd.Columns(J).HeaderText + "' !"
                S += vbNewLine + vbNewLine + Msg(4, -1)
                Exit For
            End If
            J = K - 2 ' Value
            If IsAppDbl(Arr2D(I, J), DVal) = False Then
                S = Grd.Columns(0).HeaderText + " '" + Arr2D(I, 0) + "':" + vbNewLine
                S += Msg(3, -1) + Grd.Columns(J).HeaderText + "' !"
                S += vbNewLine + vbNewLine + Msg(7, -1) + "."
                Exit For
            End If
            ' A zero value is rejected only when the row's type column equals ValTP.n. For other
            ' types, zero is accepted.
            If DVal = 0 Then
                If Trim(Arr2D(I, J - 1)) = ValTP.n Then
                    S = Grd.Columns(0).HeaderText + " '" + Arr2D(I, 0) + "':" + vbNewLine
                    S += Msg(5, -1) + Grd.Columns(J).HeaderText + "' !"
                    S += vbNewLine + vbNewLine + Msg(7, -1) + " " + Msg(8, -1) + "."
                    Exit For
                End If
            End If
            J = K - 1 ' Error

            ' For ValTP.M rows, the error text is passed through MinusChar with "%" and must then
            ' parse to a number greater than zero.
            If Trim(Arr2D(I, J - 2)) = ValTP.M Then
                IsOK = IsAppDbl(MinusChar(Arr2D(I, J), "%"), DVal)
                If Not IsOK Or DVal <= 0 Then
                    S = Grd.Columns(0).HeaderText + " '" + Arr2D(I, 0) + "':" + vbNewLine
                    S += Msg(3, -1) + Grd.Columns(J).HeaderText + "' !"
                    S += vbNewLine + vbNewLine + Msg(7, -1) + " " + Msg(6, -1) + "."
                    Exit For
                End If
            End If
        Next I
        If I > UBound(Arr2D, 1) Then
            Success = True
            Exit Sub
        End If
        ShowError(S, "")
        ' When the grid is visible, the failing cell becomes current, is selected, scrolled into
        ' view and focused, so the user lands on the entry to correct.
        If Grd.Visible Then
            Grd.CurrentCell = Grd.Rows(I).Cells(J)
            Grd.Rows(I).Cells(J).Selected = True
            Grd.FirstDisplayedCell = Grd.CurrentCell
            Grd.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Button clicks in grdImp. Column 1 picks a type from frmSelec, using DstTP "TPZ" in
    ''' processing mode and "TP" otherwise. Column 6 picks a unit, but only when the row has a
    ''' target in column 5 and AppVersion is at least 3. Otherwise the unit is cleared in both
    ''' Rate2D and the grid, and AcceptLastChange runs before leaving.
    ''' </summary>
    Private Sub ExpButtonClick(RowIndex As Integer, ColIndex As Integer)
        Dim RPos As Integer
        Dim ReconTarget As String = Trim(Rate2D(RowIndex, 5))
        Dim UID As String = ""
        Dim U As String = ""
        Select Case ColIndex
            Case 1
                If PAR.wMode = WMode.Processing Then
                    SEL.DstTP = "TPZ"
                Else
                    SEL.DstTP = "TP"
                End If
                SEL.SelID = Rate2D(RowIndex, ColIndex)
                Dim F As New frmSelec
                Dim dr As DialogResult = F.ShowDialog
                If dr = Windows.Forms.DialogResult.Cancel Then Exit Sub
            Case 6
                If ReconTarget = "" OrElse TSK.AppVersion < 3 Then
                    ErrBeep()
                    Rate2D(RowIndex, 6) = ""
                    grdImp.CurrentCell.Value = ""
                    AcceptLastChange()
                    Exit Sub
                End If
                ' The dialog starts from the row's current unit as returned by GetStandUnit. Each
                ' variable type below then sets the list kind in SEL.DstTP and a fallback unit in
                ' U.
                SEL.SelID = GetStandUnit(Rate2D(RowIndex, 6))
                Select Case PAR.VarTP

                    Case "S"  ' Flow Variable
                        ' The stream is found by matching the row ID in column 0 against
                        ' BDT.Strm.ID. If the unit or the stream symbol is empty, the fallback
                        ' comes from GetHFlowUnit when BDT.EnS is 1 and from GetStreamUnit
                        ' otherwise. The list kind then gets the suffix "U" or "U*" depending on
                        ' IsEachDtbNameOK, or becomes "CTU" for balance basis Mol_BVol_BEnth.
                        RPos = GetVectorIdx(1, Rate2D(RowIndex, 0), BDT.Strm.ID)
                        SEL.DstTP = GetStrmSymbol(RPos)
                        U = SEL.SelID
                        If SEL.SelID = "" OrElse SEL.DstTP = "" Then
                            If BDT.EnS(RPos) = 1 Then
                                U = GetHFlowUnit(BDT.U.Flow, BDT.U.Heat)
                            Else
                                U = GetStreamUnit(SEL.DstTP, BDT.FlowBas(RPos), False)
                            End If
                        End If
                        Dim NameIdx As Integer
                        If BDT.BalBas <> BASIS.Mol_BVol_BEnth Then
                            NameIdx = 0
                            If IsEachDtbNameOK(NameIdx) = False Then
                                SEL.DstTP += "U"
                            Else
                                SEL.DstTP += "U*"
                            End If
                        Else
                            SEL.DstTP = "CTU"
                        End If
                        ' U started as SEL.SelID, so an existing unit is kept here and is replaced
                        ' only by the fallback computed above.
                        SEL.SelID = U
                    Case "EPS"
                        SEL.DstTP = "LU"
                        U = BDT.U.Leng
                    Case "V"
                        If SEL.SelID = "" Then SEL.SelID = "1"
                        ' A False result from StillNoAuxUnit abandons the click. A list kind other
                        ' than "U" gets a "U" or "U*" suffix and is passed through PruneDstTP; "U"
                        ' itself becomes "AU*".
                        If Not StillNoAuxUnit(False, RowIndex, Rate2D(RowIndex, 0), SEL.SelID, SEL.DstTP) Then Exit Sub
                        If SEL.DstTP <> "U" Then
                            If SEL.SelID <> "" Then
                                SEL.DstTP += "U"
                            Else
                                SEL.DstTP += "U*"
                            End If
                            PruneDstTP(SEL.DstTP)
                        Else
                            SEL.DstTP = "AU*"
                        End If
                    ' Units cannot be chosen for the RE and IMB types in this grid, so the click
                    ' only beeps.
                    Case "RE"
                        ErrBeep()
                        Exit Sub
                    Case "IMB"
                        ErrBeep()
                        Exit Sub
                    Case "Q"
                        SEL.DstTP = "HFU"
                        U = GetHFlowUnit(BDT.U.Flow, BDT.U.Heat)
                    Case "HTC"
                        SEL.DstTP = ""
                        U = BDT.U.HTC
                    Case Else
                        SEL.DstTP = PAR.VarTP + "U"
                End Select
                ' U is used only when no unit has been set by this point.
                If SEL.SelID = "" Then SEL.SelID = U
                Select Case PAR.VarTP
                    Case "HTC"
                        Dim F As New frmHTC
                        Dim dr As DialogResult = F.ShowDialog
                        If dr = Windows.Forms.DialogResult.Cancel Then Exit Sub
                    Case "S"
                        ' Choosing an entry shaped "<...>" opens a second pass of the same dialog.
                        ' That pass uses list kind "SFT", starting from the stream's FlowBas. The
                        ' chosen basis number is turned into a unit by GetStreamUnit, and the loop
                        ' reopens the dialog with the stream symbol plus "U*". The loop ends once
                        ' a plain unit is chosen.
                        Do

                            Dim F As New frmSelec
                            Dim dr As DialogResult = F.ShowDialog

                            If dr = Windows.Forms.DialogResult.Cancel Then Exit Sub

                            If SEL.SelID Like "<*>" Then
                                SEL.DstTP = "SFT"
                                SEL.SelID = Trim(Str(BDT.FlowBas(RPos)))
                                dr = F.ShowDialog
                                If dr = Windows.Forms.DialogResult.Cancel Then Exit Sub
                                U = GetStreamUnit(GetStrmSymbol(RPos), CInt(Val(SEL.SelID)), False)
                                SEL.SelID = U
                                SEL.DstTP = GetStrmSymbol(RPos) + "U*"
                            Else
                                Exit Do
                            End If
                        Loop
                    Case "V"
                        Do
                            ' DstTP "CTU" is shown as "CTU*" for the dialog only, then restored so
                            ' the checks below see the original value. Choosing "<...>" goes
                            ' through IsAuxTypeSelected. Choosing "U", or any auxiliary type,
                            ' rebuilds the list kind from GetAuxType and reopens the dialog.
                            Dim S1 As String = SEL.DstTP

                            If SEL.DstTP = "CTU" Then SEL.DstTP = "CTU*"

                            Dim F As New frmSelec
                            Dim dr As DialogResult = F.ShowDialog

                            SEL.DstTP = S1

                            If dr = Windows.Forms.DialogResult.Cancel Then Exit Sub
                            If SEL.SelID Like "<*>" Or SEL.SelID = "U" Then
                                If SEL.SelID Like "<*>" Then
                                    UID = "U"
                                    If IsAuxTypeSelected(UID, U) = False Then Exit Sub
                                    SEL.DstTP = UID
                                    SEL.SelID = U
                                End If
                                If SEL.DstTP <> "U" Then
                                    UID = GetAuxType(SEL.SelID, 0)
                                    SEL.DstTP = UID + "U*"
                                Else
                                    SEL.DstTP = "AU*"
                                End If
                            Else
                                Exit Do
                            End If
                        Loop
                    Case Else
                        Dim F As New frmSelec
                        Dim dr As DialogResult = F.ShowDialog
                        If dr = Windows.Forms.DialogResult.Cancel Then Exit Sub
                End Select
            Case Else
                ErrBeep()
                Exit Sub
        End Select
        ' Unit choices pass through GetViewUnit before they are stored. The grid's column 4 is
        ' then refreshed from BDT.ExpTarget after Update_Ref when the row has a target, and is
        ' blanked when it does not.
        If ColIndex = 6 Then SEL.SelID = GetViewUnit(SEL.SelID)
        Rate2D(RowIndex, ColIndex) = SEL.SelID
        grdImp.Rows(RowIndex).Cells(ColIndex).Selected = True
        grdImp.Rows(RowIndex).Cells(ColIndex).Value = SEL.SelID
        Dim TargetID As String = Trim(Rate2D(RowIndex, 5))
        If TargetID <> "" Then
            Update_Ref(L_RatePos, RowIndex)
            grdImp.Rows(RowIndex).Cells(4).Value = BDT.ExpTarget
        Else
            grdImp.Rows(RowIndex).Cells(4).Value = ""
        End If
    End Sub
    ''' <summary>
    ''' Button clicks in grdImpC, following the same SEL pattern against Conc2D, with one frmSelec
    ''' instance serving the whole call. Column 6 needs a tag in column 5 and AppVersion of at least
    ''' 3. For that column, flow type "S" lists "CU" units, while "RE" lists "REU" units, defaulting
    ''' to GetRExtentUnit(BDT.U.Flow).
    ''' </summary>
    Private Sub ImpCButtonClick(RowIndex As Integer, ColIndex As Integer)

        Dim F As New frmSelec
        Dim dr As DialogResult

        Select Case ColIndex
            Case 1
                If PAR.wMode = WMode.Processing Then
                    SEL.DstTP = "TPZ"
                Else
                    SEL.DstTP = "TP"
                End If
                SEL.SelID = Conc2D(RowIndex, 1)
                dr = F.ShowDialog
                If dr = Windows.Forms.DialogResult.Cancel Then Exit Sub
            Case 6
                If Trim(Conc2D(RowIndex, 5)) = "" OrElse TSK.AppVersion < 3 Then
                    ErrBeep()
                    Exit Sub
                End If
                SEL.SelID = Conc2D(RowIndex, 6)
                Select Case PAR.VarTP

                    Case "S"  ' Flow Variable
                        SEL.DstTP = "CU"
                        dr = F.ShowDialog
                        If dr = Windows.Forms.DialogResult.Cancel Then Exit Sub
                    Case "RE"
                        SEL.SelID = Conc2D(RowIndex, 6)
                        SEL.DstTP = "REU"
                        If SEL.SelID = "" Then SEL.SelID = GetRExtentUnit(BDT.U.Flow)

                        dr = F.ShowDialog
                        If dr = Windows.Forms.DialogResult.Cancel Then Exit Sub
                    ' IMB beeps but does not leave, and other types open no dialog. In both cases
                    ' the write-back below stores the column-6 value that SEL.SelID was given at
                    ' the start, so the cell keeps its content.
                    Case "IMB"
                        ErrBeep()
                    Case Else

                End Select
            Case Else
                ErrBeep()
                Exit Sub
        End Select
        Conc2D(RowIndex, ColIndex) = SEL.SelID
        grdImpC.Rows(RowIndex).Cells(ColIndex).Selected = True
        grdImpC.Rows(RowIndex).Cells(ColIndex).Value = SEL.SelID
        ' The reference refresh runs only for rows with a tag, using UpdateC_Ref with the current
        ' L_RatePos. Rows without a tag get column 4 blanked.
        If Trim(Conc2D(RowIndex, 5)) <> "" Then
            UpdateC_Ref(L_RatePos, RowIndex)
            grdImpC.Rows(RowIndex).Cells(4).Value = BDT.ExpTarget
        Else
            grdImpC.Rows(RowIndex).Cells(4).Value = ""
        End If
    End Sub

End Class
End Namespace
