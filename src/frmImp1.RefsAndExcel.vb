' Keeps two editing grids in step with two string tables: grdImp with Rate2D for rates and
' transfers, and grdImpC with Conc2D for concentrations, where columns 4 to 9 of each row hold six
' import-reference fields. Update_Ref and UpdateC_Ref clean those fields, write them back to the
' table and the grid, pack them with IMP_Pack and store the result with SetVarImpRef, then refresh
' the bulk-edit button through SetButtons and SetEnblock. The cell-enable functions decide which
' cells can be edited from TSK.AppVersion and PAR.VarTP. AcceptLastChange commits any pending cell
' edit before the data is used, ImportToExcel1 builds worksheet arrays from every tab and saves a
' workbook, and CreateColumns defines the ten grid columns whose indices the other methods rely
' on. The shared form fields IgnoreClick, L_RatePos, L_RowIdx, L_ColIdx, L_RowIdxC, L_ColIdxC and
' L_ConcPos carry state between these methods.
Namespace Torlafen.Net
Partial Public Class frmImp1
    Inherits System.Windows.Forms.Form

    '****************************************************************
    '    TASK DATA: IMPORT RATES, TRANSFERS AND CONCENTRATIONS
    '****************************************************************
    ' Revisions:
    ' Dec 21: Rate2D array with 10 columns - replacing the 
    ' separate rate value arrays with their attributes
    ' Jan 22: two grids, for rates and concentrations

    Private Sub Update_Ref(RatePos As Integer, intRow As Integer)

        ' Reworked Jan 22
        '----------------

        Dim strRef As String = "" ' import reference, assigned through IMP_Pack

        ' The position is looked up again from the row's ID in column 0, so the reference is
        ' stored for the variable the row names even if the caller passed a stale position.
        If RatePos <> GetVarPos(PAR.VarTP, Rate2D(intRow, 0), "") Then
            RatePos = GetVarPos(PAR.VarTP, Rate2D(intRow, 0), "")
        End If
        ' Columns 4 to 9 match the Src, Tag, Unit, Min, L and Master columns built in
        ' CreateColumns; strV2 is the Tag, and a blank tag marks a comment row.
        Dim strV1 = Rate2D(intRow, 4)
        Dim strV2 = Rate2D(intRow, 5)
        Dim strV3 = Rate2D(intRow, 6)
        Dim strV4 = Rate2D(intRow, 7)
        Dim strV5 = Rate2D(intRow, 8)
        Dim strV6 = Rate2D(intRow, 9)

        ' no action for comment line

        If strV2 = "" Then Exit Sub

        ' The previous flag value is saved and restored after the cell writes, so a call made
        ' while IgnoreClick was already set leaves it set.
        IgnoreClickOld = IgnoreClick
        IgnoreClick = True

        ' first handle default unit

        Dim dbl As Double

        ' A blank unit falls back to the variable's current unit. For type "V" with unit "1",
        ' CurrentAuxType decides: type "U" keeps "1", and any other type uses the auxiliary unit
        ' it returns through strAux.
        If Trim(strV3) = "" Then
            strV3 = GetVarUnit(PAR.VarTP, RatePos) ' current unit for PAR.VarIdx
            If PAR.VarTP = "V" AndAlso strV3 = "1" Then
                Dim strAux As String = ""
                Dim strVar As String = Rate2D(intRow, 0)
                Dim strType As String
                Dim strAuxList1() As String = Nothing
                Dim strAuxList2() As String = Nothing
                strType = CurrentAuxType(strVar, strAux, strAuxList1, strAuxList2)
                If strType = "U" Then
                    strV3 = "1"
                Else
                    strV3 = strAux
                End If
            End If
            ' The table receives the long form and the grid the display form, while strV3 keeps
            ' the short form and is uppercased when packed.
            Rate2D(intRow, 6) = GetLongUnit(strV3)
            grdImp.Item(6, intRow).Value = GetViewUnit(strV3)
        End If

        ' next enforce number format 

        If Not IsAppDbl(strV4, dbl) Then
            ' A minimum that IsAppDbl does not accept, such as "abc", is blanked in the local
            ' value, the table and the grid, so no invalid number is packed.
            strV4 = ""
            Rate2D(intRow, 7) = strV4
            grdImp.Item(7, intRow).Value = strV4
        End If

        ' next, force L on for V

        If strV5 <> "" Then
            ' Any non-empty L entry, whatever its text, is normalised to "L"; the checkbox cell
            ' receives the Boolean True rather than the string.
            strV5 = "L"
            Rate2D(intRow, 8) = strV5
            grdImp.Item(8, intRow).Value = strV5 <> ""
        End If

        IgnoreClick = IgnoreClickOld

        ' then, finally

        strRef = IMP_Pack(strV1, strV2, UCase(strV3), strV4, strV5, strV6)
        ' Rate references use index 0 as the third argument; concentration references put
        ' L_ConcPos there instead.
        SetVarImpRef(PAR.VarTP, RatePos, 0, strRef)

        SetButtons()

    End Sub ' Update_Ref
    ''' <summary>
    ''' Concentration counterpart of Update_Ref, working on Conc2D and grdImpC. It does nothing
    ''' unless RatePos is its own entry in BDT.MS.
    ''' </summary>
    Private Sub UpdateC_Ref(RatePos As Integer, intRow As Integer)

        ' Reworked Jan 22
        '----------------

        If RatePos <> BDT.MS(RatePos) Then Exit Sub ' master strategy has prime

        Dim strRef As String = "" ' import reference, assigned through IMP_Pack

        ' L_ConcPos is set from the row's ID in BDT.C.ID before the comment-row check, so it
        ' changes even when the row is then skipped.
        L_ConcPos = GetVectorIdx(1, Conc2D(intRow, 0), BDT.C.ID)
        Dim strV1 = Conc2D(intRow, 4)
        Dim strV2 = Conc2D(intRow, 5)
        Dim strV3 = Conc2D(intRow, 6)
        Dim strV4 = Conc2D(intRow, 7)
        Dim strV5 = Conc2D(intRow, 8)
        Dim strV6 = Conc2D(intRow, 9)

        ' no action for comment line

        If strV2 = "" Then Exit Sub

        IgnoreClickOld = IgnoreClick
        IgnoreClick = True

        ' first handle default unit

        If Trim(strV3) = "" Then
            ' The default is the task's concentration unit, written to table and grid as it is,
            ' without the long or display conversion used for rates.
            strV3 = BDT.U.Conc
            Conc2D(intRow, 6) = strV3
            grdImpC.Item(6, intRow).Value = strV3
        End If

        ' next enforce number format 

        Dim dbl As Double

        If Not IsAppDbl(strV4, dbl) Then
            strV4 = ""
            Conc2D(intRow, 7) = strV4
            grdImpC.Item(7, intRow).Value = strV4
        End If

        ' next, force L on for V

        If strV5 <> "" Then
            strV5 = "L"
            Conc2D(intRow, 8) = strV5
            grdImpC.Item(8, intRow).Value = strV5 <> ""
        End If

        IgnoreClick = IgnoreClickOld

        ' then, finally

        strRef = IMP_Pack(strV1, strV2, UCase(strV3), strV4, strV5, strV6)
        ' The reference is always stored under type "C", whatever PAR.VarTP is, and is indexed by
        ' both the rate position and L_ConcPos.
        SetVarImpRef("C", RatePos, L_ConcPos, strRef)

        SetButtons()

    End Sub ' UpdateC_Ref

    ''' <summary>
    ''' The row index is not used. Before AppVersion 3, and for type "IMB", the whole rates grid is
    ''' read-only. Otherwise every column except the ID column 0 can be edited.
    ''' </summary>
    Public Function IsImpCellEnabled(RowIdx As Integer, ColIdx As Integer) As Boolean

        ' grdImp and grdImpC, added Dec 24
        ' no enabled cells if AppVersion < 3

        If TSK.AppVersion < 3 Then
            Return False
        End If
        Select Case PAR.VarTP

            Case "IMB"
                Return False

            Case Else
                Return ColIdx > 0
        End Select

    End Function ' IsImpCellEnabled
    ''' <summary>
    ''' For "S", editing depends on whether the current rate L_RatePos is its own master entry. For
    ''' "IMB", only columns 4 and up (Src onward) can be edited, so ID, Tp, InV and MErr stay
    ''' locked.
    ''' </summary>
    Public Function IsImpCCellEnabled(RowIdxC As Integer, ColIdxC As Integer) As Boolean

        ' grdImpC only

        If TSK.AppVersion < 3 Then
            Return False
        End If
        Select Case PAR.VarTP

            Case "S"
                If L_RatePos <> BDT.MS(L_RatePos) Then Return False
                Return ColIdxC > 0

            Case "IMB"
                Return ColIdxC > 3

            Case Else
                Return ColIdxC > 0
        End Select

    End Function ' IsImpCCellEnabled
    ''' <summary>
    ''' Returns 0 when the row lies beyond Rate2D or has a blank ID. "IMB" rows are looked up as
    ''' type "N", and all other rows under PAR.VarTP.
    ''' </summary>
    Public Function GetRatePos(RowIdx As Integer) As Integer
        Dim RatePos As Integer = 0
        If RowIdx <= (Rate2D.GetUpperBound(0)) AndAlso Rate2D(RowIdx, 0) <> "" Then
            If PAR.VarTP = "IMB" Then
                RatePos = GetVarPos("N", Rate2D(RowIdx, 0), "")
            Else
                RatePos = GetVarPos(PAR.VarTP, Rate2D(RowIdx, 0), "")
            End If
        End If
        Return RatePos
    End Function ' GetRatePos
    ''' <summary>
    ''' Needs a current rate (L_RatePos &gt; 0) and a non-blank ID. "S" looks up the concentration
    ''' by ID alone, "RE" pairs the current node ID with the reaction ID, "IMB" always yields 1, and
    ''' any other type yields 0.
    ''' </summary>
    Public Function GetConcPos(RowIdxC As Integer) As Integer

        Dim ConcPos As Integer = 0

        If L_RatePos > 0 AndAlso Conc2D(RowIdxC, 0) <> "" Then
            If PAR.VarTP = "S" Then
                ConcPos = GetVarPos("C", "", Conc2D(RowIdxC, 0))
            ElseIf PAR.VarTP = "RE" Then
                ConcPos = GetVarPos("RE", BDT.Node.ID(L_RatePos), Conc2D(RowIdxC, 0))
            ElseIf PAR.VarTP = "IMB" Then
                ConcPos = 1
            End If
        End If

        Return ConcPos

    End Function ' GetConcPos
    ''' <summary>
    ''' Picks the caption for the concentration grid by type; any type other than S, RE or IMB gets
    ''' an empty string.
    ''' </summary>
    Public Function GetConcText() As String

        Dim strText As String = ""

        If PAR.VarTP = "S" Then
            strText = GetConcLabelCaption(L_RatePos, False)
        ElseIf PAR.VarTP = "RE" Then
            strText = GetReacCaption(L_RatePos)
        ElseIf PAR.VarTP = "IMB" Then
            strText = GetImbalCaption(L_RatePos)
        End If

        Return strText

    End Function ' GetConcText
    ''' <summary>
    ''' The button follows the column remembered in L_ColIdx, and nothing changes unless
    ''' Grid_RowIsSet accepts the rates grid's current row.
    ''' </summary>
    Public Sub SetButtons()

        ' Reworked for grids, Jan 22

        If Not Grid_RowIsSet(grdImp, L_RowIdx, L_ColIdx) Then Exit Sub

        SetEnblock(L_ColIdx)

    End Sub ' SetButtons
    ''' <summary>
    ''' Returns early when the current rate has EnS = 1, when AppVersion is below 3, or when
    ''' concentrations are unused, before the grid check is made.
    ''' </summary>
    Public Sub SetButtonsC()

        ' Reworked for grids, Jan 22

        If BDT.EnS(L_RatePos) = 1 Then Exit Sub ' no csubst buttons
        If TSK.AppVersion < 3 Then Exit Sub ' no csubst buttons
        If L_ConcUsed = False Then Exit Sub

        If Not Grid_RowIsSet(grdImpC, L_RowIdxC, L_ColIdxC) Then Exit Sub

        SetEnblock(L_ColIdxC)

    End Sub ' SetButtonsC
    ''' <summary>
    ''' Columns 4 and 5 (Src, Tag) enable the button in green, and column 6 (Unit) enables it in
    ''' blue. Any other column, for example 7 (Min), clears the tooltip and disables it.
    ''' </summary>
    Public Sub SetEnblock(ColIdx As Integer)

        Select Case ColIdx

            Case 4, 5
                cmdEnbloc.ToolTipText = ". . . " & Msg(953, -1) & " / " & Msg(2126, -1)
                cmdEnbloc.BackColor = Color.Honeydew
                cmdEnbloc.ForeColor = Color.DarkGreen
                cmdEnbloc.Enabled = True

            Case 6
                cmdEnbloc.ToolTipText = ". . . " & Msg(197, -1)
                cmdEnbloc.BackColor = Color.Azure
                cmdEnbloc.ForeColor = Color.DarkBlue
                cmdEnbloc.Enabled = True

            Case Else
                cmdEnbloc.ToolTipText = ""
                cmdEnbloc.BackColor = Color.WhiteSmoke
                cmdEnbloc.ForeColor = Color.DarkGreen
                cmdEnbloc.Enabled = False

        End Select

    End Sub ' SetEnblock
    ''' <summary>
    ''' Commits the cell each grid is editing: EditedFormattedValue is copied into the cell's Value
    ''' and into the matching table cell, and then AcceptImp or AcceptImpC runs. The remembered
    ''' cells are reselected afterwards.
    ''' </summary>
    Public Sub AcceptLastChange()

        ' no handling of ENTER needed after last focus leave

        Dim intRowLast = -1
        Dim intRowLastC = -1
        Dim varCellValue As Object = ""  'contents of cell, variant
        Dim dgv As System.Windows.Forms.DataGridView

        ' grdImp first

        dgv = grdImp
        ' An empty rates grid ends the method here, so the concentrations grid is not committed
        ' either.
        If dgv.Rows.Count = 0 Then Exit Sub

        If Not IsNothing(dgv.CurrentCell.EditedFormattedValue) Then
            intRowLast = dgv.CurrentCell.RowIndex
            dgv.CurrentCell.Value = dgv.CurrentCell.EditedFormattedValue
            Rate2D(intRowLast, dgv.CurrentCell.ColumnIndex) = dgv.CurrentCell.Value.ToString
            AcceptImp(PAR.VarTP, intRowLast, dgv.CurrentCell.ColumnIndex)
        End If

        dgv = Nothing ' from here on, do not use dgv alone, but with suffix

        ' grdImpC second

        dgv = grdImpC
        ' The concentrations grid is handled only when it is visible, has rows and has a current
        ' cell.
        If dgv.Visible AndAlso dgv.Rows.Count > 0 _
            AndAlso Not dgv.CurrentCell Is Nothing Then

            If Not IsNothing(dgv.CurrentCell.EditedFormattedValue) Then
                intRowLastC = dgv.CurrentCell.RowIndex
                ' update Conc2D
                dgv.CurrentCell.Value = dgv.CurrentCell.EditedFormattedValue
                ' If Conc2D is not a usable array, it is reloaded for the current rate first,
                ' through RetrieveConcs for "S" or Put_Imbals for "IMB"; other types are not
                ' reloaded.
                If Not IsArrayOK(Conc2D) Then
                    If PAR.VarTP = "S" Then
                        Dim ExportConc2D As String(,) = New String(-1, -1) {}
                        RetrieveConcs(True, "S", L_RatePos, Conc2D, ExportConc2D)
                    ElseIf PAR.VarTP = "IMB" Then
                        Put_Imbals(False, L_RatePos, Conc2D)
                    End If
                End If
                varCellValue = dgv.CurrentCell.Value
                ' The cell is cleared first, so a DBNull value leaves an empty string rather than
                ' the previous text.
                Conc2D(intRowLastC, dgv.CurrentCell.ColumnIndex) = ""
                If Not IsDBNull(varCellValue) Then
                    Conc2D(intRowLastC, dgv.CurrentCell.ColumnIndex) = varCellValue.ToString
                End If
                ' intRowLast is still -1 here when the rates grid had no edited value to commit.
                AcceptImpC(PAR.VarTP, intRowLast, intRowLastC, dgv.CurrentCell.ColumnIndex)
            End If

        End If

        dgv = Nothing  ' from here on, do not use dgv alone, but with suffix

        If L_RowIdx < 0 Then Exit Sub

        ' From here on, any failing selection, for example one using an index of -1, is skipped
        ' without stopping the method.
        On Error Resume Next

        ' A neighbouring cell is selected before the target cell. For example, L_ColIdx = 1
        ' selects column 2 and then column 1, and L_ColIdx = 4 selects column 3 and then column 4.
        If L_ColIdx > 1 Then ' in rows after [0], col. 0 is disabled
            grdImp.Item(L_ColIdx - 1, L_RowIdx).Selected = True

        Else
            grdImp.Item(L_ColIdx + 1, L_RowIdx).Selected = True

        End If

        ' that selects the row, solution is resaved but not captured

        grdImp.Item(L_ColIdx, L_RowIdx).Selected = True

        ' solution is captured now

        If L_ColIdxC > 1 Then
            ' The same neighbour-then-target selection is used for the concentrations grid with
            ' its own remembered row and column.
            grdImpC.Item(L_ColIdxC - 1, L_RowIdxC).Selected = True
        Else
            grdImpC.Item(L_ColIdxC + 1, L_RowIdxC).Selected = True
        End If

        ' that selects the item, solution is resaved but not captured
        ' but saving works fine even if solution is not captured !

        grdImpC.Item(L_ColIdxC, L_RowIdxC).Selected = True

    End Sub ' AcceptLastChange
    ''' <summary>
    ''' Builds one sheet for each tab except "RE", plus one concentration sheet for an "S" or "RE"
    ''' tab whose rates are in use. It then reverses the sheet order and saves the workbook. The
    ''' grdImp parameter hides the form's field of the same name.
    ''' </summary>
    Public Sub ImportToExcel1(tabImp As TabControl, grdImp As DataGridView, strHeadCapt As String)

        Dim iRate2D(,) As String = New String(-1, -1) {}  ' parameters rows: rates and transfers
        Dim iImp2D(,) As String = New String(-1, -1) {}  ' parameters rows: rates and transfers
        Dim iiImp2D(,) As String = New String(-1, -1) {}  ' parameters rows: rates and transfers
        Dim cConc2D(,) As String = New String(-1, -1) {} ' concentrations loops
        Dim cImp2D(,) As String = New String(-1, -1) {}  ' concentrations loops
        Dim ciImp2D(,) As String = New String(-1, -1) {}  ' concentrations loops
        Dim iFrom, iTo, I_rcexEnabled As Integer
        Dim VarIdx As Integer
        Dim ConcPos As Integer
        Dim strTab, strCapt, strConc, strRate As String
        Dim HeadLines(), SheetNames() As String
        Dim ExcelData As String()(,)
        Dim ColHeads, ColFormats As String()()
        Dim strImpRef(,) As String
        Dim bolUsed As Boolean
        Dim jSheet As Integer = -1

        ReDim HeadLines(0)
        ReDim SheetNames(0)
        ReDim ExcelData(0)
        ReDim ColHeads(0)
        ReDim ColFormats(0)
        ' Column headers for the sheets have 18 entries each. In cFormat, "@" marks text format
        ' for every index except 0, 3 and 4.
        Dim cHead() As String = {"", Msg(781, -1), Msg(121, -1), Msg(1626, -1), Msg(998, -1), Msg(953, -1), Msg(952, -1),
                  Msg(721, -1), Msg(1449, -1), Msg(1969, -1), Msg(2127, -1), Msg(1509, -1), Msg(1634, -1),
                  Msg(721, -1), Msg(2104, -1), Msg(2088, -1), Msg(2107, -1), Msg(124, -1)}
        ' The ID and last headers carry an angle-bracket suffix because each concentration row
        ' appends its owning rate's ID in angle brackets.
        Dim iHead() As String = {"", Msg(126, -1) & "  <" & Msg(132, -1) & ">", Msg(121, -1), Msg(1626, -1),
                  Msg(998, -1), Msg(953, -1), Msg(952, -1), Msg(721, -1), Msg(1449, -1), Msg(1969, -1),
                  Msg(2127, -1), Msg(1509, -1), Msg(1634, -1), Msg(721, -1), Msg(2104, -1), Msg(2088, -1),
                  Msg(2107, -1), Msg(124, -1) & "  <" & Msg(132, -1) & ">"}
        Dim cFormat() As String = {"", "@", "@", "", "", "@", "@", "@", "@",
                   "@", "@", "@", "@", "@", "@", "@", "@", "@"}

        '-----------
        ' RATE TABS:
        '-----------

        For TabNo = 0 To tabImp.TabPages.Count - 1

            strTab = tabImp.TabPages(TabNo).Name

            ' feed iRate2D and iImp2D

            RetrieveRates(True, strTab, PAR.VarIdx, iRate2D, iImp2D, bolUsed)

            ' Each tab's rows go through three steps: excluded rows are marked, functions are
            ' retrieved into iiImp2D, and CombineImpExp merges all three into iRate2D.
            MarkExcluded(strTab, iImp2D)
            RetrieveFuncs(strTab, iRate2D, iiImp2D)
            CombineImpExp(cFormat, iRate2D, iImp2D, iiImp2D)

            ' get for header line

            iFrom = UBound(iRate2D, 1)
            ' From here on, I_rcexEnabled is simply the index of the last column of iRate2D.
            I_rcexEnabled = UBound(iRate2D, 2)

            ' add everything to the sheets array if Excel sheet required

            If strTab <> "RE" Then

                ' populate sheets for one rates tab

                jSheet += 1
                ReDim Preserve HeadLines(jSheet)
                ReDim Preserve SheetNames(jSheet)
                ReDim Preserve ExcelData(jSheet)
                ReDim Preserve ColHeads(jSheet)
                ReDim Preserve ColFormats(jSheet)

                strCapt = tabImp.TabPages(TabNo).Text
                CancelCode(strCapt, "&") ' no ampersand
                HeadLines(jSheet) = strHeadCapt & ": " & strCapt
                SheetNames(jSheet) = strTab
                ColHeads(jSheet) = cHead
                ColFormats(jSheet) = cFormat
                ' The sheet array is transposed, with the column index first and the row second.
                ' For example, 5 rates with 18 columns give strImpRef(17, 4).
                ReDim strImpRef(UBound(iRate2D, 2), UBound(iRate2D, 1))
                For VarNo = 0 To iFrom
                    For ColNo = 0 To I_rcexEnabled
                        strImpRef(ColNo, VarNo) = iRate2D(VarNo, ColNo)

                        Select Case ColNo

                            Case 0
                                ' The leading apostrophe makes Excel keep the ID as text.
                                strImpRef(ColNo, VarNo) = "'" & strImpRef(ColNo, VarNo)

                            Case 3
                                If strImpRef(ColNo, VarNo).EndsWith("%") Then
                                End If

                            Case I_rcexEnabled
                                ' The last column is replaced by the variable's description in
                                ' both iRate2D and the sheet.
                                VarIdx = GetVarPos(strTab, iRate2D(VarNo, 0), "")
                                iRate2D(VarNo, ColNo) = GetVarDesc(strTab, VarIdx, 0)
                                strImpRef(ColNo, VarNo) = iRate2D(VarNo, ColNo)

                        End Select

                    Next
                Next
                ExcelData(jSheet) = strImpRef

            End If

            ' Tabs whose rates are unused get no concentration sheet.
            If Not bolUsed Then Continue For ' no additional loops

            '----------------------
            ' CONCENTRATION LOOPS:
            '----------------------

            Select Case strTab
                Case "S"
                    ' The "S" tab is skipped when BDT.Strm.n equals BDT.nEnS. "RE" continues, and
                    ' every other tab is skipped.
                    If BDT.Strm.n - BDT.nEnS = 0 Then Continue For
                Case "RE"
                Case Else ' not S nor RE
                    Continue For
            End Select

            jSheet += 1
            ReDim Preserve HeadLines(jSheet)
            ReDim Preserve SheetNames(jSheet)
            ReDim Preserve ExcelData(jSheet)
            ReDim Preserve ColHeads(jSheet)
            ReDim Preserve ColFormats(jSheet)

            If strTab = "S" Then
                HeadLines(jSheet) = strHeadCapt & ": " & Msg(170, -1) & " " & GetTaskUnit("C", True)
                SheetNames(jSheet) = "C<S>"
            ElseIf strTab = "RE" Then
                HeadLines(jSheet) = strHeadCapt & ": " & Msg(54, -1) & " " & GetTaskUnit("RE", True)
                SheetNames(jSheet) = "R<N>"
            End If
            ColHeads(jSheet) = iHead
            ColFormats(jSheet) = cFormat
            If strTab = "S" Then
                ' The array is sized for the worst case, (rates + 1) × (items + 1) rows, and is
                ' trimmed after the loop.
                ReDim strImpRef(UBound(iRate2D, 2), (UBound(iRate2D, 1) + 1) * (BDT.C.n + 1))
            ElseIf strTab = "RE" Then
                ReDim strImpRef(UBound(iRate2D, 2), (UBound(iRate2D, 1) + 1) * (BDT.Reac.n + 1))
            End If
            ' iFrom becomes a row cursor, advanced by one before each rate's block. This leaves
            ' one unwritten row before each block. With BDT.C.n = 3, two rates and three rows
            ' each, the blocks fill rows 1–3 and 5–7, and iFrom ends at 8.
            iFrom = 0

            For VarNo = 0 To UBound(iRate2D, 1)

                iFrom += 1

                strRate = iRate2D(VarNo, 0)
                If strTab = "S" Then
                    VarIdx = GetVarPos(strTab, iRate2D(VarNo, 0), "")
                    If BDT.EnS(VarIdx) = 1 Then GoTo NextRate
                    RetrieveConcs(True, "S", VarIdx, cConc2D, cImp2D)
                    MarkExcludedC("S", cImp2D)
                    RetrieveFuncsC("C", VarIdx, cConc2D, ciImp2D)
                    CombineImpExp(cFormat, cConc2D, cImp2D, ciImp2D)
                ElseIf strTab = "RE" Then
                    VarIdx = GetVarPos("N", iRate2D(VarNo, 0), "")
                    RetrieveConcs(True, "RE", VarIdx, cConc2D, cImp2D)
                    MarkExcludedC("RE", cImp2D)
                    RetrieveFuncsC("RE", VarIdx, cConc2D, ciImp2D)
                    CombineImpExp(cFormat, cConc2D, cImp2D, ciImp2D)
                End If

                ' get for header line

                iTo = UBound(cConc2D, 1)
                I_rcexEnabled = UBound(cConc2D, 2)

                ' populate ExcelData for C substr loop

                For ConcNo = 0 To iTo

                    strConc = cConc2D(ConcNo, 0)

                    For ColNo = 0 To I_rcexEnabled
                        ' If() turns a Nothing cell into an empty string.
                        strImpRef(ColNo, iFrom + ConcNo) = If(cConc2D(ConcNo, ColNo), "")
                        Select Case ColNo

                            Case 0
                                ' The ID gets the apostrophe text prefix and the owning rate's ID
                                ' in angle brackets.
                                strImpRef(ColNo, iFrom + ConcNo) = "'" & strImpRef(ColNo, iFrom + ConcNo) & _
                                                                   "  <" & iRate2D(VarNo, 0) & ">"

                            Case 3
                                If strImpRef(ColNo, iFrom + ConcNo).EndsWith("%") Then
                                End If

                            Case I_rcexEnabled
                                Select Case strTab
                                    Case "S"
                                        ' For "S", the last column prefers the database ID and
                                        ' then the description; if both are empty, the combined
                                        ' value from cConc2D stays. "RE" uses only the
                                        ' description.
                                        ConcPos = GetVectorIdx(1, strConc, BDT.C.ID)
                                        If BDT.C.DtbID(ConcPos) <> "" Then
                                            strImpRef(ColNo, iFrom + ConcNo) = BDT.C.DtbID(ConcPos) & _
                                                                               "  <" & iRate2D(VarNo, 0) & ">"
                                        ElseIf BDT.C.Desc(ConcPos) <> "" Then
                                            strImpRef(ColNo, iFrom + ConcNo) = BDT.C.Desc(ConcPos) & _
                                                                               "  <" & iRate2D(VarNo, 0) & ">"
                                        End If
                                    Case "RE"
                                        ConcPos = GetVectorIdx(1, strConc, BDT.Reac.ID)
                                        If BDT.Reac.Desc(ConcPos) <> "" Then
                                            strImpRef(ColNo, iFrom + ConcNo) = BDT.Reac.Desc(ConcPos) & _
                                                                               "  <" & iRate2D(VarNo, 0) & ">"
                                        End If
                                    Case Else
                                        GoTo NextRate
                                End Select

                        End Select

                    Next

                Next

' A rate with EnS = 1 jumps here with no rows written, so it only consumes the one row added at
' the top of the loop.
NextRate:
                ' increase row counter

                Select Case strTab
                    Case "S"
                        If BDT.EnS(VarIdx) = 0 Then
                            iFrom += BDT.C.n
                        End If
                    Case "RE"
                        ' "RE" advances by the actual number of rows retrieved, while "S" advances
                        ' by BDT.C.n.
                        iFrom += UBound(cConc2D, 1) + 1
                End Select

            Next

            If iFrom > 0 Then
                ' Preserve can only resize the last dimension, which is why rows are the second
                ' index. The array is cut to the last row used, iFrom - 1.
                ReDim Preserve strImpRef(UBound(strImpRef, 1), iFrom - 1)
            End If
            ExcelData(jSheet) = strImpRef

        Next

        '-----------------
        'FLIP SHEET ORDER
        '-----------------

        iFrom = UBound(HeadLines, 1)
        ' Reverses the sheets by swapping from both ends. With 4 sheets, iFrom = 3 and the swaps
        ' are 0↔3 and 1↔2. ColFormats needs no swap because every entry is the same cFormat array.
        If iFrom > 0 Then
            For iTo = 0 To iFrom \ 2
                Swap(HeadLines(iTo), HeadLines(iFrom - iTo))
                Swap(SheetNames(iTo), SheetNames(iFrom - iTo))
                Swap(ColHeads(iTo), ColHeads(iFrom - iTo))
                Swap(ExcelData(iTo), ExcelData(iFrom - iTo))
            Next
        End If

        '----------------
        'SAVE TO WORKBOOK
        '----------------

        PrepareExcelPath("PRINT")
        SaveExcelSheets(Nothing, HeadLines, SheetNames, ColHeads, ColFormats, ExcelData, 7)

    End Sub
    ''' <summary>
    ''' The column order fixes the indices the other methods use: 0 ID, 4 Src, 5 Tag, 6 Unit button,
    ''' 7 Min, 8 L checkbox and 9 Master button. Clearing the columns first lets the method rebuild
    ''' a grid that already has columns.
    ''' </summary>
    Public Sub CreateColumns(ByRef dgv As DataGridView)

        With dgv

            .Columns.Clear()
            .Columns.Add(GetTextColumn("ID", Msg(781, -1), "Must be unique"))
            .Columns.Add(GetComboColumn("Tp", Msg(121, -1), Msg(993, -1)))
            .Columns.Add(GetTextColumn("InV", Msg(1626, -1), "Raw value"))
            .Columns.Add(GetTextColumn("MErr", Msg(998, -1), Msg(995, -1)))
            .Columns.Add(GetTextColumn("Src", Msg(953, -1), ""))
            .Columns.Add(GetTextColumn("Tag", Msg(952, -1), ""))
            .Columns.Add(GetButtonColumn("Unit", Msg(721, -1), ""))
            .Columns.Add(GetTextColumn("Min", Msg(1449, -1), ""))
            .Columns.Add(GetCheckColumn("L", Msg(1969, -1), ""))
            .Columns.Add(GetButtonColumn("Master", Msg(2127, -1), ""))
            .MultiSelect = False
            .BackgroundColor = Me.BackColor

        End With

    End Sub ' CreateColumns

End Class ' frmImp1
End Namespace
