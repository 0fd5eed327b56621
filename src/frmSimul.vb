' Lets the user choose simulation quantities, one category per tab, for the INPUT and OUTPUT
' groups, and saves those lists for the simulation in SEL.SelID. Load snapshots BDT and builds the
' two groups from the stored INPUT/OUTPUT strings through PrepareGroups and AnalSimVariable.
' Selecting a tab runs FillGrid, which sets PAR.VarTP and fills grdImp and, for the S and RE
' categories, the second grid grdImpC. Grid clicks keep the current positions in L_RatePos and
' L_ConcPos, and the add buttons turn them into members of the group chosen in cboGroup. OK writes
' the groups back through GroupsAccepted and ConvertGroup; OK and a confirmed close both restore
' BDT from the first snapshot.
#Region "frmSimul - I34A"
Namespace Torlafen.Net
Public Class frmSimul
    'Purpose: Simulation Task > Input Quantities of Interest
    'Form is accessed from: Task bar > Task > Simulation
    'Arguments: BDT(), PAR

    'Groups are stored using LB.

    Dim Conc2D(,) As String
    ''' <summary>
    ''' Rate2D holds the rows of grdImp for the current tab and Conc2D the rows of grdImpC; column 0
    ''' of a row is the key handed to GetVarPos to get a position, and an empty first cell means
    ''' there are no rows.
    ''' </summary>
    Dim Rate2D(,) As String

    ''' <summary>
    ''' Snapshot taken before PrepareGroups rewrites BDT.Group; it is copied back into BDT on OK and
    ''' on a confirmed close, so the groups built here live on only through SIM_Save.
    ''' </summary>
    Dim BDT_Old As New TypeBDT
    ''' <summary>
    ''' Snapshot taken after the groups are built; IsBDTChanged compares against this one, so only
    ''' the user's edits in this form count as changes, not the group setup itself.
    ''' </summary>
    Dim BDT_Old2 As New TypeBDT

    ''' <summary>
    ''' Position of the selected grdImp row as returned by GetVarPos; grdImp_CellClick reloads the
    ''' second grid only when it differs from L_RatePos_Old.
    ''' </summary>
    Dim L_RatePos As Integer
    Dim L_RatePos_Old As Integer
    ''' <summary>
    ''' Position of the selected grdImpC row; L_ConcUsed says whether the second grid is in use for
    ''' the current tab, and L_ConcTP records whether L_ConcPos was last set for "S" or "RE".
    ''' </summary>
    Dim L_ConcPos As Integer
    Dim L_ConcUsed As Boolean
    Dim L_ConcTP As String
    ''' <summary>
    ''' Row and column of the current cell in grdImp, and below in grdImpC, as left by
    ''' Grid_RowIsSet.
    ''' </summary>
    Dim L_RowIdx As Integer
    Dim L_ColIdx As Integer
    Dim L_RowIdxC As Integer
    Dim L_ColIdxC As Integer
    Dim L_Activated As Boolean

    Private Sub frmSimul_Load(
          sender As System.Object, e As System.EventArgs) _
          Handles MyBase.Load
        ' Any runtime error jumps to L20, which restores the cursor, beeps and sets DialogResult
        ' to Cancel.
        On Error GoTo L20

        CursorWait2Current()

        Me.Font = M96_CharSet.GetFontObj(Me.Font, CFG.Charset, CFG.FName, 0)

        L_Activated = False

        ' The order matters: BDT_Old must be taken before PrepareGroups replaces the groups, and
        ' BDT_Old2 after it, so that the change test ignores the freshly built INPUT and OUTPUT
        ' groups.
        BDT_Old = CType(CloneObj(BDT), TypeBDT)
        Call PrepareGroups(SEL.SelID)

        BDT_Old2 = CType(CloneObj(BDT), TypeBDT)

        'nejdriv chci odstranit vsechny tabpages, aby se opetovnym throwingu zajistilo jejich zalozeni
        Dim i As Integer
        ' Pages are removed from the highest index down to 1, so removing one never shifts the
        ' index of a page still to be removed; page 0 is kept and reused below.
        For i = tabImp.TabCount - 1 To 1 Step -1
            tabImp.TabPages.RemoveAt(i)
        Next i

        ' Page 0 takes the category returned by GetAnyForExport as both name and text, and the
        ' later Add calls skip that category so it does not appear twice.
        Dim VarType As String = M56_Export.GetAnyForExport
        'tady chci vratit ANY tabpage 1. jako current
        tabImp.TabPages(0).Name = VarType
        tabImp.TabPages(0).Text = VarType
        ' DefNode stays a single empty cell unless both reaction nodes and reactions exist; the RE
        ' tab is added only when RNodes_CurrArray put something into it.
        Dim DefNode(,) As String
        ReDim DefNode(0, 0)
        DefNode(0, 0) = ""

        If BDT.RNode.n > 0 And BDT.Reac.n > 0 Then
            Call M05_Common.RNodes_CurrArray(DefNode, 1)
        End If
        ' A category gets a tab only when its BDT list has entries. Exchangers give both HTC and
        ' Q. QMIN is added every time, whatever the data.
        With tabImp.TabPages
            If BDT.T.n > 0 And VarType <> "T" Then .Add("T", "T")
            If BDT.P.n > 0 And VarType <> "P" Then .Add("P", "P")
            If BDT.X.n > 0 And VarType <> "X" Then .Add("X", "X")
            If BDT.Eps.n > 0 And VarType <> "EPS" Then .Add("EPS", "EPS")
            If BDT.A.n > 0 And VarType <> "V" Then .Add("V", "V")
            If DefNode(0, 0) <> "" And VarType <> "RE" Then .Add("RE", "RE")
            If BDT.Exch.n > 0 And VarType <> "HTC" Then .Add("HTC", "HTC")
            If BDT.Exch.n > 0 And VarType <> "Q" Then .Add("Q", "Q")
            .Add("QMIN", "QMIN")
        End With
        With tabImp
            ' Selection is cleared first, then the first tab whose category has data is selected
            ' and the loop stops; a QMIN tab always qualifies. Selecting a tab goes through
            ' tabImp_Selected, which fills Rate2D for the code below.
            .SelectedIndex = -1
            Dim i2 As Integer
            Dim sTabName As String
            For i2 = 0 To .TabPages.Count - 1
                sTabName = .TabPages(i2).Name
                Select Case sTabName
                    Case "S"
                        If BDT.Strm.n > 0 Then .SelectedIndex = i2
                    Case "T"
                        If BDT.T.n > 0 Then .SelectedIndex = i2
                    Case "P"
                        If BDT.P.n > 0 Then .SelectedIndex = i2
                    Case "X"
                        If BDT.X.n > 0 Then .SelectedIndex = i2
                    Case "EPS"
                        If BDT.Eps.n > 0 Then .SelectedIndex = i2
                    Case "V"
                        If BDT.A.n > 0 Then .SelectedIndex = i2
                    Case "RE"
                        If BDT.RNode.n > 0 Then .SelectedIndex = i2
                    Case "Q"
                        If BDT.Exch.n > 0 Then .SelectedIndex = i2
                    Case "HTC"
                        If BDT.Exch.n > 0 Then .SelectedIndex = i2
                    Case "QMIN"
                        .SelectedIndex = i2
                End Select
                If .SelectedIndex >= 0 Then Exit For
            Next i2
        End With

        ' DescForm runs after the tab set is final because it numbers the tab captions by their
        ' index.
        DescForm()

        If tabImp.TabPages.Count = 0 Then
            ShowError(Msg(595, -1), "")
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Exit Sub
        End If

        ' The combo is filled by FillGroup2, and its first entry is dropped so that only real
        ' groups can be chosen.
        Call FillGroup2(cboGroup)
        cboGroup.Items.RemoveAt(0)

        IgnoreClick = False
        ' Setting -1 before 0 makes sure SelectedIndexChanged fires, and so fills lstGM, even if
        ' the combo was already at 0.
        cboGroup.SelectedIndex = -1
        If lstGM.Items.Count > 0 Then lstGM.SelectedIndex = 0
        If cboGroup.Items.Count > 0 Then cboGroup.SelectedIndex = 0

        L_RatePos = 0
        L_ConcPos = 0

        ' Rate2D here is what FillGrid loaded for the selected tab. For "RE" the rate key is
        ' looked up as a node ("N"), and the node ID then keys the reaction lookup in Conc2D.
        If Rate2D(0, 0) <> "" Then
            If PAR.VarTP <> "RE" Then
                L_RatePos = GetVarPos(PAR.VarTP, Rate2D(0, 0), "")
            End If
            If PAR.VarTP = "S" Then
                L_ConcPos = GetVarPos("C", "", Conc2D(0, 0))
                lblQtyC.Text = GetConcLabelCaption(L_RatePos, False)
            ElseIf PAR.VarTP = "RE" Then
                L_RatePos = GetVarPos("N", Rate2D(0, 0), "")
                L_ConcPos = GetVarPos("RE", BDT.Node.ID(L_RatePos), Conc2D(0, 0))
                lblQtyC.Text = GetReacCaption(L_RatePos)
            End If
            Me.Refresh()
        End If
        IgnoreClick = False

        L_Activated = True
        ' Called by hand so the grid layout matches the chosen category before the form is shown.
        frmSimul_Resize(Nothing, Nothing)

        ' With owner drawing on, each tab header is painted by tabImp_DrawItem.
        tabImp.DrawMode = TabDrawMode.OwnerDrawFixed
        Me.CenterToParent()

' Normal flow also falls through to this label; Err.Number is then 0, so only the cursor is
' restored.
L20:
        CursorDefault2Current()
        If Err.Number <> 0 Then
            ErrBeep()
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If
    End Sub

    Private Sub frmSimul_Resize(sender As System.Object, e As System.EventArgs) _
            Handles Me.Resize
        ' The available height spans the combo and the member list. grdImpC takes a third of it
        ' and its bottom is aligned with the list's bottom, e.g. 21 + 279 = 300 gives a 100-pixel
        ' grdImpC. grdImp fills the space above the label.
        Dim AvailHeight As Integer = (cboGroup.Height + lstGM.Height)
        grdImpC.Height = CInt(AvailHeight / 3)
        grdImpC.Top = lstGM.Top + lstGM.Height - grdImpC.Height
        lblQtyC.Top = grdImpC.Top - lblQtyC.Height
        grdImp.Height = lblQtyC.Top - grdImp.Top - lblQtyC.Height

        cmdAddC.Top = grdImpC.Top + cmdAddC.Height

        ' The split layout is kept only for "RE" and for "S" with more than one component; every
        ' other case gives grdImp the whole height, since grdImpC is hidden there.
        Select Case UCase(PAR.VarTP)
            Case "S"
                If BDT.C.n = 1 Then grdImp.Height = AvailHeight
            Case "RE"
            Case Else
                grdImp.Height = AvailHeight
        End Select

        Call DBGrid_Resize()
    End Sub

    Private Sub frmSimul_FormClosing(
           sender As Object,
           e As System.Windows.Forms.FormClosingEventArgs) _
           Handles Me.FormClosing
        'ukladat pouze, kdyz je vse ok = FINISH; zde je zpetny prevod

        If DialogResult = Windows.Forms.DialogResult.OK Then Exit Sub

        ' Closing without OK: if the user changed anything, a Yes/No prompt asks before
        ' discarding. Any answer other than Yes cancels the close and clears DialogResult, so the
        ' form stays open.
        TSK.TaskChanged = IsBDTChanged(BDT_Old2, "", Nothing)
        If TSK.TaskChanged Then
            Dim MsgTxt As String = Msg(894, -1) & vbNewLine & Msg(938, -1)
            If MsgBox(MsgTxt, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, Text) _
            <> MsgBoxResult.Yes Then
                Me.DialogResult = Windows.Forms.DialogResult.None
                e.Cancel = True
                Exit Sub
            End If
        End If

        ' The user agreed to discard, or nothing changed, so BDT is restored from the pre-group
        ' snapshot and the task flag goes back to TaskChangedOld.
        BDT = CType(CloneObj(BDT_Old), TypeBDT)
        TSK.TaskChanged = TaskChangedOld
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As System.EventArgs) _
            Handles cmdOK.Click

        Dim SimID As Integer
        Dim SimDesc As String

        ' With changes and a Yes answer, the groups must be saved by GroupsAccepted; if that
        ' fails, the error is shown and the form stays open. A No answer goes on without saving
        ' the groups.
        TSK.TaskChanged = IsBDTChanged(BDT_Old2, "", Nothing)
        If TSK.TaskChanged Then
            Dim MsgTxt As String = Msg(894, -1) & vbNewLine & Msg(811, -1)
            If AnswerIsYes(Me.Text, MsgTxt, 1) = True Then
                If GroupsAccepted(SEL.SelID) = False Then
                    ErrBeep()
                    MsgTxt = Msg(534, -1) & " ""INPUT"" & ""OUTPUT"":"
                    MsgBox(MsgTxt & vbNewLine & Msg(405, -1), MsgBoxStyle.Critical, Me.Text)
                    Exit Sub
                End If
            End If
        End If

        SimDesc = ""
        SimID = CInt(Val(SEL.SelID))
        ' The stored description is read first. IsSimDescOK is offered only when there is none yet
        ' or something changed, and SIM_Save runs only if it reports success.
        Call SIM_Load(SimID, "DESC", SimDesc)

        If SimDesc = "" Or TSK.TaskChanged Then
            If IsSimDescOK(SEL.SelID, SimDesc) Then
                Call SIM_Save(SimID, "DESC", SimDesc)
            End If
        End If
        TSK.TaskChanged = False

        ' As in FormClosing, BDT goes back to its state before PrepareGroups. FormClosing then
        ' returns at once because DialogResult is OK.
        BDT = CType(CloneObj(BDT_Old), TypeBDT)

        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As System.EventArgs) _
            Handles cmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub cmdHelp_Click(sender As Object, e As System.EventArgs) _
            Handles cmdHelp.Click
        Call ShowHelpByID(Me, Me.Tag.ToString)
    End Sub

    Private Sub grdImp_CellClick(
            sender As Object,
            e As System.Windows.Forms.DataGridViewCellEventArgs) _
            Handles grdImp.CellClick
        ' Grid_RowIsSet updates L_RowIdx and L_ColIdx for the clicked cell; clicks that do not
        ' land on a set row are ignored.
        Dim IsSet = Grid_RowIsSet(grdImp, L_RowIdx, L_ColIdx)
        If IsSet = False Then Exit Sub

        GridTP = "IMP"
        ' For "RE" the position is set further down from the node key, so it is not looked up here
        ' with the category name.
        If PAR.VarTP <> "RE" Then
            L_RatePos = GetVarPos(PAR.VarTP, Rate2D(L_RowIdx, 0), "")
        End If
        cmdAdd.Visible = True
        If L_ConcUsed Then
            If PAR.VarTP = "S" Then
                lblQtyC.Text = GetConcLabelCaption(L_RatePos, False)
                lblQtyC.ForeColor = GetConcLabelColor(L_RatePos)
            ElseIf PAR.VarTP = "RE" Then
                'tady pripominam, ze Conc2D() obsahuje definici reakci obecne, tedy ve dvou polohach
                L_RatePos = GetVarPos("N", Rate2D(L_RowIdx, 0), "")
                lblQtyC.Text = GetReacCaption(L_RatePos)
                ' For reactions the row itself is not added; members are made from the coefficient
                ' rows in grdImpC through cmdAddC.
                cmdAdd.Visible = False
            End If
        End If

        ' The second grid is reloaded only when the selected rate row changes, so repeated clicks
        ' on the same row keep the current grdImpC contents and L_ConcPos.
        If L_RatePos <> L_RatePos_Old Then
            L_RatePos_Old = L_RatePos
            If PAR.VarTP = "S" Then
                If BDT.EnS(L_RatePos) = 0 Then
                    Call Load_Concs(L_RatePos, Conc2D)
                    L_ConcPos = GetVarPos("C", "", Conc2D(0, 0))
                    Call DBGrid_Resize()
                    Call DBGrid_Desc()
                End If

                ' For "S", grdImpC is shown only when BDT.EnS is 0 for the row, and cmdAddC
                ' additionally needs BDT.MS of the row to equal the row's own position.
                grdImpC.Visible = L_ConcUsed And
                        BDT.EnS(L_RatePos) = 0
                cmdAddC.Visible = L_ConcUsed And
                        BDT.EnS(L_RatePos) = 0 And BDT.MS(L_RatePos) = L_RatePos
            ElseIf PAR.VarTP = "RE" Then
                Call Load_Reacs(L_RatePos, Conc2D)
                L_ConcPos = GetVarPos("RE", BDT.Node.ID(L_RatePos), Conc2D(0, 0))
                Call DBGrid_Resize()
                Call DBGrid_Desc()
                grdImpC.Visible = L_ConcUsed
                cmdAddC.Visible = L_ConcUsed
            End If
        End If
        Call SetButtons()
    End Sub

    Private Sub grdImp_CellDoubleClick(
            sender As Object,
            e As System.Windows.Forms.DataGridViewCellEventArgs) _
            Handles grdImp.CellDoubleClick
        Call cmdAdd_Click(Nothing, Nothing)
    End Sub
    Private Sub grdImpC_CellContentClick(
            sender As Object,
            e As System.Windows.Forms.DataGridViewCellEventArgs) _
            Handles grdImpC.CellClick
        Dim IsSet = Grid_RowIsSet(grdImpC, L_RowIdxC, L_ColIdxC)
        If IsSet = False Then Exit Sub

        ' GridTP records which grid was used last. The clicked grdImpC row is turned into
        ' L_ConcPos: directly for "S", and through the node ID of the current rate row for "RE".
        GridTP = "IMPC"
        If PAR.VarTP = "S" Then
            L_ConcPos = GetVarPos("C", "", Conc2D(L_RowIdxC, 0))
        ElseIf PAR.VarTP = "RE" Then
            L_ConcPos = GetVarPos("RE", BDT.Node.ID(L_RatePos), Conc2D(L_RowIdxC, 0))
        End If

        Call SetButtons()
    End Sub

    Private Sub grdImpC_CellDoubleClick(
            sender As Object,
            e As System.Windows.Forms.DataGridViewCellEventArgs) _
            Handles grdImpC.CellDoubleClick
        Call cmdAddC_Click(Nothing, Nothing)
    End Sub

    Private Sub cmdAdd_Click(sender As System.Object, e As System.EventArgs) _
            Handles cmdAdd.Click
        Dim J As Integer
        Dim GrmIdx As Integer
        Dim Txt As String
        Dim GroupMemberIdx As Integer

        Dim IsSet = Grid_RowIsSet(grdImp, L_RowIdx, L_ColIdx)
        If IsSet = False Then Exit Sub

        Txt = cboGroup.Text
        ' GetVectorIdx returns 0 when the combo text is not a group ID; nothing is added then.
        GrmIdx = GetVectorIdx(1, Txt, BDT.Group.ID)
        If GrmIdx = 0 Then
            Txt = cboGroup.Text
            GrmIdx = GetVectorIdx(1, Txt, BDT.Group.ID)
            If GrmIdx = 0 Then
                Exit Sub
            End If
        End If

        ' Str gives positive numbers a leading space, which Trim removes, e.g. 5 becomes "5". No
        ' second index is passed for a plain rate member.
        AddGroupMember(GrmIdx, PAR.VarTP, Trim(Str(L_RatePos)), "", GroupMemberIdx)

        Call FillGroupMembers(lstGM, GrmIdx)

        ' IgnoreClick is saved as an Integer: CInt(True) is -1 and CBool(-1) is True, so the old
        ' value comes back exactly. While it is True, lstGM_SelectedIndexChanged skips SetButtons
        ' during this selection.
        J = CInt(IgnoreClick)
        IgnoreClick = True
        ' GroupMemberIdx is 1-based, as returned by AddGroupMember, while the list index is
        ' 0-based.
        lstGM.SelectedIndex = GroupMemberIdx - 1
        IgnoreClick = CBool(J)

        Call SetButtons()
    End Sub
    Private Sub cmdAddC_Click(sender As Object, e As System.EventArgs) _
            Handles cmdAddC.Click
        Dim J As Integer
        Dim GrmIdx As Integer
        Dim Txt As String
        Dim GroupMemberIdx As Integer

        Dim IsSet = Grid_RowIsSet(grdImpC, L_RowIdxC, L_ColIdxC)
        If IsSet = False Then Exit Sub

        Txt = cboGroup.Text
        GrmIdx = GetVectorIdx(1, Txt, BDT.Group.ID)
        If GrmIdx = 0 Then
            Txt = cboGroup.Text
            GrmIdx = GetVectorIdx(1, Txt, BDT.Group.ID)
            If GrmIdx = 0 Then Exit Sub
        End If

        Dim VH1, VH2, VH3 As String
        ' For "S" the member is ("C", rate position, concentration position). For "RE" the third
        ' part is the BDT.RNode.Reac entry for the node's RNode row at column L_ConcPos, not
        ' L_ConcPos itself.
        If PAR.VarTP = "S" Then
            VH1 = "C"
            VH2 = Trim(L_RatePos.ToString)
            VH3 = Trim(L_ConcPos.ToString)
        ElseIf PAR.VarTP = "RE" Then
            VH1 = "RE"
            VH2 = Trim(L_RatePos.ToString)
            VH3 = Trim(BDT.RNode.Reac(GetRNodePos(BDT.Node.ID(L_RatePos)), L_ConcPos).ToString)
        End If
        AddGroupMember(GrmIdx, VH1, VH2, VH3, GroupMemberIdx)

        Call FillGroupMembers(lstGM, GrmIdx)

        J = CInt(IgnoreClick)
        IgnoreClick = True
        lstGM.SelectedIndex = GroupMemberIdx - 1
        IgnoreClick = CBool(J)

        Call SetButtons()
    End Sub

    Private Sub cboGroup_SelectedIndexChanged(sender As Object, e As System.EventArgs) _
            Handles cboGroup.SelectedIndexChanged
        ' Programmatic selections run with IgnoreClick True and are skipped. Otherwise the member
        ' list is refilled for the chosen group and its first member is selected.
        If IgnoreClick Then Exit Sub

        Dim J As Integer
        Dim GrmIdx As Integer
        Dim Txt As String

        Txt = cboGroup.Text
        GrmIdx = GetVectorIdx(1, Txt, BDT.Group.ID)

        Call FillGroupMembers(lstGM, GrmIdx)
        If lstGM.Items.Count = 0 Then Exit Sub

        J = CInt(IgnoreClick)
        IgnoreClick = True
        lstGM.SelectedIndex = 0
        IgnoreClick = CBool(J)

        Call SetButtons()
    End Sub

    Private Sub lstGM_DoubleClick(sender As Object, e As System.EventArgs) _
            Handles lstGM.DoubleClick
        Call cmdRemove_Click(Nothing, Nothing)
    End Sub

    Private Sub lstGM_SelectedIndexChanged(sender As Object, e As System.EventArgs) _
            Handles lstGM.SelectedIndexChanged
        If IgnoreClick Then Exit Sub
        Call SetButtons()
    End Sub

    Private Sub cmdRemove_Click(sender As Object, e As System.EventArgs) _
            Handles cmdRemove.Click
        Dim nMembers As Integer
        Dim GroupMemberIdx As Integer
        Dim GrmIdx As Integer
        Dim Txt As String

        ' Member indices are 1-based, so 0 here means nothing is selected (SelectedIndex -1).
        GroupMemberIdx = lstGM.SelectedIndex + 1
        If GroupMemberIdx = 0 Then Exit Sub

        Txt = cboGroup.Text
        GrmIdx = GetVectorIdx(1, Txt, BDT.Group.ID)
        If GrmIdx = 0 Then
            Txt = cboGroup.Text
            GrmIdx = GetVectorIdx(1, Txt, BDT.Group.ID)
            If GrmIdx = 0 Then Exit Sub
        End If

        ' The member is removed from the stored group and from the list separately, so both stay
        ' aligned without refilling the list.
        Call DelGroupMember(GrmIdx, GroupMemberIdx, False)
        lstGM.Items.RemoveAt(GroupMemberIdx - 1)

        nMembers = lstGM.Items.Count
        ' The selection stays at the same position or moves to the new last member. Removing
        ' member 3 of 3 selects member 2; removing the only member gives -1 and clears the
        ' selection.
        If GroupMemberIdx > nMembers Then
            GroupMemberIdx = nMembers
        End If
        lstGM.SelectedIndex = GroupMemberIdx - 1

        Call SetButtons()
    End Sub

    Private Sub cmdUp_Click(sender As Object, e As System.EventArgs) _
            Handles cmdUp.Click
        Dim GrmIdx As Integer
        Dim GroupMemberIdx1 As Integer
        Dim GroupMemberIdx2 As Integer
        Dim Txt As String
        Dim TxtSwp As String

        If lstGM.Items.Count = 0 Then Exit Sub

        GroupMemberIdx1 = lstGM.SelectedIndex + 1
        If GroupMemberIdx1 = 0 Then Exit Sub

        ' Moving up wraps around: with 4 members, the first one is swapped with member 4.
        GroupMemberIdx2 = GroupMemberIdx1 - 1
        If GroupMemberIdx2 < 1 Then
            GroupMemberIdx2 = lstGM.Items.Count
        End If

        Txt = cboGroup.Text
        GrmIdx = GetVectorIdx(1, Txt, BDT.Group.ID)
        If GrmIdx = 0 Then
            Txt = cboGroup.Text
            GrmIdx = GetVectorIdx(1, Txt, BDT.Group.ID)
            If GrmIdx = 0 Then Exit Sub
        End If
        Call SwapGroupMembers(GrmIdx, GroupMemberIdx1, GroupMemberIdx2)

        ' The stored group and the list text are swapped the same way, with IgnoreClick set so the
        ' item assignments do not run SetButtons; the selection then follows the moved item.
        IgnoreClick = True
        TxtSwp = lstGM.Items(GroupMemberIdx1 - 1).ToString
        lstGM.Items(GroupMemberIdx1 - 1) = lstGM.Items(GroupMemberIdx2 - 1)
        lstGM.Items(GroupMemberIdx2 - 1) = TxtSwp
        IgnoreClick = False

        lstGM.SelectedIndex = GroupMemberIdx2 - 1
    End Sub

    Private Sub cmdDown_Click(sender As Object, e As System.EventArgs) _
            Handles cmdDown.Click
        Dim GrmIdx As Integer
        Dim GroupMemberIdx1 As Integer
        Dim GroupMemberIdx2 As Integer
        Dim Txt As String
        Dim TxtSwp As String

        If lstGM.Items.Count = 0 Then Exit Sub

        GroupMemberIdx1 = lstGM.SelectedIndex + 1
        If GroupMemberIdx1 = 0 Then Exit Sub

        ' Moving down wraps around: the last member is swapped with member 1.
        GroupMemberIdx2 = GroupMemberIdx1 + 1
        If GroupMemberIdx2 > lstGM.Items.Count Then
            GroupMemberIdx2 = 1
        End If

        Txt = cboGroup.Text
        GrmIdx = GetVectorIdx(1, Txt, BDT.Group.ID)
        If GrmIdx = 0 Then
            Txt = cboGroup.Text
            GrmIdx = GetVectorIdx(1, Txt, BDT.Group.ID)
            If GrmIdx = 0 Then Exit Sub
        End If
        Call SwapGroupMembers(GrmIdx, GroupMemberIdx1, GroupMemberIdx2)

        IgnoreClick = True
        TxtSwp = lstGM.Items(GroupMemberIdx1 - 1).ToString
        lstGM.Items(GroupMemberIdx1 - 1) = lstGM.Items(GroupMemberIdx2 - 1)
        lstGM.Items(GroupMemberIdx2 - 1) = TxtSwp
        IgnoreClick = False

        lstGM.SelectedIndex = GroupMemberIdx2 - 1
    End Sub

    Private Sub tabImp_Selected(
            sender As Object,
            e As System.Windows.Forms.TabControlEventArgs) _
            Handles tabImp.Selected
        ' A negative index comes with no page selected and is ignored. Otherwise the grids are
        ' refilled for the new tab, and the layout is redone because grid heights depend on
        ' PAR.VarTP.
        If e.TabPageIndex < 0 Then Exit Sub

        Call FillGrid()
        Call frmSimul_Resize(Nothing, Nothing)
    End Sub

    Private Sub tabImp_DrawItem(
            sender As Object,
            e As System.Windows.Forms.DrawItemEventArgs) _
            Handles tabImp.DrawItem
        Dim g As Graphics = e.Graphics
        Dim tp As TabPage = tabImp.TabPages(e.Index)
        Dim tr As Rectangle = tabImp.GetTabRect(e.Index)

        ' The selected tab is painted light blue with dark blue text and the rest in the control
        ' colour with black text, both centred in the rectangle from GetTabRect.
        If e.Index = tabImp.SelectedIndex Then
            Using br = New SolidBrush(Color.LightBlue)
                g.FillRectangle(br, tr)
            End Using

            TextRenderer.DrawText(g, tp.Text, e.Font, tr, Color.DarkBlue,
                                  TextFormatFlags.HorizontalCenter Or
                                  TextFormatFlags.VerticalCenter)
            Exit Sub

        Else
            Using br = New SolidBrush(SystemColors.Control)
                g.FillRectangle(br, tr)
            End Using
            TextRenderer.DrawText(g, tp.Text, e.Font, tr, Color.Black,
                                  TextFormatFlags.HorizontalCenter Or
                                  TextFormatFlags.VerticalCenter)
        End If
    End Sub

    Sub DescForm()
        Text = GetTaskCapt(False, True)
        Me.Text &= " [" & UCase(Msg(2249, -1)) & " :  " & Msg(535, -1) & "]"
        Dim i As Integer
        For i = 0 To tabImp.TabPages.Count - 1
            ' Captions start with "&" and the tab index, which makes the digit the access key,
            ' e.g. page 2 named "P" shows "2: P". For QMIN, the "&" is stripped from the message
            ' text so it adds no second access key.
            tabImp.TabPages(i).Text = "&" & i.ToString & ": " & tabImp.TabPages(i).Name
            If tabImp.TabPages(i).Name = "QMIN" Then
                tabImp.TabPages(i).Text = "&" & i.ToString & ": " & Msg(1585, -1).Replace("&", "")
            End If
        Next i

        For i = 0 To tabImp.TabPages.Count - 1
            Select Case tabImp.TabPages(i).Name
                Case "S" : tabImp.TabPages(i).ToolTipText = Msg(260, -1)
                Case "T" : tabImp.TabPages(i).ToolTipText = Msg(243, -1)
                Case "P" : tabImp.TabPages(i).ToolTipText = Msg(870, -1)
                Case "X" : tabImp.TabPages(i).ToolTipText = Msg(872, -1)
                Case "EPS" : tabImp.TabPages(i).ToolTipText = Msg(868, -1)
                Case "V" : tabImp.TabPages(i).ToolTipText = Msg(261, -1)
                Case "RE" : tabImp.TabPages(i).ToolTipText = Msg(2019, -1)
                Case "Q" : tabImp.TabPages(i).ToolTipText = Msg(537, -1)
                Case "HTC" : tabImp.TabPages(i).ToolTipText = Msg(536, -1)
                Case "QMIN" : tabImp.TabPages(i).ToolTipText = Msg(556, -1)
            End Select
        Next i

        Call SetTooltipText(cboGroup, Msg(553, -1), True)
        Call SetTooltipText(grdImp, Msg(539, -1), True)
        Call SetTooltipText(grdImpC, Msg(539, -1), True)
        Call SetTooltipText(lstGM, Msg(540, -1), True)

        lblQuantities.Text = Msg(548, -1)
        lblGroup.Text = Msg(545, -1)
        cmdOK.ToolTipText = Msg(22, -1)
        cmdCancel.ToolTipText = Msg(23, -1)
        cmdHelp.ToolTipText = Msg(1052, -1)
        Call SetTooltipText(cmdAdd, Msg(549, -1), True)
        Call SetTooltipText(cmdAddC, Msg(549, -1), True)
        Call SetTooltipText(cmdRemove, Msg(550, -1), True)
        Call SetTooltipText(cmdUp, Msg(554, -1), True)
        Call SetTooltipText(cmdDown, Msg(554, -1), True)

        cmdOK.Text = Msg(616, -1)
        cmdCancel.Text = Msg(619, -1)
        cmdHelp.Text = Msg(643, -1)

        Call MessBar(Me, " ", 4)
        Call MessBar(Me, "", 2)
        Call MessBar(Me, " ", 3)

        Call SetHelpID(Me, 171)
    End Sub

    Sub DBGrid_Prop(Grd As DataGridView, Arr(,) As String)

    End Sub

    Sub DBGrid_Desc()
        ' Columns 1 to 3 have the same headers for every category; only column 0 depends on
        ' PAR.VarTP. grdImpC copies the grdImp headers only for "S" with more than one component
        ' and for "RE", the cases where FillGrid can use it.
        grdImp.Columns(1).HeaderText = Msg(124, -1)
        grdImp.Columns(2).HeaderText = Msg(121, -1)
        grdImp.Columns(3).HeaderText = Msg(721, -1)

        Select Case UCase(PAR.VarTP)
            Case "S"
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
                grdImpC.Columns(0).HeaderText = Msg(105, -1) 'Stechiometricky koeficient
                grdImpC.Columns(1).HeaderText = grdImp.Columns(1).HeaderText
                grdImpC.Columns(2).HeaderText = grdImp.Columns(2).HeaderText
                grdImpC.Columns(3).HeaderText = grdImp.Columns(3).HeaderText
            Case "HTC"
                grdImp.Columns(0).HeaderText = Msg(542, -1)
            Case "Q"
                grdImp.Columns(0).HeaderText = Msg(542, -1)
            Case "QMIN"
                grdImp.Columns(0).HeaderText = Msg(1585, -1).Replace("&", "")
        End Select
    End Sub
    Sub SetButtons()
        Dim IsSet = Grid_RowIsSet(grdImp, L_RowIdx, L_ColIdx)
        If IsSet = False Then Exit Sub

    End Sub

    Sub DBGrid_Resize()
        Dim i As Integer
        Dim W As Integer

        ' Column widths are 20, 50, 10 and 20 percent of the width minus 16. With a width of 500,
        ' W = 484 gives 97, 242, 48 and 97, which adds up to 484.
        W = grdImp.Width - 16

        grdImp.Columns(0).Width = CInt(0.2 * W)
        grdImp.Columns(1).Width = CInt(0.5 * W)
        grdImp.Columns(2).Width = CInt(0.1 * W)
        grdImp.Columns(3).Width = CInt(0.2 * W)

        For i = 0 To grdImp.ColumnCount - 1
            grdImp.Columns(i).ReadOnly = True
        Next i

        ' grdImpC gets the same widths as grdImp only while it is in use. Both grids are always
        ' made read-only, so cells can only be selected, never edited.
        If L_ConcUsed Then
            grdImpC.Columns(0).Width = grdImp.Columns(0).Width
            grdImpC.Columns(1).Width = grdImp.Columns(1).Width
            grdImpC.Columns(2).Width = grdImp.Columns(2).Width
            grdImpC.Columns(3).Width = grdImp.Columns(3).Width
        End If
        For i = 0 To grdImpC.ColumnCount - 1
            grdImpC.Columns(i).ReadOnly = True
        Next i

    End Sub

    Sub FillGrid()
        ' The tab name becomes PAR.VarTP, which Resize, DBGrid_Desc and the click handlers then
        ' use for the category. SelectedIndex must be valid here, which tabImp_Selected ensures.
        PAR.VarTP = tabImp.TabPages(tabImp.SelectedIndex).Name

        L_ConcUsed = False
        Select Case PAR.VarTP
            Case "S"
                ' The second grid is used for "S" only with more than one component and BDT.Strm.n
                ' above BDT.nEnS, and for "RE" only when reactions and reaction nodes both exist.
                L_ConcUsed = BDT.C.n > 1 And BDT.Strm.n - BDT.nEnS > 0
                Call Read_Rates(PAR.VarTP, PAR.VarIdx, BDT.Strm.ID, Rate2D)
            Case "T"
                Call Read_Rates(PAR.VarTP, PAR.VarIdx, BDT.T.ID, Rate2D)
            Case "P"
                Call Read_Rates(PAR.VarTP, PAR.VarIdx, BDT.P.ID, Rate2D)
            Case "X"
                Call Read_Rates(PAR.VarTP, PAR.VarIdx, BDT.X.ID, Rate2D)
            Case "EPS"
                Call Read_Rates(PAR.VarTP, PAR.VarIdx, BDT.Eps.ID, Rate2D)
            Case "V"
                Call Read_Rates(PAR.VarTP, PAR.VarIdx, BDT.A.ID, Rate2D)
            Case "RE"
                L_ConcUsed = BDT.Reac.n > 0 And BDT.RNode.n > 0
                Call Read_Rates(PAR.VarTP, PAR.VarIdx, BDT.Node.ID, Rate2D)
            Case "HTC"
                Call Read_Rates(PAR.VarTP, PAR.VarIdx, BDT.Exch.ID, Rate2D)
            Case "Q"
                Call Read_Rates(PAR.VarTP, PAR.VarIdx, BDT.Exch.ID, Rate2D)
            Case "QMIN"
                Call Read_Qmin(Rate2D)
        End Select

        cmdAddC.Visible = L_ConcUsed
        grdImpC.Visible = L_ConcUsed
        lblQtyC.Visible = L_ConcUsed

        If PAR.VarTP = "RE" Then
            ' The first row becomes the current rate row, keyed as a node for "RE". Setting
            ' L_RatePos_Old to the same value stops the first click on row 0 from reloading the
            ' second grid.
            L_RatePos = GetVarPos("N", Rate2D(0, 0), "")
        Else
            L_RatePos = GetVarPos(PAR.VarTP, Rate2D(0, 0), "")
        End If
        cmdAdd.Visible = True
        If L_ConcUsed Then
            If PAR.VarTP = "S" Then
            ElseIf PAR.VarTP = "RE" Then
                cmdAdd.Visible = False
            End If
        End If

        L_RatePos_Old = L_RatePos
        If PAR.VarTP = "S" Then
            lblQtyC.Text = GetConcLabelCaption(L_RatePos, False)
            lblQtyC.ForeColor = GetConcLabelColor(L_RatePos)
            Call Load_Concs(L_RatePos, Conc2D)
            If L_ConcUsed Then
                ' L_ConcPos is set only while it is still 0 or belongs to another category, so
                ' an earlier choice survives a switch between tabs.
                If L_ConcPos = 0 Or L_ConcTP <> "S" Then
                    L_ConcPos = GetVarPos("C", "", Conc2D(0, 0))
                End If
                L_ConcTP = "S"
                Call DBGrid_Prop(grdImpC, Conc2D)
            End If
        ElseIf PAR.VarTP = "RE" Then
            lblQtyC.Text = GetReacCaption(L_RatePos)
            Call Load_Reacs(L_RatePos, Conc2D)
            If L_ConcUsed Then
                If L_ConcPos = 0 Or L_ConcTP <> "RE" Then
                    L_ConcPos = GetVarPos("RE", BDT.Node.ID(L_RatePos), Conc2D(0, 0))
                End If
                L_ConcTP = "RE"
                Call DBGrid_Prop(grdImpC, Conc2D)
            End If
        End If

        Call FillRows(grdImp, Rate2D)

        If L_ConcUsed Then Call FillRows(grdImpC, Conc2D)

        Call DBGrid_Desc()
        Call DBGrid_Resize()
        Exit Sub
    End Sub

    Sub FillRows(Grd As DataGridView, Arr2D(,) As String)
        Grd.BackgroundColor = BackColor

        If IsArrayOK(Arr2D) = False Then Exit Sub

        With Grd
            .Rows.Clear()
            ' The If operator treats a Nothing first cell as "". A blank first cell marks an empty
            ' array, so the grid is left cleared.
            If If(Arr2D(0, 0), "").Trim = "" Then Exit Sub
            Dim i As Integer
            ' Cell j of each new row gets column j of the array, so the grid must have at least as
            ' many columns as the array's second dimension.
            For i = 0 To Arr2D.GetUpperBound(0)
                Dim iRow As Integer = .Rows.Add()
                With .Rows(iRow)
                    Dim j As Integer
                    For j = 0 To Arr2D.GetUpperBound(1)
                        .Cells(j).Value = Arr2D(i, j)
                    Next j
                End With
            Next i

            .ScrollBars = ScrollBars.Vertical
        End With
    End Sub

    Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
        ' Esc and F1 press the Cancel and Help buttons, so Esc goes through the same close prompt
        ' as Cancel. The base call still runs for normal key handling.
        If keyData = Keys.Escape Then
            cmdCancel.PerformClick()

        ElseIf keyData = Keys.F1 Then
            cmdHelp.PerformClick()
        End If

        Return MyBase.ProcessDialogKey(keyData)
    End Function

    Sub PrepareGroups(ByRef SelID As String)
        'Purpose: builds the INPUT and OUTPUT groups and fills them
        '         with the members stored for the simulation
        Dim SimID As Integer
        Dim CaptIn As String
        Dim CaptOut As String
        Dim VarTP As String
        Dim i As Integer
        Dim iTmp As Integer
        Dim jTmp As Integer
        Dim nVars As Integer
        Dim aVar() As String
        Dim aSVar() As String
        ' With Like, "?" matches exactly one character, so only a three-character ID such as "<5>"
        ' counts as a macro. SEL.SelID is then replaced by the text GetSubstring takes from
        ' between "<" and ">", and the groups stay empty.
        Dim IsSimMacro = Microsoft.VisualBasic.CompilerServices.LikeOperator.LikeString(SEL.SelID, "<?>", CompareMethod.Binary)
        If IsSimMacro Then
            SEL.SelID = GetSubstring(SEL.SelID, "<", ">", 0, 0)
        End If

        ' Exactly two groups are created every time, INPUT at position 1 and OUTPUT at position 2;
        ' GroupsAccepted and ConvertGroup rely on these positions.
        BDT.Group.n = 2
        RedimPresG(0)
        RedimPresG(BDT.Group.n)

        BDT.Group.ID(1) = "INPUT"
        BDT.Group.ID(2) = "OUTPUT"

        If IsSimMacro Then Exit Sub

        CaptIn = ""
        CaptOut = ""
        VarTP = ""

        ' Empty arrays, so UBound is -1 and the loops skip if LineDemount adds nothing.
        ReDim aVar(-1)
        ReDim aSVar(-1)

        SimID = CInt(Val(SEL.SelID))
        Call SIM_Load(SimID, "INPUT", CaptIn)
        Call LineDemount(CaptIn, aVar, ",", "")
        nVars = UBound(aVar)
        ' The split items are read from index 1 to UBound, so element 0 is never read. Each item
        ' is parsed into type, first index and an optional second index, which is stored in slot 2
        ' only when it is above 0.
        For i = 1 To nVars
            Call AnalSimVariable(aVar(i), VarTP, iTmp, jTmp)
            BDT.Group.Memb(1, i, 0) = VarTP
            BDT.Group.Memb(1, i, 1) = iTmp.ToString
            If jTmp > 0 Then BDT.Group.Memb(1, i, 2) = jTmp.ToString
        Next i
        Call SIM_Load(SimID, "OUTPUT", CaptOut)
        Call LineDemount(CaptOut, aSVar, ",", "")
        nVars = UBound(aSVar)
        For i = 1 To nVars
            Call AnalSimVariable(aSVar(i), VarTP, iTmp, jTmp)
            BDT.Group.Memb(2, i, 0) = VarTP
            BDT.Group.Memb(2, i, 1) = iTmp.ToString
            If jTmp > 0 Then BDT.Group.Memb(2, i, 2) = jTmp.ToString
        Next i
    End Sub

    Sub AnalSimVariable(VarID As String, ByRef QTP As String, ByRef Idx As Integer, ByRef Idx2 As Integer)
        Dim PosDelim1 As Integer
        Dim PosDelim2 As Integer
        Dim ipos As Integer
        Dim sTxt As String
        Dim iTmp As Integer
        Dim jTmp As Integer
        Dim Pos2 As Integer
        Dim Pos1 As Integer

        'definice VarID je ve ZH-syntaxi [Var<Rate>]
        'chci vezmout prvek s [X<Rate>]
        If VarID.Substring(0, 1) <> "[" Then VarID = "[" & VarID & "]"
        VarID = ConvertReferences(VarID, True)
        QTP = GetSubstring(VarID, "[", "<", ipos, 0)
        sTxt = GetSubstring(VarID, "<", ">", PosDelim2, 0)
        PosDelim1 = InStr(sTxt, ":")
        Select Case QTP
            Case "C"
                ' For a pair "2:5", PosDelim1 is 2: Mid from position 3 gives 5 and the first
                ' character gives 2, so Idx = 2 and Idx2 = 5. Val reads only leading digits, so
                ' text that is not a number gives 0.
                jTmp = CInt(Val(Mid(sTxt, PosDelim1 + 1)))
                iTmp = CInt(Val(sTxt.Substring(0, PosDelim1 - 1)))
                Idx = iTmp
                Idx2 = jTmp
                Exit Sub

            Case "RE", "NR"
                Pos2 = CInt(Val(Mid(sTxt, PosDelim1 + 1)))
                Pos1 = CInt(Val(sTxt.Substring(0, PosDelim1 - 1)))
                Idx = Pos1
                Idx2 = Pos2
                Exit Sub

            Case Else
                ' Other types carry one index: "3" gives Idx = 3 and Idx2 = 0.
                Idx = CInt(Val(sTxt))
                Idx2 = 0
        End Select
    End Sub

    Function GroupsAccepted(ByRef SelID As String) As Boolean
        Dim SimID As Integer
        Dim MemberCountIN As Integer
        Dim MemberCountOUT As Integer
        Dim InputMembers As String
        Dim OutputMembers As String

        SimID = CInt(Val(SelID))
        MemberCountIN = GetNGM(1)
        MemberCountOUT = GetNGM(2)

        ' SimID is 0 when SelID does not start with a number. Nothing is saved if either group is
        ' empty or there is no valid ID; otherwise both strings are saved and the result needs
        ' both to be non-empty.
        If MemberCountIN = 0 Or MemberCountOUT = 0 Or SimID = 0 Then
            Return False
        End If

        Call ConvertGroup(1, InputMembers)
        Call SIM_Save(SimID, "INPUT", InputMembers)

        Call ConvertGroup(2, OutputMembers)
        Call SIM_Save(SimID, "OUTPUT", OutputMembers)

        Return InputMembers <> "" And OutputMembers <> ""
    End Function

    Sub ConvertGroup(GroupPos As Integer, ByRef Hodnota As String)
        Dim i As Integer
        Dim ipos As Integer
        Dim NamesTP() As String
        Dim NamesID() As String
        Dim StrTP As String
        Dim StrID As String

        Hodnota = ""
        Call GroupMembers(GroupPos, NamesTP, NamesID)

        ' Each member adds ",TYPE<ID>". For "C<S>" and "R<N>" the bracket part and the text before
        ' position ipos are written as "bracket:before", and "R<N>" is stored as "NR", the form
        ' AnalSimVariable reads back.
        For i = 0 To UBound(NamesTP)
            Select Case NamesTP(i)
                Case "C<S>"
                    StrTP = GetSubstring(NamesID(i), "<", ">", ipos, 0)
                    StrID = NamesID(i).Substring(0, ipos - 1)
                    Hodnota = Hodnota & ",C<" & StrTP & ":" & StrID & ">"
                Case "R<N>"
                    StrTP = GetSubstring(NamesID(i), "<", ">", ipos, 0)
                    StrID = NamesID(i).Substring(0, ipos - 1)
                    Hodnota = Hodnota & ",NR<" & StrTP & ":" & StrID & ">"
                Case Else
                    Hodnota = Hodnota & "," & NamesTP(i) & "<" & NamesID(i) & ">"
            End Select
        Next i
        ' Mid from position 2 drops the leading comma, e.g. ",T<1>,P<2>" becomes "T<1>,P<2>"; an
        ' empty group gives "".
        Hodnota = Mid(Hodnota, 2)
    End Sub

End Class
End Namespace
#End Region 'frmSimul - I34A
