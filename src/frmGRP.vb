' Builds groups of plant quantities (stream rates, T, P, X, EPS, V, reaction nodes, HTC, Q,
' imbalances, QMIN) and edits them in the shared BDT.Group data. Load snapshots BDT and creates
' one tab per quantity kind that has data. Selecting a tab runs FillGrid, which sets PAR.VarTP
' from the tab name and fills grdImp from Rate2D; for S, RE and IMB it also fills grdImpC from the
' sub-list Conc2D. Grid clicks store positions in L_RatePos and L_ConcPos, which the Add buttons
' pass to AddGroupMember, while cboGroup and lstGM mirror the groups and their members. The shared
' IgnoreClick flag mutes selection handlers during programmatic changes, and FormClosing rolls BDT
' back to the snapshot unless the dialog ends with OK.
Namespace Torlafen.Net
Public Class frmGrp

    ''' <summary>
    ''' Sub-list for the item selected in the upper grid (components for S, reactions for RE,
    ''' imbalance entries for IMB). Column 0 holds the key that grdImpC_CellContentClick turns into
    ''' L_ConcPos.
    ''' </summary>
    Dim Conc2D(,) As String
    ''' <summary>
    ''' Rows shown in grdImp for the current tab. Column 0 of each row is the identifier that
    ''' GetVarPos turns into a position in the matching BDT list.
    ''' </summary>
    Dim Rate2D(,) As String
    ''' <summary>
    ''' Snapshot of BDT taken on load. FormClosing restores it unless the dialog ends with OK.
    ''' </summary>
    Dim BDT_Old As TypeBDT = Nothing
    ''' <summary>
    ''' L_RatePos is the selected upper-grid item's position; RE and IMB look it up as a node ("N").
    ''' L_RatePos_Old lets grdImp_CellClick reload the sub-list only when a different item is
    ''' picked. L_ConcPos is the position within the sub-list, and L_ConcUsed says whether the
    ''' current tab uses the lower grid.
    ''' </summary>
    Dim L_RatePos As Integer, L_RatePos_Old As Integer, L_ConcPos As Integer, L_ConcUsed As Boolean
    ''' <summary>
    ''' Current row and column of each grid. They are passed to Grid_RowIsSet, and the row indexes
    ''' are then used to read Rate2D and Conc2D, so every grid handler depends on that call first.
    ''' </summary>
    Dim L_RowIdx As Integer, L_ColIdx As Integer
    Dim L_RowIdxC As Integer, L_ColIdxC As Integer
    ''' <summary>
    ''' Set False at the start of Load and True only after the whole load sequence has run.
    ''' </summary>
    Dim L_Activated As Boolean


    ''' <summary>
    ''' Sets up the tabs, the first tab selection, the group list and the starting positions.
    ''' Ordering matters: the tabs must exist before DescForm numbers them, and the grids must be
    ''' filled before Rate2D is read.
    ''' </summary>
    Private Sub frmGrp_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Any runtime error jumps to L22. The normal path also falls through to that label, where
        ' Err.Number is 0, so only a failed load cancels the dialog.
        On Error GoTo L22

        CursorWait2Current()

        Font = GetFontObj(Font, CFG.Charset, CFG.FName, 0)
        L_Activated = False

        ' The snapshot is taken before any group editing can happen. FormClosing compares BDT
        ' against it and copies it back.
        BDT_Old = CloneObj(BDT)

        Dim IdxTab As Integer
        ' The loop counts down so that RemoveAt does not shift pages still waiting to be removed.
        ' It stops at 1, which keeps page 0 so it can be renamed below.
        For IdxTab = tabImp.TabCount - 1 To 1 Step -1
            tabImp.TabPages.RemoveAt(IdxTab)
        Next IdxTab

        Dim Any As String = GetAnyForExport()
        tabImp.TabPages(0).Name = Any
        tabImp.TabPages(0).Text = Any

        ' One-cell list whose first entry starts empty. RNodes_CurrArray is called only when both
        ' reaction nodes and reactions exist, and the RE tab is added only if the first entry is
        ' no longer empty afterward.
        Dim RNodeList(0, 0) As String
        RNodeList(0, 0) = ""
        If BDT.RNode.n > 0 And BDT.Reac.n > 0 Then RNodes_CurrArray(RNodeList, 1)

        With tabImp.TabPages
            ' A kind gets a tab only when its BDT list is non-empty and it is not already page 0,
            ' so no tab name repeats. The page Name is the key that FillGrid copies into
            ' PAR.VarTP. HTC and Q both depend on Exch.
            If (BDT.T.n > 0) And (Any <> "T") Then .Add("T", "T")
            If (BDT.P.n > 0) And (Any <> "P") Then .Add("P", "P")
            If (BDT.X.n > 0) And (Any <> "X") Then .Add("X", "X")
            If (BDT.Eps.n > 0) And (Any <> "EPS") Then .Add("EPS", "EPS")
            If (BDT.A.n > 0) And (Any <> "V") Then .Add("V", "V")
            If (RNodeList(0, 0) <> "") And (Any <> "RE") Then .Add("RE", "RE")
            If (BDT.Exch.n > 0) And (Any <> "HTC") Then .Add("HTC", "HTC")
            If (BDT.Exch.n > 0) And (Any <> "Q") Then .Add("Q", "Q")
            If (BDT.Node.n > 0) And (Any <> "IMB") Then .Add("IMB", "IMB")

            ' QMIN is added with no data check, so it is the fallback selection in the loop below.
            .Add("QMIN", "QMIN")
        End With

        With tabImp
            ' Starting from -1, the loop picks the first page whose kind has data and exits as
            ' soon as one is chosen. Example: if page 0 is "S" with Strm.n = 0 and the next page
            ' is "T", then T is selected. "S" can match only as page 0, since it is never added.
            .SelectedIndex = -1
            For IdxTab = 0 To .TabPages.Count - 1
                Select Case .TabPages(IdxTab).Name
                    Case "S" : If BDT.Strm.n > 0 Then .SelectedIndex = IdxTab
                    Case "T" : If BDT.T.n > 0 Then .SelectedIndex = IdxTab
                    Case "P" : If BDT.P.n > 0 Then .SelectedIndex = IdxTab
                    Case "X" : If BDT.X.n > 0 Then .SelectedIndex = IdxTab
                    Case "EPS" : If BDT.Eps.n > 0 Then .SelectedIndex = IdxTab
                    Case "V" : If BDT.A.n > 0 Then .SelectedIndex = IdxTab
                    Case "RE" : If BDT.RNode.n > 0 Then .SelectedIndex = IdxTab
                    Case "Q" : If BDT.Exch.n > 0 Then .SelectedIndex = IdxTab
                    Case "HTC" : If BDT.Exch.n > 0 Then .SelectedIndex = IdxTab
                    Case "IMB" : If BDT.Node.n > 0 Then .SelectedIndex = IdxTab
                    Case "QMIN" : .SelectedIndex = IdxTab
                End Select

                If .SelectedIndex >= 0 Then Exit For
            Next IdxTab
        End With

        cmdTrends.Visible = True

        ' Runs after the tab set is final, because the tab captions carry their index numbers.
        DescForm()

        If tabImp.TabPages.Count = 0 Then
            'No quantity to return!
            ShowError(Msg(595, -1), "")
            DialogResult = System.Windows.Forms.DialogResult.Cancel
            Exit Sub
        End If

        ' Throughout this form, combo index 0 is treated as the entry that is not a saved group.
        ' Save creates a group from it, Delete refuses it, and selecting it clears lstGM.
        FillGroup2(cboGroup)

        ' Cleared so that setting cboGroup.SelectedIndex below runs cboGroup_SelectedIndexChanged,
        ' which fills lstGM.
        IgnoreClick = False

        ' Index 0 is selected first. When saved groups exist, the first one is shown and its first
        ' member is selected.
        cboGroup.SelectedIndex = 0
        If cboGroup.Items.Count > 1 Then
            cboGroup.SelectedIndex = 1
            If lstGM.Items.Count > 0 Then lstGM.SelectedIndex = 0
        End If

        L_RatePos = 0
        L_ConcPos = 0

        ' Rate2D was filled by the tab selection above. An empty first cell means there are no
        ' rows, so the positions stay 0.
        If Rate2D(0, 0) <> "" Then
            ' For RE and IMB this value is replaced below by a node lookup ("N").
            If PAR.VarTP <> "RE" Then L_RatePos = GetVarPos(PAR.VarTP, Rate2D(0, 0), "")
            If PAR.VarTP = "S" Then
                L_ConcPos = GetVarPos("C", "", Conc2D(0, 0))

                lblQtyC.Text = GetConcLabelCaption(L_RatePos, False)
                lblQtyC.ForeColor = GetConcLabelColor(L_RatePos)

            ElseIf PAR.VarTP = "RE" Then
                L_RatePos = GetVarPos("N", Rate2D(0, 0), "")
                ' The reaction lookup needs the node's ID, taken from BDT.Node at the node
                ' position just found.
                L_ConcPos = GetVarPos("RE", BDT.Node.ID(L_RatePos), Conc2D(0, 0))

                lblQtyC.Text = GetReacCaption(L_RatePos)
            ElseIf PAR.VarTP = "IMB" Then
                L_RatePos = GetVarPos("N", Rate2D(0, 0), "")
                L_ConcPos = 1

                lblQtyC.Text = GetImbalCaption(L_RatePos)
            End If

            Me.Refresh()
        End If

        IgnoreClick = False
        L_Activated = True

        ' Called directly so the grid layout matches the kind of the selected tab, now that
        ' PAR.VarTP is set.
        frmGrp_Resize(Nothing, Nothing)

        ' Turning on owner drawing makes tabImp_DrawItem paint every tab from now on.
        tabImp.DrawMode = TabDrawMode.OwnerDrawFixed

        CenterToParent()

L22:
        CursorDefault2Current()

        If Err.Number <> 0 Then
            ErrBeep()
            DialogResult = System.Windows.Forms.DialogResult.Cancel
        End If

    End Sub

    ''' <summary>
    ''' Stacks the grids in the height of cboGroup plus lstGM. grdImpC takes a third of that height
    ''' and its bottom lines up with lstGM's bottom, lblQtyC sits just above it, and grdImp ends one
    ''' label height above the label. Example: with heights of 21 and 279, h2 = 300 and grdImpC is
    ''' 100 high.
    ''' </summary>
    Private Sub frmGrp_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        'layout positions
        Dim h2 As Integer

        h2 = cboGroup.Height + lstGM.Height
        grdImpC.Height = CInt(h2 / 3)
        grdImpC.Top = lstGM.Top + lstGM.Height - grdImpC.Height
        lblQtyC.Top = grdImpC.Top - lblQtyC.Height
        grdImp.Height = lblQtyC.Top - grdImp.Top - lblQtyC.Height
        cmdAddC.Top = grdImpC.Top + cmdAddC.Height

        Select Case UCase(PAR.VarTP)
            Case "S"
                ' With a single component there is no sub-list, so the upper grid takes the full
                ' height.
                If BDT.C.n = 1 Then grdImp.Height = h2

            Case "RE"

            ' IMB sizes the lower grid with GetGridHeight instead of using a third, then repeats
            ' the same stacking from the new height.
            Case "IMB"
                If grdImpC.Rows.Count > 0 Then
                    grdImpC.Height = GetGridHeight(grdImpC, 2)
                    grdImpC.Top = lstGM.Top + lstGM.Height - grdImpC.Height
                    lblQtyC.Top = grdImpC.Top - lblQtyC.Height
                    grdImp.Height = lblQtyC.Top - grdImp.Top - lblQtyC.Height
                    cmdAddC.Top = grdImpC.Top + cmdAddC.Height
                End If

            Case Else
                ' Kinds without a sub-list give the upper grid the full height; only its Height
                ' changes, not its Top.
                grdImp.Height = h2
        End Select

        DBGrid_Resize()

    End Sub

    ''' <summary>
    ''' OK keeps every edit. Any other close compares BDT with the snapshot, asks before discarding
    ''' when they differ, then restores BDT and TSK.TaskChanged.
    ''' </summary>
    Private Sub frmGrp_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If DialogResult = System.Windows.Forms.DialogResult.OK Then Exit Sub

        TSK.TaskChanged = IsBDTChanged(BDT_Old, "", Nothing)

        If TSK.TaskChanged Then
            If MsgBox(Msg(894, -1) & vbCrLf & Msg(938, -1), vbQuestion + vbYesNo, Me.Text) <> MsgBoxResult.Yes Then
                ' Clearing the pending result together with e.Cancel keeps the dialog open when
                ' the user declines to discard.
                DialogResult = System.Windows.Forms.DialogResult.None
                e.Cancel = True
                Exit Sub
            End If
        End If

        ' A fresh clone is assigned, so the stored snapshot is not shared with the live BDT.
        BDT = CloneObj(BDT_Old)
        TSK.TaskChanged = TaskChangedOld

    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' Cleared before OK so FormClosing does not ask about or roll back the changes.
        TSK.TaskChanged = False
        DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' With a saved group selected, this renames it to CRTF.NameZ if RenameOK accepts. With index 0
    ''' selected, it creates a group at CRTF.VarIdx, named CRTF.NameZ, after IsNameOK accepts. The
    ''' new group copies the members of the group whose index is in lstGM.Tag.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        Dim Gidx As Integer = cboGroup.SelectedIndex
        Dim Gname As String

        If Gidx > 0 Then
            Gname = cboGroup.Text
            ' Combo indexes do not match BDT indexes, so the group is found in BDT.Group.ID by its
            ' name.
            Gidx = GetVectorIdx(1, Gname, BDT.Group.ID)
            If Not RenameOK("G", Gidx) Then Exit Sub

            BDT.Group.ID(Gidx) = CRTF.NameZ

            FillGroup2(cboGroup)
        Else
            If Not IsNameOK("G", -1, "") Then Exit Sub
            Gidx = CRTF.VarIdx
            AddGroup(Gidx)
            BDT.Group.ID(Gidx) = CRTF.NameZ

            FillGroup2(cboGroup)

            ' lstGM.Tag holds the BDT index of the group last loaded into the list as text; Val of
            ' empty text gives 0. The Tag is then pointed at the new group so later edits go to
            ' it.
            Dim GidxOld As Integer = CInt(Val(lstGM.Tag.ToString))
            CopyGroup(GidxOld, Gidx)

            lstGM.Tag = Trim(Str(Gidx))
        End If

        ' The earlier value is restored rather than set to False, so when cmdAdd, cmdRemove or
        ' cmdUp/Down call this, their own IgnoreClick state survives. The flag stops the
        ' re-selection from refilling lstGM.
        Dim HoldIgnoreClick As Boolean = IgnoreClick
        IgnoreClick = True

        cboGroup.SelectedIndex = GetObjectIdx(BDT.Group.ID(Gidx), cboGroup)

        IgnoreClick = HoldIgnoreClick
        SetButtons()

    End Sub

    ''' <summary>
    ''' Deletes the selected saved group after an OK/Cancel confirmation. The combo entry is
    ''' removed, and the same index is selected again, clamped to the last item.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        Dim MsgTxt As String, GrpIdx As Integer

        If cboGroup.Items.Count <= 1 Then
            ErrBeep()
            Exit Sub
        End If

        Dim SelIdx As Integer = cboGroup.SelectedIndex
        ' Index 0 is not a saved group, so there is nothing to delete.
        If SelIdx = 0 Then ErrBeep() : Exit Sub

        Dim Gname As String = cboGroup.Text

        MsgTxt = Msg(641, -1) & " '" & Gname & "'" & vbCrLf
        MsgTxt = MsgTxt & Msg(640, -1)

        Dim Capt As String = GetTaskCapt(False, True)
        If MsgBox(MsgTxt, MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, Capt) <> MsgBoxResult.Ok Then
            Exit Sub
        End If

        GrpIdx = GetVectorIdx(1, Gname, BDT.Group.ID)
        DelGroup(GrpIdx)
        cboGroup.Items.RemoveAt(SelIdx)

        lstGM.Items.Clear()
        lstGM.Tag = ""

        ' Example: with 3 items, deleting index 2 leaves 2 items, so the index is clamped to 1.
        ' Setting it runs cboGroup_SelectedIndexChanged unless IgnoreClick is set.
        If SelIdx > cboGroup.Items.Count - 1 Then SelIdx = cboGroup.Items.Count - 1

        cboGroup.SelectedIndex = SelIdx

    End Sub

    ''' <summary>
    ''' Only a saved group (index 1 or more) can be charted. The HST fields are set before
    ''' Trend_StartG runs.
    ''' </summary>
    Private Sub cmdTrends_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdTrends.Click
        If cboGroup.SelectedIndex < 1 Then Exit Sub
        Dim Gname As String = cboGroup.Text
        Dim Gidx As Integer = GetVectorIdx(1, Gname, BDT.Group.ID)

        HST.GrpIdx = Gidx
        HST.TpIdx = 12
        HST.ExpIdx = 2

        Trend_StartG(Gidx)

    End Sub

    Private Sub cmdHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        ShowHelpByID(Me, Me.Tag.ToString)
    End Sub

    ''' <summary>
    ''' Records the chosen upper-grid item in L_RatePos and updates the lower-grid caption and the
    ''' Add buttons. GridTP marks the upper grid as the active one.
    ''' </summary>
    Private Sub grdImp_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdImp.CellClick
        If Not Grid_RowIsSet(grdImp, L_RowIdx, L_ColIdx) Then Exit Sub

        GridTP = "IMP"

        ' RE is skipped here because its rows are node IDs. It is looked up as a node ("N"), but
        ' only inside the L_ConcUsed branch below.
        If PAR.VarTP <> "RE" Then L_RatePos = GetVarPos(PAR.VarTP, Rate2D(L_RowIdx, 0), "")

        cmdAdd.Visible = True
        ' For RE and IMB, cmdAdd is hidden, so members of those kinds come only from the lower
        ' grid.
        If L_ConcUsed Then
            If PAR.VarTP = "S" Then
                lblQtyC.Text = GetConcLabelCaption(L_RatePos, False)
                lblQtyC.ForeColor = GetConcLabelColor(L_RatePos)
            ElseIf PAR.VarTP = "RE" Then
                L_RatePos = GetVarPos("N", Rate2D(L_RowIdx, 0), "")
                lblQtyC.Text = GetReacCaption(L_RatePos)
                cmdAdd.Visible = False
            ElseIf PAR.VarTP = "IMB" Then
                lblQtyC.Text = GetImbalCaption(L_RatePos)
                cmdAdd.Visible = False
            End If
        End If

        ' Reloading only when the item changes stops repeated clicks on the same row from
        ' resetting L_ConcPos. L_RatePos_Old is updated first so the next click compares against
        ' this item.
        If L_RatePos <> L_RatePos_Old Then
            L_RatePos_Old = L_RatePos

            If PAR.VarTP = "S" Then
                ' A stream's components are loaded only when BDT.EnS is 0 for it, and the lower
                ' grid is shown on the same condition.
                If BDT.EnS(L_RatePos) = 0 Then
                    Load_Concs(L_RatePos, Conc2D)
                    L_ConcPos = GetVarPos("C", "", Conc2D(0, 0))

                    DBGrid_Resize()
                    DBGrid_Desc()

                End If

                grdImpC.Visible = L_ConcUsed And BDT.EnS(L_RatePos) = 0
                ' The component Add button also needs BDT.MS of the stream to equal the stream's
                ' own position.
                cmdAddC.Visible = L_ConcUsed And BDT.EnS(L_RatePos) = 0 And BDT.MS(L_RatePos) = L_RatePos
            ElseIf PAR.VarTP = "RE" Then
                Load_Reacs(L_RatePos, Conc2D)
                L_ConcPos = GetVarPos("RE", BDT.Node.ID(L_RatePos), Conc2D(0, 0))

                DBGrid_Resize()
                DBGrid_Desc()

                grdImpC.Visible = L_ConcUsed
                cmdAddC.Visible = L_ConcUsed

            ElseIf PAR.VarTP = "IMB" Then
                Load_Imbals(L_RatePos, Conc2D)
                L_ConcPos = 1

                DBGrid_Resize()
                DBGrid_Desc()

                grdImpC.Visible = L_ConcUsed
                cmdAddC.Visible = L_ConcUsed
            End If
        End If

        SetButtons()

    End Sub

    Private Sub grdImp_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdImp.CellDoubleClick
        ' Imbalance and reaction node rows are added only from the lower grid.
        If PAR.VarTP = "IMB" Or PAR.VarTP = "RE" Then ErrBeep() : Exit Sub
        cmdAdd_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Sets L_ConcPos from the clicked lower-grid row. The lookup depends on the kind: components
    ''' by key, reactions within the current node, and imbalances by the numeric text in column 0.
    ''' </summary>
    Private Sub grdImpC_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdImpC.CellClick
        If Not Grid_RowIsSet(grdImpC, L_RowIdxC, L_ColIdxC) Then Exit Sub

        GridTP = "IMPC"

        If PAR.VarTP = "S" Then
            L_ConcPos = GetVarPos("C", "", Conc2D(L_RowIdxC, 0))
        ElseIf PAR.VarTP = "RE" Then
            L_ConcPos = GetVarPos("RE", BDT.Node.ID(L_RatePos), Conc2D(L_RowIdxC, 0))
        ElseIf PAR.VarTP = "IMB" Then
            ' Val reads the leading number, so "3" gives 3 and non-numeric text gives 0.
            L_ConcPos = CInt(Val(Conc2D(L_RowIdxC, 0)))
        End If

        SetButtons()
    End Sub

    Private Sub grdImpC_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdImpC.CellDoubleClick
        cmdAddC_Click(Nothing, Nothing)
    End Sub

#Region "Grp Commands"

    ''' <summary>
    ''' Adds the selected upper-grid item as a member of the current group, with an empty CID. If
    ''' index 0 is selected, the group is saved first.
    ''' </summary>
    Private Sub cmdAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        If Not Grid_RowIsSet(grdImp, L_RowIdx, L_ColIdx) Then Exit Sub

        Dim Gname As String = cboGroup.Text
        Dim Gidx As Integer = GetVectorIdx(1, Gname, BDT.Group.ID)

        ' After cmdSave_Click, the combo shows the saved group. If the lookup still gives 0, the
        ' name was not accepted and nothing is added.
        If Gidx = 0 Then 'save the group first if needed
            cmdSave_Click(Nothing, Nothing)
            Gname = cboGroup.Text
            Gidx = GetVectorIdx(1, Gname, BDT.Group.ID)
            If Gidx = 0 Then Exit Sub
        End If

        Dim VarTP As String = PAR.VarTP
        Dim VarIdx As String = Trim(Str(L_RatePos))
        Dim CID As String = ""
        Dim GMidx As Integer
        ' AddGroupMember returns GMidx, a 1-based member index, so list index GMidx - 1 selects
        ' it. Example: GMidx 3 selects row 2.
        AddGroupMember(Gidx, VarTP, VarIdx, CID, GMidx)

        FillGroupMembers(lstGM, Gidx)

        Dim HoldIgnoreClick As Boolean = IgnoreClick
        IgnoreClick = True

        lstGM.SelectedIndex = GMidx - 1

        IgnoreClick = HoldIgnoreClick

        SetButtons()

    End Sub

    ''' <summary>
    ''' Adds the selected lower-grid entry. The member's type, index and CID depend on the tab: S
    ''' stores "C" with the stream and component positions, RE stores the node and a reaction entry,
    ''' and IMB stores the node and the imbalance number.
    ''' </summary>
    Private Sub cmdAddC_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAddC.Click
        If Not Grid_RowIsSet(grdImpC, L_RowIdxC, L_ColIdxC) Then Exit Sub

        Dim Gname As String = cboGroup.Text
        Dim Gidx As Integer = GetVectorIdx(1, Gname, BDT.Group.ID)

        If Gidx = 0 Then
            cmdSave_Click(Nothing, Nothing)
            Gname = cboGroup.Text
            Gidx = GetVectorIdx(1, Gname, BDT.Group.ID)
            If Gidx = 0 Then Exit Sub
        End If

        Dim VarTP As String, VarIdx As String, CID As String

        If PAR.VarTP = "S" Then
            VarTP = "C"
            VarIdx = Trim(L_RatePos.ToString)
            CID = Trim(L_ConcPos.ToString)
        ElseIf PAR.VarTP = "RE" Then
            VarTP = "RE"
            VarIdx = Trim(L_RatePos.ToString)
            ' The CID is read from BDT.RNode.Reac. Its row is the node's position among the
            ' reaction nodes, and its column is L_ConcPos.
            CID = Trim(BDT.RNode.Reac(GetRNodePos(BDT.Node.ID(L_RatePos)), L_ConcPos).ToString)
        ElseIf PAR.VarTP = "IMB" Then
            VarTP = "IMB"
            VarIdx = Trim(L_RatePos.ToString)
            CID = Trim(L_ConcPos.ToString)
        End If

        Dim GMidx As Integer
        AddGroupMember(Gidx, VarTP, VarIdx, CID, GMidx)

        FillGroupMembers(lstGM, Gidx)

        Dim HoldIgnoreClick As Boolean = IgnoreClick
        IgnoreClick = True

        lstGM.SelectedIndex = GMidx - 1

        IgnoreClick = HoldIgnoreClick
        SetButtons()

    End Sub

    ''' <summary>
    ''' Loads the members of the chosen group into lstGM and selects the first one. Index 0 clears
    ''' the list and its Tag instead.
    ''' </summary>
    Private Sub cboGroup_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboGroup.SelectedIndexChanged
        If IgnoreClick Then Exit Sub

        If cboGroup.SelectedIndex = 0 Then
            lstGM.Items.Clear()
            lstGM.Tag = ""
            Exit Sub
        End If

        Dim Gname As String = cboGroup.Text
        Dim Gidx As Integer = GetVectorIdx(1, Gname, BDT.Group.ID)

        FillGroupMembers(lstGM, Gidx)
        If lstGM.Items.Count = 0 Then Exit Sub

        ' The flag suppresses lstGM_SelectedIndexChanged, so SetButtons runs once, after the
        ' selection is made.
        Dim HoldIgnoreClick As Boolean = IgnoreClick
        IgnoreClick = True

        lstGM.SelectedIndex = 0

        IgnoreClick = HoldIgnoreClick
        SetButtons()

    End Sub

    Private Sub lstGM_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstGM.DoubleClick
        cmdRemove_Click(Nothing, Nothing)
    End Sub

    Private Sub lstGM_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstGM.SelectedIndexChanged
        If IgnoreClick Then Exit Sub
        SetButtons()
    End Sub

    ''' <summary>
    ''' GMidx is 1-based, so 0 means nothing is selected. The member is deleted from BDT first, then
    ''' from the list, and the same position is selected again, clamped to the last item.
    ''' </summary>
    Private Sub cmdRemove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdRemove.Click
        Dim GMidx As Integer = lstGM.SelectedIndex + 1
        If GMidx = 0 Then Exit Sub

        Dim Gname As String = cboGroup.Text
        Dim Gidx As Integer = GetVectorIdx(1, Gname, BDT.Group.ID)

        If Gidx = 0 Then 'save the group first if needed
            cmdSave_Click(Nothing, Nothing)
            Gname = cboGroup.Text
            Gidx = GetVectorIdx(1, Gname, BDT.Group.ID)
            If Gidx = 0 Then Exit Sub
        End If

        Call DelGroupMember(Gidx, GMidx, True)
        lstGM.Items.RemoveAt(GMidx - 1)

        ' Example: removing the only member gives Count 0, so GMidx becomes 0 and SelectedIndex
        ' becomes -1.
        If GMidx > lstGM.Items.Count Then GMidx = lstGM.Items.Count
        lstGM.SelectedIndex = GMidx - 1

        ' A group left without members also loses its combo entry, and the neighbouring group is
        ' selected.
        If lstGM.Items.Count = 0 Then
            Dim Gridx As Integer = cboGroup.SelectedIndex
            cboGroup.Items.RemoveAt(Gridx)

            lstGM.Items.Clear()
            lstGM.Tag = ""

            If Gridx > cboGroup.Items.Count - 1 Then Gridx = cboGroup.Items.Count - 1

            cboGroup.SelectedIndex = Gridx
        End If

        SetButtons()

    End Sub

    ''' <summary>
    ''' Moves the selected member up one place and wraps around. Example: with 4 members, moving
    ''' member 1 swaps it with member 4. BDT and the list are swapped the same way, so list
    ''' positions stay aligned with member indexes.
    ''' </summary>
    Private Sub cmdUp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdUp.Click
        If lstGM.Items.Count = 0 Then Exit Sub

        Dim GMidx As Integer = lstGM.SelectedIndex + 1 'index within the group
        If GMidx = 0 Then Exit Sub

        Dim GMidxP As Integer = GMidx - 1
        If GMidxP < 1 Then GMidxP = lstGM.Items.Count

        Dim Gname As String = cboGroup.Text
        Dim Gidx As Integer = GetVectorIdx(1, Gname, BDT.Group.ID)

        If Gidx = 0 Then 'save the group first if needed
            cmdSave_Click(Nothing, Nothing)
            Gname = cboGroup.Text
            Gidx = GetVectorIdx(1, Gname, BDT.Group.ID)
            If Gidx = 0 Then Exit Sub
        End If

        SwapGroupMembers(Gidx, GMidx, GMidxP)

        Dim Gm1 As String
        IgnoreClick = True

        Gm1 = lstGM.Items(GMidx - 1).ToString
        lstGM.Items(GMidx - 1) = lstGM.Items(GMidxP - 1)
        lstGM.Items(GMidxP - 1) = Gm1

        IgnoreClick = False

        ' The selection follows the moved item to its new position.
        lstGM.SelectedIndex = GMidxP - 1

    End Sub

    ''' <summary>
    ''' Moves the selected member down one place. The last member wraps to position 1 by swapping
    ''' with the first.
    ''' </summary>
    Private Sub cmdDown_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDown.Click
        If lstGM.Items.Count = 0 Then Exit Sub

        Dim GMidx As Integer = lstGM.SelectedIndex + 1 'index within the group
        If GMidx = 0 Then Exit Sub

        Dim GMidxS As Integer = GMidx + 1
        If GMidxS > lstGM.Items.Count Then GMidxS = 1

        Dim Gname As String = cboGroup.Text
        Dim Gidx As Integer = GetVectorIdx(1, Gname, BDT.Group.ID)

        If Gidx = 0 Then 'save the group first if needed
            cmdSave_Click(Nothing, Nothing)
            Gname = cboGroup.Text
            Gidx = GetVectorIdx(1, Gname, BDT.Group.ID)
            If Gidx = 0 Then Exit Sub
        End If

        SwapGroupMembers(Gidx, GMidx, GMidxS)

        Dim Gm1 As String

        IgnoreClick = True


        Gm1 = lstGM.Items(GMidx - 1).ToString
        lstGM.Items(GMidx - 1) = lstGM.Items(GMidxS - 1)
        lstGM.Items(GMidxS - 1) = Gm1

        IgnoreClick = False

        lstGM.SelectedIndex = GMidxS - 1

    End Sub

#End Region

    ''' <summary>
    ''' A negative index carries no page to load. The layout is recomputed after FillGrid because it
    ''' depends on PAR.VarTP.
    ''' </summary>
    Private Sub tabImp_Selected(ByVal sender As Object, ByVal e As System.Windows.Forms.TabControlEventArgs) Handles tabImp.Selected
        If e.TabPageIndex < 0 Then Exit Sub

        FillGrid()

        frmGrp_Resize(Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Paints each tab: the selected one in light blue with dark blue text, the others in the
    ''' system control colour. Each brush is disposed by its Using block.
    ''' </summary>
    Private Sub tabImp_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles tabImp.DrawItem
        Dim G As Graphics = e.Graphics
        Dim TP As TabPage = tabImp.TabPages(e.Index)
        Dim CR As Rectangle = tabImp.GetTabRect(e.Index)

        If e.Index = tabImp.SelectedIndex Then
            Using sb As New SolidBrush(Color.LightBlue)
                G.FillRectangle(sb, CR)
            End Using
            TextRenderer.DrawText(G, TP.Text, e.Font, CR, Color.DarkBlue, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
        Else
            Using sb As New SolidBrush(SystemColors.Control)
                G.FillRectangle(sb, CR)
            End Using
            TextRenderer.DrawText(G, TP.Text, e.Font, CR, Color.Black, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
        End If

    End Sub

    ''' <summary>
    ''' Sets every caption and tooltip. It runs after the tabs are built because each tab's text
    ''' includes its index.
    ''' </summary>
    Public Sub DescForm()

        Me.Text = GetTaskCapt(False, True)
        Me.Text &= " [" & Msg(535, -1) & "]" 'Definition of group of Rates

        Dim i As Integer

        For i = 0 To Me.tabImp.TabPages.Count - 1
            ' The leading "&" turns the index digit into a keyboard mnemonic. Example: page 2
            ' named "X" reads "&2: X". QMIN uses a message text with its own "&" removed, so it
            ' has only one mnemonic.
            tabImp.TabPages(i).Text = "&" & i.ToString.Trim & ": " & tabImp.TabPages(i).Name
            If tabImp.TabPages(i).Name = "QMIN" Then tabImp.TabPages(i).Text = "&" & i.ToString.Trim & ": " & Msg(1585, -1).Replace("&", "")
        Next i

        For i = 0 To Me.tabImp.TabPages.Count - 1
            Select Case tabImp.TabPages(i).Name
                Case "S" : Me.tabImp.TabPages(i).ToolTipText = Msg(260, -1)
                Case "T" : Me.tabImp.TabPages(i).ToolTipText = Msg(243, -1)
                Case "P" : Me.tabImp.TabPages(i).ToolTipText = Msg(870, -1)
                Case "X" : Me.tabImp.TabPages(i).ToolTipText = Msg(872, -1)
                Case "EPS" : Me.tabImp.TabPages(i).ToolTipText = Msg(868, -1)
                Case "V" : Me.tabImp.TabPages(i).ToolTipText = Msg(261, -1)
                Case "RE" : Me.tabImp.TabPages(i).ToolTipText = Msg(2019, -1)
                Case "HTC" : Me.tabImp.TabPages(i).ToolTipText = Msg(536, -1)
                Case "Q" : Me.tabImp.TabPages(i).ToolTipText = Msg(537, -1)
                Case "IMB" : Me.tabImp.TabPages(i).ToolTipText = Msg(2081, -1)
                Case "QMIN" : Me.tabImp.TabPages(i).ToolTipText = Msg(556, -1)
            End Select
        Next i

        SetTooltipText(cboGroup, Msg(553, -1), True)
        SetTooltipText(grdImp, Msg(539, -1), True)
        SetTooltipText(grdImpC, Msg(539, -1), True)
        SetTooltipText(lstGM, Msg(540, -1), True)

        lblQuantities.Text = Msg(548, -1)
        lblGroup.Text = Msg(545, -1)
        cmdOK.ToolTipText = Msg(22, -1)
        cmdCancel.ToolTipText = Msg(23, -1)
        cmdHelp.ToolTipText = Msg(1052, -1)

        SetTooltipText(cmdAdd, Msg(549, -1), True)
        SetTooltipText(cmdAddC, Msg(549, -1), True)
        SetTooltipText(cmdRemove, Msg(550, -1), True)

        cmdSave.ToolTipText = Msg(551, -1)
        cmdDelete.ToolTipText = Msg(552, -1)

        SetTooltipText(cmdUp, Msg(554, -1), True)
        SetTooltipText(cmdDown, Msg(554, -1), True)

        cmdTrends.ToolTipText = Msg(1014, -1)

        lblOK.Text = Msg(616, -1).Replace("&", "")
        lblCancel.Text = Msg(619, -1).Replace("&", "")
        lblHelp.Text = Msg(643, -1).Replace("&", "")

        lblSave.Text = Msg(528, -1).Replace("&", "")
        lblDelete.Text = Msg(621, -1).Replace("&", "")

        MessBar(Me, " ", 4)
        MessBar(Me, "", 2)
        MessBar(Me, " ", 3)

        SetHelpID(Me, 65)

    End Sub

    Sub DBGrid_Prop(ByVal Grd As DataGridView, ByVal Arr(,) As String)
    End Sub

    ''' <summary>
    ''' Columns 1 to 3 share the same headers on every tab; column 0 names the quantity kind. The
    ''' lower grid copies the upper headers for RE, for IMB, and for S when there is more than one
    ''' component.
    ''' </summary>
    Sub DBGrid_Desc()
        grdImp.Columns(1).HeaderText = Msg(124, -1)
        grdImp.Columns(2).HeaderText = Msg(121, -1)
        grdImp.Columns(3).HeaderText = Msg(721, -1)

        Select Case UCase(PAR.VarTP)
            Case "S" 'Data Stream
                grdImp.Columns(0).HeaderText = Msg(132, -1)
                If BDT.C.n > 1 Then
                    grdImpC.Columns(0).HeaderText = Msg(126, -1)
                    grdImpC.Columns(1).HeaderText = grdImp.Columns(1).HeaderText
                    grdImpC.Columns(2).HeaderText = grdImp.Columns(2).HeaderText
                    grdImpC.Columns(3).HeaderText = grdImp.Columns(3).HeaderText
                End If

            Case "T"
                grdImp.Columns(0).HeaderText = Msg(134, -1)

            Case "P"
                grdImp.Columns(0).HeaderText = Msg(135, -1)

            Case "X"
                grdImp.Columns(0).HeaderText = Msg(136, -1)

            Case "EPS"
                grdImp.Columns(0).HeaderText = Msg(191, -1)

            Case "V"
                grdImp.Columns(0).HeaderText = Msg(223, -1)

            Case "RE"
                grdImp.Columns(0).HeaderText = Msg(2022, -1)
                grdImpC.Columns(0).HeaderText = Msg(105, -1)
                grdImpC.Columns(1).HeaderText = grdImp.Columns(1).HeaderText
                grdImpC.Columns(2).HeaderText = grdImp.Columns(2).HeaderText
                grdImpC.Columns(3).HeaderText = grdImp.Columns(3).HeaderText

            Case "HTC"
                grdImp.Columns(0).HeaderText = Msg(542, -1)

            Case "Q"
                grdImp.Columns(0).HeaderText = Msg(542, -1)

            Case "IMB"
                grdImp.Columns(0).HeaderText = Msg(50, -1)
                grdImpC.Columns(0).HeaderText = Msg(2081, -1)
                grdImpC.Columns(1).HeaderText = grdImp.Columns(1).HeaderText
                grdImpC.Columns(2).HeaderText = grdImp.Columns(2).HeaderText
                grdImpC.Columns(3).HeaderText = grdImp.Columns(3).HeaderText

            Case "QMIN"
                grdImp.Columns(0).HeaderText = Msg(1585, -1).Replace("&", "")
        End Select

    End Sub

    ''' <summary>
    ''' Does nothing until the upper grid has a current row. Save and Trends need at least one
    ''' member in the list, and Delete needs at least one entry beyond index 0.
    ''' </summary>
    Sub SetButtons()
        If Not Grid_RowIsSet(grdImp, L_RowIdx, L_ColIdx) Then Exit Sub
        cmdSave.Enabled = lstGM.Items.Count > 0
        cmdDelete.Enabled = cboGroup.Items.Count > 1
        cmdTrends.Enabled = cmdSave.Enabled
    End Sub

    ''' <summary>
    ''' Splits the upper grid's width minus 16 pixels as 20/50/10/20 percent. Example: width 416
    ''' gives W 400 and columns of 80, 200, 40 and 80. The lower grid copies these widths only when
    ''' it is in use, and all columns are read-only.
    ''' </summary>
    Sub DBGrid_Resize()
        Dim W As Integer = grdImp.Width - 16

        grdImp.Columns(0).Width = CInt(0.2 * W)
        grdImp.Columns(1).Width = CInt(0.5 * W)
        grdImp.Columns(2).Width = CInt(0.1 * W)
        grdImp.Columns(3).Width = CInt(0.2 * W)

        Dim c As Integer
        For c = 0 To grdImp.ColumnCount - 1
            grdImp.Columns(c).ReadOnly = True
        Next

        If L_ConcUsed Then
            grdImpC.Columns(0).Width = grdImp.Columns(0).Width
            grdImpC.Columns(1).Width = grdImp.Columns(1).Width
            grdImpC.Columns(2).Width = grdImp.Columns(2).Width
            grdImpC.Columns(3).Width = grdImp.Columns(3).Width
        End If

        For c = 0 To grdImpC.ColumnCount - 1
            grdImpC.Columns(c).ReadOnly = True
        Next

    End Sub

    ''' <summary>
    ''' PAR.VarTP takes the selected tab's Name here, and every other handler branches on it. The
    ''' upper-grid rows come from the BDT list matching that kind.
    ''' </summary>
    Sub FillGrid()
        PAR.VarTP = tabImp.TabPages(tabImp.SelectedIndex).Name

        L_ConcUsed = False
        Select Case PAR.VarTP
            Case "S"
                ' S uses the lower grid only when there is more than one component and Strm.n
                ' exceeds nEnS.
                L_ConcUsed = (BDT.C.n > 1) And (BDT.Strm.n - BDT.nEnS > 0)
                Read_Rates(PAR.VarTP, PAR.VarIdx, BDT.Strm.ID, Rate2D)
            Case "T" : Read_Rates(PAR.VarTP, PAR.VarIdx, BDT.T.ID, Rate2D)
            Case "P" : Read_Rates(PAR.VarTP, PAR.VarIdx, BDT.P.ID, Rate2D)
            Case "X" : Read_Rates(PAR.VarTP, PAR.VarIdx, BDT.X.ID, Rate2D)
            Case "EPS" : Read_Rates(PAR.VarTP, PAR.VarIdx, BDT.Eps.ID, Rate2D)
            Case "V" : Read_Rates(PAR.VarTP, PAR.VarIdx, BDT.A.ID, Rate2D)
            Case "RE"
                L_ConcUsed = (BDT.Reac.n > 0) And (BDT.RNode.n > 0)
                Read_Rates(PAR.VarTP, PAR.VarIdx, BDT.Node.ID, Rate2D)
            Case "HTC" : Read_Rates(PAR.VarTP, PAR.VarIdx, BDT.Exch.ID, Rate2D)
            Case "Q" : Read_Rates(PAR.VarTP, PAR.VarIdx, BDT.Exch.ID, Rate2D)
            Case "IMB"
                L_ConcUsed = True
                Read_Rates(PAR.VarTP, PAR.VarIdx, BDT.Node.ID, Rate2D)
            Case "QMIN"
                Read_Qmin(Rate2D)
        End Select

        cmdAddC.Visible = L_ConcUsed
        grdImpC.Visible = L_ConcUsed
        lblQtyC.Visible = L_ConcUsed

        If PAR.VarTP = "RE" Then
            ' RE and IMB rows are node IDs, so the first row is looked up as a node.
            L_RatePos = GetVarPos("N", Rate2D(0, 0), "")
        ElseIf PAR.VarTP = "IMB" Then
            L_RatePos = GetVarPos("N", Rate2D(0, 0), "")
        Else
            L_RatePos = GetVarPos(PAR.VarTP, Rate2D(0, 0), "")
        End If

        cmdAdd.Visible = True
        If L_ConcUsed Then
            If PAR.VarTP = "S" Then
            ElseIf PAR.VarTP = "RE" Then
                cmdAdd.Visible = False
            ElseIf PAR.VarTP = "IMB" Then
                cmdAdd.Visible = False
            End If
        End If

        ' Synced with the new first row so that clicking that row does not reload the sub-list
        ' again.
        L_RatePos_Old = L_RatePos

        If PAR.VarTP = "S" Then
            lblQtyC.Text = GetConcLabelCaption(L_RatePos, False)
            lblQtyC.ForeColor = GetConcLabelColor(L_RatePos)

            Load_Concs(L_RatePos, Conc2D)
            If L_ConcUsed Then
                ' The position is set to the first sub-row of the newly loaded list.
                L_ConcPos = GetVarPos("C", "", Conc2D(0, 0))

                DBGrid_Prop(grdImpC, Conc2D)
            End If

        ElseIf PAR.VarTP = "RE" Then
            lblQtyC.Text = GetReacCaption(L_RatePos)

            Load_Reacs(L_RatePos, Conc2D)
            If L_ConcUsed Then
                L_ConcPos = GetVarPos("RE", BDT.Node.ID(L_RatePos), Conc2D(0, 0))
                DBGrid_Prop(grdImpC, Conc2D)
            End If

        ElseIf PAR.VarTP = "IMB" Then
            lblQtyC.Text = GetImbalCaption(L_RatePos)

            Load_Imbals(L_RatePos, Conc2D)
            If L_ConcUsed Then
                L_ConcPos = 1

                DBGrid_Prop(grdImpC, Conc2D)
            End If
        End If

        ' The upper grid is filled after the sub-list has loaded; the lower grid is filled only
        ' when it is in use.
        FillRows(grdImp, Rate2D)
        If L_ConcUsed Then FillRows(grdImpC, Conc2D)

        DBGrid_Desc()
        DBGrid_Resize()

    End Sub

    ''' <summary>
    ''' Copies a 2-D string array into the grid, one grid row per array row. The grid needs at least
    ''' as many columns as the array, or setting the cells throws. An empty or blank first cell
    ''' leaves the grid cleared.
    ''' </summary>
    Sub FillRows(ByVal Grd As DataGridView,
                 ByVal Arr2D(,) As String)

        Grd.BackgroundColor = BackColor

        If Not IsArrayOK(Arr2D) Then Exit Sub

        With Grd
            .Rows.Clear()

            If (Arr2D(0, 0) Is Nothing) OrElse (Arr2D(0, 0).Trim = "") Then Exit Sub
            Dim r2D As Integer, c2D As Integer

            For r2D = 0 To Arr2D.GetUpperBound(0) 'for each row of the array
                Dim rIdx As Integer = .Rows.Add
                With .Rows(rIdx)
                    For c2D = 0 To Arr2D.GetUpperBound(1)
                        .Cells.Item(c2D).Value = Arr2D(r2D, c2D)
                    Next c2D
                End With
            Next

            .ScrollBars = ScrollBars.Vertical
        End With

    End Sub

    ''' <summary>
    ''' Charts the group at GroupPos. It needs a defined history interval, rebuilds GRP from
    ''' GRP_Init, reads the latest history date, and fills the trend data with Trend_FillG. GRP is
    ''' reset to GRP_Init at L0 on the normal path and on the error path.
    ''' </summary>
    Public Sub Trend_StartG(ByVal GroupPos As Integer)
        Dim I As Integer
        Dim HistInit As Date, HistLast As Date

        On Error GoTo L1

        If Not IsTItervalDefined(HistInit, HistLast) Then
            Exit Sub
        End If

        Span_DefPos(HistInit, HistLast)

        GRP = CloneObj(GRP_Init)

        GRP.ChartCount = GetMaxChartCount()
        GRP.Pos = GroupPos
        GRP.Name = BDT.Group.ID(GRP.Pos)
        GRP.TagCount = GetNGM(GRP.Pos)

        ' Defaults to the latest history date. A second read of that date replaces it only when it
        ' is earlier than today.
        GRP.LastDate = HistLast.Date

        Dim DateLast As Date = Nothing
        ' HistRead is True only while the history is open, so the error handler closes it only in
        ' that case.
        Dim HistRead As Boolean = False

        If IsHistOpen() Then
            HistRead = True
            HDB.Sql = GetHistHighestDateSQL()
            HDB.Dst = GetHistSnap(HDB.Sql, I)
            If I > 0 Then
                With HDB.Dst.Tables(0).Rows(0)
                    If Not IsDBNull(.Item(0)) Then
                        DateLast = DateValue(.Item(0).ToString)
                        If DateLast < Date.Today Then GRP.LastDate = DateLast
                    End If
                End With
            End If
            CloseHistory(True)
            HistRead = False
        End If

        Call Trend_FillG(GRP.Pos, GRP.TagCount)

        ' DateLast keeps its default value when the history was not open or returned no date. In
        ' that case, or when TR(0).tag is empty, an info message is shown instead of the chart.
        If DateLast = Nothing Or TR(0).tag = "" Then
            ShowInfo(Msg(1023, -1) & vbCrLf & Msg(1507, -1), Msg(563, -1) & " " & GRP.Name)
        Else
            Dim FormTrend As New frmChart
            Dim Answ = FormTrend.ShowDialog()
            FormTrend.Dispose()
        End If

L0:
        GRP = CloneObj(GRP_Init)
        Exit Sub
' Closes the history if it was open, resets the cursor and reports the error. It then rejoins L0
' so GRP is reset.
L1:
        If HistRead Then CloseHistory(True)
        CursorDefault2Current()
        ShowErrorVBW("Trend_StartG", "")
        MessBar(Me, "", 3)
        GoTo L0

    End Sub

    ''' <summary>
    ''' Escape and F1 press the Cancel and Help buttons, so Escape goes through the same FormClosing
    ''' path as Cancel. The base method still processes every key.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Select Case keyData
            Case System.Windows.Forms.Keys.Escape
                cmdCancel.PerformClick()

            Case System.Windows.Forms.Keys.F1
                cmdHelp.PerformClick()

        End Select

        Return MyBase.ProcessDialogKey(keyData)
    End Function

End Class
End Namespace
