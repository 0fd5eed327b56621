' Fills the export form's captions, tab labels, tooltips and two grids. The main grid grdImp lists
' rates for the variable type in PAR.VarTP; grdImpC lists concentrations for the selected rate row
' when concentrations are used. FillRates loads Rate2D and records L_RatePos and L_ConcUsed.
' FillConcs and FillConcs2 then use those values to load Conc2D, set the exclusion checkboxes and
' recolor the grids through UpdateGrids. ResizeGrids and DBGrid_Desc copy widths and header texts
' from grdImp to grdImpC, so grdImpC needs at least as many columns as grdImp.
Namespace Torlafen.Net
Partial Public Class frmExp
    Inherits System.Windows.Forms.Form

#Region "Declarations"
#End Region

#Region "Form Subroutines"
    ''' <summary>
    ''' The caption is the task caption followed by a bracketed part: Msg(1635) plus, for PAR.TabIdx
    ''' 1 to 3, the ID of the stream, node or exchange at PAR.VarIdx. Any other tab index adds
    ''' nothing after Msg(1635).
    ''' </summary>
    Public Sub DescForm()
        Dim I As Integer
        Dim Txt As String
        Dim Txt2 As String
        Txt = ""
        Text = GetTaskCapt(False, True)
        Tag = MsgText(3, 963)
        Txt = Msg(1635, -1)
        Txt2 = ""
        Select Case PAR.TabIdx
            Case 1 : Txt2 = " - " & Msg(132, -1) & ": " & BDT.Strm.ID(PAR.VarIdx)
            Case 2 : Txt2 = " - " & Msg(50, -1) & ": " & BDT.Node.ID(PAR.VarIdx)
            Case 3 : Txt2 = " - " & Msg(542, -1) & ": " & BDT.Exch.ID(PAR.VarIdx)
        End Select
        Text = Text & " [" & Txt & Txt2 & "]"
        Txt = ""
        ' On the "S" tab the caption lists the stream kinds that exist. For example, Strm.n=10,
        ' nStS=2 and nEnS=0 leaves 8 > 0, giving ",MF"; nStS adds ",M". Mid(Txt, 2) drops the
        ' leading comma, which shows "MF,M".
        With tabImp
            For I = 0 To .TabPages.Count - 1
                With .TabPages(I)
                    If .Name = "S" Then
                        If BDT.Strm.n - BDT.nEnS - BDT.nStS > 0 Then
                            Txt = Txt & ",MF"
                        End If
                        If BDT.nStS > 0 Then
                            Txt = Txt & ",M"
                        End If
                        If BDT.nEnS > 0 Then
                            Txt = Txt & ",HF"
                        End If
                    End If
                    ' Other tabs show their name plus the unit from GetTaskUnit. "IMB" shows only
                    ' its name, and "QMIN" uses Msg(555) instead of its name. A tab with any other
                    ' name keeps its existing text.
                    Select Case .Name
                        Case "S"
                            .Text = Mid(Txt, 2)
                        Case "T"
                            .Text = .Name & " " & GetTaskUnit("T", True)
                        Case "P"
                            .Text = .Name & " " & GetTaskUnit("P", True)
                        Case "X"
                            .Text = .Name & " " & GetTaskUnit("X", True)
                        Case "EPS"
                            .Text = .Name & " " & GetTaskUnit("EPS", True)
                        Case "V"
                            .Text = .Name & " " & GetTaskUnit("V", True)
                        Case "RE"
                            .Text = .Name & " " & GetTaskUnit("RE", True)
                        Case "Q"
                            .Text = .Name & " " & GetTaskUnit("Q", True)
                        Case "HTC"
                            .Text = .Name & " " & GetTaskUnit("HTC", True)
                        Case "IMB"
                            .Text = .Name
                        Case "QMIN"
                            .Text = Msg(555, -1) & " " & GetTaskUnit("QMIN", True)
                    End Select
                    Select Case .Name
                        Case "S"
                            .ToolTipText = Msg(260, -1)
                        Case "T"
                            .ToolTipText = Msg(243, -1)
                        Case "P"
                            .ToolTipText = Msg(870, -1)
                        Case "X"
                            .ToolTipText = Msg(872, -1)
                        Case "EPS"
                            .ToolTipText = Msg(868, -1)
                        Case "V"
                            .ToolTipText = Msg(261, -1)
                        Case "RE"
                            .ToolTipText = Msg(2019, -1)
                        Case "Q"
                            .ToolTipText = Msg(537, -1)
                        Case "HTC"
                            .ToolTipText = Msg(536, -1)
                        Case "IMB"
                            .ToolTipText = Msg(2081, -1)
                        Case "QMIN"
                            .ToolTipText = Msg(556, -1)
                    End Select
                End With
            Next I
        End With
        lblQty.Text = Msg(1636, -1)
        lblTask.Text = Msg(159, -1)
        cmdOK.ToolTipText = Msg(22, -1)
        cmdExcel.ToolTipText = Msg(1464, -1)
        cmdCancel.ToolTipText = Msg(23, -1)
        cmdHelp.ToolTipText = Msg(962, -1)
        ' Removing "&" keeps the labels from treating it as a mnemonic marker, so the plain
        ' message text is shown.
        lblOK.Text = Msg(616, -1).Replace("&", "")
        lblExcel.Text = Msg(1301, -1).Replace("&", "")
        lblCancel.Text = Msg(619, -1).Replace("&", "")
        lblHelp.Text = Msg(643, -1).Replace("&", "")
        lblExclude.Text = Msg(2104, -1) & " ..."
        fraExclVals.Text = "... " & Msg(1336, -1)
        fraExclTags.Text = "... " & Msg(2126, -1)
        lblExclVariable.Text = Msg(2102, -1)
        ' The first variable checkbox is captioned with the VarTP.MF value itself, not with a
        ' message.
        chkExclVariable(0).Text = VarTP.MF
        chkExclVariableC.Text = lblExclVariable.Text
        lblCBase.Text = Msg(2296, -1)
        SetTooltips()
        ' ExpMessBar is called for 1, 2 and 3, so all three message-bar entries are reset each
        ' time the form is described. Entry 2 shows the export target when one is set.
        If BDT.ExpTarget <> "" Then
            ExpMessBar(Msg(979, -1) & ": " & BDT.ExpTarget, 2)
        Else
            ExpMessBar(" ", 2)
        End If
        ExpMessBar("", 1)
        ExpMessBar(" ", 3)
        SetHelpID(Me, 87)
    End Sub
    ''' <summary>
    ''' Both exclusion frames share Msg(2102), and both variable checkboxes share Msg(2101).
    ''' </summary>
    Public Sub SetTooltips()
        SetTooltipText(grdImp, Msg(75, -1), True)
        SetTooltipText(grdImpC, Msg(75, -1), True)
        SetTooltipText(fraExclVals, Msg(2102, -1), True)
        SetTooltipText(chkExclValue0, Msg(194, -1), True)
        SetTooltipText(chkExclValue1, Msg(2105, -1), True)
        SetTooltipText(chkExclValue2, Msg(2106, -1), True)
        SetTooltipText(fraExclTags, Msg(2102, -1), True)
        SetTooltipText(chkExclValue3, Msg(2103, -1), True)
        SetTooltipText(chkExclVariable(0), Msg(2101, -1), True)
        SetTooltipText(chkExclVariableC, Msg(2101, -1), True)
        SetTooltipText(cboCbase, Msg(2297, -1), True)
    End Sub
    ''' <summary>
    ''' Reloads Rate2D, marks excluded rows and refills grdImp while keeping the selection on the
    ''' same rate code. If Rate2D fails IsArrayOK, the method returns before the grid or the L_
    ''' fields change.
    ''' </summary>
    Public Sub FillRates()
        Dim RateCode As String
        Dim ImportRate2D(-1, -1) As String
        Dim ConcUsed As Boolean
        RetrieveRates(False, PAR.VarTP, PAR.VarIdx, Rate2D, ImportRate2D, ConcUsed)
        MarkExcluded(PAR.VarTP, Rate2D)
        If Not IsArrayOK(Rate2D) Then
            Exit Sub
        ElseIf L_RowIdx < 0 Then
            L_RowIdx = 0
        ElseIf L_RowIdx > Rate2D.GetUpperBound(0) Then
            L_RowIdx = Rate2D.GetUpperBound(0)
        End If
        RateCode = Rate2D(L_RowIdx, 0)
        FillRows(grdImp, Rate2D)
        ' The row is looked up again by code after refilling, so the selection follows the rate
        ' and not the old row number.
        L_RowIdx = GetArrayIdx(0, RateCode, Rate2D, 0)
        L_RatePos = GetVarPos(PAR.VarTP, RateCode, "")
        ' L_ConcUsed must be set before ResizeGrids runs, because the layout branches on it.
        L_ConcUsed = ConcUsed
        If L_ConcUsed Then
            ' grdImpC is filled from Conc2D as it stands; FillConcs2 reloads Conc2D for a chosen
            ' row.
            FillRows(grdImpC, Conc2D)
        End If
        DBGrid_Desc()
        ResizeGrids()
        ' Only these types get per-cell coloring here; the other types are colored later by
        ' UpdateGrids.
        Select Case PAR.VarTP
            Case "Q", "HTC", "QMIN", "IMB"
                UpdateGrid(True)
        End Select
    End Sub
    ''' <summary>
    ''' A negative RowIdx returns at once without touching the grids. ReDim Preserve keeps the rows
    ''' loaded by FillConcs2 and sets the column upper bound to 7, which gives eight columns.
    ''' </summary>
    Public Sub FillConcs(Optional RowIdx As Integer = 0)
        If RowIdx < 0 Then Exit Sub
        grdImp.Rows(RowIdx).Cells(0).Selected = True
        FillConcs2(RowIdx)
        If L_ConcUsed Then
            ReDim Preserve Conc2D(UBound(Conc2D, 1), 7)
        End If
        UpdateGrids()
        L_RatePos_Old = L_RatePos
    End Sub
    Public Sub FillConcs2(RowIdx As Integer)
        Dim ImportConc2D(-1, -1) As String
        Dim I As Integer
        ' For "RE", the row's code is looked up under type "N" rather than "RE".
        If PAR.VarTP = "RE" Then
            L_RatePos = GetVarPos("N", Rate2D(RowIdx, 0), "")
        Else
            L_RatePos = GetVarPos(PAR.VarTP, Rate2D(RowIdx, 0), "")
        End If
        L_RatePos_Old = L_RatePos
        lblQtyC.Text = GetConcText()
        lblQtyC.ForeColor = GetConcLabelColor(L_RatePos)
        ' Conc2D is reset to one row of eight columns, so the later grid fill has an array even
        ' when concentrations are not used.
        ReDim Conc2D(0, 7)
        If L_ConcUsed Then
            RetrieveConcs(False, PAR.VarTP, L_RatePos, Conc2D, ImportConc2D)
            MarkExcludedC(PAR.VarTP, Conc2D)
            Select Case PAR.VarTP
                Case "S"
                    ' L_ConcPos is set only while it is 0, so an existing concentration selection
                    ' survives a row change. For "S", it is also set only when BDT.EnS at the rate
                    ' position is 0.
                    If BDT.EnS(L_RatePos) = 0 Then
                        If L_ConcPos = 0 Then
                            L_ConcPos = GetVarPos("C", "", Conc2D(0, 0))
                        End If
                    End If
                Case "RE"
                    If L_ConcPos = 0 Then
                        L_ConcPos = GetVarPos("RE", BDT.Node.ID(L_RatePos), Conc2D(0, 0))
                    End If
                Case "IMB"
                    If L_ConcPos = 0 Then
                        L_ConcPos = 1
                    End If
            End Select
        End If
        ResizeGrids()
        If L_ConcUsed Then
            FillRows(grdImpC, Conc2D)
        End If
        ' Each checkbox is checked when the L_OutOfExp entry at the index from GetVarVectorIdx is
        ' greater than zero. For "S", boxes 0, 1 and 2 map to MF, HF and M.
        If PAR.VarTP = "RE" Then
            I = GetVarVectorIdx(0, VarTP.Re, G_OutOfExp)
            chkExclVariableC.Checked = L_OutOfExp(I) > 0
        Else
            If PAR.VarTP = "S" Then
                I = GetVarVectorIdx(0, VarTP.MF, G_OutOfExp)
                chkExclVariable(0).Checked = L_OutOfExp(I) > 0
                I = GetVarVectorIdx(0, VarTP.HF, G_OutOfExp)
                chkExclVariable(1).Checked = L_OutOfExp(I) > 0
                I = GetVarVectorIdx(0, VarTP.M, G_OutOfExp)
                chkExclVariable(2).Checked = L_OutOfExp(I) > 0
                ' VB's And evaluates both sides, so BDT.EnS(L_RatePos) is read even when
                ' L_ConcUsed is False.
                grdImpC.Visible = L_ConcUsed And (BDT.EnS(L_RatePos) = 0)
                lblQtyC.Visible = L_ConcUsed And (BDT.EnS(L_RatePos) = 0)
                chkExclVariableC.Visible = L_ConcUsed And (BDT.EnS(L_RatePos) = 0)
            Else
                I = GetVarVectorIdx(0, PAR.VarTP, G_OutOfExp)
                chkExclVariable(0).Checked = L_OutOfExp(I) > 0
            End If
            If L_ConcUsed Then
                I = GetVarVectorIdx(0, VarTP.C, G_OutOfExp)
                chkExclVariableC.Checked = L_OutOfExp(I) > 0
            End If
        End If
        SetCBase(L_RatePos)
    End Sub
    ''' <summary>
    ''' Does nothing when TSK.AppVersion is below 3. With ConcPos 0 the method describes the rate
    ''' variable at RatePos; otherwise it describes the concentration at ConcPos, using position 0.
    ''' </summary>
    Public Sub SetExportTag(SrcID As String, TagID As String, VarTP As String, RatePos As Integer, Optional ConcPos As Integer = 0)
        Dim ID As String
        Dim Desc As String
        Dim Unit As String
        Dim AuxTP As String
        If TSK.AppVersion < 3 Then Exit Sub
        If ConcPos = 0 Then
            ID = GetVarID(VarTP, RatePos, 0)
            Desc = GetVarDesc(VarTP, RatePos, 0)
            Unit = GetVarUnit(VarTP, RatePos)
            If VarTP = "V" Then
                AuxTP = ""
                Dim AuxUnit As String = AuxUnitFromDesc(ID, Desc, AuxTP)
                ' For "V", the unit comes from the variable type found in the description, unless
                ' that type is "U" or none is found.
                If AuxTP <> "" Then
                    If AuxTP <> "U" Then
                        ' Only the unit found through the description is passed through
                        ' GetViewUnit; other units are used exactly as GetVarUnit returns them.
                        Unit = GetViewUnit(GetVarUnit(AuxTP, RatePos))
                    End If
                End If
            End If
        Else
            ID = GetVarID(VarTP, 0, ConcPos)
            Desc = GetVarDesc(VarTP, 0, ConcPos)
            Unit = GetVarUnit(VarTP, 0)
        End If
        ' A unit "kg" becomes " [kg]", while an empty unit adds nothing to the description.
        If Unit <> "" Then
            Unit = " [" & Unit & "]"
        End If
        ' Entry 1 gets the ID and entry 2 gets the description with its unit, each with a leading
        ' space; entry 3 is blanked.
        ExpMessBar(" " & ID, 1)
        ExpMessBar(" " & Desc & Unit, 2)
        ExpMessBar(" ", 3)
    End Sub
    ''' <summary>
    ''' Columns 1 to 7 get the same headers for every type, and only column 0 depends on PAR.VarTP.
    ''' The loops copy headers to grdImpC by grdImpC's column count. For "S" they run only when
    ''' BDT.C.n &gt; 1; for "RE" they always run; for "IMB" column 0 of grdImpC is left unchanged.
    ''' </summary>
    Public Sub DBGrid_Desc()
        Dim I As Integer
        With grdImp
            .Columns(1).HeaderText = Msg(121, -1)
            .Columns(2).HeaderText = Msg(1626, -1)
            .Columns(3).HeaderText = Msg(998, -1)
            .Columns(4).HeaderText = Msg(1509, -1)
            .Columns(5).HeaderText = Msg(1634, -1)
            .Columns(6).HeaderText = Msg(721, -1)
            .Columns(7).HeaderText = Msg(2104, -1)
            Select Case PAR.VarTP
                Case "S"
                    .Columns(0).HeaderText = Msg(132, -1)
                    If BDT.C.n > 1 Then
                        grdImpC.Columns(0).HeaderText = Msg(126, -1)
                        For I = 1 To (grdImpC.Columns.Count - 1)
                            grdImpC.Columns(I).HeaderText = .Columns(I).HeaderText
                        Next I
                    End If
                Case "T"
                    .Columns(0).HeaderText = Msg(134, -1)
                Case "P"
                    .Columns(0).HeaderText = Msg(135, -1)
                Case "X"
                    .Columns(0).HeaderText = Msg(136, -1)
                Case "EPS"
                    .Columns(0).HeaderText = Msg(191, -1)
                Case "V"
                    .Columns(0).HeaderText = Msg(223, -1)
                Case "RE"
                    .Columns(0).HeaderText = Msg(2022, -1)
                    grdImpC.Columns(0).HeaderText = Msg(105, -1)
                    For I = 1 To (grdImpC.Columns.Count - 1)
                        grdImpC.Columns(I).HeaderText = .Columns(I).HeaderText
                    Next I
                Case "IMB"
                    .Columns(0).HeaderText = Msg(50, -1)
                    Dim HdTx As String = Msg(2081, -1)
                    For I = 1 To (grdImpC.Columns.Count - 1)
                        grdImpC.Columns(I).HeaderText = .Columns(I).HeaderText
                    Next I
                Case "Q"
                    .Columns(0).HeaderText = Msg(542, -1)
                Case "HTC"
                    .Columns(0).HeaderText = Msg(542, -1)
                Case "QMIN"
                    .Columns(0).HeaderText = Msg(555, -1)
            End Select
        End With
    End Sub
    Public Sub ResizeGrids()
        Dim I As Integer
        Dim W As Integer
        Dim G_Height As Integer
        ' The eight fractions sum to 1.00 of the width less 16. For example, W=1000 gives 160, 80,
        ' 140, 130, 90, 210, 110 and 80.
        W = grdImp.Width - 16
        With grdImp
            .Columns(0).Width = CInt(0.16 * W)
            .Columns(1).Width = CInt(0.08 * W)
            .Columns(2).Width = CInt(0.14 * W)
            .Columns(3).Width = CInt(0.13 * W)
            .Columns(4).Width = CInt(0.09 * W)
            .Columns(5).Width = CInt(0.21 * W)
            .Columns(6).Width = CInt(0.11 * W)
            .Columns(7).Width = CInt(0.08 * W)
            ' grdImpC gets the same widths so its columns line up under grdImp.
            For I = 0 To .Columns.Count - 1
                grdImpC.Columns(I).Width = .Columns(I).Width
            Next
        End With
        ' The space available runs from the top of grdImp down to the status bar.
        G_Height = sbrHelp.Top - grdImp.Top
        Select Case PAR.VarTP
            Case "S"
                If L_ConcUsed Then
                    ' grdImpC gets about a third of that space less one label height, sized by
                    ' RoundGridHeight using BDT.C.n. grdImp gets what remains after two label
                    ' heights. For example, with 600 available, a 20-high label and grdImpC ending
                    ' 180 high, grdImp gets 600-180-40=380 before rounding.
                    Dim C_Height As Integer = CInt(1 * G_Height / 3) - lblQtyC.Height
                    RoundGridHeight(C_Height, grdImpC, BDT.C.n)
                    G_Height = G_Height - grdImpC.Height - 2 * lblQtyC.Height
                    RoundGridHeight(G_Height, grdImp, 0)
                    ' grdImpC sits two label heights below grdImp, with lblQtyC directly above it.
                    ' The checkbox, combo and base label share that line, placed right to left
                    ' with gaps of 15 and 5.
                    grdImpC.Top = grdImp.Top + grdImp.Height + 2 * lblQtyC.Height
                    lblQtyC.Top = grdImpC.Top - lblQtyC.Height
                    chkExclVariableC.Top = lblQtyC.Top
                    lblCBase.Top = chkExclVariableC.Top
                    cboCbase.Top = chkExclVariableC.Top - 5
                    cboCbase.Left = chkExclVariableC.Left - cboCbase.Width - 15
                    lblCBase.Left = cboCbase.Left - lblCBase.Width - 5
                End If
            Case Else
                RoundGridHeight(G_Height, grdImp, 0)
        End Select
        UpdateVarCheckboxes()
    End Sub
    ''' <summary>
    ''' For "S", grdImpC is enabled only when L_RatePos equals BDT.MS at that position. For "RE",
    ''' the rate grid is disabled and the concentration grid is enabled. Other types leave the
    ''' colors unchanged.
    ''' </summary>
    Public Sub UpdateGrids()
        Select Case PAR.VarTP
            Case "S"
                UpdateGridC(L_RatePos = BDT.MS(L_RatePos))
            Case "RE"
                UpdateGrid(False)
                UpdateGridC(True)
            Case "Q", "HTC", "QMIN"
        End Select
    End Sub
    ''' <summary>
    ''' When disabled, every cell takes the form's back color and whole rows are selected. When
    ''' enabled, each cell is white only if IsImpCellEnabled allows it, and single cells are
    ''' selected.
    ''' </summary>
    Public Sub UpdateGrid(GrdEnabled As Boolean)
        Dim RowIdx As Integer
        Dim ColIdx As Integer
        With grdImp
            If Not GrdEnabled Then
                For RowIdx = 0 To .Rows.Count - 1
                    For ColIdx = 0 To .Columns.Count - 1
                        .Rows(RowIdx).Cells(ColIdx).Style.BackColor = BackColor
                    Next
                Next
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            Else
                For RowIdx = 0 To .Rows.Count - 1
                    For ColIdx = 0 To .Columns.Count - 1
                        If Not IsImpCellEnabled(RowIdx, ColIdx) Then
                            .Rows(RowIdx).Cells(ColIdx).Style.BackColor = BackColor
                        Else
                            .Rows(RowIdx).Cells(ColIdx).Style.BackColor = Color.White
                        End If
                    Next
                Next
                .SelectionMode = DataGridViewSelectionMode.CellSelect
            End If
        End With
    End Sub
#End Region
End Class
End Namespace
