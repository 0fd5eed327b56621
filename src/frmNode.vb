' Edits one node of the model held in BDT, the node at index PAR.VarIdx: its ID, description,
' balance and hydraulic flags, altitude and pressure, the functions of its streams as a heat node
' and its reactions as a reaction node. Load snapshots BDT into BDT_Old, builds the string arrays
' L_Strm2D and L_Reac2D, and the grids are filled from those arrays, never from BDT directly. Grid
' and check-box edits change the arrays or BDT's reaction lists. AcceptNode then copies the form
' state into BDT, after IsNodeOK has validated it with a trial AcceptNode that it rolls back. OK
' keeps the changed BDT, while Cancel or closing restores BDT from BDT_Old. Click handlers return
' at once while the shared IgnoreClick flag is True, and the code sets that flag around its own
' check-state changes.
Imports System.Windows.Forms
Imports System.Windows.Forms.DataGridView

Namespace Torlafen.Net
Public Class frmNode

    ''' <summary>
    ''' Row and column of the selected stream-grid cell, as Grid_RowIsSet reports them; -1 means no
    ''' cell has been recorded yet.
    ''' </summary>
    Dim L_ColIdxS As Integer
    Dim L_RowIdxS As Integer

    ''' <summary>
    ''' Row and column of the selected reaction-grid cell; cmdDeleteR_Click reads and clamps them.
    ''' </summary>
    Dim L_ColIdxR As Integer
    Dim L_RowIdxR As Integer

    ''' <summary>
    ''' Caption prefix of the unsaved-changes question asked in FormClosing.
    ''' </summary>
    Dim L_Title As String

    Dim L_PrevStrmType As Integer
    ''' <summary>
    ''' Background colour that Load applies to the form and to the check boxes.
    ''' </summary>
    Dim L_Pink As Color
    ''' <summary>
    ''' Text of the focused box before and after a key stroke, passed to AllowedLength_Up and
    ''' Text_KeyUp so they can compare the two.
    ''' </summary>
    Dim L_KeyDownTxt As String
    Dim L_KeyUpTxt As String

    ''' <summary>
    ''' Resize exits while this is False, so layout is skipped until Load has set the font and the
    ''' controls exist.
    ''' </summary>
    Dim L_Activated As Boolean
    ''' <summary>
    ''' Positions of this node in BDT.HNode and BDT.RNode, 0 when it has no entry there; IsHeatNode,
    ''' IsReacNode, IsReacNode2 and AcceptNode set them.
    ''' </summary>
    Dim L_HNodePos As Integer
    Dim L_RNodePos As Integer
    ''' <summary>
    ''' One row per stream of the node. Columns 0 to 4 are the grid values and columns 5 to 9 their
    ''' tooltips, so a cell in column j has its tooltip in j + 5; column 0 carries one leading
    ''' character that is stripped by Mid(..., 2) wherever the stream name is needed.
    ''' </summary>
    Dim L_Strm2D(,) As String
    ''' <summary>
    ''' Reaction rows: column 0 is the ID shown in the grid and column 1 its tooltip; an empty (0,
    ''' 0) means the array has no rows.
    ''' </summary>
    Dim L_Reac2D(,) As String
    ''' <summary>
    ''' Picture list from CreatePictList: column 0 is matched against Str(PAR.TabIdx) and column 1
    ''' is the name shown in txtPictName.
    ''' </summary>
    Dim L_Pict2D(,) As String

    ''' <summary>
    ''' Set once in Load by IsElemAvail and IsRHeatAvail together with the texts shown when the
    ''' feature is refused; they stay False if the unit conversion fails.
    ''' </summary>
    Dim L_Elems As Boolean
    Dim L_RHeats As Boolean
    Dim L_ElemsMess As String
    Dim L_RHeatsMess As String

    ''' <summary>
    ''' Baseline for IsBDTChanged and the state restored on cancel or close.
    ''' </summary>
    Dim BDT_Old As TypeBDT = Nothing



    Private Sub frmNode_Load(sender As Object, e As EventArgs) _
       Handles MyBase.Load

        CursorWait2Current()

        L_Pink = Color.FromArgb(245, 245, 226)
        BackColor = L_Pink
        fraNodeSort.BackColor = L_Pink
        chkBalanceNode.BackColor = L_Pink
        chkElements.BackColor = L_Pink
        chkHNode.BackColor = L_Pink
        chkHydraulicNode.BackColor = L_Pink
        chkRHeat.BackColor = L_Pink
        chkRNode.BackColor = L_Pink

        L_ColIdxS = -1
        L_RowIdxS = -1

        L_ColIdxR = -1
        L_RowIdxR = -1


        BDT_Old = CType(CloneObj(BDT), TypeBDT)

        BasicUnitFactors(BDT.U.Flow, BDT.U.Conc, BDT.U.Temp, BDT.U.Pres,
                          BDT.U.Wetn, BDT.U.Heat, BDT.U.Leng, BDT.U.Dens,
                          BDT.U.Visc, BDT.U.Volu, BDT.U.Spen)

        ' Both steps must succeed before availability is tested; otherwise the two flags keep
        ' their default False and the reaction check boxes stay restricted in RNodeSettings.
        If UnitsBDT(True, True) Then
            If PrepareOutV() Then
                L_Elems = IsElemAvail(L_ElemsMess)
                L_RHeats = IsRHeatAvail(L_RHeatsMess)
            End If
        End If

        BDT = CType(CloneObj(BDT_Old), TypeBDT)

        ' Keeps the task's changed flag from before the dialog so callers can compare it after
        ' FrmChanged is set.
        TaskChangedOld = TSK.TaskChanged
        FrmChanged = False
        FrmCanceled = False

        NStrms_CurrArray(PAR.VarIdx, L_Strm2D)
        SortAndOrderArray(0, L_Strm2D)

        ' G_XNodePos is this node's position among the reaction nodes; 0 means it has none yet,
        ' which cmdAddR_Click checks before calling AddRNode.
        G_XNodePos = GetRNodePos(PAR.NameZ)
        NReacs_CurrArray(G_XNodePos, L_Reac2D)
        SortAndOrderArray(0, L_Reac2D)

        ' Setting the font can raise Resize; the False window keeps frmNode_Resize from laying out
        ' before the grids are filled.
        L_Activated = False
        Me.Font = GetFontObj(Me.Font, CFG.Charset, CFG.FName)
        L_Activated = True

        ' Both grids start disabled; FillNode_NStrm and FillNode_NReac re-enable each one only
        ' when its check box is checked.
        grdNStrm.Enabled = False
        grdNReac.Enabled = False

        FillNode()
        DescForm()


        lblNodeName1.Left = lblNodeName.Left + lblNodeName.Width + 50

        txtNodeID.TabIndex = 0

        ' In mode 2 the heat and hydraulic boxes are usable only when BDT.BalBas is not 4;
        ' FillNode likewise leaves the hydraulic box unchecked for BalBas 4.
        If PAR.wMode = 2 Then
            chkHNode.Enabled = (BDT.BalBas <> 4)
            chkHydraulicNode.Enabled = (BDT.BalBas <> 4)
        End If


        ' Imports need AppVersion 3 or more, a non-blank user ID, rank 3 or more and a mode other
        ' than 7. Exports follow Imports exactly, and Info additionally needs IsHistPresent("").
        Dim blnUserOK As Boolean = (Trim(USR.ID) <> "") And
                                       (RGT.UserRank >= 3)
        cmdBalance.Enabled = (TSK.AppVersion = 0) Or
                             (USR.ID <> "")
        cmdImports.Enabled = (TSK.AppVersion >= 3) And blnUserOK
        cmdImports.Enabled = cmdImports.Enabled And (PAR.wMode <> 7)


        cmdExports.Enabled = cmdImports.Enabled

        cmdInfo.Enabled = cmdImports.Enabled And
                          IsHistPresent("")

        ' Each command's label, button and separator are shown only when the button is enabled, so
        ' unavailable commands vanish from the strip instead of appearing greyed.
        lblBalance.Visible = cmdBalance.Enabled
        cmdBalance.Visible = cmdBalance.Enabled
        sepBalance.Visible = cmdBalance.Enabled

        lblImports.Visible = cmdImports.Enabled
        cmdImports.Visible = cmdImports.Enabled
        sepImports.Visible = cmdImports.Enabled

        lblExports.Visible = cmdExports.Enabled
        cmdExports.Visible = cmdExports.Enabled
        sepExports.Visible = cmdExports.Enabled

        lblInfo.Visible = cmdInfo.Enabled
        cmdInfo.Visible = cmdInfo.Enabled
        sepInfo.Visible = cmdInfo.Enabled

        ' Focus errors are ignored here so a focus call that fails during load cannot stop the
        ' rest of the setup.
        On Error Resume Next

        If txtNodeID.Visible Then
            If txtNodeID.Enabled Then
                txtNodeID.Focus()
            Else
                txtNodeDesc.Focus()
            End If
        End If

        On Error GoTo 0

        ' Called directly now that L_Activated is True, so the grids and text boxes get their
        ' first layout before the form is centred.
        frmNode_Resize(Nothing, Nothing)
        CenterToParent()
        CursorDefault2Current()
        RNodeSettings()
        CreatePictList(Me, L_Pict2D)

        txtPictName.Text = ""
        ' The stored picture index is looked up in the picture list. Only a match above row 0
        ' fills the name, so a row-0 match and no match both leave the name blank. PAR.TabTag
        ' keeps the name for SetPictName.
        PAR.TabIdx = BDT.Node.Pict(PAR.VarIdx)
        Dim Idx As Integer = GetArrayIdx(0, Str(PAR.TabIdx), L_Pict2D)
        If Idx > 0 Then
            txtPictName.Text = L_Pict2D(Idx, 1)
        End If
        PAR.TabTag = txtPictName.Text

    End Sub

    Private Sub frmNode_Resize(sender As Object, e As EventArgs) _
        Handles MyBase.Resize

        ' Layout is skipped when minimized, because the sizes are meaningless, and before load has
        ' finished.
        If WindowState = FormWindowState.Minimized Then Exit Sub
        If L_Activated = False Then Exit Sub

        ' Minimum size 650 by 460; enforcing it here re-raises Resize with the corrected size.
        If Me.Width < 650 Then
            Me.Width = 650
        End If

        If Me.Height < 460 Then Me.Height = 460

        grdNReac.Width = cmdAddR.Left - grdNReac.Left - 6

        ' The grids are sized first because the ID label and box widths below copy stream-grid
        ' column 0's width.
        ResizeGrid_NStrm()
        ResizeGrid_NReac()

        lblNodeID.Left = lblNodeName.Left
        txtNodeID.Left = lblNodeID.Left
        lblNodeID.Width = grdNStrm.Columns(0).Width
        txtNodeID.Width = grdNStrm.Columns(0).Width

        txtNodeDesc.Left = txtNodeID.Left + txtNodeID.Width
        lblNodeDesc.Left = txtNodeDesc.Left
        ' The description box runs from the ID box to fraNodeSort, less the width of cmdPresName;
        ' for example Left 120, fraNodeSort.Left 400 and button width 30 give a width of 250.
        txtNodeDesc.Width = fraNodeSort.Left - txtNodeDesc.Left - cmdPresName.Width
        lblNodeDesc.Width = txtNodeDesc.Width

        txtAboveSea.Width = txtNodeID.Width
        lblAboveSea.Width = txtNodeID.Width

        txtPresName.Left = txtAboveSea.Left + txtAboveSea.Width
        lblPresName.Left = txtPresName.Left

        txtPresName.Width = lblAboveSea.Width
        lblPresName.Width = txtPresName.Width

        ' The pressure button is laid over the right end of txtPresName, so the box and its button
        ' share one column.
        cmdPresName.Left = txtPresName.Left + txtPresName.Width - cmdPresName.Width

        ' cmdPictName is right-aligned with the description box, and the picture name box fills
        ' the gap from cmdPresName's right edge to cmdPictName.
        cmdPictName.Left = txtNodeDesc.Left +
                           txtNodeDesc.Width - cmdPictName.Width
        txtPictName.Left = cmdPresName.Left + cmdPresName.Width
        lblPictName.Left = txtPictName.Left
        txtPictName.Width = cmdPictName.Left - txtPictName.Left

    End Sub

    Private Sub frmNode_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) _
        Handles MyBase.FormClosing


        ' An OK result means cmdOK_Click has already accepted and validated, so BDT keeps the
        ' edits.
        If DialogResult = DialogResult.OK Then Exit Sub

        ' With OK disabled nothing may be kept, so BDT is restored from the snapshot without
        ' asking.
        If cmdOK.Enabled = False Then
            BDT = CType(CloneObj(BDT_Old), TypeBDT)
        Else

            If PAR.wMode = 6 Then
            Else
                ' The form is written into BDT first so IsBDTChanged can compare it with BDT_Old.
                ' Answering Yes falls through to the restore below. Any other answer cancels the
                ' close and leaves the accepted edits in BDT with the form still open.
                AcceptNode()

                TSK.TaskChanged = IsBDTChanged(BDT_Old, "", Nothing)

                If TSK.TaskChanged Then
                    If MsgBox(Msg(894, -1) + vbCrLf + Msg(938, -1),
                                MsgBoxStyle.Question + MsgBoxStyle.YesNo,
                                L_Title + ": " + PAR.NameZ) = MsgBoxResult.Yes Then
                    Else
                        DialogResult = DialogResult.None
                        e.Cancel = True
                        Exit Sub
                    End If
                End If

            End If
            BDT = CType(CloneObj(BDT_Old), TypeBDT)
        End If


    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) _
        Handles cmdOK.Click

        ' Validation comes first; on failure IsNodeOK has already shown an error and focused the
        ' field, and the dialog stays open.
        If IsNodeOK() Then
            AcceptNode()
        Else
            Exit Sub
        End If

        IgnoreClick = True

        TSK.TaskChanged = IsBDTChanged(BDT_Old, "", Nothing)

        ' A real change marks the model unsolved and resets the solver variables, so earlier
        ' results are not reused for the edited node.
        If TSK.TaskChanged Then
            FrmChanged = True
            BDT.Solved = False
            InitSolverVariables()
        End If

        ' Setting DialogResult closes the modal form; FormClosing then sees OK and keeps BDT.
        DialogResult = DialogResult.OK

    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) _
        Handles cmdCancel.Click

        ' Closing with Cancel goes through FormClosing, which restores BDT and may first ask about
        ' changes.
        DialogResult = DialogResult.Cancel

    End Sub

    Private Sub cmdBalance_Click(sender As Object, e As EventArgs) _
        Handles cmdBalance.Click

        ' PAR is saved because the child dialog reads and changes it. AcceptNode runs first so the
        ' child sees this form's edits in BDT. PAR is restored whatever the child returns.
        PAR_Old = CType(CloneObj(PAR), TypePAR)

        PAR.TabIdx = 2
        AcceptNode()
        Dim BalF As New frmBal

        Dim TabRes As DialogResult = BalF.ShowDialog()

        If TabRes = DialogResult.OK Then
        End If

        PAR = CType(CloneObj(PAR_Old), TypePAR)

    End Sub

    Private Sub cmdImports_Click(sender As Object, e As EventArgs) _
        Handles cmdImports.Click

        ' Same pattern as the balance command, with PAR.VarTP set to "S" for the import dialog;
        ' the dialog result has no effect here.
        PAR_Old = CType(CloneObj(PAR), TypePAR)

        PAR.TabIdx = 2
        AcceptNode()
        PAR.VarTP = "S"
        PAR.VarIdx = PAR.VarIdx
        Dim ImpF As New frmImp

        Dim TabRes As DialogResult = ImpF.ShowDialog()

        If TabRes = DialogResult.OK Then
        End If

        PAR = CType(CloneObj(PAR_Old), TypePAR)

    End Sub

    Private Sub cmdExports_Click(sender As Object, e As EventArgs) _
        Handles cmdExports.Click

        ' Mirrors cmdImports_Click for the export dialog; PAR is restored afterwards.
        PAR_Old = CType(CloneObj(PAR), TypePAR)

        PAR.TabIdx = 2
        AcceptNode()
        PAR.VarTP = "S"
        PAR.VarIdx = PAR.VarIdx
        Dim ExpF As New frmExp

        Dim TabRes As DialogResult = ExpF.ShowDialog()

        If TabRes = DialogResult.OK Then
        End If

        PAR = CType(CloneObj(PAR_Old), TypePAR)

    End Sub

    Private Sub cmdInfo_Click(sender As Object, e As EventArgs) _
        Handles cmdInfo.Click

        Dim InfF As New frmProd

        Dim TabRes As DialogResult = InfF.ShowDialog()
    End Sub

    Private Sub cmdHelp_Click(sender As Object, e As EventArgs) _
        Handles cmdHelp.Click

        ' Me.Tag holds the help ID text that DescForm assigns.
        ShowHelpByID(Me, Me.Tag.ToString)

    End Sub

    Private Sub cmdExcelS_Click(sender As Object, e As EventArgs) _
        Handles cmdExcelS.Click

        Dim sh As Integer

        Dim SpecTitle As String = lblStrm.Text + " " + BDT.Node.ID(PAR.VarIdx)
        Dim ShNam As String = Msg(50, 0)

        ' Both arrays have one slot more than the grid has columns, and slot 0 is left unused;
        ' with 5 columns, slots 1 to 5 take headers 0 to 4. The "@" entries ask Excel to format
        ' every column as text.
        Dim SpecHead() As String = New String(grdNStrm.Columns.Count) {}
        Dim SpecFmt() As String = New String(grdNStrm.Columns.Count) {}

        For sh = 1 To UBound(SpecFmt)
            SpecHead(sh) = grdNStrm.Columns(sh - 1).HeaderText
            SpecFmt(sh) = "@"
        Next

        ' The sheet data is the stream array itself, not the grid, so the tooltip columns 5 to 9
        ' go through GetTranspArray as well.
        G_Exc.Arr = GetTranspArray(L_Strm2D)

        PrepareExcelPath("PRINT")

        SaveExcelSheets(Me, New String() {SpecTitle}, New String() {ShNam},
                        New String()() {SpecHead}, New String()() {SpecFmt}, New String()(,) {G_Exc.Arr}, 7)

    End Sub

    Private Sub cmdExcelR_Click(sender As Object, e As EventArgs) _
        Handles cmdExcelR.Click

        Dim sh As Integer

        ' Example title: the label, the node ID in quotes, two spaces, then the description
        ' in brackets when it is not empty.
        Dim SpecTitle As String = lblReac.Text + " " + Chr(34) + BDT.Node.ID(PAR.VarIdx) + Chr(34) + "  "
        If BDT.Node.Desc(PAR.VarIdx) <> "" Then SpecTitle = SpecTitle + "(" + BDT.Node.Desc(PAR.VarIdx) + ")"

        Dim ShNam As String = Msg(50, 0)

        ' These arrays get two slots more than the grid has columns; every slot from 1 up is
        ' filled in the loop below.
        Dim SpecHead() As String = New String(grdNReac.Columns.Count + 1) {}
        Dim SpecFmt() As String = New String(grdNReac.Columns.Count + 1) {}

        For sh = 1 To UBound(SpecFmt)
            SpecHead(sh) = grdNReac.Columns(sh - sh).HeaderText
            SpecFmt(sh) = "@"
        Next

        ' The second heading uses the same message as the description label in DescForm.
        SpecHead(2) = Msg(124, -1)

        G_Exc.Arr = GetTranspArray(L_Reac2D)

        PrepareExcelPath("PRINT")

        SaveExcelSheets(Me, New String() {SpecTitle}, New String() {ShNam},
                        New String()() {SpecHead}, New String()() {SpecFmt}, New String()(,) {G_Exc.Arr}, 7)

    End Sub

    Private Sub cmdInfoS_Click(sender As Object, e As EventArgs) _
        Handles cmdInfoS.Click
        Dim VarIdx As Integer
        Dim ValVar As Double
        Dim ValType As String, ValTP As String, VarName As String, VarDesc As String
        Dim B As String, ValTStr As String, VarUnit As String, ErrVarStr As String
        Dim Msg1 As String

        ' Grid_RowIsSet fills the shared GridRow and GridCol; nothing is shown when no cell is
        ' selected or the cell is empty.
        If Grid_RowIsSet(grdNStrm, GridRow, GridCol) = False Then Exit Sub

        VarName = L_Strm2D(GridRow, GridCol)
        If VarName = "" Then
            ErrBeep()
            Exit Sub
        End If

        ' The column picks the variable kind: 0 is a stream (its leading character is stripped),
        ' 2, 3 and 4 are T, P and X variables, and column 1 only beeps.
        Select Case GridCol
            Case 0
                ValType = "S"
                VarName = Mid(VarName, 2)
            Case 1
                ErrBeep()
                Exit Sub
            Case 2
                ValType = "T"
            Case 3
                ValType = "P"
            Case 4
                ValType = "X"
        End Select

        VarIdx = GetVariableIdx(ValType, VarName)

        ValTP = GetValType(ValType, VarIdx, 0)
        VarDesc = GetVarDesc(ValType, VarIdx, 0)

        VarUnit = GetVarUnit(ValType, VarIdx)
        ValTStr = Round4(GetVarInpValue(ValType, VarIdx, 0)) + " " + VarUnit
        ValVar = GetVarError(ValType, VarIdx, 0)
        ErrVarStr = Round4(ValVar) + " " + VarUnit
        ' A negative error value is shown as a percentage of its absolute value, so -2.5 appears
        ' as 2.5 followed by %, instead of in the variable's unit.
        If IsLTZero(ValVar) Then ErrVarStr = Round4(Math.Abs(ValVar)) + "%"

        B = If(lblNodeName.Text + "  " + lblNodeName1.Text, "")

        Dim ColName As String = grdNStrm.Columns(GridCol).HeaderText

        Msg1 = ColName + ":   " + VarName + vbCrLf
        Msg1 = Msg1 + Msg(124, -1) + ":   " + VarDesc + vbCrLf + vbCrLf
        Msg1 = Msg1 + Msg(121, -1) + ":   " + ValTP + vbCrLf
        Msg1 = Msg1 + Msg(724, -1) + ":   " + ValTStr + vbCrLf
        ' Only type "M" adds the error line; "F" and "N" show the type and input value only.
        Select Case ValTP
            Case "M"
                Msg1 = Msg1 + Msg(998, -1) + ":   " + ErrVarStr + vbCrLf
            Case "F"
            Case "N"
        End Select

        ShowInfo(Msg1, B)

    End Sub

    Private Sub cmdPresName_Click(sender As Object, e As EventArgs) _
        Handles cmdPresName.Click

        SetPresName()

    End Sub

    Private Sub cmdPictName_Click(sender As Object, e As EventArgs) _
       Handles cmdPictName.Click
        SetPictName()
    End Sub

    Private Sub cmdAddR_Click(sender As Object, e As EventArgs) _
        Handles cmdAddR.Click

        ' A reaction can be added only when the model has reactions and the reaction-node box is
        ' checked.
        If BDT.Reac.n = 0 OrElse chkRNode.CheckState = CheckState.Unchecked Then
            ErrBeep()
            Exit Sub
        End If

        If Grid_RowIsSet(grdNStrm, L_RowIdxS, L_ColIdxS) Then

        End If

        G_XNodePos = GetRNodePos(PAR.NameZ)

        ' The selection dialog is told to list reactions for this node's reaction-node position.
        SEL.DstTP = "NREAC"
        SEL.SelPos = G_XNodePos

        Dim RNodeIdx As Integer
        Dim Rpos As Integer
        Dim SelF As New frmSelec
        Dim TabRes As DialogResult = SelF.ShowDialog()

        If TabRes = DialogResult.OK Then

            If L_RowIdxS >= 0 AndAlso L_RowIdxS < grdNStrm.Rows.Count AndAlso L_ColIdxS >= 0 Then
                grdNStrm.Rows(L_RowIdxS).Cells(L_ColIdxS).Selected = False
            End If

            ' The node gets a reaction-node entry on the first addition, and its new position is
            ' read back before the reaction is attached.
            If G_XNodePos = 0 Then
                AddRNode(PAR.VarIdx, 0)
                G_XNodePos = GetRNodePos(PAR.NameZ)
            End If

            ' The chosen ID is converted to its index in BDT.Reac.ID before AddRNodeReac links it
            ' to the node.
            Rpos = GetVectorIdx(1, SEL.SelID, BDT.Reac.ID)

            AddRNodeReac(G_XNodePos, Rpos)

            ' The array is rebuilt from BDT and refilled, then the new reaction's row is found by
            ' ID and selected.
            NReacs_CurrArray(G_XNodePos, L_Reac2D)
            SortAndOrderArray(0, L_Reac2D, 0)
            FillNode_NReac()
            grdNReac.Refresh()

            RNodeIdx = GetArrayIdx(0, SEL.SelID, L_Reac2D, 0)
            grdNReac.Rows(RNodeIdx).Cells(0).Selected = True

            ' The check state is set under IgnoreClick so chkRNode_Click does not react to it.
            IgnoreClick = True
            chkRNode.CheckState = CheckState.Checked
            IgnoreClick = False
        End If

        grdNReac.Focus()

    End Sub

    Private Sub cmdDeleteR_Click(sender As Object, e As EventArgs) _
        Handles cmdDeleteR.Click

        ' An empty first cell means the node has no reactions listed, so there is nothing to
        ' delete.
        If L_Reac2D(0, 0) = "" Then
            ErrBeep()
            Exit Sub
        End If

        L_RowIdxR = grdNReac.CurrentCell.RowIndex
        L_ColIdxR = grdNReac.CurrentCell.ColumnIndex

        If L_RowIdxR < 0 Then Exit Sub

        grdNReac.Rows(L_RowIdxR).Cells(L_ColIdxR).Selected = False

        G_XNodePos = GetRNodePos(PAR.NameZ)
        ' The row's ID is mapped to the reaction's position inside this reaction node; 0 means it
        ' is not there, and IsRNodeReacFree can also refuse the deletion.
        Dim RNodeReacPos As Integer = GetNReacPos(G_XNodePos, L_Reac2D(L_RowIdxR, 0))
        If RNodeReacPos = 0 Then Exit Sub

        If Not IsRNodeReacFree(G_XNodePos, RNodeReacPos) Then Exit Sub

        DelRowsArray2D(L_Reac2D, L_RowIdxR, 1)

        ' The count before deletion shows whether DelRNodeReac removed the whole reaction-node
        ' entry, which decides the refresh below.
        Dim RNodeCount As Integer = BDT.RNode.n
        DelRNodeReac(G_XNodePos, RNodeReacPos)

        Dim i As Integer
        ' Each user-defined equation body is passed through UpdateIndexesUDE so its R references
        ' can follow the shifted reaction positions.
        For i = 1 To BDT.UDE.n
            BDT.UDE.Body(i) =
                UpdateIndexesUDE(BDT.UDE.Body(i), "R", RNodeReacPos, G_XNodePos)
        Next


        IgnoreClick = True

        ' Three outcomes: no reaction nodes left clears everything; an entry that vanished resets
        ' G_XNodePos to 0 and reloads; a node left with no reactions is unchecked and its position
        ' clamped to the remaining count.
        If BDT.RNode.n = 0 Then
            chkRNode.CheckState = CheckState.Unchecked
            ReDim L_Reac2D(0, 0)
            grdNReac.Rows.Clear()
        Else
            If BDT.RNode.n = RNodeCount - 1 Then
                G_XNodePos = 0
                grdNReac.Rows.Clear()
                NReacs_CurrArray(G_XNodePos, L_Reac2D)
                SortAndOrderArray(0, L_Reac2D, 0)
                FillNode_NReac()
            ElseIf BDT.RNode.NR(G_XNodePos) < 1 Then
                chkRNode.CheckState = CheckState.Unchecked
                If G_XNodePos > BDT.RNode.n Then G_XNodePos = BDT.RNode.n
                NReacs_CurrArray(G_XNodePos, L_Reac2D)
                SortAndOrderArray(0, L_Reac2D, 0)
                FillNode_NReac()
            Else
                FillNode_NReac()
                ' The old row is reselected, clamped to the last row; deleting row 2 of three
                ' leaves UBound 1, so row 1 becomes current.
                If L_RowIdxR > UBound(L_Reac2D) Then L_RowIdxR = UBound(L_Reac2D)
                grdNReac.Rows(L_RowIdxR).Cells(L_ColIdxR).Selected = True
                grdNReac.CurrentCell = grdNReac.Rows(L_RowIdxR).Cells(L_ColIdxR)
            End If
        End If

        IgnoreClick = False

    End Sub

    Private Sub chkRHeat_CheckedChanged(sender As Object, e As EventArgs) _
        Handles chkRHeat.CheckedChanged


    End Sub

    Private Sub chkRHeat_Click(sender As Object, e As EventArgs) _
        Handles chkRHeat.Click


        If IgnoreClick = True Then Exit Sub

        ' Only checking needs a test; if reaction heats are unavailable the box is reset and
        ' L_RHeatsMess is shown.
        If chkRHeat.CheckState = CheckState.Unchecked Then Exit Sub

        If L_RHeats = False Then
            Dim MsgReq As String = L_RHeatsMess
            ErrBeep()

            IgnoreClick = True
            chkRHeat.CheckState = CheckState.Unchecked
            IgnoreClick = False

            Dim MsgCapt As String = Msg(50, -1) + ": " + PAR.NameZ
            ShowError(MsgReq, MsgCapt)

            chkRHeat.Focus()
            Exit Sub
        End If


    End Sub

    Private Sub chkElements_CheckedChanged(sender As Object, e As EventArgs) _
        Handles chkElements.CheckedChanged

    End Sub

    Private Sub chkElements_Click(sender As Object, e As EventArgs) _
      Handles chkElements.Click

        If IgnoreClick = True Then Exit Sub

        ' With a single component the user gets a chance, through IsVarMissing, to add one; the
        ' count is tested again and the box is reset if it is still 1.
        If BDT.C.n = 1 Then
            If IsVarMissing("C") Then
            End If
            If BDT.C.n = 1 Then
                IgnoreClick = True
                chkElements.CheckState = CheckState.Unchecked
                IgnoreClick = False
                Exit Sub
            End If
        End If

        ' Unchecked reloads the node's own reactions from G_XNodePos, while checked loads the list
        ' for position 0.
        If chkElements.CheckState = CheckState.Unchecked Then
            NReacs_CurrArray(G_XNodePos, L_Reac2D)
        Else
            NReacs_CurrArray(0, L_Reac2D)
        End If

        SortAndOrderArray(0, L_Reac2D, 0)
        FillNode_NReac()
        grdNReac.Refresh()

        ' The row of the last selected reaction ID is reselected when it is still in the list.
        If Not IsNothing(SEL.SelID) Then
            Dim SelRowIdx As Integer = GetArrayIdx(0, SEL.SelID, L_Reac2D, 0)
            If SelRowIdx > -1 Then
                grdNReac.Rows(SelRowIdx).Selected = True
            End If
        End If

        ' Excel export, add and delete of reactions are allowed only while the elements box is
        ' unchecked.
        cmdExcelR.Enabled = chkElements.CheckState = CheckState.Unchecked
        cmdAddR.Enabled = cmdExcelR.Enabled
        cmdDeleteR.Enabled = cmdExcelR.Enabled

        RNodeSettings()

    End Sub

    Private Sub chkRNode_CheckedChanged(sender As Object, e As EventArgs) _
        Handles chkRNode.CheckedChanged

    End Sub

    Private Sub chkRNode_Click(sender As Object, e As EventArgs) _
      Handles chkRNode.Click

        If IgnoreClick = True Then Exit Sub

        Select Case chkRNode.CheckState
            Case CheckState.Unchecked
                ' Clearing the reaction node also clears elements and reaction heat; the previous
                ' IgnoreClick is saved and restored rather than forced False.
                IgnoreClickOld = IgnoreClick
                IgnoreClick = True
                chkElements.CheckState = CheckState.Unchecked
                chkRHeat.CheckState = CheckState.Unchecked
                IgnoreClick = IgnoreClickOld
                grdNReac.BackColor = BackColor
                grdNReac.Enabled = False
                cmdAddR.Enabled = False

            Case CheckState.Checked
                ' For BalBas 4 these checks are skipped and the box simply enables the grid.
                If BDT.BalBas <> 4 Then
                    If BDT.C.n = 1 Then
                        If IsVarMissing("C") Then
                        End If
                        If BDT.C.n = 1 Then
                            IgnoreClick = True
                            chkRNode.CheckState = CheckState.Unchecked
                            IgnoreClick = False
                            Exit Sub
                        End If
                    End If


                    ' Without reactions a node can still be a reaction node if elements are
                    ' available; otherwise IsVarMissing("R") is offered and the box is reset if
                    ' the count stays 0.
                    If BDT.Reac.n = 0 And Not L_Elems Then
                        If IsVarMissing("R") Then
                        End If
                        If BDT.Reac.n = 0 Then
                            IgnoreClick = True
                            chkRNode.CheckState = CheckState.Unchecked
                            IgnoreClick = False
                            Exit Sub
                        End If
                    End If

                    IgnoreClickOld = IgnoreClick

                    ' With no reactions but elements available, checking the node also checks
                    ' elements, and reaction heat too when the heat-node box is checked and heats
                    ' are available.
                    If BDT.Reac.n = 0 And L_Elems Then
                        IgnoreClick = (BDT.Reac.n = 0)
                        chkElements.CheckState = CheckState.Checked
                        If (chkHNode.CheckState = CheckState.Checked) And L_RHeats Then
                            IgnoreClick = True
                            chkRHeat.CheckState = CheckState.Checked
                        End If
                    End If
                    IgnoreClick = IgnoreClickOld


                End If

                grdNReac.BackColor = txtNodeDesc.BackColor
                grdNReac.Enabled = True
                cmdAddR.Enabled = True
        End Select

        cmdDeleteR.Enabled = cmdAddR.Enabled
        RNodeSettings()

    End Sub

    Private Sub chkHydraulicNode_Click(sender As Object, e As EventArgs) _
        Handles chkHydraulicNode.Click

        If IgnoreClick = True Then Exit Sub
        ' A hydraulic node needs a pressure variable to refer to; IsVarMissing("P") may add one,
        ' and the box is reset if none exists afterwards.
        If BDT.P.n = 0 Then
            If IsVarMissing("P") Then
            End If
        End If
        If BDT.P.n = 0 Then
            IgnoreClick = True
            chkHydraulicNode.CheckState = CheckState.Unchecked
            IgnoreClick = False
            Exit Sub
        End If

        HydraulicItems_Node(chkHydraulicNode.CheckState = CheckState.Checked)

    End Sub

    Private Sub chkHNode_CheckedChanged(sender As Object, e As EventArgs) _
        Handles chkHNode.CheckedChanged

    End Sub

    Private Sub chkHNode_Click(sender As Object, e As EventArgs) _
      Handles chkHNode.Click

        If IgnoreClick = True Then Exit Sub

        Dim MsgReq As String = ""
        Dim MsgCapt As String = ""

        ' True when the model has no streams beyond BDT.nEnS, the node has no input streams, or
        ' there are no T, P or X variables at all.
        Dim blnPrechechStream As Boolean = (BDT.Strm.n - BDT.nEnS = 0) Or
                                           (BDT.Node.nInS(PAR.VarIdx) = 0) Or
                                           (BDT.T.n + BDT.P.n + BDT.X.n = 0)

        If BDT.Strm.n = 0 Then
            If chkHNode.CheckState = CheckState.Checked Then
                ShowError(Msg(453, -1), GetTaskCapt(False, True))
            End If
            If blnPrechechStream Then
                IgnoreClick = True
                chkHNode.CheckState = CheckState.Unchecked
                IgnoreClick = False
                Exit Sub
            End If
        End If

        ' The error is shown whatever the box state; because nInS = 0 also makes blnPrechechStream
        ' True, this branch always resets the box and exits.
        If BDT.Node.nInS(PAR.VarIdx) = 0 Then
            ShowError(Msg(449, -1), GetTaskCapt(False, True))
            If blnPrechechStream Then
                IgnoreClick = True
                chkHNode.CheckState = CheckState.Unchecked
                IgnoreClick = False
                Exit Sub
            End If
        End If

        ' Reaction heat follows the heat-node box: unchecking it clears heat, and checking it sets
        ' heat when elements are checked.
        If chkHNode.CheckState = CheckState.Unchecked Then
            IgnoreClick = True
            chkRHeat.CheckState = CheckState.Unchecked
            IgnoreClick = False
        Else
            If chkElements.CheckState = CheckState.Checked Then
                IgnoreClick = True
                chkRHeat.CheckState = CheckState.Checked
                IgnoreClick = False
            End If
        End If

        ' The stream grid is refilled because its colours and enabled state depend on the
        ' heat-node box.
        FillNode_NStrm()
        RNodeSettings()
    End Sub

    Private Sub txtNodeID_KeyDown(sender As Object, e As KeyEventArgs) _
        Handles txtNodeID.KeyDown

        L_KeyDownTxt = txtNodeID.Text
        ' Left wraps backwards through the tab ring: last cell of the reaction grid, otherwise of
        ' the stream grid, otherwise altitude, otherwise description.
        Select Case e.KeyCode
            Case Keys.Enter, Keys.Right
                txtNodeDesc.Focus()
            Case Keys.Left
                If grdNReac.Enabled AndAlso (grdNReac.Rows.Count > 0) Then
                    With grdNReac
                        .Rows(.Rows.Count - 1).
                         Cells(.Columns.Count - 1).Selected = True
                        .CurrentCell = .Rows(.Rows.Count - 1).
                                              Cells(.Columns.Count - 1)
                        .Focus()
                    End With
                ElseIf grdNStrm.Enabled AndAlso (grdNStrm.Rows.Count > 0) Then
                    With grdNStrm
                        .Rows(.Rows.Count - 1).
                          Cells(.Columns.Count - 1).Selected = True
                        .CurrentCell = .Rows(.Rows.Count - 1).
                                              Cells(.Columns.Count - 1)
                        .Focus()
                    End With

                ElseIf txtAboveSea.Enabled Then
                    txtAboveSea.Focus()
                Else
                    txtNodeDesc.Focus()
                End If

        End Select


    End Sub

    Private Sub txtNodeID_KeyPress(sender As Object, e As KeyPressEventArgs) _
            Handles txtNodeID.KeyPress
        Dim KCod As Integer = Asc(e.KeyChar)
        If Char.IsWhiteSpace(e.KeyChar) Then
            ' Among whitespace characters only code 13 can match these cases, so a carriage return
            ' passes unchanged while other whitespace goes through AllowedKeys.
            Select Case KCod
                Case 13, 39
                    Exit Sub
                Case 37
                    Exit Sub
                Case Else
            End Select
        End If
        ' Node IDs are typed in upper case, so 'a' becomes 'A' before AllowedKeys sees it;
        ' whatever code AllowedKeys leaves in KCod replaces the typed character.
        KCod = Asc(UCase(Chr(KCod)))
        AllowedKeys("NAME", KCod)
        e.KeyChar = Chr(KCod)
    End Sub
    Private Sub txtNodeID_KeyUp(sender As Object, e As KeyEventArgs) _
      Handles txtNodeID.KeyUp

        L_KeyUpTxt = txtNodeID.Text
        ' Compares the text after the key with the copy saved in KeyDown.
        AllowedLength_Up("E",
                         L_KeyUpTxt,
                         L_KeyDownTxt,
                         e.KeyCode)
    End Sub

    Private Sub txtNodeDesc_KeyDown(sender As Object, e As KeyEventArgs) _
        Handles txtNodeDesc.KeyDown

        ' Forward order from the description: altitude if hydraulic, then stream grid row 0 column
        ' 1 (the stream-name column is skipped), then the reaction grid, otherwise back to the ID.
        Select Case e.KeyCode
            Case Keys.Enter, Keys.Right
                If txtAboveSea.Enabled Then
                    txtAboveSea.Focus()
                ElseIf grdNStrm.Enabled AndAlso (grdNStrm.Rows.Count > 0) Then
                    grdNStrm.Rows(0).Cells(1).Selected = True

                    grdNStrm.CurrentCell = grdNStrm.Rows(0).Cells(1)
                    grdNStrm.Focus()
                ElseIf grdNReac.Enabled AndAlso (grdNReac.Rows.Count > 0) Then
                    grdNReac.Rows(0).Cells(0).Selected = True
                    grdNReac.CurrentCell = grdNReac.Rows(0).Cells(0)
                    grdNReac.Focus()
                Else
                    txtNodeID.Focus()
                End If

            Case Keys.Left
                txtNodeID.Focus()

        End Select

    End Sub

    Private Sub txtNodeDesc_KeyPress(sender As Object, e As KeyPressEventArgs) _
        Handles txtNodeDesc.KeyPress

        Dim KCod As Integer = Asc(e.KeyChar)
        AllowedKeys("DESC", KCod)
        e.KeyChar = Chr(KCod)

    End Sub

    Private Sub txtAboveSea_KeyDown(sender As Object, e As KeyEventArgs) _
        Handles txtAboveSea.KeyDown

        L_KeyDownTxt = txtAboveSea.Text
        Select Case e.KeyCode
            Case Keys.Enter, Keys.Right
                txtNodeDesc.Focus()
                ' Enter or Right moves on to the first editable stream cell, else the first
                ' reaction, else wraps to the ID box.
                If grdNStrm.Enabled AndAlso (grdNStrm.Rows.Count > 0) Then
                    With grdNStrm
                        .Rows(0).Cells(1).Selected = True
                        .CurrentCell = .Rows(0).Cells(1)
                        .Focus()
                    End With
                ElseIf grdNReac.Enabled AndAlso (grdNReac.Rows.Count > 0) Then
                    With grdNReac
                        .Rows(0).Cells(0).Selected = True
                        .CurrentCell = .Rows(0).Cells(0)
                        .Focus()
                    End With
                Else
                    txtNodeID.Focus()
                End If

            Case Keys.Left
                txtNodeDesc.Focus()
        End Select


    End Sub

    Private Sub txtAboveSea_KeyPress(sender As Object, e As KeyPressEventArgs) _
        Handles txtAboveSea.KeyPress


        Dim KCod As Integer = Asc(e.KeyChar)
        Select Case KCod
            ' In KeyPress these are character codes, so only Enter skips AllowedKeys("V").
            Case 13
            Case Else

                AllowedKeys("V", KCod)
                e.KeyChar = Chr(KCod)

        End Select

    End Sub

    Private Sub txtAboveSea_KeyUp(sender As Object, e As KeyEventArgs) _
      Handles txtAboveSea.KeyUp

        Text_KeyUp(txtAboveSea, L_KeyDownTxt, e.KeyCode)

    End Sub

    Private Sub grdNStrm_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) _
        Handles grdNStrm.CellContentClick

    End Sub

    Private Sub grdNStrm_CellClick(sender As Object, e As DataGridViewCellEventArgs) _
        Handles grdNStrm.CellClick

        ' Records the clicked cell; column 0 holds the stream name and cannot be chosen.
        If Grid_RowIsSet(grdNStrm, L_RowIdxS, L_ColIdxS) = False Then Exit Sub

        Select Case L_ColIdxS
            Case 0 : Exit Sub
            Case 1 : SEL.DstTP = "EM"
            Case 2 : SEL.DstTP = "T*"
            Case 3 : SEL.DstTP = "P*"
            Case 4 : SEL.DstTP = "X*"
        End Select

        ' The current value is preselected in the dialog. SEL is cloned because IsVarMissing may
        ' alter it, and it is restored before the dialog opens. A True result from IsVarMissing
        ' ends the click.
        SEL.SelID = L_Strm2D(L_RowIdxS, L_ColIdxS)

        SEL_Old = CType(CloneObj(SEL), TypeSel)

        If IsVarMissing(SEL.DstTP) Then Exit Sub

        SEL = CType(CloneObj(SEL_Old), TypeSel)

        Dim SelF As New frmSelec

        Dim TabRes As DialogResult = SelF.ShowDialog()

        If TabRes = DialogResult.OK Then

            ' The cell is read again after the dialog so the write goes to the grid's current
            ' cell.
            If Grid_RowIsSet(grdNStrm, L_RowIdxS, L_ColIdxS) = False Then Exit Sub

            ' The ID goes into the cell's column and its description into column + 5, the tooltip
            ' slot; choosing in column 2 writes L_Strm2D(row, 2) and L_Strm2D(row, 7).
            L_Strm2D(L_RowIdxS, L_ColIdxS) = SEL.SelID
            L_Strm2D(L_RowIdxS, L_ColIdxS + 5) = SEL.SelDesc

            grdNStrm.Rows(L_RowIdxS).Cells(L_ColIdxS).Value = L_Strm2D(L_RowIdxS, L_ColIdxS)
            grdNStrm.Rows(L_RowIdxS).Cells(L_ColIdxS).ToolTipText = L_Strm2D(L_RowIdxS, L_ColIdxS + 5)
            grdNStrm.Rows(L_RowIdxS).Cells(L_ColIdxS).Selected = True
        End If

    End Sub

    Private Sub grdNStrm_KeyDown(sender As Object, e As KeyEventArgs) _
        Handles grdNStrm.KeyDown

        Dim IsLeft As Boolean
        Dim IsRight As Boolean

        ' Grid_KeyDownAcross reports whether the key leaves the grid to the left or right; the
        ' handler then deselects the cell and moves along the ring ID, description, altitude,
        ' streams, reactions.
        Grid_KeyDownAcross(grdNStrm, 1, e, L_ColIdxS, IsLeft, IsRight)
        If IsLeft Then
            With grdNStrm.CurrentCell
                grdNStrm.Rows(.RowIndex).Cells(.ColumnIndex).Selected = False
            End With

            If txtAboveSea.Enabled Then
                txtAboveSea.Focus()
            Else
                txtNodeDesc.Focus()
            End If

        ElseIf IsRight Then
            With grdNStrm.CurrentCell
                grdNStrm.Rows(.RowIndex).Cells(.ColumnIndex).Selected = False
            End With

            If grdNReac.Enabled AndAlso (grdNReac.Rows.Count > 0) Then
                grdNReac.Rows(0).Cells(0).Selected = True
                grdNReac.CurrentCell = grdNReac.Rows(0).Cells(0)
                grdNReac.Focus()
            Else
                txtNodeID.Focus()
            End If

        End If
    End Sub

    Private Sub grdNReac_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) _
        Handles grdNReac.CellContentClick

    End Sub

    Private Sub grdNReac_CellClick(sender As Object, e As DataGridViewCellEventArgs) _
        Handles grdNReac.CellClick

        ' Only records the current cell into L_RowIdxR and L_ColIdxR for cmdDeleteR_Click.
        If Grid_RowIsSet(grdNReac, L_RowIdxR, L_ColIdxR) = False Then
        End If

    End Sub


    Private Sub grdNReac_KeyDown(sender As Object, e As KeyEventArgs) _
            Handles grdNReac.KeyDown

        Dim IsLeft As Boolean, IsRight As Boolean
        Grid_KeyDownAcross(grdNReac, 0, e, L_ColIdxR, IsLeft, IsRight)

        If IsLeft Then
            With grdNReac.CurrentCell
                grdNReac.Rows(.RowIndex).Cells(.ColumnIndex).Selected = False
            End With

            If grdNStrm.Enabled AndAlso (grdNStrm.Rows.Count > 0) Then
                With grdNStrm
                    .Rows(.Rows.Count - 1).
                      Cells(.Columns.Count - 1).Selected = True
                    .CurrentCell = .Rows(.Rows.Count - 1).
                                              Cells(.Columns.Count - 1)
                    .Focus()
                End With

            ElseIf txtAboveSea.Enabled Then
                txtAboveSea.Focus()
            Else
                txtNodeDesc.Focus()
            End If

        ElseIf IsRight Then
            With grdNReac.CurrentCell
                grdNReac.Rows(.RowIndex).Cells(.ColumnIndex).Selected = False
            End With
            txtNodeID.Focus()

        End If

    End Sub

    Sub FillNode()

        ' All check states are set under IgnoreClick so the click handlers stay idle during the
        ' fill.
        IgnoreClick = True

        If BDT.Node.BaN(PAR.VarIdx) = 1 Then
            chkBalanceNode.CheckState = CheckState.Checked
        End If

        chkHydraulicNode.CheckState = CheckState.Unchecked
        If BDT.BalBas <> 4 Then
            If BDT.Node.HyN(PAR.VarIdx) = 1 Then
                chkHydraulicNode.CheckState = CheckState.Checked
            End If
        End If

        chkHNode.CheckState = CheckState.Unchecked
        ' IsHeatNode and IsReacNode also set L_HNodePos and L_RNodePos, which AcceptNode and
        ' ResizeGrid_NReac use later.
        If IsHeatNode(PAR.VarIdx, L_HNodePos) Then
            chkHNode.CheckState = CheckState.Checked
        End If

        chkRNode.CheckState = CheckState.Unchecked
        chkElements.CheckState = CheckState.Unchecked
        cmdAddR.Enabled = (BDT.BalBas <> 2)
        ' A plain reaction node keeps its own reaction list and may add reactions; an IsReacNode2
        ' node is shown with elements checked and adding disabled. With neither, adding is allowed
        ' unless BalBas is 2.
        If IsReacNode(PAR.VarIdx, L_RNodePos) Then
            chkRNode.CheckState = CheckState.Checked

            chkRHeat.CheckState = CheckState.Unchecked
            If BDT.RNode.ReH(L_RNodePos) <> 0 Then
                chkRHeat.CheckState = CheckState.Checked
            End If

            cmdAddR.Enabled = True
        ElseIf IsReacNode2(PAR.VarIdx, L_RNodePos) Then
            chkRNode.CheckState = CheckState.Checked
            chkElements.CheckState = CheckState.Checked

            chkRHeat.CheckState = CheckState.Unchecked
            If BDT.RNode.ReH(L_RNodePos) <> 0 Then
                chkRHeat.CheckState = CheckState.Checked
            End If

            cmdAddR.Enabled = False
        End If

        cmdDeleteR.Enabled = cmdAddR.Enabled
        cmdExcelR.Enabled = cmdAddR.Enabled

        ' The node stores a pressure index; 0 means none, so the name box is left as it is.
        If BDT.Node.Pres(PAR.VarIdx) > 0 Then
            txtPresName.Text = BDT.P.ID(BDT.Node.Pres(PAR.VarIdx))
        End If

        ' The ID is editable only in mode 2; other modes also pass False to ApplyEnabled below.
        txtNodeID.Enabled = (PAR.wMode = 2)
        txtNodeID.MaxLength = GetMaxLength("N")
        txtNodeDesc.MaxLength = GetMaxLength("LN")
        IgnoreClick = False

        HydraulicItems_Node(chkHydraulicNode.CheckState = CheckState.Checked)

        If BDT.Node.HyN(PAR.VarIdx) = 1 Then
            txtAboveSea.Text = Trim(Str(BDT.Node.HyH(PAR.VarIdx)))
        End If

        DescribeColumns_NStrm()
        FillNode_NStrm()

        DescribeColumns_NReac()
        FillNode_NReac()

        ' G_XNodeID is the ID of the node that owns the reaction-node entry at G_XNodePos.
        G_XNodeID = BDT.Node.ID(BDT.RNode.Node(G_XNodePos))
        If PAR.wMode <> 2 Then ApplyEnabled(PAR.wMode = 2)

        cmdOK.Enabled = (TSK.AppVersion = 0) OrElse (USR.ID <> "")

        lblOK.Enabled = cmdOK.Enabled

        Select Case PAR.wMode
            Case 2
            ' Modes 6 and 7 show both grids enabled but read-only so they can be scrolled; mode 6
            ' also disables OK.
            Case 6, 7

                lblNodeName.Enabled = True
                lblNodeName1.Enabled = True

                grdNStrm.BackColor = BackColor
                grdNStrm.Enabled = True
                grdNStrm.ReadOnly = True

                grdNReac.BackColor = BackColor
                grdNReac.Enabled = True
                grdNReac.ReadOnly = True

                cmdOK.Enabled = (PAR.wMode <> 6)
        End Select

        ' The export buttons depend on the arrays having rows, overriding the enabled states set
        ' above.
        cmdExcelS.Enabled = (Trim(L_Strm2D(0, 0)) <> "")
        cmdExcelR.Enabled = (Trim(L_Reac2D(0, 0)) <> "")

    End Sub

    Public Sub HydraulicItems_Node(Bool As Boolean)

        lblAboveSea.Enabled = Bool
        txtAboveSea.Enabled = Bool
        lblPresName.Enabled = Bool
        cmdPresName.Enabled = Bool

        ' The altitude box borrows the description box's colour when editable and the form colour
        ' when not.
        If Bool = True Then
            txtAboveSea.BackColor = txtNodeDesc.BackColor

        Else
            txtAboveSea.BackColor = BackColor
        End If

    End Sub

    Sub AcceptNode()

        Dim i As Integer, j As Integer, rpos As Integer, rpos1 As Integer
        Dim Str As String, Str2 As String


        ' The ID is stored trimmed and upper-cased. Altitude and pressure are reset to 0 and
        ' filled only for hydraulic nodes, so unchecking the box clears them.
        BDT.Node.ID(PAR.VarIdx) = UCase(Trim(txtNodeID.Text))
        BDT.Node.Desc(PAR.VarIdx) = txtNodeDesc.Text
        BDT.Node.BaN(PAR.VarIdx) = CheckStateToInteger(chkBalanceNode.CheckState)
        BDT.Node.HyN(PAR.VarIdx) = CheckStateToInteger(chkHydraulicNode.CheckState)
        BDT.Node.HyH(PAR.VarIdx) = 0.0R
        BDT.Node.Pres(PAR.VarIdx) = 0

        If BDT.Node.HyN(PAR.VarIdx) = 1 Then
            ' Val reads the leading number, so "12.5m" stores 12.5 and an empty box stores 0;
            ' IsNodeOK rejects such input before OK.
            BDT.Node.HyH(PAR.VarIdx) = Val(txtAboveSea.Text)
        End If

        If BDT.Node.HyN(PAR.VarIdx) = 1 Then
            Str2 = txtPresName.Text
            BDT.Node.Pres(PAR.VarIdx) = GetVectorIdx(1, Str2, BDT.P.ID)
        End If

        ' The hydraulic-node total is recounted after this node's flag may have changed.
        BDT.Node.nHyN = HydraulicNodesCount()

        BDT.Node.Pict(PAR.VarIdx) = PAR.TabIdx

        Dim HNodePosSel As Integer = GetHNodePos(BDT.Node.ID(PAR.VarIdx))

        ' The heat-node entry is added or removed to match the box; L_HNodePos takes whatever
        ' HNodePosSel holds after AddHNode.
        If chkHNode.CheckState = CheckState.Unchecked Then

            If HNodePosSel > 0 Then DelHNode(PAR.VarIdx)

            L_HNodePos = 0

        Else
            If HNodePosSel = 0 Then AddHNode(PAR.VarIdx, HNodePosSel)

            L_HNodePos = HNodePosSel

        End If

        Dim RNodePosSel As Integer

        If L_HNodePos > 0 Then
            j = BDT.HNode.Node(L_HNodePos)
            ' For each stream row, the stream's slot in this heat node is found. Column 1 text
            ' ending in a bracketed part is an IHF2 function stored as a negative index, so index
            ' 3 is stored as -3; other text is a positive index into BDT.F.ID. Columns 2 to 4 fill
            ' slots 1 to 3 from the T, P and X lists.
            For i = 0 To UBound(L_Strm2D, 1)

                Str = Trim(Mid(L_Strm2D(i, 0), 2))

                rpos = GetIStrmPos(Str, j)

                If rpos > 0 Then
                    If L_Strm2D(i, 1) Like "*(*)" Then
                        BDT.HNode.Func(L_HNodePos, rpos, 0) =
                            -1 * GetVectorIdx(1, L_Strm2D(i, 1), IHF2.ID)
                    Else
                        BDT.HNode.Func(L_HNodePos, rpos, 0) = GetVectorIdx(1, L_Strm2D(i, 1), BDT.F.ID)
                    End If

                    BDT.HNode.Func(L_HNodePos, rpos, 1) = GetVectorIdx(1, L_Strm2D(i, 2), BDT.T.ID)
                    BDT.HNode.Func(L_HNodePos, rpos, 2) = GetVectorIdx(1, L_Strm2D(i, 3), BDT.P.ID)
                    BDT.HNode.Func(L_HNodePos, rpos, 3) = GetVectorIdx(1, L_Strm2D(i, 4), BDT.X.ID)
                End If

            Next

            CleanFTPX_Hnode(L_HNodePos)

        End If


        RNodePosSel = GetRNodePos(BDT.Node.ID(PAR.VarIdx))

        ' An existing reaction node keeps the position set by IsReacNode or IsReacNode2; otherwise
        ' an entry is created when either box is checked.
        If IsReacNode(PAR.VarIdx, L_RNodePos) Then

        ElseIf IsReacNode2(PAR.VarIdx, L_RNodePos) Then

        ElseIf chkRNode.CheckState = CheckState.Checked Or
               chkElements.CheckState = CheckState.Checked Then

            If RNodePosSel = 0 Then AddRNode(PAR.VarIdx, RNodePosSel)

            L_RNodePos = RNodePosSel

        End If

        If L_RNodePos > 0 Then

            ' With both boxes unchecked the node's reaction-node entry is removed and its position
            ' cleared.
            If chkRNode.CheckState = CheckState.Unchecked And
               chkElements.CheckState = CheckState.Unchecked Then

                If RNodePosSel > 0 Then
                    DelRNode(PAR.VarIdx)
                    L_RNodePos = 0
                End If
            End If
        End If

        If L_RNodePos > 0 Then

            j = BDT.RNode.Node(L_RNodePos)

            BDT.RNode.ReH(L_RNodePos) = CheckStateToInteger(chkRHeat.CheckState)
            BDT.RNode.InvR(L_RNodePos) = CheckStateToInteger(chkElements.CheckState)
            ' With elements checked the node keeps no explicit reaction list, so its count NR is
            ' zeroed.
            If BDT.RNode.InvR(L_RNodePos) = 1 Then
                BDT.RNode.NR(L_RNodePos) = 0
            End If

        End If

        ' A node that is both a heat node and an elements reaction node always has reaction heat
        ' on.
        If L_RNodePos > 0 And L_HNodePos > 0 Then
            If BDT.RNode.InvR(L_RNodePos) = 1 Then
                BDT.RNode.ReH(L_RNodePos) = 1
            End If
        End If


    End Sub

    Function IsNodeOK() As Boolean

        Dim i As Integer, j As Integer, k As Integer, rpos As Integer
        Dim MsgCapt As String = ""

        Dim Bool As Boolean

        Dim PresDia As String = ""
        Dim ConcMsg As String = ""

        Dim MsgText As String = ""
        Dim MsgDetail As String = ""
        Dim MsgSol As String = ""
        Dim MsgT As Integer = 0

        MsgCapt = Msg(50, -1) + ": " + PAR.NameZ

        ' The ID must be non-blank and unique among nodes other than this one.
        If Trim(txtNodeID.Text) = "" Then
            ShowError(Msg(423, -1) + vbCrLf + Msg(424, -1),
                       GetTaskCapt(False, True))
            txtNodeID.Focus()
            Return False
        Else
            If Not IsNameUnique(txtNodeID.Text, "N", PAR.VarIdx, True) Then
                txtNodeID.Focus()
                Return False
            End If
        End If

        If chkHydraulicNode.CheckState = CheckState.Checked Then

            If Trim(txtAboveSea.Text) = "" Then
                PresDia = lblAboveSea.Text + ": " + vbCrLf +
                          Msg(1611, -1) + " !"
                ShowError(PresDia, MsgCapt)
                txtAboveSea.Focus()
                Return False
            End If

            If IsAppDbl(txtAboveSea.Text, 0) = False Then
                PresDia = lblAboveSea.Text + ": " + vbCrLf +
                          Msg(1220, -1) + " !"
                ShowError(PresDia, MsgCapt)
                txtAboveSea.Focus()
                Return False
            End If

            ' A missing pressure opens the pressure selection at once, but the check still fails,
            ' so OK must be pressed again.
            If Trim(txtPresName.Text) = "" Then
                PresDia = lblPresName.Text + ": " + vbCrLf +
                          Msg(259, -1)
                ShowError(PresDia, MsgCapt)
                cmdPresName.Focus()
                SetPresName()
                Return False
            End If

        End If

        If chkHNode.CheckState = CheckState.Checked Then


            ' Every stream row needs a function. The T column is required for a plain function or
            ' when the IHF2 function's Coef(rpos, 1) equals 1; P and X are required when
            ' Coef(rpos, 2) or Coef(rpos, 3) equals 1. With rpos 0, row 0 of IHF2.Coef decides P
            ' and X.
            If L_Strm2D(0, 0) <> "" Then
                ConcMsg = Msg(258, -1)
                For i = 0 To UBound(L_Strm2D, 1)
                    MsgDetail = Mid(L_Strm2D(i, 0), 2) + "' :" + vbCrLf
                    k = i + 1

                    Bool = (L_Strm2D(i, 1) = "")

                    If Bool Then

                        MsgSol = Msg(255, -1)
                        ShowError(ConcMsg + MsgDetail + MsgSol, MsgCapt)

                        grdNStrm.Rows(i).Cells(0).Selected = True

                        Return False
                    End If

                    If L_Strm2D(i, 1) Like "*(*)" Then
                        rpos = Math.Abs(GetVectorIdx(1, L_Strm2D(i, 1), IHF2.ID))
                    Else
                        rpos = 0
                    End If

                    Bool = (L_Strm2D(i, 2) = "")

                    If Bool And (((rpos = 0) Or IsEQZero(IHF2.Coef(rpos, 1) - 1))) Then

                        MsgSol = Msg(256, -1)
                        ShowError(ConcMsg + MsgDetail + MsgSol, MsgCapt)

                        grdNStrm.Rows(i).Cells(1).Selected = True

                        Return False
                    End If

                    Bool = (L_Strm2D(i, 3) = "")


                    If Bool And (IsEQZero(IHF2.Coef(rpos, 2) - 1)) Then

                        MsgSol = Msg(257, -1)
                        ShowError(ConcMsg + MsgDetail + MsgSol, MsgCapt)

                        grdNStrm.Rows(i).Cells(2).Selected = True

                        Return False
                    End If

                    Bool = (L_Strm2D(i, 4) = "")


                    If Bool And (IsEQZero(IHF2.Coef(rpos, 3) - 1)) Then

                        MsgSol = Msg(254, -1)
                        ShowError(ConcMsg + MsgDetail + MsgSol, MsgCapt)

                        grdNStrm.Rows(i).Cells(3).Selected = True

                        Return False
                    End If
                Next
            End If

        End If

        ' A plain reaction node must have at least one reaction, and each linked reaction must
        ' have a non-blank ID.
        If chkRNode.CheckState = CheckState.Checked And
           chkElements.CheckState = CheckState.Unchecked Then

            ConcMsg = Msg(110, -1) +
                      BDT.Node.ID(PAR.VarIdx) + "':" + vbCrLf
            MsgSol = ""

            i = G_XNodePos

            If BDT.RNode.NR(i) = 0 Then
                MsgDetail = Msg(112, -1)
                ShowError(ConcMsg + MsgDetail + MsgSol, MsgCapt)
                Return False
            End If

            For j = 1 To BDT.RNode.NR(i)

                If Trim(BDT.Reac.ID(BDT.RNode.Reac(i, j))) = "" Then

                    MsgDetail = Msg(108, -1)
                    ShowError(ConcMsg + MsgDetail + MsgSol, MsgCapt)

                    Dim ReacRowIdx As Integer = GetArrayIdx(0, BDT.Reac.ID(BDT.RNode.Reac(i, j)), L_Reac2D, 0)
                    If ReacRowIdx > -1 AndAlso ReacRowIdx < grdNReac.Rows.Count Then
                        grdNReac.Rows(ReacRowIdx).Cells(0).Selected = True
                    End If

                    Return False
                End If

            Next

        End If


        ' The property model is tested on the accepted data. BDT and both positions are saved,
        ' AcceptNode runs, then everything is restored whether the test passes or fails, so
        ' validation never commits; cmdOK_Click calls AcceptNode itself.
        If chkHNode.CheckState = CheckState.Checked Then

            Dim SavedH As Integer = L_HNodePos
            Dim SavedR As Integer = L_RNodePos

            Dim OldBDT As TypeBDT = CType(CloneObj(BDT), TypeBDT)
            AcceptNode()

            If L_HNodePos > 0 Then
                If IsHNodePropModelOK(L_HNodePos, MsgText) = False Then

                    ShowError(MsgText, MsgCapt)

                    BDT = CType(CloneObj(OldBDT), TypeBDT)

                    L_HNodePos = SavedH
                    L_RNodePos = SavedR

                    Return False

                End If
            End If

            BDT = CType(CloneObj(OldBDT), TypeBDT)

            L_HNodePos = SavedH
            L_RNodePos = SavedR
        End If

        Return True

    End Function

    Sub DescForm()

        ' The caption is the task caption when a file name exists, otherwise a fixed message.
        If Len(WRK.JustName) > 0 Then
            Me.Text = GetTaskCapt(True, True)
        Else
            Me.Text = Msg(823, -1)
        End If

        ' The help ID text in Tag is read by cmdHelp_Click.
        Me.Tag = MsgText(3, 823)

        lblNodeName.Text = Msg(842, -1)
        lblNodeName1.Text = PAR.NameZ


        chkHNode.Text = Msg(271, -1) '"Heat Node"
        chkRNode.Text = Msg(272, -1) '"Reaction Node"
        chkElements.Text = Msg(817, -1)
        lblNodeID.Text = Msg(781, -1) '"ID"
        lblNodeDesc.Text = Msg(124, -1) '"Description"

        txtNodeID.Text = PAR.NameZ
        txtNodeDesc.Text = PAR.DescZ


        fraNodeSort.Text = Msg(843, -1) '"Sort of calculations"
        chkBalanceNode.Text = Msg(844, -1) '"Flow problem balance node"
        chkHydraulicNode.Text = Msg(845, -1) '"Hydraulic node"

        lblAboveSea.Text = Msg(848, -1) + GetTaskUnit("L", True) '"Above sea level, m"
        lblPresName.Text = Msg(849, -1) '"Node pressure"

        chkRHeat.Text = Msg(2015, -1)
        lblStrm.Text = Msg(114, -1)
        lblReac.Text = Msg(109, -1)  '"Reactions in node"

        SetTooltipText(txtAboveSea, Msg(1767, -1), True)
        SetTooltipText(chkElements, Msg(818, -1), True)
        SetTooltipText(cmdAddR, Msg(414, -1), True)
        SetTooltipText(cmdDeleteR, Msg(415, -1), True)
        SetTooltipText(cmdPresName, Msg(634, -1), True)

        SetHelpID(Me, 18)

        ' The ampersand is removed so these labels show no access-key underline.
        lblOK.Text = Msg(616, -1).Replace("&", "")
        lblCancel.Text = Msg(619, -1).Replace("&", "")
        lblHelp.Text = Msg(643, -1).Replace("&", "")

        cmdAddR.Text = ""
        cmdDeleteR.Text = ""

        lblBalance.Text = Msg(497, -1)
        lblImports.Text = Msg(498, -1)
        lblExports.Text = Msg(1646, -1)
        lblInfo.Text = Msg(2192, -1)

        cmdOK.ToolTipText = Msg(22, -1)
        cmdCancel.ToolTipText = Msg(23, -1)
        cmdHelp.ToolTipText = Msg(962, -1)

        cmdBalance.ToolTipText = Msg(499, -1)
        cmdImports.ToolTipText = Msg(500, -1)
        cmdExports.ToolTipText = Msg(1647, -1)
        cmdInfo.ToolTipText = Msg(2194, -1)

    End Sub

    ''' <summary>
    ''' Disables the editing controls for modes other than 2; disabling fraNodeSort also disables
    ''' every control inside it.
    ''' </summary>
    Sub ApplyEnabled(blnEnabled As Boolean)

        txtNodeID.Enabled = blnEnabled
        txtNodeDesc.Enabled = blnEnabled

        txtAboveSea.Enabled = blnEnabled
        cmdPresName.Enabled = blnEnabled

        cmdExcelS.Enabled = blnEnabled
        cmdExcelR.Enabled = blnEnabled
        cmdAddR.Enabled = blnEnabled
        cmdDeleteR.Enabled = blnEnabled

        chkRHeat.Enabled = blnEnabled
        chkElements.Enabled = blnEnabled

        fraNodeSort.Enabled = blnEnabled

    End Sub

    Sub SetPresName()

        ' Opens the pressure-variable selection with the current name preselected; cancelling
        ' leaves the box unchanged.
        SEL.DstTP = "P*"
        SEL.SelID = txtPresName.Text

        Dim SelF As New frmSelec

        Dim TabRes As DialogResult = SelF.ShowDialog()

        If TabRes = DialogResult.OK Then
            txtPresName.Text = SEL.SelID
        End If

    End Sub

    Public Sub SetPictName()
        ' PAR is restored only on cancel. On OK a tag in angle brackets means no picture, so the
        ' name is cleared and TabIdx set to 0; otherwise PAR.TabIdx keeps the dialog's value for
        ' AcceptNode to store.
        PAR_Old = CType(CloneObj(PAR), TypePAR)

        PAR.TabTag = txtPictName.Text
        PAR.TabIdx = 0
        Dim PS_F As New frmPict
        Dim TabRes As DialogResult = PS_F.ShowDialog()

        If (TabRes <> DialogResult.OK) Then
            PAR = CType(CloneObj(PAR_Old), TypePAR)
        Else
            If PAR.TabTag Like "<*>" Then
                txtPictName.Text = ""
                PAR.TabIdx = 0
            Else
                txtPictName.Text = PAR.TabTag
            End If
            PAR.TabTag = txtPictName.Text

        End If

    End Sub

    Sub DescribeColumns_NStrm()

        grdNStrm.Columns(0).HeaderText = Msg(132, -1)
        grdNStrm.Columns(1).HeaderText = Msg(133, -1)
        grdNStrm.Columns(2).HeaderText = Msg(134, -1)
        grdNStrm.Columns(3).HeaderText = Msg(135, -1)
        grdNStrm.Columns(4).HeaderText = Msg(136, -1)

        ' All stream columns are read-only; values change only through the selection dialog in
        ' grdNStrm_CellClick.
        For j As Integer = 0 To grdNStrm.Columns.Count - 1
            grdNStrm.Columns(j).ToolTipText = Msg(1740, -1)
            grdNStrm.Columns(j).ReadOnly = True
        Next

        grdNStrm.Columns(0).ToolTipText =
        "Input/output streams"

        ' Column 0, the stream name, stays in view when the grid scrolls sideways.
        grdNStrm.Columns(0).Frozen = True

        grdNStrm.BackgroundColor = BackColor
        SetTooltipText(grdNStrm, Msg(25, -1), True)


    End Sub

    Sub DescribeColumns_NReac()

        grdNReac.Columns(0).HeaderText = Msg(105, -1)

        grdNReac.Columns(0).ToolTipText =
            "Node reactions"

        grdNReac.BackgroundColor = BackColor


    End Sub

    Sub FillNode_NStrm()

        Dim rw As Integer
        Dim i As Integer
        Dim BackColorCell As Color


        ' With no streams the grid is left untouched rather than cleared.
        If L_Strm2D(0, 0) = "" Then
            Exit Sub
        End If

        If grdNStrm.Rows.Count > 0 Then grdNStrm.Rows.Clear()

        BackColorCell = BackColor

        ' The grid's colour and enabled state follow the heat-node box.
        If chkHNode.CheckState = CheckState.Checked Then
            BackColorCell = txtPresName.BackColor
            grdNStrm.Enabled = True
        Else
            grdNStrm.Enabled = False
        End If

        For rw = 0 To L_Strm2D.GetUpperBound(0)
            i = grdNStrm.Rows.Add
            With grdNStrm.Rows(i)


                For j As Integer = 0 To 4
                    .Cells(j).Value = L_Strm2D(rw, j)

                    .Cells(j).ToolTipText = L_Strm2D(rw, j + 5)
                    .Cells(j).Style.Alignment =
                       DataGridViewContentAlignment.MiddleLeft

                    .Cells(j).Style.BackColor = BackColorCell

                    .Cells(j).ReadOnly = True
                Next

                ' When editable, the stream-name column is shaded grey because it cannot be
                ' chosen.
                If chkHNode.CheckState = CheckState.Checked Then
                    .Cells(0).Style.BackColor =
                        Color.LightGray
                End If

            End With

        Next

        ' Adding rows selects the first cell; clearing it shows no selection until the user
        ' clicks.
        grdNStrm.Rows(0).Cells(0).Selected = False

        ResizeGrid_NStrm()

    End Sub

    Sub FillNode_NReac()

        Dim rw As Integer
        Dim i As Integer
        Dim BackColorCell As Color

        If L_Reac2D(0, 0) = "" Then
            Exit Sub
        End If

        If grdNReac.Rows.Count > 0 Then grdNReac.Rows.Clear()

        BackColorCell = BackColor

        ' As for streams, the reaction-node box decides colour and enabled state.
        If chkRNode.CheckState = CheckState.Checked Then
            BackColorCell = txtPresName.BackColor
            grdNReac.Enabled = True
        Else
            grdNReac.Enabled = False
        End If

        For rw = 0 To L_Reac2D.GetUpperBound(0)
            i = grdNReac.Rows.Add
            With grdNReac.Rows(i)


                For j As Integer = 0 To 0
                    .Cells(j).Value = L_Reac2D(rw, j)

                    .Cells(j).ToolTipText = L_Reac2D(rw, j + 1)
                    .Cells(j).Style.Alignment =
                       DataGridViewContentAlignment.MiddleLeft

                    .Cells(j).Style.BackColor = BackColorCell

                    .Cells(j).ReadOnly = True
                Next


            End With

        Next

        ResizeGrid_NReac()

        ' The current cell's row is deselected so the refreshed grid shows no selection.
        If grdNReac.CurrentCell.RowIndex < 0 Then Exit Sub

        grdNReac.Rows(grdNReac.CurrentCell.RowIndex).Cells(0).Selected = False

    End Sub


    Sub ResizeGrid_NStrm()

        Dim GridWidth As Integer =
            grdNStrm.Width - 16
        grdNStrm.RowHeadersVisible = False
        MeasureGridColumns(grdNStrm, L_Strm2D)

        ' Visible rows are whatever fits above the form's bottom, capped at the array's row count;
        ' if 12 rows fit and the array has 4 (UBound 3), 4 are shown.
        Dim GridRows As Integer =
             GetGridRows(grdNStrm, Me.Height - grdNStrm.Top -
                         0.5 * cmdExcelS.Height)
        If GridRows > UBound(L_Strm2D) + 1 Then
            GridRows = UBound(L_Strm2D) + 1
        End If
        grdNStrm.Height = GetGridHeight(grdNStrm, GridRows)

        ' A zero height is raised to the header height so the headers stay visible.
        If grdNStrm.Height = 0 Then
            grdNStrm.Height = grdNStrm.ColumnHeadersHeight
        End If

    End Sub

    Sub ResizeGrid_NReac()

        If Not IsArrayOK(L_Reac2D) Then Exit Sub

        If (L_Reac2D(0, 0) & "").Trim() = "" Then Exit Sub

        Dim GridWidth As Integer =
            grdNReac.Width - 16

        grdNReac.RowHeadersVisible = False

        grdNReac.Columns(0).Width = GridWidth

        Dim GridRows As Integer = 0

        ' Rows are shown only for a reaction node, and IsReacNode may set L_RNodePos here;
        ' otherwise GridRows stays 0.
        If (L_RNodePos > 0) OrElse
           (IsReacNode(PAR.VarIdx, L_RNodePos)) Then

            GridRows =
                 GetGridRows(grdNReac, Me.Height - grdNStrm.Top -
                             0.5 * cmdExcelR.Height)
            If GridRows > UBound(L_Reac2D) + 1 Then
                GridRows = UBound(L_Reac2D) + 1
            End If
        End If


        grdNReac.Height = GetGridHeight(grdNReac, GridRows)

    End Sub

    Public Function IsHNodePropModelOK(HNodePos As Integer, ByRef Mess As String) As Boolean

        Dim HNodIdx As Integer
        Dim ErrMess As String = ""
        Dim BDT_Old As TypeBDT = Nothing
        Dim SLV_Old As TypeSLV = Nothing


        ' BDT and SLV are cloned because the unit conversion below changes both; every exit path
        ' passes L_Exit, which restores them.
        BDT_Old = CType(CloneObj(BDT), TypeBDT)
        SLV_Old = CType(CloneObj(SLV), TypeSLV)


        IsHNodePropModelOK = True
        Mess = ""
        On Error GoTo L_Exit

        BasicUnitFactors(BDT.U.Flow, BDT.U.Conc, BDT.U.Temp, BDT.U.Pres,
                           BDT.U.Wetn, BDT.U.Heat, BDT.U.Leng, BDT.U.Dens,
                           BDT.U.Visc, BDT.U.Volu, BDT.U.Spen)

        SLV.BilSlo = 0
        ' BilSlo is 1 only when there is more than one component.
        If BDT.C.n > 1 Then SLV.BilSlo = 1

        If UnitsBDT(True, True) Then
            If PrepareOutV() Then

                HNodIdx = BDT.HNode.Node(HNodePos)

                If IsHNodeModelAvailable(HNodePos, "", ErrMess, "") = False Then
                    Mess = Msg(50) + " " + BDT.Node.ID(HNodIdx) + ": " + ErrMess
                    IsHNodePropModelOK = False
                End If
            End If
        End If

L_Exit:

        BDT = CType(CloneObj(BDT_Old), TypeBDT)

        SLV = CType(CloneObj(SLV_Old), TypeSLV)

        ' An error jumps to L_Exit with Err set, so the function returns False after restoring.
        If Err.Number <> 0 Then
            IsHNodePropModelOK = False
        End If

    End Function

    Sub RNodeSettings()

        ' All three reaction boxes start disabled and stay so unless the mode is 2, there is more
        ' than one component and BalBas is not 2.
        chkRNode.Enabled = False
        chkElements.Enabled = False
        chkRHeat.Enabled = False

        If PAR.wMode <> 2 Then Exit Sub
        If BDT.C.n = 1 Then Exit Sub
        If BDT.BalBas = 2 Then Exit Sub

        Dim ElemsOK As Boolean = L_Elems
        Dim RHeatsOK As Boolean

        ' Reaction heat is offered only when reactions or elements exist.
        If BDT.Reac.n > 0 Or ElemsOK Then
            RHeatsOK = L_RHeats
        End If

        Dim OK As Boolean = L_Strm2D(0, 0) <> ""
        If chkRNode.CheckState = CheckState.Unchecked Then
            chkRNode.Enabled = ((BDT.Reac.n > 0) Or ElemsOK)

        Else

            chkElements.Enabled = ElemsOK
            chkRHeat.Enabled = RHeatsOK AndAlso
                                (chkHNode.CheckState = CheckState.Checked)
            chkRNode.Enabled = True

            ' Even when checked, the reaction-node and elements boxes are locked once IsRNodeFree
            ' reports the node is not free.
            If IsReacNode(PAR.VarIdx, 0) Then
                If Not IsRNodeFree(PAR.VarIdx, False) Then
                    chkRNode.Enabled = False
                    chkElements.Enabled = False
                End If
            End If

        End If

    End Sub

    Sub MeasureGrid(ByRef Grd As DataGridView, ByRef Array2D(,) As String, ByRef MaxLen() As Integer)

        Dim N As Integer
        Dim c As Integer
        Dim rw As Integer

        ' Each column's width is the widest of its header and its cell texts, using
        ' lblMeasure.Width after each text is assigned; only the first N + 1 array columns are
        ' measured, so tooltip columns are ignored.
        N = Grd.Columns.Count - 1
        ReDim MaxLen(N)

        With Grd
            For c = 0 To N
                lblMeasure.Text = .Columns(c).HeaderText
                MaxLen(c) = lblMeasure.Width
            Next
        End With

        If Not IsArrayOK(Array2D) Then Exit Sub

        Dim Rws As Integer = UBound(Array2D)

        For c = 0 To N
            For rw = 0 To Rws
                lblMeasure.Text = Array2D(rw, c)
                If MaxLen(c) < lblMeasure.Width Then
                    MaxLen(c) = lblMeasure.Width
                End If
            Next

        Next

    End Sub

    Public Sub MeasureGridColumns(Grd As DataGridView, Arr2D(,) As String)

        Dim MaxLen() As Integer
        ReDim MaxLen(-1)

        ' Measured widths are first set as they are, then scaled to fill Grd.Width less 16; MaxLen
        ' 60, 40, 50, 30, 20 sum to 200, so a GridWidth of 400 gives 120, 80, 100, 60 and 40.
        MeasureGrid(Grd, Arr2D, MaxLen)

        With Grd
            .Columns(0).Width = MaxLen(0)
            .Columns(1).Width = MaxLen(1)
            .Columns(2).Width = MaxLen(2)
            .Columns(3).Width = MaxLen(3)
            .Columns(4).Width = MaxLen(4)
        End With

        Dim GridWidth As Integer
        GridWidth = Grd.Width - 16

        Dim SumWidth As Integer
        SumWidth = GetVectSum(0, MaxLen, 0)
        With Grd
            Dim c As Integer
            For c = 0 To Grd.Columns.Count - 1
                .Columns(c).Width = MaxLen(c) / SumWidth * GridWidth
            Next

        End With

    End Sub

    Protected Overrides Function ProcessDialogKey(keyData As System.Windows.Forms.Keys) As Boolean
        ' Escape and F1 run Cancel and Help; the key still goes on to the base class.
        If keyData = System.Windows.Forms.Keys.Escape Then
            cmdCancel.PerformClick()
        ElseIf keyData = System.Windows.Forms.Keys.F1 Then
            cmdHelp.PerformClick()
        End If

        Return MyBase.ProcessDialogKey(keyData)
    End Function

End Class
End Namespace
