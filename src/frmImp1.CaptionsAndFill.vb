' Sets up an import form's captions and fills two DataGridViews, the main grid grdImp from Rate2D
' and the secondary grid grdImpC from Conc2D, then sizes them. FillRates refreshes Rate2D through
' RetrieveRates and fills grdImp with FillRows. It then calls DescDBGrid for headers and
' ResizeGrids, which creates columns and calls MeasureGridColumns. FillConcs/FillConcs2 turn the
' chosen grdImp row into L_RatePos and rebuild Conc2D from Put_Concs or Put_Imbals according to
' PAR.VarTP. AcceptConcs copies the edited Conc2D rows back into the BDT.C arrays, while
' SetImportTag1 keeps the message bar, cboCode and lvwTag0 in step with the current variable. All
' methods share form-level state: Rate2D, Conc2D, L_RowIdx, L_ColIdx, L_RatePos and L_ConcUsed.
Namespace Torlafen.Net
Partial Public Class frmImp1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds every caption and tooltip from Msg texts. It puts the selected item's ID into the
    ''' title, names each tab page and clears the three message-bar panes, then hands 30 to
    ''' SetHelpID.
    ''' </summary>
    Public Sub DescForm()
        Dim Ln As Integer
        Dim txtVarID As String = ""
        Dim txtStrmID As String = ""

        Me.Text = GetTaskCapt(False, True)
        txtVarID = Msg(945, -1)
        txtStrmID = ""
        ' Only TabIdx 1, 2 and 3 add an ID suffix. Any other index leaves txtStrmID empty, so the
        ' title ends in " [" & Msg(945) & "]" alone.
        Select Case PAR.TabIdx
            Case 1 : txtStrmID = " - " & Msg(132, -1) & ": " & BDT.Strm.ID(PAR.VarIdx)
            Case 2 : txtStrmID = " - " & Msg(50, -1) & ": " & BDT.Node.ID(PAR.VarIdx)
            Case 3 : txtStrmID = " - " & Msg(542, -1) & ": " & BDT.Exch.ID(PAR.VarIdx)
        End Select

        Me.Text = Me.Text & " [" & txtVarID & txtStrmID & "]"
        ' txtVarID is reused here to collect the "S" tab caption as comma-prefixed labels.
        txtVarID = ""
        With tabImp
            For Ln = 0 To .TabPages.Count - 1
                With .TabPages(Ln)
                    If .Name = "S" Then
                        ' Each label is added with a leading comma, and Mid(…, 2) below drops the
                        ' first one. Example: Strm.n = 10, nEnS = 2, nStS = 0 gives ",MF,HF",
                        ' shown as "MF,HF". If all three counts are zero the caption is "".
                        If (BDT.Strm.n - BDT.nEnS - BDT.nStS) > 0 Then txtVarID = txtVarID & ",MF"
                        If BDT.nStS > 0 Then txtVarID = txtVarID & ",M"
                        If BDT.nEnS > 0 Then txtVarID = txtVarID & ",HF"
                    End If
                    ' The other listed tab names get their own name plus the unit from
                    ' GetTaskUnit. Tab pages with names not listed keep their existing text.
                    Select Case .Name
                        Case "S" : .Text = Mid(txtVarID, 2)
                        Case "T" : .Text = .Name & " " & GetTaskUnit("T", True)
                        Case "P" : .Text = .Name & " " & GetTaskUnit("P", True)
                        Case "X" : .Text = .Name & " " & GetTaskUnit("X", True)
                        Case "EPS" : .Text = .Name & " " & GetTaskUnit("EPS", True)
                        Case "V" : .Text = .Name & " " & GetTaskUnit("V", True)
                    End Select
                    Select Case .Name
                        Case "S" : .ToolTipText = Msg(260, -1)
                        Case "T" : .ToolTipText = Msg(243, -1)
                        Case "P" : .ToolTipText = Msg(870, -1)
                        Case "X" : .ToolTipText = Msg(872, -1)
                        Case "EPS" : .ToolTipText = Msg(868, -1)
                        Case "V" : .ToolTipText = Msg(261, -1)
                    End Select
                End With
            Next Ln
        End With

        Me.txtFind.Text = ""
        SetTooltipText(Me.txtFind, Msg(231, -1), True)
        SetTooltipText(Me.cboCode, Msg(72, -1), True)

        Me.cmdOK.Text = Msg(616, -1)
        Me.cmdExcel.Text = Msg(1301, -1)
        Me.cmdCancel.Text = Msg(619, -1)
        Me.cmdHelp.Text = Msg(643, -1)
        Me.cmdCheck.Text = Msg(1966, -1)
        Me.cmdEnbloc.Text = Msg(2062, -1)
        Me.cmdOK.ToolTipText = Msg(22, -1)
        Me.cmdExcel.ToolTipText = Msg(1464, -1)
        Me.cmdCancel.ToolTipText = Msg(23, -1)
        Me.cmdHelp.ToolTipText = Msg(962, -1)
        Me.cmdCheck.ToolTipText = Msg(2072, -1)
        Me.cmdEnbloc.ToolTipText = Msg(2073, -1)

        Me.lblQty.Text = Msg(156, -1)
        Me.lblTask.Text = Msg(159, -1)
        Me.lblCode.Text = Msg(953, -1)
        Me.lblTag.Text = Msg(952, -1)

        SetTooltips()
        ' Pane 1 later receives the bare variable ID and pane 2 the ID with description and unit,
        ' both written by SetImportTag1.
        ImpMessBar("", 1)
        ImpMessBar(" ", 2)
        ImpMessBar(" ", 3)

        SetHelpID(Me, 30)
    End Sub

    Public Sub SetTooltips()
        SetTooltipText(Me.grdImp, Msg(74, -1), True)
        SetTooltipText(Me.grdImpC, Msg(74, -1), True)
    End Sub

    ''' <summary>
    ''' Reloads Rate2D for PAR.VarTP/PAR.VarIdx and refills grdImp, keeping the selection on the
    ''' same row ID. It refills grdImpC if that grid is in use, then redoes headers and sizes.
    ''' </summary>
    Public Sub FillRates()
        Dim ConcUsed As Boolean = Nothing
        Dim StoredRowIdx As String
        Dim ExportRate2D(-1, -1) As String

        ' Paired with RestoreCursor at the end of the method, so every path through here must
        ' reach that call.
        StoreCursor()
        CursorWait2Current()
        RetrieveRates(True, PAR.VarTP, PAR.VarIdx, Rate2D, ExportRate2D, ConcUsed)

        ' Reads the ID at row L_RowIdx before the grid is refilled. GetArrayIdx then searches
        ' column 0 for that ID, so L_RowIdx points at that ID's row. L_RowIdx must lie within
        ' Rate2D's first bound.
        StoredRowIdx = Rate2D(L_RowIdx, 0)

        FillRows(Me.grdImp, Rate2D)
        L_RowIdx = GetArrayIdx(0, StoredRowIdx, Rate2D, 0)
        ' These copies let L_RowIdx and L_ColIdx be put back after grdImpC is filled below.
        ' FillConcs2 uses the same save-and-restore pattern.
        L_RowIdxR = L_RowIdx
        L_ColIdxR = L_ColIdx

        If L_ConcUsed Then
            If Not Conc2D Is Nothing Then
                FillRows(Me.grdImpC, Conc2D)
                L_RowIdx = L_RowIdxR
                L_ColIdx = L_ColIdxR
            End If
        End If

        DescDBGrid()
        ResizeGrids()

        ' Only "IMB" recolours grdImp cell by cell through UpdateGrid(True); other types keep the
        ' colours FillRows set.
        Select Case PAR.VarTP
            Case "IMB" : UpdateGrid(True)
        End Select
        RestoreCursor()
    End Sub

    ''' <summary>
    ''' A negative RowIdx means no row, so nothing is done. Otherwise it selects the row's first
    ''' cell and rebuilds grdImpC for that row.
    ''' </summary>
    Public Sub FillConcs(Optional ByVal RowIdx As Integer = 0)
        If RowIdx < 0 Then Exit Sub

        Me.grdImp.Rows(RowIdx).Cells(0).Selected = True
        FillConcs2(RowIdx)

        'To avoid From re-Render grdImpC
        If L_ConcUsed Then
            ' Keeps every row and sets the column upper bound to 9. An "IMB" Conc2D built as (0,7)
            ' therefore gains columns 8 and 9 as Nothing.
            ReDim Preserve Conc2D(Conc2D.GetUpperBound(0), 9)
            Me.lblQtyC.Text = GetConcText()
            Me.lblQtyC.ForeColor = GetConcLabelColor(L_RatePos)
        End If

        ' grdImpC is enabled only when concentrations are used and L_RatePos maps to itself
        ' through BDT.MS. Example: L_RatePos = 4 with MS(4) = 4 enables it, while MS(4) = 2 greys
        ' it out.
        UpdateGridC(L_ConcUsed AndAlso L_RatePos = BDT.MS(L_RatePos))

        L_RatePos_Old = L_RatePos
    End Sub

    Public Sub FillConcs2(ByVal RowIdx As Integer)
        'CP18
        'Fill Concs Grid
        L_RatePos = GetVarPos(PAR.VarTP, Rate2D(RowIdx, 0), "")
        L_RatePos_Old = L_RatePos

        Me.lblQtyC.Text = GetConcText()
        Select Case PAR.VarTP
            Case "S"
                ' Ten columns (0–9), matching the ten grid columns that FillRows handles.
                ReDim Conc2D(0, 9) 'CP23 8=>9

                ' When BDT.EnS is true, Conc2D stays one blank row. FillRows then clears grdImpC
                ' and stops at its empty first cell.
                If BDT.EnS(L_RatePos) Then
                Else
                    Put_Concs(True, L_RatePos, Conc2D)
                    If L_ConcUsed Then
                        ' L_ConcPos is set only while still 0, taken from the ID of the first
                        ' Conc2D row; later calls keep the earlier position.
                        If L_ConcPos = 0 Then L_ConcPos = GetVarPos("C", "", Conc2D(0, 0))
                    End If
                    Me.lblQtyC.ForeColor = GetConcLabelColor(L_RatePos)
                    ' Uses the same self-mapping test through BDT.MS as FillConcs uses for
                    ' UpdateGridC.
                    Me.grdImpC.Enabled = BDT.MS(L_RatePos) = L_RatePos
                End If

            Case "IMB"
                ' Eight columns (0–7); FillConcs widens them to 9 afterwards.
                ReDim Conc2D(0, 7) 'CP23 (0,6)=>7
                Put_Imbals(False, L_RatePos, Conc2D)
                If L_ConcUsed Then
                    ' For "IMB" the position defaults to 1 rather than being looked up.
                    If L_ConcPos = 0 Then L_ConcPos = 1
                End If
        End Select

        ResizeGrids()

        L_RowIdxR = L_RowIdx
        L_ColIdxR = L_ColIdx
        If L_ConcUsed Then
            FillRows(Me.grdImpC, Conc2D)
            L_RowIdx = L_RowIdxR
            L_ColIdx = L_ColIdxR
        End If
    End Sub

    ''' <summary>
    ''' Shows the variable's ID, description and unit in the message bar, then selects the source in
    ''' cboCode and the tag in lvwTag0. When TSK.AppVersion &lt; 3 it does nothing.
    ''' </summary>
    Public Sub SetImportTag1(ByVal SrcID As String, ByVal TagID As String, ByVal VarTP As String, ByVal RatePos As Integer, Optional ByVal ConcPos As Integer = 0)
        Dim TestPos As String = ""
        Dim VarID As String
        Dim VarDesc As String
        Dim VarUnit As String
        If TSK.AppVersion < 3 Then
            Exit Sub
        Else
            TestPos = "a"
            ' ConcPos = 0 means the variable is looked up by RatePos. Otherwise it is looked up by
            ' ConcPos, with 0 passed as the rate position.
            If ConcPos = 0 Then
                VarID = GetVarID(VarTP, RatePos, 0)
                VarDesc = GetVarDesc(VarTP, RatePos, 0)
                VarUnit = GetVarUnit(VarTP, RatePos)
            Else
                VarID = GetVarID(VarTP, 0, ConcPos)
                VarDesc = GetVarDesc(VarTP, 0, ConcPos)
                VarUnit = GetVarUnit(VarTP, 0)
            End If

            ' Both values are turned from Nothing to "" before comparing. A unit "kg/h" becomes "
            ' [kg/h]". A description of only spaces fails the Trim test and is left unprefixed.
            VarUnit = If(VarUnit, "")
            If VarUnit <> "" Then VarUnit = " [" & VarUnit & "]"

            VarDesc = If(VarDesc, "")
            If VarDesc.Trim <> "" Then VarDesc = " - " & VarDesc

            ImpMessBar(" " & VarID, 1)
            ImpMessBar(" " & VarID & VarDesc & VarUnit, 2)
            ImpMessBar(" ", 3)
            ' Only "V" variables also write to the auxiliary bar.
            If VarTP = "V" Then AuxMessBar(L_RatePos, L_RowIdx, VarID, PAR.VarTP)
        End If

        TestPos = "b"
        Dim UseSearchTag As Boolean = False
        ' With no source or tag given, the current cboCode text and the variable ID stand in, and
        ' UseSearchTag allows a fallback lookup below. Runtime errors inside this block are
        ' skipped statement by statement until On Error GoTo 0.
        If SrcID = "" OrElse TagID = "" Then
            On Error Resume Next
            If Not IsNothing(ImpTag(L_FileCode + 1).XTAG) Then
                ' FindStringExact returns -1 when TagID is absent, and setting SelectedIndex to -1
                ' clears the selection.
                Dim IdxFndStr As Integer = Me.lvwTag0.FindStringExact(TagID)

                Me.lvwTag0.SelectedIndex = IdxFndStr
                If IdxFndStr > -1 Then Me.lvwTag0.TopIndex = IdxFndStr

                SrcID = Me.cboCode.Text
                TagID = VarID
                UseSearchTag = True
            End If
            On Error GoTo 0
        End If

        TestPos = "c"
        ' A result below 1 means the source is not in src.ID. A found position is one more than
        ' the cboCode index, so iPos = 3 selects item 2.
        Dim iPos As Integer = GetVectorIdx(1, SrcID, src.ID)
        If iPos < 1 Then
            Me.lvwTag0.SelectedIndex = -1
        Else
            ' IgnoreClick is forced False while the combo selection changes and is then put back
            ' to its prior value.
            IgnoreClickOld = IgnoreClick
            IgnoreClick = False
            Me.cboCode.SelectedIndex = iPos - 1
            IgnoreClick = IgnoreClickOld
            If Me.lvwTag0.Items.Count = 0 Then Exit Sub

            TestPos = "d"
            iPos = Me.lvwTag0.FindStringExact(TagID)
            ' The tag is not in the list. In search mode, L_DV is filtered on C1 equal to the
            ' variable's code, and each matching C0 value is tried until one is found in lvwTag0.
            If iPos = -1 Then
                If UseSearchTag Then
                    Dim TagVarID As String = GetVarCode(RatePos, ConcPos, VarTP)
                    Dim FilterResult(0 - 1) As String
                    If IsNothing(L_DV) Then Exit Sub
                    If IsFilterSet(L_DV, "C1='" & TagVarID & "'", "C0", FilterResult) Then
                        For IdxFndStr As Integer = 0 To UBound(FilterResult)
                            TagID = FilterResult(IdxFndStr)
                            iPos = Me.lvwTag0.FindStringExact(TagID)
                            If iPos <> -1 Then Exit For
                        Next
                    End If
                End If

                TestPos = "e"
                ' Only a failed lookup outside search mode beeps and reports the tag. In search
                ' mode, execution goes on to select iPos even if it is still -1.
                If UseSearchTag = False Then
                    ErrBeep()
                    ImpMessBar(" " & Msg(966, -1) & TagID & "' !", 2)   '2armi
                    Exit Sub
                End If
            End If
            TestPos = "f"
            Me.lvwTag0.SelectedIndex = iPos
            Me.lvwTag0.TopIndex = iPos

            ' Passes L_FileCode + 1, the same offset used to index ImpTag above.
            TagToMessBar(Me, TagID, (L_FileCode + 1))	'CP12
        End If
    End Sub

    '#########################################################

    Public Sub DescDBGrid()
        ' Sets header texts: columns 1–9 of grdImp always, and column 0 by PAR.VarTP. For "S"
        ' (only when BDT.C.n > 1) and for "IMB", grdImpC copies grdImp's headers from column 1 on.
        ' grdImp must have at least as many columns as grdImpC.
        Dim Ln As Integer

        With Me.grdImp
            .Columns(1).HeaderText = Msg(121, -1)    'SrcVar
            .Columns(2).HeaderText = Msg(1626, -1)    'OrgVal
            .Columns(3).HeaderText = Msg(998, -1)    'MinErr
            .Columns(4).HeaderText = Msg(953, -1)    'Tag ID
            .Columns(5).HeaderText = Msg(952, -1)    'Tag Desc
            .Columns(6).HeaderText = Msg(721, -1)
            .Columns(7).HeaderText = Msg(1449, -1)    'Conf
            .Columns(8).HeaderText = Msg(1969, -1)    'Blue Flag
            .Columns(9).HeaderText = Msg(2127, -1)    'Prev'd

            Select Case PAR.VarTP
                Case "S"
                    .Columns(0).HeaderText = Msg(132, -1)    'Streams
                    If BDT.C.n > 1 Then
                        If Me.grdImpC.Columns.Count > 0 Then
                            Me.grdImpC.Columns(0).HeaderText = Msg(126, -1)    'Var
                            For Ln = 1 To Me.grdImpC.Columns.Count - 1
                                Me.grdImpC.Columns(Ln).HeaderText = .Columns(Ln).HeaderText
                            Next Ln
                        End If
                    End If

                Case "T"
                    .Columns(0).HeaderText = Msg(134, -1)    'Temps

                Case "P"
                    .Columns(0).HeaderText = Msg(135, -1)    'Press

                Case "X"
                    .Columns(0).HeaderText = Msg(136, -1)    'Flows

                Case "EPS"
                    .Columns(0).HeaderText = Msg(191, -1)    'Epsil

                Case "V"
                    .Columns(0).HeaderText = Msg(223, -1)    'Fract

                ' For "IMB", grdImp's column 0 header is set only when grdImpC already has
                ' columns.
                Case "IMB"
                    If Me.grdImpC.Columns.Count > 0 Then
                        .Columns(0).HeaderText = Msg(50, -1)    'Nodes
                        For Ln = 1 To Me.grdImpC.Columns.Count - 1
                            Me.grdImpC.Columns(Ln).HeaderText = .Columns(Ln).HeaderText
                        Next Ln
                    End If
            End Select
        End With
    End Sub

    '#########################################################
    Public Sub ResizeGrids()
        ' Lays out both grids. It creates columns on first use, measures widths and splits the
        ' height between grdImp and sbrHelp. When concentrations are shown for "S", grdImpC sits
        ' below grdImp.
        Dim GridsWidth As Integer
        Dim GridsHeight As Integer
        Dim TabImpBottom As Integer

        GridsWidth = Me.grdImp.Width
        GridsWidth = GridsWidth - 16    'vertical scrollbar approx. width
        GridsWidth = GridsWidth - 2    'Borders

        If Me.grdImp.Columns.Count = 0 Then
            CreateColumns(Me.grdImp)
        End If
        ' grdImpC is given grdImp's width so the column widths copied in MeasureGridColumns add up
        ' the same on both grids.
        Me.grdImpC.Width = Me.grdImp.Width
        If Me.grdImpC.Columns.Count = 0 Then
            CreateColumns(Me.grdImpC)
        End If
        MeasureGridColumns()

        TabImpBottom = Me.sbrHelp.Top
        ' The available height runs from grdImp's top edge to the top of the status bar.
        GridsHeight = TabImpBottom - Me.grdImp.Top
        Select Case PAR.VarTP
            Case "S"
                If L_ConcUsed Then
                    ' Example: GridsHeight = 600 and label height 20 give grdImpC a target of
                    ' CInt(200) - 20 = 180, before RoundGridHeight adjusts it using BDT.C.n. If it
                    ' stays 180, grdImp gets 600 - 180 - 40 = 380. grdImpC then starts 40 below
                    ' grdImp, with lblQtyC 20 above it.
                    RoundGridHeight(CInt(GridsHeight * 1 / 3) - Me.lblQtyC.Height, Me.grdImpC, BDT.C.n)
                    GridsHeight = GridsHeight - Me.grdImpC.Height - (2 * Me.lblQtyC.Height)
                    RoundGridHeight(GridsHeight, Me.grdImp, 0)
                    Me.grdImpC.Top = Me.grdImp.Top + Me.grdImp.Height + (2 * Me.lblQtyC.Height)
                    Me.lblQtyC.Top = Me.grdImpC.Top - Me.lblQtyC.Height
                Else
                    RoundGridHeight(GridsHeight, Me.grdImp, 0)
                End If
            Case Else
                RoundGridHeight(GridsHeight, Me.grdImp, 0)
        End Select
    End Sub

    '#########################################################

    Public Sub MeasureGridColumns()
        Dim ColsWidth() As Integer = {}
        Dim ColsWidthC() As Integer = {}
        Dim ColsWidthLeft As Integer
        Dim ColsSum As Integer
        Dim ColLn As Integer

        ' Each call fills the array with one measured width per column for that grid's data.
        MeasureGrid(Me.grdImp, Rate2D, ColsWidth)
        MeasureGrid(Me.grdImpC, Conc2D, ColsWidthC)

        ' Pads the secondary widths to the main array's length with zeros, so indexes 0, 1 and 5
        ' exist even when grdImpC has fewer columns.
        ReDim Preserve ColsWidthC(UBound(ColsWidth))
        ' Columns 0, 1 and 5 get the wider of both grids plus padding, and column 1 is never under
        ' 32 before padding. Example: 20 and 25 give max(20, 25, 32) + 8 = 40.
        ColsWidth(0) = GetMax({ColsWidth(0), ColsWidthC(0)}) + 8   'Var Id
        ColsWidth(1) = GetMax({ColsWidth(1), ColsWidthC(1), 32}) + 8 'Init Value
        ColsWidth(5) = GetMax({ColsWidth(5), ColsWidthC(5)}) + 24       'Tag Desc

        With Me.grdImp
            .Columns(0).Width = ColsWidth(0)
            .Columns(1).Width = ColsWidth(1)
            .Columns(5).Width = ColsWidth(5)
        End With

        ' What remains after the scrollbar, borders and the three fixed columns is shared out
        ' among the other columns.
        ColsWidthLeft = Me.grdImp.Width
        ColsWidthLeft = ColsWidthLeft - 16   'vertical scrollbar approx. width
        ColsWidthLeft = ColsWidthLeft - 2    'Borders
        ColsWidthLeft = ColsWidthLeft - ColsWidth(0)    'Var Id
        ColsWidthLeft = ColsWidthLeft - ColsWidth(1)        'Init Val
        ColsWidthLeft = ColsWidthLeft - ColsWidth(5)        'Tag Desc

        ' These are zeroed so ColsSum adds up only the proportionally sized columns.
        ColsWidth(0) = 0        'Var Id
        ColsWidth(1) = 0        'Init Val
        ColsWidth(5) = 0        'Tag Desc
        ColsSum = GetVectSum(0, ColsWidth, 0)

        With Me.grdImp
            ' Each column gets its measured share of the leftover width. Example: leftover 500,
            ' sum 250 and measured 50 give CInt(50 / 250 * 500) = 100. CInt rounds half to even,
            ' so the total can differ by a few pixels.
            .Columns(2).Width = CInt(ColsWidth(2) / ColsSum * ColsWidthLeft)          'Org Val
            .Columns(3).Width = CInt(ColsWidth(3) / ColsSum * ColsWidthLeft)           'Min Err
            .Columns(4).Width = CInt(ColsWidth(4) / ColsSum * ColsWidthLeft)           'Tag Id
            .Columns(6).Width = CInt(ColsWidth(6) / ColsSum * ColsWidthLeft)
            .Columns(7).Width = CInt(ColsWidth(7) / ColsSum * ColsWidthLeft)          'Conf
            .Columns(8).Width = CInt(ColsWidth(8) / ColsSum * ColsWidthLeft)          'Blue
            .Columns(9).Width = CInt(ColsWidth(9) / ColsSum * ColsWidthLeft)          'Prev'd
        End With
        ' grdImpC mirrors grdImp column by column, so it must not have more columns than grdImp.
        For ColLn = 0 To Me.grdImpC.Columns.Count - 1
            Me.grdImpC.Columns(ColLn).Width = Me.grdImp.Columns(ColLn).Width
        Next ColLn
    End Sub

    '#########################################################

    Public Sub UpdateGrid(ByVal GrdEnabled As Boolean)
        ' Disabled: every cell takes the form colour and whole rows are selected. Enabled: each
        ' cell is white or form-coloured according to IsImpCellEnabled, and single cells are
        ' selected.
        Dim ColLn As Integer
        Dim EndRows As Integer
        Dim RowLn As Integer
        Dim EndCols As Integer

        'CP60 Enbloc ********************
        With Me.grdImp
            If Not GrdEnabled Then
                EndRows = .Rows.Count - 1
                For RowLn = 0 To EndRows
                    EndCols = .Columns.Count - 1
                    For ColLn = 0 To EndCols
                        .Rows(RowLn).Cells(ColLn).Style.BackColor = Me.BackColor
                    Next ColLn
                Next RowLn
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            Else
                EndRows = .Rows.Count - 1
                For RowLn = 0 To EndRows
                    EndCols = .Columns.Count - 1
                    For ColLn = 0 To EndCols
                        If Not IsImpCellEnabled(RowLn, ColLn) Then
                            .Rows(RowLn).Cells(ColLn).Style.BackColor = Me.BackColor
                        Else
                            .Rows(RowLn).Cells(ColLn).Style.BackColor = Color.White
                        End If
                    Next ColLn
                Next RowLn
                .SelectionMode = DataGridViewSelectionMode.CellSelect
            End If
        End With
    End Sub

    '#########################################################
    Public Sub UpdateGridC(ByVal GrdEnabled As Boolean)
        ' Disabled: all cells take the form colour and the current cell is cleared. Enabled: only
        ' the selection mode is set, so colours from an earlier disable stay. Enabled is set to
        ' the argument in both cases.
        Dim ColLn As Integer
        Dim EndRows As Integer
        Dim RowLn As Integer

        'CP42  'CP50
        With Me.grdImpC
            If Not GrdEnabled Then
                EndRows = .Rows.Count - 1
                For RowLn = 0 To EndRows
                    For ColLn = 0 To .Columns.Count - 1
                        .Rows(RowLn).Cells(ColLn).Style.BackColor = Me.BackColor
                    Next ColLn
                Next RowLn
                .CurrentCell = Nothing
            Else
                .SelectionMode = DataGridViewSelectionMode.CellSelect
            End If
            .Enabled = GrdEnabled
        End With
    End Sub

    '##########################################################
    '##########################################################
    Public Sub FillRows(ByVal Grd As DataGridView, ByVal Arr2D(,) As String)
        Dim ColLn As Integer
        Dim RowNum As Integer
        Dim RowLn As Integer
        Dim Idx As Integer
        Dim EndCols As Integer
        Dim txt As String
        Dim TmpRatePos As Integer

        ' The background is set even if the array is rejected just below.
        Grd.BackgroundColor = Me.BackColor

        If Not IsArrayOK(Arr2D) Then Exit Sub

        With Grd
            TmpRatePos = L_RatePos  'PJ37
            L_RatePos = -1      'avoid activating CellValueNeeded()
            .Rows.Clear()       'only after 1st time

            If Grd.Columns.Count = 0 Then CreateColumns(Grd)
            ' The real position is restored once columns exist, so the rows below are filled with
            ' it in place.
            L_RatePos = TmpRatePos

            ' An empty first cell means no data: the grid is left with no rows. A Nothing value
            ' becomes "" through the concatenation.
            txt = Arr2D(0, 0)
            txt = txt & ""
            txt = txt.Trim
            If txt = "" Then Exit Sub

            EndCols = Arr2D.GetUpperBound(1)
            RowNum = Arr2D.GetUpperBound(0)
            ' All rows are added in one call. Example: Arr2D(2, 9) gives 3 rows of 10 columns; the
            ' index returned is then overwritten per row.
            Idx = .Rows.Add(RowNum + 1)	'Add Rows
            For RowLn = 0 To RowNum
                Idx = RowLn
                With .Rows(Idx)
                    ' Only the array's columns are filled. An "IMB" Conc2D of upper bound 7 leaves
                    ' later grid columns untouched.
                    For ColLn = 0 To EndCols
                        .Cells(ColLn).Style.Alignment = DataGridViewContentAlignment.MiddleLeft 'CP01
                        .Cells(ColLn).Style.BackColor = Color.White
                        Select Case ColLn
                            Case 0                 'Var Id
                                .Cells(ColLn).Style.BackColor = Color.Linen
                                .Cells(ColLn).ReadOnly = True
                                .Cells(ColLn).Value = Arr2D(RowLn, ColLn)

                            Case 1                 'Init Value
                                .Cells(ColLn).Style.ForeColor = Color.DarkRed
                                .Cells(ColLn).ReadOnly = False
                                .Cells(ColLn).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                                .Cells(ColLn).Value = Arr2D(RowLn, ColLn)

                            Case 2                 'Orig Value
                                .Cells(ColLn).Style.Alignment = DataGridViewContentAlignment.MiddleRight
                                .Cells(ColLn).Value = Arr2D(RowLn, ColLn)
                            Case 3                 'MinErr
                                .Cells(ColLn).Style.Alignment = DataGridViewContentAlignment.MiddleRight
                                .Cells(ColLn).Value = Arr2D(RowLn, ColLn)

                            Case 4                 'Tag ID
                                .Cells(ColLn).Style.BackColor = Me.BackColor    'CP34
                                .Cells(ColLn).Style.BackColor = Color.Honeydew
                                .Cells(ColLn).ReadOnly = True
                                .Cells(ColLn).Value = Arr2D(RowLn, ColLn)

                            Case 5                 'Tag Desc
                                .Cells(ColLn).Value = Arr2D(RowLn, ColLn)
                                .Cells(ColLn).Style.BackColor = Color.Honeydew
                                .Cells(ColLn).ReadOnly = False
                                .Cells(ColLn).Style.Alignment = DataGridViewContentAlignment.MiddleLeft 'CP01

                            Case 6
                                .Cells(ColLn).Style.ForeColor = Color.DarkBlue
                                .Cells(ColLn).ReadOnly = True
                                .Cells(ColLn).Value = Arr2D(RowLn, ColLn)

                                ' Column 6 must be a button column from CreateColumns, otherwise
                                ' this cast throws.
                                Dim B As DataGridViewButtonCell = CType(.Cells(6), DataGridViewButtonCell)     ' CP02
                                B.FlatStyle = FlatStyle.Popup
                                .Cells(6).Style.BackColor = Color.Azure

                            Case 7                 'Confid
                                .Cells(ColLn).Style.Alignment = DataGridViewContentAlignment.MiddleRight
                                .Cells(ColLn).Value = Arr2D(RowLn, ColLn)

                            Case 8                 'Flag Column
                                .Cells(ColLn).ReadOnly = True
                                .Cells(ColLn).Style.Alignment = DataGridViewContentAlignment.MiddleCenter 'CP21
                                ' Any non-empty text shows as checked: "x" gives True, while "" or
                                ' Nothing gives False.
                                .Cells(8).Value = Not (Arr2D(RowLn, ColLn) = "")

                            Case 9                 'Prev'd
                                .Cells(ColLn).Style.ForeColor = Color.DarkBlue
                                .Cells(ColLn).ReadOnly = True
                                .Cells(ColLn).Value = Arr2D(RowLn, ColLn)

                            Case Else              'Description
                                .Cells(ColLn).Style.Alignment = DataGridViewContentAlignment.MiddleLeft 'CP01
                                .Cells(ColLn).Value = Arr2D(RowLn, ColLn)
                        End Select

                        ' Below version 3 every cell falls back to the form colour, overriding the
                        ' colours set above.
                        If TSK.AppVersion < 3 Then .Cells(ColLn).Style.BackColor = Me.BackColor
                    Next ColLn

                End With
            Next RowLn

            .ScrollBars = ScrollBars.Vertical
        End With

    End Sub

    ''' <summary>
    ''' Writes the first BDT.C.n rows of Conc2D back into BDT.C for StrmPos, mapping each row by its
    ''' column-0 ID. It runs only for a stream that maps to itself through BDT.MS, the same test
    ''' that enables grdImpC.
    ''' </summary>
    Private Sub AcceptConcs(ByVal StrmPos As Integer)
        Dim cCurs As Integer
        Dim nCurs As Integer
        Dim Ln As Integer

        If StrmPos = 0 Then Exit Sub  'Node 3
        If StrmPos <> BDT.MS(StrmPos) Then Exit Sub

        Dim v As Double
        For Ln = 0 To BDT.C.n - 1
            cCurs = GetVarPos("C", "", Conc2D(Ln, 0))
            nCurs = 1
            ' Column 1 is stored as text, and column 2 only when IsAppDbl parses it, so an
            ' unparsable entry keeps the previous InV value.
            BDT.C.Tp(StrmPos, cCurs) = Conc2D(Ln, nCurs)
            nCurs = 2
            If IsAppDbl(Conc2D(Ln, nCurs), v) Then BDT.C.InV(StrmPos, cCurs) = v
            nCurs = 3
            BDT.C.MErr(StrmPos, cCurs) = GetErrVal(Conc2D(Ln, nCurs - 2), Conc2D(Ln, nCurs))  'CP42
            nCurs = 4
            ' If either column 4 or column 5 is blank, columns 4–9 are all cleared and ImpRef is
            ' emptied. Otherwise column 6 defaults to BDT.U.Conc, column 9 is passed through
            ' ConvertReferences, and all six values are packed into ImpRef.
            If Trim(Conc2D(Ln, nCurs)) = "" Or Trim(Conc2D(Ln, nCurs + 1)) = "" Then		'CP47  'CP52
                Conc2D(Ln, nCurs + 0) = ""
                Conc2D(Ln, nCurs + 1) = ""
                Conc2D(Ln, nCurs + 2) = ""	'uses Default in Reconcile
                Conc2D(Ln, nCurs + 3) = ""
                Conc2D(Ln, nCurs + 4) = ""   'IsModif
                Conc2D(Ln, nCurs + 5) = ""
                BDT.C.ImpRef(StrmPos, cCurs) = "" 'CP47 Empty Call
            Else
                If Conc2D(Ln, nCurs + 2) = "" Then Conc2D(Ln, nCurs + 2) = BDT.U.Conc
                Dim s2 As String = ConvertReferences(Conc2D(Ln, nCurs + 5), True)
                BDT.C.ImpRef(StrmPos, cCurs) = IMP_Pack(Conc2D(Ln, nCurs + 0),       'Prev'd
                                                        Conc2D(Ln, nCurs + 1),       'Blue Flag
                                                        Conc2D(Ln, nCurs + 2),       'Conf
                                                        Conc2D(Ln, nCurs + 3),       'DescLst
                                                        Conc2D(Ln, nCurs + 4),       'IsModif	'CP54
                                                        s2)         'SrcRef 'CP73
            End If

        Next Ln
    End Sub
    ''' <summary>
    ''' For any non-zero NodePos it only calls ErrBeep; nothing is written back.
    ''' </summary>
    Private Sub AcceptImbals(ByVal NodePos As Integer)
        If NodePos = 0 Then Exit Sub  'Node 3
        ErrBeep()
    End Sub
End Class
End Namespace
