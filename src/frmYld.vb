' Drives a three-tab dialog for yield reports. Tab 0 builds new Excel reports: a yield group from
' lstBooks0, its members from lstSheets0 and a period from lstDates0 or the opening and closing
' labels. Tab 1 lists saved reports in the private or shared folder and opens or deletes them. Tab
' 2 edits yield groups in BDT.Yield, adding, removing and reordering node variables in each group.
' Load clones BDT into BDT_Old, cmdOK refreshes that snapshot, and FormClosing restores it on any
' other close. The shared IgnoreClick flag stops handlers from reacting while code changes
' selections, and G_PathToXlsAct picks the folder that every book list reads.
Imports OfficeOpenXml
Namespace Torlafen.Net
Partial Public Class frmYld

    ''' <summary>
    ''' Position of the node variable from GetVarPos("N", ...), or 0 when Rate2D holds no entry;
    ''' Load, ListBooks(2) and cmdAdd set it.
    ''' </summary>
    Private L_RatePos As Integer
    ''' <summary>
    ''' L_ExcelUsed is True only when EPPlus is unavailable and G_Bits is 32. It decides whether the
    ''' book lists close and recreate Excel workbooks around each click.
    ''' </summary>
    Private L_Activated As Boolean, L_ExcelUsed As Boolean
    ''' <summary>
    ''' Node variable table from Univ_Array("N"); its rows feed lvwTag0 and its first cell seeds
    ''' L_RatePos.
    ''' </summary>
    Private Rate2D(,) As String
    ''' <summary>
    ''' Snapshot of BDT taken when the form loads; FormClosing compares against it and copies it
    ''' back unless the form closes with OK.
    ''' </summary>
    Private BDT_Old As TypeBDT = New TypeBDT
    ''' <summary>
    ''' Radio buttons indexed by tab page (0 or 1), so tabRep_Selected can check the private or
    ''' public option of the current tab by index.
    ''' </summary>
    Private L_optPriv() As RadioButton, L_optPubl() As RadioButton
    Private Sub frmYld_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' From here any runtime error jumps to ErrorHandler, which restores the cursor and returns
        ' Cancel.
        On Error GoTo ErrorHandler

        ' The form needs either EPPlus or a 32-bit process. Otherwise it beeps and leaves before
        ' the wait cursor is set, so nothing needs undoing.
        If G_Bits <> 32 And Not G_EPPlus Then
            ErrBeep()
            Exit Sub
        End If

        CursorWait2Current()

        Font = GetFontObj(Font, CFG.Charset, CFG.FName)

        L_Activated = False

        ' The snapshot taken here is what FormClosing compares against and restores when the form
        ' is not closed with OK.
        BDT_Old = CloneObj(BDT)
        ' "N" is the variable type that cmdAdd later passes to AddYieldMember, matching the "N"
        ' used for Univ_Array and GetVarPos.
        PAR.VarTP = "N"

        L_optPubl = New RadioButton() {optPubl0, optPubl1}
        L_optPriv = New RadioButton() {optPriv0, optPriv1}

        ' A 1x1 array with an empty cell, so the later reads of Rate2D(0, 0) have a cell to check
        ' even when Univ_Array is never called.
        ReDim Rate2D(0, 0)
        Rate2D(0, 0) = ""

        ' Without node variables there is nothing to put into a yield group, so the form shows a
        ' message and unloads.
        If BDT.Node.n > 0 Then
            Univ_Array("N", Rate2D)
            SortAndOrderArray(0, Rate2D, 0)
            ' The second column is 22 pixels narrower than lblDesc, the same margin frmYld_Resize
            ' keeps.
            If Not FillListView(lvwTag0, Rate2D, {lblNode.Width, lblDesc.Width - 22}) Then
                ErrBeep()
            End If
        Else

            ShowError(Msg(595))
            UnloadForm(Me)
            Exit Sub
        End If

        ' EPPlus wins when present: the empty first branch leaves L_ExcelUsed False. Only a 32-bit
        ' process without EPPlus uses Excel automation.
        L_ExcelUsed = False
        If G_EPPlus Then
        ElseIf G_Bits = 32 Then
            L_ExcelUsed = True
        End If

        If L_ExcelUsed Then
            ' Any running Excel instance is closed before the Excel object is checked; a failed
            ' check ends loading through ErrorHandler with Cancel.
            QuitExcel()
            Dim ErrText As String = ""
            If Not IsExcelObjOK(ErrText) Then
                ErrBeep()
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
                ' Err.Number is still 0 on this jump, so ErrorHandler only restores the cursor;
                ' DialogResult is already Cancel.
                GoTo ErrorHandler
            End If
        End If

        ' The history must be open and the sources provided. Each failure cancels the same way,
        ' skipping the rest of the setup.
        If Not IsHistOpen() Then Me.DialogResult = Windows.Forms.DialogResult.Cancel : GoTo ErrorHandler

        Dim OpenOk As Boolean
        ProvideSources(Nothing, OpenOk)
        If Not OpenOk Then Me.DialogResult = Windows.Forms.DialogResult.Cancel : GoTo ErrorHandler

        ' Lists start in the private folder; tabRep_Selected reads this path to choose between the
        ' private and public lists.
        G_PathToXlsAct = PathTo.UserYield

        ' Only user ID "ADMIN" or rank "7" may switch tab 0 to the shared folder.
        optPubl0.Enabled = USR.ID = "ADMIN" Or USR.Rank = "7"
        ' The closing-day option starts checked and the globals are set directly, so they match
        ' the controls whatever IgnoreClick holds.
        optClose0.Checked = True
        G_PlusClosingDay = True
        G_PlusMeasuredData = False

        On Error GoTo ErrorHandler
        FillYield(cboGroup)

        DescForm()
        IgnoreClick = False
        ' Setting -1 first makes the next assignment change the index even when PAR.TabIdx already
        ' equals the current page, so tabRep_Selected fills the lists. That handler returns at
        ' once for a negative page.
        With tabRep
            .SelectedIndex = -1
            .SelectedIndex = PAR.TabIdx
        End With

        ' Index 0 of cboGroup is the entry with no stored group: its handler clears lstGM, and
        ' cmdSave creates a new group from it. The first stored group, at index 1, is chosen when
        ' one exists.
        cboGroup.SelectedIndex = 0
        If cboGroup.Items.Count > 1 Then
            cboGroup.SelectedIndex = 1
            If lstGM.Items.Count > 0 Then lstGM.SelectedIndex = 0
        End If

        L_RatePos = 0
        ' Rate2D was sorted above, so the first row decides the initial L_RatePos.
        If Rate2D(0, 0) <> "" Then
            L_RatePos = GetVarPos("N", Rate2D(0, 0), "")
        End If

        IgnoreClick = False

        L_Activated = True

        ' Sizes the list view columns now that the list has been filled.
        frmYld_Resize(Nothing, Nothing)
        CenterToParent()
' Normal completion falls through here as well, so the cursor is always restored. Err.Number is
' nonzero only after a real runtime error.
ErrorHandler:
        CursorDefault2Current()
        If Err.Number <> 0 Then
            ErrBeep()
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If
    End Sub
    ''' <summary>
    ''' Keeps lblDesc directly right of lblNode across the rest of the list view, and stretches
    ''' column 1 to fill the remaining width less 22. Example: width 400 and column 0 at 120 give
    ''' column 1 a width of 258. Before FillListView creates two columns, only the labels move.
    ''' </summary>
    Private Sub frmYld_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        lblDesc.Left = lblNode.Left + lblNode.Width
        lblDesc.Width = lvwTag0.Width - lblNode.Width
        If lvwTag0.Columns.Count < 2 Then Exit Sub
        lvwTag0.Columns(1).Width = lvwTag0.Width - lvwTag0.Columns(0).Width - 22
    End Sub
    ''' <summary>
    ''' With OK, BDT keeps its edits; cmdOK has already refreshed BDT_Old. On any other close,
    ''' changes found by IsBDTChanged need a Yes to be dropped. Without changes BDT is still
    ''' restored from the snapshot.
    ''' </summary>
    Private Sub frmYld_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If Me.DialogResult = Windows.Forms.DialogResult.OK Then
            QuitExcel()
        Else
            TSK.TaskChanged = IsBDTChanged(BDT_Old, "", Nothing)
            If TSK.TaskChanged Then
                Dim coMsg As String = Msg(894, -1) & vbCrLf & Msg(938, -1)
                If MsgBox(coMsg, MsgBoxStyle.YesNo + MsgBoxStyle.Question, Me.Text) <> vbYes Then
                    ' Answering No keeps the form open: both the close and the pending dialog
                    ' result are cancelled.
                    Me.DialogResult = System.Windows.Forms.DialogResult.None
                    e.Cancel = True
                    Exit Sub
                End If
            End If

            QuitExcel()
            ' Restores the data as it was at load and gives TSK.TaskChanged back its earlier
            ' value.
            BDT = CloneObj(BDT_Old)
            TSK.TaskChanged = TaskChangedOld
        End If
    End Sub
    Private Sub tabRep_Selected(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TabControlEventArgs) Handles tabRep.Selected
        ' A negative page index comes from the -1 step in Load; no list is filled for it.
        If e.TabPageIndex < 0 Then Exit Sub
        ' PAR.TabIdx keeps the page, and Load reselects it the next time the form opens.
        ' NewReportsOnly is True only while page 0 is shown.
        PAR.TabIdx = tabRep.SelectedIndex
        NewReportsOnly = PAR.TabIdx = 0
        Dim PublicRep As Boolean = G_PathToXlsAct = PathTo.SharedYield
        ' The radio buttons are checked with IgnoreClick set, so their handlers do not refill the
        ' list. FillPublList or FillPrivList does it directly, and only pages 0 and 1 have these
        ' buttons.
        IgnoreClick = True
        If PublicRep Then
            If PAR.TabIdx < 2 Then L_optPubl(PAR.TabIdx).Checked = True
            FillPublList(PAR.TabIdx)
        Else
            If PAR.TabIdx < 2 Then L_optPriv(PAR.TabIdx).Checked = True
            FillPrivList(PAR.TabIdx)
        End If
        IgnoreClick = False
        Select Case PAR.TabIdx
            ' Page 0 lists the history dates without the first item, so list index i pairs with
            ' DHCR.TM(i + 1) in SetRepDates. The period labels start from G_PeriodStart and
            ' G_PeriodEnd when those are set.
            Case 0 : CreateHistDates() : FillInList(lstDates0, DHCR.DT)
                If lstDates0.Items.Count > 0 Then lstDates0.Items.RemoveAt(0)
                lblOpening20.Text = "" : lblClosing20.Text = ""
                If G_PeriodStart > Date.MinValue Then lblOpening20.Text = GetAppDate(G_PeriodStart)
                If G_PeriodEnd > Date.MinValue Then lblClosing20.Text = GetAppDate(G_PeriodEnd)
                If G_PlusMeasuredData Then
                    chkPlusMsrd0.Checked = True
                Else
                    chkPlusMsrd0.Checked = False
                End If
            Case 1 : ListBooks(1)
            Case 2 : ListBooks(2)
        End Select

        ' Captions, column widths and the button set all depend on the page, so they are refreshed
        ' after every switch.
        DescForm()
        frmYld_Resize(Nothing, Nothing)
        SetRepButtons()

        MessBar(Me, "", 4)
    End Sub
    Private Sub lvwTag0_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvwTag0.DoubleClick
        ' A double click or Enter on a variable adds it to the current group, as cmdAdd does.
        cmdAdd.PerformClick()
    End Sub
    Private Sub lvwTag0_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles lvwTag0.KeyPress
        Dim KeyCode As Integer = Asc(e.KeyChar)
        ' Asc of Enter is 13, the value of Keys.Enter, so only Enter passes.
        If KeyCode <> Keys.Enter Then Exit Sub
        cmdAdd.PerformClick()
    End Sub
    Private Sub lvwTag0_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwTag0.SelectedIndexChanged
    End Sub
    ''' <summary>
    ''' Adds the selected node variable to the group named in cboGroup. GetVectorIdx returns 0 when
    ''' no stored group has that name, as for the index-0 entry. cmdSave_Click then asks for a name
    ''' and creates the group; if it still cannot be found, nothing is added.
    ''' </summary>
    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        If lvwTag0.SelectedIndices Is Nothing OrElse lvwTag0.SelectedIndices.Count = 0 Then Exit Sub
        Dim L_CurCorrIdx As Integer, MemberIdx As Integer

        Dim CurItem As ListViewItem = lvwTag0.SelectedItems(0)
        Dim RateTx As String = CurItem.Text

        L_RatePos = GetVarPos("N", RateTx, "")
        Dim GroupName As String = cboGroup.Text
        L_CurCorrIdx = GetVectorIdx(1, GroupName, BDT.Yield.ID)
        If L_CurCorrIdx = 0 Then
            cmdSave_Click(Nothing, Nothing)
            GroupName = cboGroup.Text
            L_CurCorrIdx = GetVectorIdx(1, GroupName, BDT.Yield.ID)
            If L_CurCorrIdx = 0 Then Exit Sub
        End If
        ' Str puts a leading space before positive numbers, and Trim removes it, so position 5 is
        ' passed as "5". MemberIdx comes back 1-based.
        AddYieldMember(L_CurCorrIdx, PAR.VarTP, Trim(Str(L_RatePos)), "", MemberIdx)
        FillYieldMembers(lstGM, L_CurCorrIdx)

        ' IgnoreClick is held as an Integer here (True becomes -1) and turned back into a Boolean
        ' with <> 0, so the flag is restored unchanged.
        Dim OldIgnoreClick As Integer = IgnoreClick
        IgnoreClick = True

        lstGM.SelectedIndex = MemberIdx - 1

        IgnoreClick = OldIgnoreClick <> 0
        SetRepButtons()
    End Sub
    Private Sub cboGroup_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboGroup.SelectedIndexChanged
        ' When code changes the combo, for example while cmdSave reselects a renamed group, the
        ' member list is not reloaded.
        If IgnoreClick Then Exit Sub

        If cboGroup.SelectedIndex = 0 Then
            ' The index-0 entry has no members. The empty Tag makes cmdSave copy from index
            ' Val("") = 0.
            lstGM.Items.Clear()
            lstGM.Tag = ""
        Else
            Dim L_CurCorrIdx As Integer
            Dim GroupName As String = cboGroup.Text
            L_CurCorrIdx = GetVectorIdx(1, GroupName, BDT.Yield.ID)
            FillYieldMembers(lstGM, L_CurCorrIdx)

            If lstGM.Items.Count = 0 Then Exit Sub

            Dim OldIgnoreClick As Integer = IgnoreClick
            IgnoreClick = True

            ' Selects the first member without firing lstGM's handler; SetRepButtons then runs
            ' once.
            lstGM.SelectedIndex = 0

            IgnoreClick = OldIgnoreClick <> 0
            SetRepButtons()
        End If
    End Sub
    Private Sub lstGM_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstGM.SelectedIndexChanged
        If IgnoreClick Then Exit Sub
        SetRepButtons()
    End Sub
    ''' <summary>
    ''' Escape clears the book selection, the remembered book in Tag and the template list, leaving
    ''' lstBooks0 with no sheets shown.
    ''' </summary>
    Private Sub lstBooks0_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles lstBooks0.KeyPress
        Dim KeyCode As Integer = Asc(e.KeyChar)
        If KeyCode <> Keys.Escape Then Exit Sub
        With lstBooks0
            If .SelectedIndex > -1 Then .ClearSelected()
            .Tag = ""
        End With
        lstSheets0.Items.Clear()
        SetRepButtons()
    End Sub
    ''' <summary>
    ''' With Excel automation, open workbooks are closed and a fresh one is added before a click is
    ''' handled. Tag holds the book whose members are shown, so they are listed again only for a
    ''' different book or an empty sheet list. Several selected books show no members.
    ''' </summary>
    Private Sub lstBooks0_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstBooks0.MouseUp
        If L_ExcelUsed Then
            CloseWBooks(G_Excel)
            AddWBook(G_Wkb)
        End If

        If e.Button <> MouseButtons.Left Then Exit Sub

        Dim ItemIdx As Integer, SelNr As Integer
        Dim PageIdx As Integer = 0
        If IsNothing(lstBooks0.Tag) Then lstBooks0.Tag = ""
        ' As its use in ListSheets and CreateReports shows, ItemSelected returns the first
        ' selected index in ItemIdx and the number of selected items in SelNr.
        If Not ItemSelected(lstBooks0, ItemIdx, SelNr) Then
            If PageIdx = 2 Then
                If lstSheets0.Items.Count > 0 Then
                    lstSheets0.Items.Clear()
                End If
                lstBooks0.Tag = ""
            Else
                ErrBeep()
            End If
        ElseIf SelNr = 1 Then
            If PageIdx = 0 Then
                If lstBooks0.Items(lstBooks0.SelectedIndex).ToString <> lstBooks0.Tag.ToString Then
                    ListSheets(0)
                    lstBooks0.Tag = lstBooks0.Items(lstBooks0.SelectedIndex)
                ElseIf lstSheets0.Items.Count < 1 Then
                    ListSheets(0)
                End If
            End If
        ElseIf SelNr > 1 Then 'Zvoleno vice polozek od jednou
            If lstSheets0.Items.Count > 0 Then lstSheets0.Items.Clear()
            lstBooks0.Tag = ""
        End If
        ' Workbooks opened while the members were listed are closed again.
        CloseWBooks(G_Excel)
        SetRepButtons()
    End Sub
    Private Sub lstBooks0_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstBooks0.SelectedIndexChanged
    End Sub
    Private Sub lstSheets0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstSheets0.Click
        SetRepButtons()
    End Sub
    Private Sub lstSheets0_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles lstSheets0.KeyPress
        Dim KeyCode As Integer = Asc(e.KeyChar)
        If KeyCode <> Keys.Escape Then Exit Sub
        With lstSheets0
            If .SelectedIndex > -1 Then .ClearSelected()
        End With
        SetRepButtons()
    End Sub
    Private Sub lstSheets0_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstSheets0.SelectedIndexChanged
    End Sub
    Private Sub lstDates0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstDates0.Click
        If IgnoreClick Then Exit Sub
        SetRepButtons()
    End Sub
    Private Sub lstDates0_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lstDates0.KeyUp
        ' Escape clears both the dates and the period labels, which disables cmdNew. Other keys,
        ' such as arrow moves, recompute the period from the selection.
        If e.KeyCode = Keys.Escape Then
            lstDates0.ClearSelected()
            lblOpening20.Text = "" : lblClosing20.Text = ""
            SetRepButtons()
        Else
            SetRepDates(0)
            SetRepButtons()
        End If
    End Sub
    Private Sub lstDates0_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstDates0.MouseUp
        If e.Button <> MouseButtons.Left Then Exit Sub

        ' In single-selection mode the Click handler covers mouse selection, so the period is
        ' recomputed only in multi-selection mode.
        If lstDates0.SelectionMode = SelectionMode.One Then Exit Sub

        SetRepDates(0)
        SetRepButtons()
    End Sub
    Private Sub lstDates0_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstDates0.SelectedIndexChanged
    End Sub
    ''' <summary>
    ''' Offers a default opening time: the last DHCR.TM entry moved forward by BDT.DayHour1 hours
    ''' (today if the array is not usable), so a last entry at midnight with DayHour1 "6" gives
    ''' 06:00 that day. Text already in lblOpening20 takes precedence.
    ''' </summary>
    Private Sub cmdOpening0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOpening0.Click
        Dim coUB As Integer, coDM As Date, coDate As String
        If IsArrayOK(DHCR.TM) Then
            coUB = UBound(DHCR.TM)
            coDM = DHCR.TM(coUB)
            If IsNothing(coDM) Then coDM = Now.Date
            coDM = DateAdd("H", Val(BDT.DayHour1), coDM)
            coDate = GetAppDateTimeShort(coDM, False)
        Else
            coDate = GetAppDateTimeShort(DateAdd("H", Val(BDT.DayHour1), Now.Date), False)
        End If
        If lblOpening20.Text <> "" Then coDate = lblOpening20.Text

        Dim OldBalStep As Integer = BDT.BalStep
        ' BalStep is set to BalLat only for the DefineDate call, and the flag passed to it is
        ' evaluated after that change. The old step is put back afterwards, whether or not a date
        ' was accepted.
        BDT.BalStep = eBalStep.BalLat
        If DefineDate(lblOpening0.Text, (BDT.BalStep = eBalStep.BalDay) And (Val(BDT.DayHour1) = 0), True, coDate) Then
            lblOpening20.Text = coDate
            IgnoreClickOld = IgnoreClick
            IgnoreClick = True
            ' Marks the list dates inside the chosen period; IgnoreClick keeps lstDates0's
            ' handlers from reacting to those selections.
            UpdateDateSelect()
            IgnoreClick = IgnoreClickOld
            SetRepButtons()
        End If
        BDT.BalStep = OldBalStep
    End Sub
    ''' <summary>
    ''' The default closing time is the start of the day after the last DHCR.TM entry, shifted by
    ''' DayHour1. Without usable history dates it comes from GetLatestEndDtm. A closing label
    ''' already shown overrides either default.
    ''' </summary>
    Private Sub cmdClosing0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClosing0.Click
        Dim coUB As Int32, coDM As Date, coDate As String
        If IsArrayOK(DHCR.TM) Then
            coUB = UBound(DHCR.TM)
            coDM = DHCR.TM(coUB)
            If IsNothing(coDM) Then coDM = Now.Date
            coDM = DateAdd("H", Val(BDT.DayHour1), coDM)
            coDM = GetBegDtm(DateAdd("D", 1, coDM))
            coDate = GetAppDateTimeShort(coDM, False)
        Else
            coDate = GetAppDateTimeShort(GetLatestEndDtm(10, Nothing), False)
        End If
        If lblClosing20.Text <> "" Then coDate = lblClosing20.Text
        Dim OldBalStep As Integer = BDT.BalStep
        BDT.BalStep = eBalStep.BalLat
        If DefineDate(lblClosing0.Text, (BDT.BalStep = eBalStep.BalDay) And (Val(BDT.DayHour1) = 0), True, coDate) Then
            lblClosing20.Text = coDate
            IgnoreClickOld = IgnoreClick
            IgnoreClick = True
            UpdateDateSelect()
            IgnoreClick = IgnoreClickOld
            SetRepButtons()
        End If
        BDT.BalStep = OldBalStep
    End Sub
    Private Sub optPriv0_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optPriv0.CheckedChanged
        If IgnoreClick Then Exit Sub
        ' A user click on the private option lists the private folder for page 0.
        FillPrivList(0)
    End Sub
    Private Sub optPubl0_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optPubl0.CheckedChanged
        If IgnoreClick Then Exit Sub
        FillPublList(0)
    End Sub
    Private Sub optPeriod0_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optPeriod0.CheckedChanged
        If IgnoreClick Then Exit Sub
        ' optPeriod0 and optClose0 form a pair, so either handler leaves G_PlusClosingDay True
        ' exactly when the closing day is included.
        G_PlusClosingDay = Not optPeriod0.Checked
    End Sub
    Private Sub optClose0_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optClose0.CheckedChanged
        If IgnoreClick Then Exit Sub
        G_PlusClosingDay = optClose0.Checked
    End Sub
    Private Sub chkPlusMsrd0_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkPlusMsrd0.CheckedChanged
        ' No IgnoreClick check here, so tabRep_Selected setting Checked writes the same value back
        ' to G_PlusMeasuredData.
        G_PlusMeasuredData = chkPlusMsrd0.Checked
    End Sub
    Private Sub lstBooks1_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles lstBooks1.KeyPress
        Dim KeyCode As Integer = Asc(e.KeyChar)
        ' Escape clears the report selection, the remembered report name and its sheet list.
        If KeyCode <> Keys.Escape Then Exit Sub

        With lstBooks1
            If .SelectedIndex > -1 Then .ClearSelected()
            .Tag = ""
        End With
        lstSheets1.Items.Clear()
        SetRepButtons()
    End Sub
    ''' <summary>
    ''' Same handling as lstBooks0_MouseUp, for saved reports. An index of -1 is skipped before
    ''' Items is read, and the closing CloseWBooks runs only with Excel automation.
    ''' </summary>
    Private Sub lstBooks1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstBooks1.MouseUp
        If L_ExcelUsed Then
            CloseWBooks(G_Excel)
            AddWBook(G_Wkb)
        End If

        If e.Button <> MouseButtons.Left Then Exit Sub

        Dim ItemIdx As Integer, SelNr As Integer
        Dim PageIdx As Integer = 0
        If IsNothing(lstBooks1.Tag) Then lstBooks1.Tag = ""
        If Not ItemSelected(lstBooks1, ItemIdx, SelNr) Then
            If PageIdx = 2 Then
                If lstSheets1.Items.Count > 0 Then
                    lstSheets1.Items.Clear()
                End If
                lstBooks1.Tag = ""
            Else
                ErrBeep()
            End If
        ElseIf SelNr = 1 Then
            If PageIdx = 0 Then
                Dim SelIdx As Integer = lstBooks1.SelectedIndex
                If SelIdx > -1 Then
                    If lstBooks1.Items(SelIdx).ToString <> lstBooks1.Tag.ToString Then
                        ' Lists the sheets or date codes of the clicked report and remembers the
                        ' report so a repeated click does not list it again.
                        ListSheets(1)
                        lstBooks1.Tag = lstBooks1.Items(SelIdx)
                    ElseIf lstSheets1.Items.Count < 1 Then
                        ListSheets(1)
                    End If
                End If
            End If
        ElseIf SelNr > 1 Then 'Zvoleno vice polozek od jednou
            If lstSheets1.Items.Count > 0 Then lstSheets1.Items.Clear()
            lstBooks1.Tag = ""
        End If
        If L_ExcelUsed Then CloseWBooks(G_Excel)
        SetRepButtons()

    End Sub
    Private Sub lstBooks1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstBooks1.SelectedIndexChanged
    End Sub
    Private Sub lstSheets1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstSheets1.Click
        SetRepButtons()
    End Sub
    Private Sub lstSheets1_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles lstSheets1.KeyPress
        Dim KeyCode As Integer = Asc(e.KeyChar)
        If KeyCode <> Keys.Escape Then Exit Sub
        With lstSheets1
            If .SelectedIndex > -1 Then .ClearSelected()
        End With
        SetRepButtons()
    End Sub
    Private Sub lstSheets1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstSheets1.SelectedIndexChanged
    End Sub
    Private Sub optPriv1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optPriv1.CheckedChanged
        If IgnoreClick Then Exit Sub
        FillPrivList(1)
    End Sub
    Private Sub optPubl1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optPubl1.CheckedChanged
        If IgnoreClick Then Exit Sub
        FillPublList(1)
    End Sub
    Private Sub cmdRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemove.Click
        Dim GroupIdx As Integer
        ' Members are 1-based here, so 0 means nothing is selected.
        Dim MemberIdx As Integer = lstGM.SelectedIndex + 1
        If MemberIdx = 0 Then Exit Sub
        Dim CorrIdx As Integer
        Dim GroupName As String = cboGroup.Text
        CorrIdx = GetVectorIdx(1, GroupName, BDT.Yield.ID)
        ' An unsaved group, found at index 0, is created first through cmdSave_Click; if it still
        ' has no index, nothing is removed.
        If CorrIdx = 0 Then
            cmdSave_Click(Nothing, Nothing)     'tim se pokus ulozit analizu
            GroupName = cboGroup.Text
            CorrIdx = GetVectorIdx(1, GroupName, BDT.Yield.ID)
            If CorrIdx = 0 Then Exit Sub
        End If
        DelYieldMember(CorrIdx, MemberIdx)
        lstGM.Items.RemoveAt(MemberIdx - 1)
        ' Keeps the selection at the same position, or on the new last item when the last one was
        ' removed: with 3 members, removing the 3rd selects index 1.
        If MemberIdx > lstGM.Items.Count Then MemberIdx = lstGM.Items.Count
        lstGM.SelectedIndex = MemberIdx - 1

        If lstGM.Items.Count = 0 Then
            ' When the group has no members left, its combo entry goes, and the same position or
            ' the new last entry is selected.
            GroupIdx = cboGroup.SelectedIndex
            'vyhozeni prazdne skupiny
            cboGroup.Items.RemoveAt(GroupIdx)
            lstGM.Items.Clear()
            lstGM.Tag = ""
            If GroupIdx > cboGroup.Items.Count - 1 Then GroupIdx = cboGroup.Items.Count - 1
            cboGroup.SelectedIndex = GroupIdx
        End If

        SetRepButtons()

    End Sub
    ''' <summary>
    ''' Moves the selected member up one place in BDT and in lstGM. The first member wraps around:
    ''' with 4 members, moving member 1 up swaps it with member 4.
    ''' </summary>
    Private Sub cmdUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUp.Click
        Dim CorrIdx As Integer, MemberIdx As Integer, SwapIdx As Integer, SwapTx As String
        If lstGM.Items.Count = 0 Then Exit Sub
        MemberIdx = lstGM.SelectedIndex + 1
        If MemberIdx = 0 Then Exit Sub

        SwapIdx = MemberIdx - 1
        If SwapIdx < 1 Then SwapIdx = lstGM.Items.Count

        Dim GroupName As String = cboGroup.Text
        CorrIdx = GetVectorIdx(1, GroupName, BDT.Yield.ID)
        If CorrIdx = 0 Then
            cmdSave_Click(Nothing, Nothing)     'tim se pokus ulozit analizu
            GroupName = cboGroup.Text
            CorrIdx = GetVectorIdx(1, GroupName, BDT.Yield.ID)
            If CorrIdx = 0 Then Exit Sub
        End If

        SwapYieldMembers(CorrIdx, MemberIdx, SwapIdx)

        ' The two list texts are swapped with IgnoreClick set, so lstGM's handler does not run
        ' midway. The selection then follows the moved member.
        IgnoreClick = True

        SwapTx = lstGM.Items(MemberIdx - 1).ToString
        lstGM.Items(MemberIdx - 1) = lstGM.Items(SwapIdx - 1)
        lstGM.Items(SwapIdx - 1) = SwapTx

        IgnoreClick = False

        lstGM.SelectedIndex = SwapIdx - 1
    End Sub
    ''' <summary>
    ''' Moves the selected member down one place; the last one wraps to position 1, so with 4
    ''' members member 4 swaps with member 1.
    ''' </summary>
    Private Sub cmdDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDown.Click
        Dim CorrIdx As Integer, MemberIdx As Integer, SwapIdx As Integer, SwapTx As String
        If lstGM.Items.Count = 0 Then Exit Sub
        MemberIdx = lstGM.SelectedIndex + 1
        If MemberIdx = 0 Then Exit Sub

        SwapIdx = MemberIdx + 1
        If SwapIdx > lstGM.Items.Count Then SwapIdx = 1
        Dim GroupName As String = cboGroup.Text
        CorrIdx = GetVectorIdx(1, GroupName, BDT.Yield.ID)

        If CorrIdx = 0 Then
            cmdSave_Click(Nothing, Nothing)     'tim se pokus ulozit analizu
            GroupName = cboGroup.Text
            CorrIdx = GetVectorIdx(1, GroupName, BDT.Yield.ID)
            If CorrIdx = 0 Then Exit Sub
        End If

        SwapYieldMembers(CorrIdx, MemberIdx, SwapIdx)

        IgnoreClick = True

        SwapTx = lstGM.Items(MemberIdx - 1).ToString
        lstGM.Items(MemberIdx - 1) = lstGM.Items(SwapIdx - 1)
        lstGM.Items(SwapIdx - 1) = SwapTx

        IgnoreClick = False

        lstGM.SelectedIndex = SwapIdx - 1
    End Sub
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' Refreshes the snapshot to the edited data. FormClosing takes its OK branch only when
        ' DialogResult is OK.
        BDT_Old = CloneObj(BDT)
    End Sub
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' When GroupClosed returns False the dialog stays open, as its result is left unchanged.
        If Not GroupClosed(G_Excel, Msg(1946, -1)) Then Exit Sub
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
    Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNew.Click
        ' A report needs both a selected group and at least one selected date. Only page 0 creates
        ' reports, after the same GroupClosed check as Cancel.
        If lstBooks0.SelectedIndices.Count = 0 Then Exit Sub
        If lstDates0.SelectedIndices.Count = 0 Then Exit Sub
        Select Case PAR.TabIdx
            Case 0
                If Not GroupClosed(G_Excel, Msg(1946, -1)) Then Exit Sub
                CreateReports()
            Case 1
            Case 2
        End Select
    End Sub
    Private Sub cmdEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEdit.Click
        Select Case PAR.TabIdx
            Case 0
            ' Page 1 opens the selected report with its sheets unlocked.
            Case 1 : OpenReport(1, True)
            Case 2
        End Select
    End Sub
    ''' <summary>
    ''' For a stored group (index above 0), RenameOK supplies the new name in CRTF.NameZ. For the
    ''' index-0 entry, IsNameOK supplies the new index in CRTF.VarIdx and the name. The group is
    ''' then created and filled by CopyYield from the index in lstGM.Tag. The combo is reloaded and
    ''' the group reselected by name.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        Dim CurCorrIdx As Integer
        Dim OldIdx As Integer = cboGroup.SelectedIndex
        Dim OldItemIdx As Integer
        If OldIdx > 0 Then
            Dim GroupName As String = cboGroup.Text
            CurCorrIdx = GetVectorIdx(1, GroupName, BDT.Yield.ID)
            If Not RenameOK("Y", CurCorrIdx) Then Exit Sub

            BDT.Yield.ID(CurCorrIdx) = CRTF.NameZ
            FillYield(cboGroup)
        Else
            If Not IsNameOK("Y", -1, "") Then Exit Sub
            CurCorrIdx = CRTF.VarIdx
            AddYield(CurCorrIdx)
            BDT.Yield.ID(CurCorrIdx) = CRTF.NameZ
            FillYield(cboGroup)
            ' Val of an empty Tag is 0, which is the source index CopyYield gets when the index-0
            ' entry was selected.
            OldItemIdx = CInt(Val(lstGM.Tag.ToString))
            CopyYield(OldItemIdx, CurCorrIdx)
            lstGM.Tag = Trim(Str(CurCorrIdx))
        End If

        ' OldIdx is reused to save IgnoreClick, so reselecting the group does not reload its
        ' members.
        OldIdx = IgnoreClick
        IgnoreClick = True
        cboGroup.SelectedIndex = GetObjectIdx(BDT.Yield.ID(CurCorrIdx), cboGroup)
        IgnoreClick = OldIdx <> 0
        SetRepButtons()
    End Sub
    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        Select Case PAR.TabIdx
            Case 0
            ' The report file name is the book name plus six digits (yyMMdd) from the date parsed
            ' out of the sheet text, plus .XLSX.
            Case 1
                If lstBooks1.SelectedIndex < 0 Then Exit Sub
                Dim BookIdx As Integer = lstBooks1.SelectedIndex
                Dim BookName As String = lstBooks1.Items(BookIdx).ToString

                If lstSheets1.SelectedIndex < 0 Then
                    ErrBeep() : Exit Sub
                End If

                Dim SheetIdx As Integer = lstSheets1.SelectedIndex
                Dim SheetName As String = lstSheets1.Items(SheetIdx).ToString
                Dim DateOK As Boolean
                Dim WCD As Date = GetWinDate(SheetName, DateOK)

                Dim code As String = Format(WCD, "yyMMdd")
                Dim Ext As String = ".XLSX"
                If IsReportDeleted(BookName, code, Ext) Then
                    ' After a deletion the next sheet is selected, or the previous one if the last
                    ' was removed. When no sheet is left, the report leaves the book list and the
                    ' next remaining report's sheets are listed.
                    lstSheets1.Items.RemoveAt(SheetIdx)
                    If SheetIdx > lstSheets1.Items.Count - 1 Then SheetIdx = SheetIdx - 1
                    lstSheets1.SelectedIndex = SheetIdx
                    If SheetIdx < 0 Then
                        lstBooks1.Items.RemoveAt(BookIdx)
                        If BookIdx > lstBooks1.Items.Count - 1 Then BookIdx = BookIdx - 1
                        lstBooks1.SelectedIndex = BookIdx
                        If Not BookIdx < 0 Then
                            ListSheets(1)
                            lstBooks1.Tag = (lstBooks1.Items(BookIdx).ToString)
                        End If
                    End If
                    SetRepButtons()
                End If
            Case 2
                DeleteYield()
        End Select
    End Sub
    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        ' The form's Tag holds the help topic ID.
        ShowHelpByID(Me, CStr(Me.Tag))
    End Sub
    ''' <summary>
    ''' The first Select enables controls by content and selection; the second shows only the
    ''' buttons of the current page. On page 2 the second block runs later, so its cmdSave and
    ''' cmdDelete states are the ones that stay: a group with members can be saved, and deletion
    ''' needs more than the index-0 entry.
    ''' </summary>
    Sub SetRepButtons()
        Select Case PAR.TabIdx
            Case 0
                lstBooks0.Enabled = lstBooks0.Items.Count > 0
                lstSheets0.Enabled = lstSheets0.Items.Count > 0
                ' cmdNew needs a selected group and both period labels filled; cmdNew_Click also
                ' checks that a date is selected.
                cmdNew.Enabled = ItemSelected(lstBooks0, 0, 0) And lblOpening20.Text <> "" And lblClosing20.Text <> ""
            Case 1
                lstBooks1.Enabled = lstBooks1.Items.Count > 0
                lstSheets1.Enabled = lstSheets1.Items.Count > 0
                cmdEdit.Enabled = ItemSelected(lstBooks1, 0, 0) And ItemSelected(lstSheets1, 0, 0)
                cmdDelete.Enabled = ItemSelected(lstBooks1, 0, 0)
                cmdEdit.ToolTipText = Msg(1910, -1)
                cmdDelete.ToolTipText = Msg(2239, -1)
            Case 2
                lvwTag0.Enabled = lvwTag0.Items.Count > 0
                lstGM.Enabled = lstGM.Items.Count > 0
                cmdSave.Enabled = ItemSelected(lstGM, 0, 0)
                cmdDelete.Enabled = cmdSave.Enabled
                cmdSave.ToolTipText = Msg(2235, -1)
                cmdDelete.ToolTipText = Msg(2236, -1)
        End Select

        Select Case PAR.TabIdx
            Case 0
                lblNew.Visible = True : cmdNew.Visible = True : sepNew.Visible = True
                lblEdit.Visible = False : cmdEdit.Visible = False : sepEdit.Visible = False
                lblSave.Visible = False : cmdSave.Visible = False : sepSave.Visible = False
                lblDelete.Visible = False : cmdDelete.Visible = False : sepDelete.Visible = False
                lblOK.Visible = False : cmdOK.Visible = False : sepOK.Visible = False
            Case 1
                lblNew.Visible = False : cmdNew.Visible = False : sepNew.Visible = False
                lblEdit.Visible = True : cmdEdit.Visible = True : sepEdit.Visible = True
                lblSave.Visible = False : cmdSave.Visible = False : sepSave.Visible = False
                lblDelete.Visible = True : cmdDelete.Visible = True : sepDelete.Visible = True
                lblOK.Visible = False : cmdOK.Visible = False : sepOK.Visible = False
            Case 2
                lblNew.Visible = False : cmdNew.Visible = False : sepNew.Visible = False
                lblEdit.Visible = False : cmdEdit.Visible = False : sepEdit.Visible = False
                lblSave.Visible = True : cmdSave.Visible = True : sepSave.Visible = True
                cmdSave.Enabled = lstGM.Items.Count > 0
                cmdDelete.Enabled = cboGroup.Items.Count > 1
                lblDelete.Visible = True : cmdDelete.Visible = True : sepDelete.Visible = True
                lblOK.Visible = True : cmdOK.Visible = True : sepOK.Visible = True
        End Select

    End Sub
    ''' <summary>
    ''' Sets every caption from Msg, so it is rerun after each tab switch and at load. Tab titles
    ''' are numbered "1: " to "3: ", with "&amp;" handled by PrunedText. The Frame20 texts are fixed
    ''' English strings.
    ''' </summary>
    Sub DescForm()
        Text = GetTaskCapt(False, True)
        Text = Text & " [" & Msg(2234, -1) & "]"

        tabRep.TabPages(0).Text = "1: " & PrunedText(Msg(1913, -1), "&")
        tabRep.TabPages(1).Text = "2: " & PrunedText(Msg(1914, -1), "&")
        tabRep.TabPages(2).Text = "3: " & PrunedText(Msg(1912, -1), "&")

        lblTitle0.Text = PrunedText(Msg(2232, -1), "&") & ": " & Msg(1880, -1)
        lblBooks0.Text = Msg(51, -1)
        lblSheets0.Text = Msg(50, -1)
        lblDates0.Text = Msg(274, -1)
        lblOpening0.Text = Msg(511, -1)

        lblClosing0.Text = Msg(512, -1)
        SetTooltipText(cmdOpening0, Msg(489, -1), True)
        SetTooltipText(cmdClosing0, Msg(489, -1), True)
        Frame10.Text = Msg(1956, -1)
        optPriv0.Text = Msg(1957, -1)
        optPubl0.Text = Msg(1958, -1)

        Frame20.Text = "Calculation settings:"
        optPeriod0.Text = "Period only"
        optClose0.Text = "Plus closing day"
        chkPlusMsrd0.Text = "Plus measured data"

        lblTitle1.Text = PrunedText(Msg(2232, -1), "&") & ": " & Msg(1910, -1)
        lblBooks1.Text = Msg(1915, -1)
        lblSheets1.Text = Msg(274, -1)

        Frame11.Text = Msg(1961, -1)
        optPriv1.Text = optPriv0.Text
        optPubl1.Text = optPubl0.Text

        lblNode.Text = Msg(50, -1)
        lblDesc.Text = Msg(124, -1)
        SetTooltipText(cboGroup, Msg(553, -1), True)
        SetTooltipText(lvwTag0, Msg(539, -1), True)
        SetTooltipText(lstGM, Msg(540, -1), True)
        lblQuantities.Text = PrunedText(Msg(2232, -1), "&") & ": " & Msg(102, -1)


        lblGroup.Text = Msg(51, -1)

        cmdOK.ToolTipText = Msg(1397, -1)
        cmdCancel.ToolTipText = Msg(577, -1)
        cmdNew.ToolTipText = Msg(1880, -1)
        cmdHelp.ToolTipText = Msg(1052, -1)
        SetTooltipText(cmdAdd, Msg(549, -1), True)
        SetTooltipText(cmdRemove, Msg(550, -1), True)
        SetTooltipText(cmdUp, Msg(554, -1), True)
        SetTooltipText(cmdDown, Msg(554, -1), True)

        lblOK.Text = Msg(642, -1)
        lblCancel.Text = Msg(183, -1)
        lblNew.Text = Msg(1908, -1)
        lblEdit.Text = Msg(1370, -1)
        lblSave.Text = Msg(528, -1)
        lblDelete.Text = Msg(621, -1)
        lblHelp.Text = Msg(643, -1)

        ' Resets status bar panels 2 to 4.
        MessBar(Me, " ", 4)
        MessBar(Me, "", 2)
        MessBar(Me, " ", 3)

        Select Case PAR.TabIdx
            Case 0
            Case 1

            Case 2

        End Select
    End Sub
    ''' <summary>
    ''' Points G_PathToXlsAct at the private folder and lists it for page Index. The path label is
    ''' set only for pages 0 and 1; page 2 shows no folder.
    ''' </summary>
    Sub FillPrivList(ByVal Index As Integer)
        Dim TempMsg As String
        G_PathToXlsAct = PathTo.UserYield

        ListBooks(Index)
        SetRepButtons()

        If PAR.TabIdx = 2 Then Exit Sub

        TempMsg = Msg(1512, -1)
        lblPath0.Text = TempMsg & ": " & G_PathToXlsAct
    End Sub
    ''' <summary>
    ''' Same as FillPrivList but for the shared folder.
    ''' </summary>
    Sub FillPublList(ByVal Index As Integer)
        Dim TempMsg As String
        G_PathToXlsAct = PathTo.SharedYield

        ListBooks(Index)
        SetRepButtons()
        If PAR.TabIdx = 2 Then Exit Sub
        TempMsg = Msg(1512, -1)
        lblPath0.Text = TempMsg & ": " & G_PathToXlsAct
    End Sub

    Sub ListBooks(ByVal Index As Integer)
        Dim ReportExt As String = ".XLSX"
        Select Case Index
            Case 0
                ' Page 0 lists the yield groups from FillYield2 without the first entry. Its old
                ' member list is cleared until a group is clicked.
                FillYield2(lstBooks0)
                If lstBooks0.Items.Count > 0 Then lstBooks0.Items.RemoveAt(0)
                lstSheets0.Items.Clear()
            Case 1
                ' With NewReportsOnly each listed name is converted in place to its coded or
                ' decoded form for G_PeriodEnd, deselected, and the list is sorted. IgnoreClick
                ' keeps the selection handlers quiet while this runs.
                If NewReportsOnly Then
                    IgnoreClick = True
                    For Ind2 As Integer = 1 To lstBooks1.Items.Count
                        If ListAllRep Then
                            lstBooks1.Items(Ind2 - 1) = GetCodedName(ListAllRep, lstBooks1.Items(Ind2 - 1).ToString, G_PeriodEnd)
                        Else
                            lstBooks1.Items(Ind2 - 1) = GetDecodedName(lstBooks1.Items(Ind2 - 1).ToString, G_PeriodEnd)
                        End If
                        lstBooks1.SetSelected(Ind2 - 1, False)
                    Next
                    SortList(lstBooks1)
                    IgnoreClick = False
                Else
                    ' Otherwise the folder is read again: all report files with ListAllRep, or one
                    ' entry per decoded report name through ReportList. G_FileAttrOld is then
                    ' refilled with the file attributes of the folder's .XLSX files.
                    If ListAllRep Then
                        GroupList(lstBooks1, G_PathToXlsAct, "*" & ReportExt, Nothing)
                    Else
                        ReportList(lstBooks1, G_PathToXlsAct, "*" & ReportExt)
                    End If
                    ReDim G_FileAttrOld(0)
                    GetFileAttr(G_PathToXlsAct, Nothing, ReportExt, G_FileAttrOld)
                End If
                lstSheets1.Items.Clear()

            Case 2
                ' Page 2 fills the variable list only once, then reloads the groups and selects
                ' the first stored one, as Load does.
                If lvwTag0.Items.Count = 0 Then
                    If Not FillListView(lvwTag0, Rate2D, {lblNode.Width, lblDesc.Width}) Then ErrBeep()
                End If
                FillYield(cboGroup)
                cboGroup.SelectedIndex = 0
                If cboGroup.Items.Count > 1 Then
                    cboGroup.SelectedIndex = 1
                    If lstGM.Items.Count > 0 Then lstGM.SelectedIndex = 0
                End If

                L_RatePos = 0
                If Rate2D(0, 0) <> "" Then
                    L_RatePos = GetVarPos("N", Rate2D(0, 0), "")
                End If

        End Select
    End Sub
    ''' <summary>
    ''' Fills TheList with one entry per decoded report name found in ThePath. AllRep is read from
    ''' index 1 after sorting. Each file is compared with every later file; a later one whose name
    ''' matches ignoring case is overwritten with empty text before its turn comes. Two files for
    ''' the same report with different date codes therefore give a single list entry.
    ''' </summary>
    Sub ReportList(ByVal TheList As ListBox, ByVal ThePath As String, ByVal Pattern As String)
        Dim Ind As Integer, Ind2 As Integer, UB As Integer
        Dim RepDate As Date, LaterName As String, CurName As String
        Dim AllRep(0) As String
        ObsahDir(ThePath, Pattern, AllRep, 0)
        SortAndOrderVector(0, AllRep)
        TheList.Items.Clear()
        UB = UBound(AllRep)
        For Ind2 = 1 To UB
            CurName = GetDecodedName(AllRep(Ind2), RepDate)
            If Not IsNothing(RepDate) Then
                GroupListAdd(TheList, CurName)
                For Ind = Ind2 + 1 To UB
                    LaterName = GetDecodedName(AllRep(Ind), RepDate)
                    If Not IsNothing(RepDate) And UCase(CurName) = UCase(LaterName) Then
                        AllRep(Ind) = ""
                    End If
                Next
            End If
        Next

    End Sub

    Sub ListSheets(ByVal Index As Integer)

        ' Does nothing while code is changing selections.
        If IgnoreClick Then Exit Sub

        Dim SelNr As Integer, ItemIdx As Integer

        Dim IsSheet As Boolean, coBook As String, Ext As String = ".XLSX", coIdx As Integer, ReportFN As String
        Select Case Index
            Case 0
                ' Page 0 shows the members of the selected group as templates. A group without
                ' members goes to ReduceList instead.
                If ItemSelected(lstBooks0, ItemIdx, SelNr) Then
                    MessBar(Me, Msg(1947, -1) & " ...", 4)
                    coBook = lstBooks0.Items(ItemIdx).ToString
                    coIdx = GetVectorIdx(1, coBook, BDT.Yield.ID)
                    FillYieldMembers(lstSheets0, coIdx)

                    IsSheet = lstSheets0.Items.Count > 0
                    If IsSheet Then
                        SetRepButtons()
                    Else
                        ReduceList(lstBooks0)
                    End If
                End If
                Exit Sub
            Case 1
                If ItemSelected(lstBooks1, ItemIdx, SelNr) Then
                    ' With ListAllRep the worksheets of the report file are listed. With
                    ' NewReportsOnly only the coded file for G_PeriodEnd is checked, giving at
                    ' most one date entry. Otherwise CodeList lists the date codes found for the
                    ' book.
                    ReportFN = G_PathToXlsAct & lstBooks1.Items(ItemIdx).ToString & Ext
                    If ListAllRep Then
                        SheetList(Me, lstSheets1, ReportFN, Msg(1947, -1) & " ...", IsSheet)
                    Else
                        If NewReportsOnly Then
                            ReportFN = GetCodedName(Not ListAllRep, lstBooks1.Text, G_PeriodEnd).ToString
                            ReportFN = G_PathToXlsAct & ReportFN & Ext
                            IsSheet = Dir(ReportFN, FileAttribute.Normal) <> ""
                            If IsSheet Then
                                lstSheets1.Items.Clear()
                                lstSheets1.Items.Add(GetAppDate(G_PeriodEnd))
                            End If
                            ReportFN = G_PathToXlsAct & lstBooks1.Text & Ext
                        Else
                            CodeList(Me, lstSheets1, G_PathToXlsAct, lstBooks1.Text, Ext, "", IsSheet)
                        End If
                    End If
                    ' A report without sheets goes to ReduceList. Otherwise cmdEdit depends on the
                    ' sheet list having items.
                    If IsSheet Then
                        SetRepButtons()
                        If lstBooks1.SelectedIndices.Count > 0 Then
                            cmdEdit.Enabled = lstSheets1.Items.Count > 0
                        End If
                    Else
                        ReduceList(lstBooks1)
                    End If
                End If
            Case 2
        End Select

    End Sub
    ''' <summary>
    ''' Turns the selected dates into the period labels, using the first and last selected index.
    ''' List index i pairs with DHCR.TM(i + 1), so selecting indices 2 to 4 reads TM(3) and TM(5).
    ''' With nothing selected the whole list is used. The period runs from the first day plus
    ''' DayHour1 hours to the start of the day after the last day, with the same shift.
    ''' </summary>
    Sub SetRepDates(ByVal Index As Integer)
        Dim iFirstIndex As Integer
        Dim iLastIndex As Integer
        Dim dBeginDate As Date
        Dim dEndDate As Date

        If Index = 0 Then
            If lstDates0.Items.Count = 0 Then Exit Sub
            Dim ItemCt As Integer
            ItemCt = lstDates0.SelectedIndices.Count

            If ItemCt > 0 Then
                iFirstIndex = lstDates0.SelectedIndices(0) + 1
                iLastIndex = lstDates0.SelectedIndices(ItemCt - 1) + 1
            Else
                iFirstIndex = 1
                iLastIndex = lstDates0.Items.Count
            End If

            dBeginDate = DateAdd("H", Val(BDT.DayHour1), DHCR.TM(iFirstIndex))
            dEndDate = GetBegDtm(DateAdd("D", 1, DateAdd("H", Val(BDT.DayHour1), DHCR.TM(iLastIndex))))
            lblOpening20.Text = GetAppDateTimeShort(dBeginDate, False)
            lblClosing20.Text = GetAppDateTimeShort(dEndDate, False)
        End If

    End Sub

    ''' <summary>
    ''' The reverse of SetRepDates: it parses both labels, swaps them if reversed and clears the
    ''' list selection. If the period misses the listed dates entirely, nothing is selected.
    ''' Otherwise it clamps the period to the first and last list date and selects every item
    ''' between the matching entries.
    ''' </summary>
    Public Sub UpdateDateSelect()
        If lblOpening20.Text = "" Then Exit Sub
        If lblClosing20.Text = "" Then Exit Sub
        If lstDates0.Items.Count = 0 Then Exit Sub

        Dim coIdx As Integer, coB As Integer, coE As Integer
        Dim DRO_Bg As Date, DRO_En As Date, HB0 As Date, He0 As Date


        DRO_Bg = GetWinDate(lblOpening20.Text, False)
        DRO_En = GetWinDate(lblClosing20.Text, False)
        If DRO_Bg > DRO_En Then
            Swap(DRO_Bg, DRO_En)
        End If

        HB0 = GetWinDate(lstDates0.Items(0).ToString, False)

        He0 = GetWinDate(lstDates0.Items(lstDates0.Items.Count - 1).ToString, False)
        For coIdx = 0 To lstDates0.Items.Count - 1
            lstDates0.SetSelected(coIdx, False)
        Next

        If DRO_En < HB0 Then Exit Sub
        If DRO_Bg > He0 Then Exit Sub

        If DRO_Bg < HB0 Then
            DRO_Bg = HB0
        End If
        If DRO_En > He0 Then
            DRO_En = He0
        End If

        Dim StrO As String = GetAppDate(DRO_Bg)
        Dim StrC As String = GetAppDate(DRO_En)

        coE = GetListboxIdx(StrC, lstDates0)
        coB = GetListboxIdx(StrO, lstDates0)

        ' A date text that is not found in the list counts as index 0.
        If coB < 0 Then coB = 0
        If coE < 0 Then coE = 0
        For coIdx = coB To coE
            lstDates0.SetSelected(coIdx, True)
        Next

        ' Makes the last date of the range the current item.
        lstDates0.SelectedIndex = coE

    End Sub
    ''' <summary>
    ''' Fills the global selections read by RunYields. G_SelGroup is indexed from 0 per listed
    ''' group, while G_GroupName and G_SelGroupName use the list index plus 1. G_SelTemplates is
    ''' 1-based: with one group and none of its 3 templates selected, it holds all 3 in elements 1
    ''' to 3. With several groups it is left at size 0 and G_MultiRep is True.
    ''' </summary>
    Sub CreateReports()

        If IgnoreClick Then Exit Sub

        CloseWBooks(G_Excel)

        G_SeriousErr = False
        Dim coFirst As Integer, coIdx As Integer, SelNr As Integer
        If Not ItemSelected(lstBooks0, coFirst, SelNr) Then Exit Sub
        ReDim G_SelGroup(lstBooks0.Items.Count - 1)
        ReDim G_GroupName(lstBooks0.Items.Count)
        ReDim G_SelGroupName(lstBooks0.Items.Count)
        ReDim G_SelTemplates(0)
        IgnoreClick = True
        If SelNr = 1 Then
            G_SelGroup(coFirst) = True
            G_GroupName(coFirst + 1) = lstBooks0.Items(coFirst).ToString

            G_MultiRep = False
            Dim SelCount As Integer = lstSheets0.SelectedIndices.Count
            Dim tx As String
            If SelCount = 0 Then
                ReDim Preserve G_SelTemplates(lstSheets0.Items.Count)
                For coFirst = 1 To lstSheets0.Items.Count
                    tx = lstSheets0.Items(coFirst - 1).ToString
                    G_SelTemplates(coFirst) = tx
                Next
            Else
                ReDim Preserve G_SelTemplates(SelCount)
                For coFirst = 1 To SelCount
                    coIdx = lstSheets0.SelectedIndices(coFirst - 1)
                    tx = lstSheets0.Items(coIdx).ToString
                    G_SelTemplates(coFirst) = tx
                Next

            End If
        Else
            ' SelNr holds the number of selected books here, so each selected index is read
            ' from SelectedIndices. In this case all templates of every selected group are used.
            For coFirst = 1 To SelNr
                coIdx = lstBooks0.SelectedIndices(coFirst - 1)
                G_SelGroup(coIdx) = True
                G_GroupName(coIdx + 1) = lstBooks0.Items(coIdx).ToString

            Next
            G_MultiRep = True
        End If

        G_AutoRepPrint = False
        ReDim G_NewRepGroup(0)
        ' Only the first 13 characters of each label are parsed, so both labels must hold at least
        ' that many.
        Dim D0 As Date = GetWinDateTime(lblOpening20.Text.Substring(0, 13), True)
        Dim D1 As Date = GetWinDateTime(lblClosing20.Text.Substring(0, 13), True)
        ' The form is made current while RunYields runs, and the earlier form is restored
        ' afterwards.
        Dim Owner As Form = G_CurForm
        G_CurForm = Me
        RunYields(D0, D1, SelNr)
        G_CurForm = Owner

        IgnoreClick = False

        Exit Sub
    End Sub
    ''' <summary>
    ''' Page 1 only. It sets BookFullNameAct and SheetNameAct for ShowTheGroup. With ListAllRep they
    ''' are the report file and the chosen sheet. Otherwise the file name is coded from the book and
    ''' the chosen date, and no sheet is named. A file that no longer exists goes to ReduceList, or
    ''' its date entry is removed.
    ''' </summary>
    Sub OpenReport(ByVal Index As Integer, ByVal ToUnlock As Boolean)
        Select Case Index
            Case 0
            Case 1
                If IgnoreClick Then Exit Sub
                If lstBooks1.Text = "" Then Exit Sub

                Dim Ext As String = ".XLSX"
                If ListAllRep Then
                    BookFullNameAct = G_PathToXlsAct & lstBooks1.Text & Ext
                    SheetNameAct = lstSheets1.Text
                Else
                    If lstSheets1.Text = "" Then
                        BookFullNameAct = ""
                        SheetNameAct = ""
                    Else
                        Dim BN As String = GetCodedName(True, lstBooks1.Text, UpdateString(lstSheets1.Text))
                        BookFullNameAct = G_PathToXlsAct & BN & Ext
                        SheetNameAct = ""
                    End If
                End If
                If Trim(BookFullNameAct) = "" Then Exit Sub

                If FilePresent(BookFullNameAct) Then
                    ShowTheGroup(ToUnlock, "")
                Else
                    If ListAllRep Then 'only for soubor info
                        ReduceList(lstBooks1)
                        lstSheets1.Items.Clear()
                    Else
                        IgnoreClick = True 'abych se neballoval v chagnedu
                        lstSheets1.Items.RemoveAt(lstSheets1.SelectedIndex)
                        IgnoreClick = False

                    End If
                End If
            Case 2
        End Select


    End Sub
    ''' <summary>
    ''' Errors are skipped line by line. A real .xls file is first passed to ConvertFormatToXlsx.
    ''' When ToUnlock is set, EPPlus opens the package in manual calculation mode, unlocks every
    ''' worksheet with psw and saves. The file then opens in the viewer for its extension.
    ''' </summary>
    Sub ShowTheGroup(ByVal ToUnlock As Boolean, ByVal psw As String)

        On Error Resume Next

        Dim IsXls As Boolean
        IsXls = IsRealXls(BookFullNameAct)
        If IsXls Then
            ConvertFormatToXlsx(BookFullNameAct)
        End If

        If ToUnlock Then
            ' open the package
            Dim NewFile As New System.IO.FileInfo(String.Format("{0}", BookFullNameAct))
            Using package As ExcelPackage = New ExcelPackage(NewFile)

                package.Workbook.CalcMode = ExcelCalcMode.Manual

                For Each wso As ExcelWorksheet In package.Workbook.Worksheets
                    UnlockEPPlusSheet(wso, psw)
                Next
                package.Save()
            End Using
        End If

        Dim FileExtension As String = System.IO.Path.GetExtension(BookFullNameAct)
        StartExcelViewer(BookFullNameAct, FileExtension)

    End Sub
    ''' <summary>
    ''' Deletes the group selected in cboGroup after an OK/Cancel prompt. Index 0 and a combo
    ''' holding only that entry are refused with a beep. Afterwards the same position, or the new
    ''' last entry, is selected.
    ''' </summary>
    Private Sub DeleteYield()
        If cboGroup.Items.Count <= 1 Then
            ErrBeep()
            Exit Sub
        End If
        Dim coIdx As Integer = cboGroup.SelectedIndex
        If coIdx = 0 Then
            ErrBeep()
            Exit Sub
        End If
        Dim CorrIdx As Integer
        Dim GroupName As String = cboGroup.Text
        Dim coMsg As String = Msg(51, -1) & " '" & GroupName & "'" & vbCrLf _
            & Msg(2233, -1)
        Dim coCapt As String = GetTaskCapt(False, True)
        Dim coStyle As MsgBoxStyle = MsgBoxStyle.OkCancel + MsgBoxStyle.Question
        If MsgBox(coMsg, coStyle, coCapt) <> vbOK Then Exit Sub

        CorrIdx = GetVectorIdx(1, GroupName, BDT.Yield.ID)
        DelYield(CorrIdx)

        cboGroup.Items.RemoveAt(coIdx)
        lstGM.Items.Clear()
        lstGM.Tag = ""

        If coIdx > cboGroup.Items.Count - 1 Then coIdx = cboGroup.Items.Count - 1
        cboGroup.SelectedIndex = coIdx

    End Sub
    ''' <summary>
    ''' Asks for confirmation, then deletes G_PathToXlsAct plus the name, code and extension.
    ''' Returns True only when the file is gone afterwards; Cancel returns False and leaves the file
    ''' alone.
    ''' </summary>
    Public Function IsReportDeleted(ByVal ReportName As String, ByVal code As String, ByVal Ext As String) As Boolean
        Dim coCapt As String = Msg(1917, -1) & " '" & ReportName & code & Ext & "':"
        Dim coStyle As MsgBoxStyle = MsgBoxStyle.OkCancel + MsgBoxStyle.Question

        If MsgBox(Msg(611, -1), coStyle, coCapt) <> MsgBoxResult.Ok Then Return False

        Dim FN As String = G_PathToXlsAct & ReportName & code & Ext
        KillFile(FN)
        Return Not FilePresent(FN)

    End Function

    ''' <summary>
    ''' Escape and F1 act as clicks on Cancel and Help, and the base class still handles the key
    ''' afterwards.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        If keyData = Keys.Escape Then
            cmdCancel.PerformClick()
        ElseIf keyData = Keys.F1 Then
            cmdHelp.PerformClick()
        End If

        Return MyBase.ProcessDialogKey(keyData)
    End Function

End Class
End Namespace
