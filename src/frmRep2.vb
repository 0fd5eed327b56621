' Manages a three-tab dialog for Excel report work. Tab 0 builds reports from template groups over
' a chosen period, tab 1 lists, opens and deletes stored reports, and tab 2 creates, opens, checks
' and deletes template groups. Each tab has a book list, a sheet list, a private/public option
' pair and a path label, held in index-parallel arrays so that shared routines take a tab index.
' Choosing private or public sets the global template and report folders, ListBooks refills the
' book list, a book click runs ListSheets, and SetRepButtons recomputes which toolbar buttons are
' enabled and visible. The shared IgnoreClick flag is raised around programmatic list and option
' changes so that the guarded handlers return early.
#Region "Imports"
Imports excel = Microsoft.Office.Interop.Excel
Imports OfficeOpenXml
Imports OfficeOpenXml.Style
Imports System.Drawing
Imports System.IO
#End Region

Namespace Torlafen.Net
''' <summary>
''' Form state is split between the private fields below and globals not declared in this class,
''' such as PAR, IgnoreClick, G_PathToXltAct, G_PathToXlsAct, BookFullNameAct and SheetNameAct,
''' which the routines here read and overwrite freely.
''' </summary>
Public Class frmRep2

#Region "Declarations"
    ''' <summary>
    ''' Load sets this False at the start and True only after every setup step has succeeded.
    ''' </summary>
    Private L_Activated As Boolean
    ''' <summary>
    ''' True when the user's rank, read through Val, is 5 or more; a rank that is not numeric reads
    ''' as 0 and gives False. It gates the public option buttons and whether a tab opens on the
    ''' shared folders.
    ''' </summary>
    Private L_PublicAllowed As Boolean
    ''' <summary>
    ''' This and the four arrays after it hold the matching controls of tabs 0, 1 and 2, filled in
    ''' Load, so any routine given an Index reaches that tab's controls; they must be filled before
    ''' ListSheets, FillPrivList or FillPublList run.
    ''' </summary>
    Private L_lstBooks() As ListBox
    Private L_lstSheets() As ListBox
    Private L_optPriv() As RadioButton
    Private L_optPubl() As RadioButton
    Private L_lblPath() As Label
    ''' <summary>
    ''' Snapshot of the file attributes in the private template folder. It is taken on the first
    ''' FillPrivList call, while its upper bound is still 0 from Load, and CloseTemplates compares
    ''' against it to find changed groups.
    ''' </summary>
    Private L_PrivAttrOrig() As String
    ''' <summary>
    ''' Public-folder counterpart of L_PrivAttrOrig, filled by the first FillPublList call and
    ''' compared by CloseTemplates when the shared folder is active.
    ''' </summary>
    Private L_PublAttrOrig() As String
#End Region

#Region "Form_Events"
    ''' <summary>
    ''' The order matters: the control arrays are built before the tab selection below triggers list
    ''' filling, and both template and report groups in both folders are converted before any list
    ''' is read. A failed ProvideSources or any exception sets the dialog result to Cancel.
    ''' </summary>
    Private Sub frmRep2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim iret As Boolean
        CursorWait2Current()
        Try
            Me.Font = GetFontObj(Font, CFG.Charset, CFG.FName, 0)
            L_Activated = False
            ' Example: a rank of "4" gives False, which disables all three public options; a rank
            ' of "5" gives True.
            L_PublicAllowed = (Val(CStr(USR.Rank)) >= 5)
            L_lstBooks = {lstBooks0, lstBooks1, lstBooks2}
            L_lstSheets = {lstSheets0, lstSheets1, lstSheets2}
            L_optPubl = {optPubl0, optPubl1, optPubl2}
            L_optPriv = {optPriv0, optPriv1, optPriv2}
            L_lblPath = {lblPath0, lblPath1, lblPath2}
            ReDim L_PrivAttrOrig(0)
            ReDim L_PublAttrOrig(0)
            ' ProvideSources returns its success in iret; on failure the dialog cancels before any
            ' control is set up.
            ProvideSources(Nothing, iret)
            If Not iret Then Me.DialogResult = Windows.Forms.DialogResult.Cancel : Exit Sub
            ' Outside browsing mode, a history that is not open only produces a beep, and loading
            ' continues.
            If Not PAR.wMode = WMode.Browsing Then
                If Not IsHistOpen() Then Call ErrBeep()
            End If
            L_optPubl(0).Enabled = L_PublicAllowed
            L_optPubl(1).Enabled = L_PublicAllowed
            L_optPubl(2).Enabled = L_PublicAllowed
            ' Until a tab picks a folder, reports default to the user's private report folder.
            G_PathToXlsAct = PathTo.UserReport
            Call DescForm()
            ConvertTemplateGroups(PathTo.Shared)
            ConvertTemplateGroups(PathTo.UserDir)
            ConvertReportGroups(PathTo.SharedReport)
            ConvertReportGroups(PathTo.UserReport)
            IgnoreClick = False
            With tabRep
                ' Setting -1 first forces a real change even when the saved tab is already
                ' selected, so tabRep2_Selected runs for PAR.TabIdx; the handler's guard on a
                ' negative index ignores the intermediate event.
                .SelectedIndex = -1
                .SelectedIndex = PAR.TabIdx
            End With 'tabRep
            IgnoreClick = False
            L_Activated = True
            Call frmRep2_Resize(Nothing, Nothing)
            Me.CenterToParent()
        Catch ex As Exception
            Call ErrBeep()
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Finally
            CursorDefault2Current()
        End Try
    End Sub
    Private Sub frmRep2_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
    End Sub
    ''' <summary>
    ''' Releases the sources opened by ProvideSources in Load and empties the shared message buffer.
    ''' </summary>
    Private Sub frmRep2_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        Call CloseSources()
        ReDim MessLine(0)
    End Sub
    ''' <summary>
    ''' Records the active tab in PAR.TabIdx and sets NewReportsOnly True for tab 0. The
    ''' private/public choice carries over from the last template folder: the tab opens on public
    ''' only when the current template path is the shared one and the user has the rank for it.
    ''' Example: after viewing public templates on tab 2, switching to tab 1 opens the shared report
    ''' folder; a user below rank 5 always lands on private.
    ''' </summary>
    Private Sub tabRep2_Selected(ByVal sender As Object, ByVal e As System.Windows.Forms.TabControlEventArgs) Handles tabRep.Selected
        Dim iPublStat As Boolean
        If e.TabPageIndex < 0 Then Exit Sub
        PAR.TabIdx = tabRep.SelectedIndex
        NewReportsOnly = (PAR.TabIdx = 0)
        ReDim MessLine(0)
        iPublStat = ((G_PathToXltAct = PathTo.Shared) And L_PublicAllowed)
        ' With the flag raised, checking the option does not fire its Fill call from
        ' CheckedChanged; the explicit Fill call below fills the list exactly once.
        IgnoreClick = True
        If iPublStat Then
            L_optPubl(PAR.TabIdx).Checked = True
            Call FillPublList(PAR.TabIdx)
        Else
            L_optPriv(PAR.TabIdx).Checked = True
            Call FillPrivList(PAR.TabIdx)
        End If
        IgnoreClick = False
        Select Case PAR.TabIdx
            Case Is = 0
                ' SetRepDates adds 1 to a list index when it reads DHCR.DT and DHCR.TM, so after
                ' the first list entry is removed, list item 0 pairs with element 1.
                CreateHistDates()
                Call FillInList(lstDates0, DHCR.DT)
                If lstDates0.Items.Count > 0 Then lstDates0.Items.RemoveAt(0)
                lblOpening20.Text = ""
                lblClosing20.Text = ""
                ' Nothing for a Date is the type's default value, so a label is filled only when
                ' the period bound has been set to something later than that default.
                If G_PeriodStart > Nothing Then lblOpening20.Text = GetAppDate(G_PeriodStart)
                If G_PeriodEnd > Nothing Then lblClosing20.Text = GetAppDate(G_PeriodEnd)
                chkName0.Checked = True
            Case Is = 1
                optCoded1.Checked = True
            Case Is = 2
                ' On the template tab, snapshots the attributes of the template groups in the
                ' active template folder into G_FileAttrOld.
                ReDim G_FileAttrOld(0)
                Call GetFileAttr(G_PathToXltAct, Nothing, "~TMPT.XLSX", G_FileAttrOld)
        End Select
        ' Captions depend on the tab and on optCoded1, so DescForm runs again after the switch,
        ' before the buttons are recomputed.
        Call DescForm()
        Call SetRepButtons()
        MessBar(Me, "", FormMessage.lblMess)
    End Sub
    ''' <summary>
    ''' Each book list forwards its key presses and left-button releases to a shared routine with
    ''' its tab index, so the three tabs behave the same way.
    ''' </summary>
    Private Sub lstBooks0_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles lstBooks0.KeyPress
        Call Books_KeyPress(0, Asc(e.KeyChar))
    End Sub
    Private Sub lstBooks0_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstBooks0.MouseUp
        If e.Button = System.Windows.Forms.MouseButtons.Left Then Call Books_MouseUp(0)
    End Sub
    Private Sub lstBooks0_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstBooks0.SelectedIndexChanged
    End Sub
    Private Sub lstBooks1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles lstBooks1.KeyPress
        Call Books_KeyPress(1, Asc(e.KeyChar))
    End Sub
    Private Sub lstBooks1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstBooks1.MouseUp
        If e.Button = System.Windows.Forms.MouseButtons.Left Then Call Books_MouseUp(1)
    End Sub
    Private Sub lstBooks1_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstBooks1.SelectedIndexChanged
    End Sub
    Private Sub lstBooks2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles lstBooks2.KeyPress
        Call Books_KeyPress(2, Asc(e.KeyChar))
    End Sub
    Private Sub lstBooks2_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstBooks2.MouseUp
        If e.Button = System.Windows.Forms.MouseButtons.Left Then Call Books_MouseUp(2)
    End Sub
    Private Sub lstBooks2_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstBooks2.SelectedIndexChanged
    End Sub

    ''' <summary>
    ''' Clicking a sheet only changes what is selected, so it only refreshes the button states.
    ''' </summary>
    Private Sub lstSheets0_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstSheets0.Click
        Call SetRepButtons()
    End Sub
    Private Sub lstSheets0_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles lstSheets0.KeyPress
        Call Sheets_KeyPress(0, Asc(e.KeyChar))
    End Sub
    Private Sub lstSheets0_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstSheets0.SelectedIndexChanged
    End Sub
    Private Sub lstSheets1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstSheets1.Click
        Call SetRepButtons()
    End Sub
    Private Sub lstSheets1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles lstSheets1.KeyPress
        Call Sheets_KeyPress(1, Asc(e.KeyChar))
    End Sub
    Private Sub lstSheets1_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstSheets1.SelectedIndexChanged
    End Sub
    Private Sub lstSheets2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstSheets2.Click
        Call SetRepButtons()
    End Sub
    Private Sub lstSheets2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles lstSheets2.KeyPress
        Call Sheets_KeyPress(2, Asc(e.KeyChar))
    End Sub
    Private Sub lstSheets2_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstSheets2.SelectedIndexChanged
    End Sub
    ''' <summary>
    ''' Returns while IgnoreClick is raised, so that the selection changes made by UpdateDateSelect
    ''' do not recompute the buttons partway through.
    ''' </summary>
    Private Sub lstDates0_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstDates0.Click
        If IgnoreClick Then Exit Sub
        Call SetRepButtons()
    End Sub
    ''' <summary>
    ''' Escape clears the date selection and both period labels, which disables cmdNew because it
    ''' needs both labels; any other key rebuilds the period labels from the current selection.
    ''' </summary>
    Private Sub lstDates0_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lstDates0.KeyUp
        If e.KeyCode = Keys.Escape Then
            lstDates0.ClearSelected()
            lblOpening20.Text = ""
            lblClosing20.Text = ""
            Call SetRepButtons()
        Else
            Call SetRepDates(0)
            Call SetRepButtons()
        End If
    End Sub
    ''' <summary>
    ''' Only left-button releases in a multi-select list change the period; a single-select list is
    ''' left alone.
    ''' </summary>
    Private Sub lstDates0_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstDates0.MouseUp
        If e.Button <> System.Windows.Forms.MouseButtons.Left Then Exit Sub
        If lstDates0.SelectionMode = Windows.Forms.SelectionMode.One Then Exit Sub
        Call SetRepDates(0)
        Call SetRepButtons()
    End Sub
    Private Sub lstDates0_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstDates0.SelectedIndexChanged
    End Sub
    ''' <summary>
    ''' Builds a suggested period start. It takes the last history timestamp, or today when there is
    ''' no history, and adds DayHour1 hours. A label already set takes precedence, and a date-only
    ''' label of 10 characters gets the day-start hour appended; for example, DayHour1 = 6 appends "
    ''' 06:00".
    ''' </summary>
    Private Sub cmdOpening0_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOpening0.Click
        Dim RecentBeg As Date
        Dim LastIdx As Integer
        Dim StdDefault As String
        Dim FormDefault0 As String
        Dim StepBal As Integer

        If IsArrayOK(DHCR.TM) Then
            LastIdx = UBound(DHCR.TM)
            RecentBeg = DHCR.TM(LastIdx)
            If IsNothing(RecentBeg) Then RecentBeg = Now.Date
            RecentBeg = DateAdd("H", Val(BDT.DayHour1), RecentBeg)
            StdDefault = GetAppDateTimeShort(RecentBeg, False)
        Else
            StdDefault = GetAppDateTimeShort(DateAdd("H", Val(BDT.DayHour1), Now.Date), False)
        End If
        If lblOpening20.Text <> "" Then
            StdDefault = lblOpening20.Text
            If StdDefault.Length = 10 Then StdDefault = StdDefault & Format(Val(BDT.DayHour1), " 00") & ":00"
        End If
        FormDefault0 = ""
        If WRK.JustName <> "" Then
            FormDefault0 = lblOpening0.Text
        Else
            FormDefault0 = Msg(483, -1) & ": " & lblOpening0.Text
        End If
        ' BalStep is forced to 60 only while DefineDate runs and is restored afterwards, whether
        ' or not the user accepts. On acceptance, the label takes StdDefault as it stands after
        ' the call.
        StepBal = BDT.BalStep
        BDT.BalStep = 60
        If DefineDate(FormDefault0, ((BDT.BalStep = 1440) And (Val(BDT.DayHour1) = 0)), True, StdDefault) Then
            lblOpening20.Text = StdDefault
            ' IgnoreClick is raised around UpdateDateSelect so that guarded handlers skip the
            ' programmatic selection changes. The previous value is restored, not cleared, so a
            ' caller that had already raised it keeps it.
            IgnoreClickOld = IgnoreClick
            IgnoreClick = True
            Call UpdateDateSelect()
            IgnoreClick = IgnoreClickOld
            Call SetRepButtons()
        End If
        BDT.BalStep = StepBal
    End Sub
    ''' <summary>
    ''' Suggests a period end at the start of the day after the last history timestamp (shifted by
    ''' DayHour1 hours), or uses GetLatestEndDtm when there is no history. A 10-character date label
    ''' gets " 23:00" when DayHour1 is 0; otherwise it gets the day-start hour, for example " 06:00"
    ''' for 6.
    ''' </summary>
    Private Sub cmdClosing0_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClosing0.Click
        Dim RecentBeg As Date
        Dim LastIdx As Integer
        Dim StdDefault As String
        Dim FormDefault0 As String
        Dim StepBal As Integer

        If IsArrayOK(DHCR.TM) Then
            LastIdx = UBound(DHCR.TM)
            RecentBeg = DHCR.TM(LastIdx)
            If IsNothing(RecentBeg) Then RecentBeg = Now.Date
            RecentBeg = DateAdd("H", Val(BDT.DayHour1), RecentBeg)
            RecentBeg = GetBegDtm(DateAdd("D", 1, RecentBeg))
            StdDefault = GetAppDateTimeShort(RecentBeg, False)
        Else
            StdDefault = GetAppDateTimeShort(GetLatestEndDtm(10, Date.MinValue), False)
        End If
        If lblClosing20.Text <> "" Then
            StdDefault = lblClosing20.Text
            If StdDefault.Length = 10 Then
                If Val(BDT.DayHour1) = 0 Then
                    StdDefault = StdDefault & " 23:00"
                Else
                    StdDefault = StdDefault & Format(Val(BDT.DayHour1), " 00") & ":00"
                End If
            End If
        End If
        FormDefault0 = ""
        If WRK.JustName <> "" Then
            FormDefault0 = lblClosing0.Text
        Else
            FormDefault0 = Msg(483, -1) & ": " & lblClosing0.Text
        End If
        StepBal = BDT.BalStep
        BDT.BalStep = 60
        If DefineDate(FormDefault0, ((BDT.BalStep = 1440) And (Val(BDT.DayHour1) = 0)), True, StdDefault) Then
            lblClosing20.Text = StdDefault
            IgnoreClickOld = IgnoreClick
            IgnoreClick = True
            Call UpdateDateSelect()
            IgnoreClick = IgnoreClickOld
            Call SetRepButtons()
        End If
        BDT.BalStep = StepBal
    End Sub
    ''' <summary>
    ''' Mirrors the check box into the global AppendDateCode at every change, including the one
    ''' caused by tab 0 checking it on selection.
    ''' </summary>
    Private Sub chkName0_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkName0.CheckedChanged
        AppendDateCode = chkName0.Checked
    End Sub
    ''' <summary>
    ''' These six option handlers skip programmatic changes; a change by the user switches that
    ''' tab's lists and global folders to private or public through FillPrivList or FillPublList.
    ''' </summary>
    Private Sub optPriv0_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPriv0.CheckedChanged
        If IgnoreClick Then Exit Sub
        Call FillPrivList(0)
    End Sub
    Private Sub optPubl0_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPubl0.CheckedChanged
        If IgnoreClick Then Exit Sub
        Call FillPublList(0)
    End Sub
    Private Sub optPriv1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPriv1.CheckedChanged
        If IgnoreClick Then Exit Sub
        Call FillPrivList(1)
    End Sub
    Private Sub optPubl1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPubl1.CheckedChanged
        If IgnoreClick Then Exit Sub
        Call FillPublList(1)
    End Sub
    Private Sub optPriv2_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPriv2.CheckedChanged
        If IgnoreClick Then Exit Sub
        Call FillPrivList(2)
    End Sub
    Private Sub optPubl2_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPubl2.CheckedChanged
        If IgnoreClick Then Exit Sub
        Call FillPublList(2)
    End Sub

    ''' <summary>
    ''' On tab 0, while a report could be created, a non-empty confirmation text is shown first; any
    ''' answer but Yes resets DialogResult to None so the dialog stays open. Closing in browsing
    ''' mode also stops and ends the application.
    ''' </summary>
    Private Sub cmdExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        If PAR.TabIdx = 0 Then
            If cmdNew.Enabled Then
                Dim S As String = Msg(2013, -1)
                If S <> "" Then
                    If MsgBox(S, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, Text) <> MsgBoxResult.Yes Then
                        Me.DialogResult = Windows.Forms.DialogResult.None
                        Exit Sub
                    End If
                End If
            End If
        End If

        ' The dialog closes only when GroupClosed succeeds; otherwise it stays open.
        If Not GroupClosed(G_Excel, Msg(1946, -1)) Then Exit Sub
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        If PAR.wMode = WMode.Browsing Then
            Call App_Stop()
            Call App_End()
        End If
    End Sub
    ''' <summary>
    ''' Tab 0 builds reports only after the Excel group is closed. Tab 2 first publishes its lists
    ''' to G_Books2 and G_Sheets2, because Temp_BookName checks new names against G_Books2.
    ''' </summary>
    Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNew.Click
        Select Case PAR.TabIdx
            Case Is = 0
                If Not GroupClosed(G_Excel, Msg(1946, -1)) Then Exit Sub
                Call CreateReports()
            Case Is = 1
            Case Is = 2
                '--- new template
                G_Books2 = lstBooks2
                G_Sheets2 = lstSheets2
                Call CreateNewTemplate()
        End Select
    End Sub
    ''' <summary>
    ''' Both edit paths open with ToUnlock True, so ShowTheGroup unlocks every sheet before the
    ''' viewer starts.
    ''' </summary>
    Private Sub cmdEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEdit.Click
        Select Case PAR.TabIdx
            Case Is = 0
            Case Is = 1
                Call OpenReport(1, True)
            Case Is = 2
                Call OpenTemplate(2, True)
        End Select
    End Sub
    Private Sub cmdCheck_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCheck.Click
        Select Case PAR.TabIdx
            Case Is = 0
            Case Is = 1
            Case Is = 2
                Call CheckTemplate()
        End Select
    End Sub
    ''' <summary>
    ''' On tab 1 with the all option, Code is empty and the whole book file is deleted. With the
    ''' coded option, the selected sheet entry is read back as a date and formatted yyMMdd, so six
    ''' digits (two each for year, month and day) follow the book name in the file that is deleted.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        Dim ItemIdx As Integer
        Dim SheetIdx As Integer
        Dim W_Date As Date
        Dim IsDate1 As Boolean
        Dim [Code] As String
        Dim Name_ As String

        Select Case PAR.TabIdx
            Case Is = 0
            Case Is = 1
                '--- report
                If L_lstBooks(1).SelectedIndex < 0 Then Exit Sub
                ItemIdx = L_lstBooks(1).SelectedIndex
                Name_ = L_lstBooks(1).Items(ItemIdx).ToString
                If optAll1.Checked Then
                    [Code] = ""
                ElseIf optCoded1.Checked Then
                    '--- coded report
                    If L_lstSheets(1).SelectedIndex < 0 Then
                        ErrBeep()
                        Exit Sub
                    End If
                    SheetIdx = L_lstSheets(1).SelectedIndex
                    Dim SheetName As String = L_lstSheets(1).Items(SheetIdx).ToString
                    W_Date = GetWinDate(SheetName, IsDate1)
                    [Code] = Format(W_Date, "yyMMdd")
                End If
                '--- file
                If IsReportDeleted(Name_, [Code]) Then
                    ' After a book goes, the same index selects the next book, or the previous one
                    ' when the last was removed. Example: with 3 books, deleting index 2 leaves 2,
                    ' so index 1 is selected; deleting the only book gives -1 and no sheets are
                    ' listed.
                    If optAll1.Checked Then
                        '--- all = all books
                        L_lstSheets(1).Items.Clear()
                        L_lstBooks(1).Items.RemoveAt(ItemIdx)
                        If ItemIdx > L_lstBooks(1).Items.Count - 1 Then ItemIdx -= 1
                        L_lstBooks(1).SelectedIndex = ItemIdx
                        If ItemIdx >= 0 Then
                            Call ListSheets(1)
                            ' Tag records which book's sheets are listed; Books_MouseUp compares
                            ' against it to avoid re-listing the same book.
                            L_lstBooks(1).Tag = L_lstBooks(1).Items(ItemIdx).ToString
                        End If
                    ElseIf optCoded1.Checked Then
                        '--- coded
                        L_lstSheets(1).Items.RemoveAt(SheetIdx)
                        If SheetIdx > L_lstSheets(1).Items.Count - 1 Then SheetIdx -= 1
                        L_lstSheets(1).SelectedIndex = SheetIdx
                        If SheetIdx < 0 Then
                            L_lstBooks(1).Items.RemoveAt(ItemIdx)
                            If ItemIdx > L_lstBooks(1).Items.Count - 1 Then ItemIdx -= 1
                            L_lstBooks(1).SelectedIndex = ItemIdx
                            If ItemIdx >= 0 Then
                                Call ListSheets(1)
                                L_lstBooks(1).Tag = L_lstBooks(1).Items(ItemIdx).ToString
                            End If
                        End If
                    End If
                    Call SetRepButtons()
                End If
            ' A deleted template group clears both tab 2 lists and leaves no book selected.
            Case Is = 2
                '--- template
                If L_lstBooks(2).SelectedIndex < 0 Then Exit Sub
                Name_ = L_lstBooks(2).Items(L_lstBooks(2).SelectedIndex).ToString
                If IsTemplDeleted(Name_) Then
                    L_lstSheets(2).Items.Clear()
                    L_lstBooks(2).Items.RemoveAt(L_lstBooks(2).SelectedIndex)
                    L_lstBooks(2).SelectedIndex = -1
                    Call SetRepButtons()
                End If
        End Select
    End Sub
    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        ShowHelpByID(Me, Tag.ToString)
    End Sub

    ''' <summary>
    ''' Works in two passes: the first sets enabled states for the active tab, the second shows only
    ''' that tab's buttons and separators. Tab 0 allows New only with a book selected and both
    ''' period labels filled. CreateReports and Books_MouseUp read ItemSelected's third argument
    ''' back as the number of selected items; here only the Boolean result is used.
    ''' </summary>
    Public Sub SetRepButtons()
        Select Case PAR.TabIdx
            Case Is = 0
                lstBooks0.Enabled = (lstBooks0.Items.Count > 0)
                lstSheets0.Enabled = (lstSheets0.Items.Count > 0)
                cmdNew.Enabled = (ItemSelected(lstBooks0, 0, 0) And (lblOpening20.Text <> "") And (lblClosing20.Text <> ""))
            Case Is = 1
                lstBooks1.Enabled = (lstBooks1.Items.Count > 0)
                lstSheets1.Enabled = (lstSheets1.Items.Count > 0)
                cmdEdit.Enabled = (ItemSelected(lstBooks1, 0, 0) And ItemSelected(lstSheets1, 0, 0))
                cmdDelete.Enabled = ItemSelected(lstBooks1, 0, 0)
                cmdEdit.ToolTipText = Msg(1910, -1)
                cmdDelete.ToolTipText = Msg(2239, -1)
            Case Is = 2
                lstBooks2.Enabled = (lstBooks2.Items.Count > 0)
                lstSheets2.Enabled = (lstSheets2.Items.Count > 0)
                cmdNew.Enabled = True
                cmdEdit.Enabled = ItemSelected(lstBooks2, 0, 0)
                cmdCheck.Enabled = ItemSelected(lstSheets2, 0, 0)
                cmdDelete.Enabled = cmdEdit.Enabled
        End Select
        ' Buttons not shown for a tab keep their last enabled state; only visibility decides what
        ' the user can press.
        Select Case PAR.TabIdx
            Case Is = 0
                cmdNew.Visible = True
                sepNew.Visible = True
                cmdEdit.Visible = False
                sepEdit.Visible = False
                cmdCheck.Visible = False
                sepCheck.Visible = False
                cmdDelete.Visible = False
                sepDelete.Visible = False
            Case Is = 1
                cmdNew.Visible = False
                sepNew.Visible = False
                cmdEdit.Visible = True
                sepEdit.Visible = True
                cmdCheck.Visible = False
                sepCheck.Visible = False
                cmdDelete.Visible = True
                sepDelete.Visible = True
            Case Is = 2
                cmdNew.Visible = True
                sepNew.Visible = True
                cmdEdit.Visible = True
                sepEdit.Visible = True
                cmdCheck.Visible = True
                sepCheck.Visible = True
                cmdDelete.Visible = True
                sepDelete.Visible = True
        End Select
    End Sub
    ''' <summary>
    ''' Fills every caption from the message catalogue. The window title carries a fixed prefix in
    ''' browsing mode and the task caption otherwise. The tab 1 sheet label depends on optCoded1,
    ''' and cmdNew's text and the help topic depend on the tab, so this must run again whenever
    ''' those change.
    ''' </summary>
    Public Sub DescForm()
        If PAR.wMode <> WMode.Browsing Then
            Text = GetTaskCapt(True, False) & " ... " & Msg(1961, -1)
        Else
            Text = "PDIS: " & Msg(1961, -1)
        End If

        tabRep.TabPages(0).Text = "1: " & PrunedText(Msg(1913, -1), "&")
        tabRep.TabPages(1).Text = "2: " & PrunedText(Msg(1914, -1), "&")
        tabRep.TabPages(2).Text = "3: " & PrunedText(Msg(1912, -1), "&")

        '--- create
        lblTitle0.Text = Msg(1880, -1)
        lblBooks0.Text = Msg(1917, -1)
        lblSheets0.Text = Msg(1918, -1)
        lblDates0.Text = Msg(274, -1)
        lblOpening0.Text = Msg(511, -1)
        lblClosing0.Text = Msg(512, -1)

        SetTooltipText(cmdOpening0, Msg(489, -1), True)
        SetTooltipText(cmdClosing0, Msg(489, -1), True)

        Frame10.Text = Msg(1956, -1)
        optPriv0.Text = Msg(1957, -1)
        optPubl0.Text = Msg(1958, -1)

        Frame20.Text = Msg(1959, -1)
        chkName0.Text = Msg(1960, -1)

        '--- view
        lblTitle1.Text = Msg(1910, -1)
        ' Tabs 1 and 2 copy tab 0 texts, so tab 0 labels must be set first in this routine.
        lblBooks1.Text = lblBooks0.Text
        lblSheets1.Text = lblSheets0.Text
        Frame11.Text = Msg(1961, -1)
        optPriv1.Text = optPriv0.Text
        optPubl1.Text = optPubl0.Text
        If optCoded1.Checked Then
            lblSheets1.Text = Msg(274, -1)
        End If
        Frame21.Text = Msg(1962, -1)
        optAll1.Text = Msg(1963, -1)
        optCoded1.Text = Msg(1964, -1)

        '--- template
        lblTitle2.Text = Msg(1909, -1)
        lblBooks2.Text = lblBooks0.Text
        lblSheets2.Text = lblSheets0.Text
        Frame12.Text = Frame11.Text
        optPriv2.Text = optPriv0.Text
        optPubl2.Text = optPubl0.Text

        cmdExit.ToolTipText = Msg(23, -1)
        cmdNew.ToolTipText = Msg(1880, -1)
        cmdHelp.ToolTipText = Msg(1052, -1)

        cmdExit.Text = Msg(183, -1)
        cmdNew.Text = Msg(1908, -1)
        cmdEdit.Text = Msg(1370, -1)
        cmdCheck.Text = Msg(1966, -1)
        cmdDelete.Text = Msg(621, -1)
        cmdHelp.Text = Msg(643, -1)

        ' Clears the message and short fields of the status bar and shows the user ID in the
        ' position field.
        MessBar(Me, " ", FormMessage.lblMess)
        MessBar(Me, USR.ID, FormMessage.lblPosition)
        MessBar(Me, " ", FormMessage.lblKurz)

        Select Case PAR.TabIdx
            Case Is = 0
                cmdNew.Text = Msg(1908, -1)
                SetHelpID(Me, 90)
            Case Is = 1
                SetHelpID(Me, 91)
            Case Is = 2
                cmdNew.Text = Msg(262, -1)
                SetHelpID(Me, 89)
        End Select
    End Sub

    ''' <summary>
    ''' Points both global folders at the user's private ones, then relists. Tabs 0 and 2 show the
    ''' template folder in the path label; tab 1 shows the report folder. The attribute snapshot is
    ''' taken only while L_PrivAttrOrig still has upper bound 0, so later changes are measured
    ''' against the first time the folder was shown.
    ''' </summary>
    Public Sub FillPrivList(ByVal Index As Integer)
        G_PathToXltAct = PathTo.UserDir
        G_PathToXlsAct = PathTo.UserReport
        Call ListBooks(Index)
        Call SetRepButtons()
        If Index <> 1 Then
            L_lblPath(Index).Text = Msg(1512, -1) & ": " & G_PathToXltAct
            If UBound(L_PrivAttrOrig) = 0 Then Call GetFileAttr(G_PathToXltAct, Nothing, "~TMPT.XLSX", L_PrivAttrOrig)
        Else
            L_lblPath(1).Text = Msg(1512, -1) & ": " & G_PathToXlsAct
        End If
    End Sub
    ''' <summary>
    ''' Same steps as FillPrivList with the shared template and report folders and the
    ''' L_PublAttrOrig snapshot.
    ''' </summary>
    Public Sub FillPublList(ByVal Index As Integer)
        G_PathToXltAct = PathTo.Shared
        G_PathToXlsAct = PathTo.SharedReport
        Call ListBooks(Index)
        Call SetRepButtons()
        If Index <> 1 Then
            L_lblPath(Index).Text = Msg(1512, -1) & ": " & G_PathToXltAct
            If UBound(L_PublAttrOrig) = 0 Then Call GetFileAttr(G_PathToXltAct, Nothing, "~TMPT.XLSX", L_PublAttrOrig)
        Else
            L_lblPath(1).Text = Msg(1512, -1) & ": " & G_PathToXlsAct
        End If
    End Sub

    ''' <summary>
    ''' Tabs 0 and 2 list the groups in the active template folder whose names end in ~TMPT.XLSX and
    ''' empty the sheet list. Tab 1 either rewrites its current entries in place or rereads the
    ''' report folder, depending on NewReportsOnly.
    ''' </summary>
    Public Sub ListBooks(ByVal Index As Integer)
        Dim BookIdx As Integer
        Select Case Index
            Case Is = 0
                GroupList(lstBooks0, G_PathToXltAct, "*~TMPT.XLSX", Nothing)
                lstSheets0.Items.Clear()
            Case Is = 1
                Select Case NewReportsOnly
                    ' Entries are recoded rather than reread: coded names when all reports are
                    ' listed, decoded names otherwise, both against G_PeriodEnd. Then each entry
                    ' is deselected and the list is sorted, with IgnoreClick raised throughout.
                    Case Is = True
                        IgnoreClick = True
                        For BookIdx = 1 To lstBooks1.Items.Count
                            If ListAllRep Then
                                lstBooks1.Items(BookIdx - 1) = GetCodedName(ListAllRep, lstBooks1.Items(BookIdx - 1).ToString, G_PeriodEnd)
                            Else
                                lstBooks1.Items(BookIdx - 1) = GetDecodedName(lstBooks1.Items(BookIdx - 1).ToString, G_PeriodEnd)
                            End If
                            lstBooks1.SetSelected(BookIdx - 1, False)
                        Next 'BookIdx
                        Call SortList(lstBooks1)
                        IgnoreClick = False
                    Case Is = False
                        If ListAllRep Then
                            GroupList(lstBooks1, G_PathToXlsAct, "*.XLSX", Nothing)
                        Else
                            Call ReportList(lstBooks1, G_PathToXlsAct, "*.XLSX")
                        End If

                        ' After each reread, snapshots the attributes of the report folder's .XLSX
                        ' files into G_FileAttrOld.
                        ReDim G_FileAttrOld(0)
                        Call GetFileAttr(G_PathToXlsAct, Nothing, ".XLSX", G_FileAttrOld)

                        lstSheets1.Items.Clear()
                End Select
            Case Is = 2
                GroupList(lstBooks2, G_PathToXltAct, "*~TMPT.XLSX", Nothing)
                lstSheets2.Items.Clear()
        End Select
    End Sub
    ''' <summary>
    ''' Lists each report name once. Files are sorted and decoded, and every later file decoding to
    ''' the same name, compared without case, is blanked in the array so it adds no second entry.
    ''' Example: two files holding the same book under different codes produce one list entry. Files
    ''' whose decoding gives no date are skipped.
    ''' </summary>
    Public Sub ReportList(ByVal TheList As ListBox, ByVal ThePath As String, ByVal Pattern As String)
        Dim ReportFiles(0) As String
        Dim RepIdx As Integer
        Dim ReportName As String
        Dim RepDate As Date
        Dim q As Integer
        Dim OneName As String
        Dim UB1 As Integer

        ObsahDir(ThePath, Pattern, ReportFiles, 0)
        SortAndOrderVector(0, ReportFiles)
        TheList.Items.Clear()
        UB1 = UBound(ReportFiles)
        For RepIdx = 1 To UB1
            ReportName = GetDecodedName(ReportFiles(RepIdx), RepDate)
            If IsNothing(RepDate) Then Continue For
            Call GroupListAdd(TheList, ReportName)
            For q = RepIdx + 1 To UB1
                OneName = GetDecodedName(ReportFiles(q), RepDate)
                If IsNothing(RepDate) Then Continue For
                If UCase(ReportName) = UCase(OneName) Then ReportFiles(q) = ""
            Next 'q
        Next 'RepIdx
    End Sub

    ''' <summary>
    ''' Does nothing while IgnoreClick is raised. It builds the selected book's full path from the
    ''' active folder and fills that tab's sheet list; when the list cannot be filled (R_Sel False),
    ''' ReduceList is applied to the book list.
    ''' </summary>
    Public Sub ListSheets(ByVal Index As Integer)
        Dim BookIdx As Integer
        Dim SheetIdx As Integer
        Dim BookFullName As String
        Dim R_Sel As Boolean

        If IgnoreClick Then Exit Sub
        If ItemSelected(L_lstBooks(Index), BookIdx, SheetIdx) Then
            Select Case Index
                Case Is = 0
                    BookFullName = G_PathToXltAct & L_lstBooks(0).Items(BookIdx).ToString & ".XLSX"
                    Call SheetList(Me, L_lstSheets(0), BookFullName, Msg(1947, -1) & " ...", R_Sel)
                    If R_Sel Then
                        Call SetRepButtons()
                    Else
                        ReduceList(L_lstBooks(0))
                    End If
                Case Is = 1
                    BookFullName = G_PathToXlsAct & L_lstBooks(1).Items(BookIdx).ToString & ".XLSX"
                    ' In all-reports mode the sheets of the book are listed. In coded mode the
                    ' list shows dates instead: a single G_PeriodEnd entry when NewReportsOnly is
                    ' set and the coded file exists, otherwise every code CodeList finds for the
                    ' book.
                    Select Case ListAllRep
                        Case Is = True
                            Call SheetList(Me, L_lstSheets(1), BookFullName, Msg(1947, -1) & " ...", R_Sel)
                        Case Is = False
                            Select Case NewReportsOnly
                                Case Is = True
                                    BookFullName = GetCodedName(Not ListAllRep, L_lstBooks(1).Text, G_PeriodEnd)
                                    BookFullName = G_PathToXlsAct & BookFullName & ".XLSX"
                                    ' Dir returns the file name when the path matches a file and
                                    ' an empty string otherwise, so R_Sel tells whether the coded
                                    ' file exists.
                                    R_Sel = (Dir(BookFullName, FileAttribute.Normal) <> "")
                                    If R_Sel Then
                                        L_lstSheets(1).Items.Clear()
                                        L_lstSheets(1).Items.Add(GetAppDate(G_PeriodEnd))
                                    End If
                                    BookFullName = G_PathToXlsAct & L_lstBooks(1).Text & ".XLSX"
                                Case Is = False
                                    Call CodeList(Me, L_lstSheets(1), G_PathToXlsAct, L_lstBooks(1).Text, ".XLSX", "", R_Sel)
                            End Select
                    End Select

                    If R_Sel Then
                        Call SetRepButtons()
                    Else
                        ReduceList(L_lstBooks(1))
                    End If
                Case Is = 2
                    BookFullName = G_PathToXltAct & L_lstBooks(2).Items(BookIdx).ToString & ".XLSX"
                    Call SheetList(Me, L_lstSheets(2), BookFullName, Msg(1947, -1) & " ...", R_Sel)
                    If R_Sel Then
                        Call SetRepButtons()
                    Else
                        ReduceList(L_lstBooks(2))
                    End If
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Turns the tab 0 date selection into the two period labels; no selection means the whole
    ''' list. Example: selecting items 2 through 4 reads elements 3 and 5. In browsing mode the
    ''' stored texts are used; otherwise the opening is TM(3) plus DayHour1 hours, and the closing
    ''' is the start of the day after TM(5) plus DayHour1 hours.
    ''' </summary>
    Public Sub SetRepDates(ByVal Index As Integer)
        Dim IndxBeg As Integer
        Dim IndxEnd As Integer
        Dim SelCnt As Integer

        If Index <> 0 Then Exit Sub
        If lstDates0.Items.Count = 0 Then Exit Sub
        SelCnt = lstDates0.SelectedIndices.Count
        If SelCnt > 0 Then
            IndxBeg = lstDates0.SelectedIndices(0) + 1
            IndxEnd = lstDates0.SelectedIndices(SelCnt - 1) + 1
        Else
            IndxBeg = 1
            IndxEnd = lstDates0.Items.Count
        End If
        If PAR.wMode = WMode.Browsing Then
            lblOpening20.Text = DHCR.DT(IndxBeg)
            lblClosing20.Text = DHCR.DT(IndxEnd)
        Else
            lblOpening20.Text = GetAppDateTimeShort(DateAdd("H", Val(BDT.DayHour1), DHCR.TM(IndxBeg)), False)
            lblClosing20.Text = GetAppDateTimeShort(GetBegDtm(DateAdd("D", 1, DateAdd("H", Val(BDT.DayHour1), DHCR.TM(IndxEnd)))), False)
        End If
    End Sub
    ''' <summary>
    ''' The reverse of SetRepDates: it selects the list range covered by the period labels. Reversed
    ''' labels are swapped, the selection is cleared, and a period entirely outside the list leaves
    ''' it cleared. Otherwise both ends are clamped to the first and last list dates. Example: a
    ''' period starting before the first item and ending on the fourth selects items 0 to 3, and the
    ''' caret is put on item 3.
    ''' </summary>
    Public Sub UpdateDateSelect()
        Dim SelectIdx1 As Integer
        Dim SelectIdx2 As Integer
        Dim DatBeg As Boolean
        Dim WinDate0 As Date
        Dim WinDate1 As Date
        Dim FirstDate As Date
        Dim LastDate As Date
        Dim FormatDate As String

        If lblOpening20.Text = "" Then Exit Sub
        If lblClosing20.Text = "" Then Exit Sub
        If lstDates0.Items.Count = 0 Then Exit Sub

        WinDate0 = GetWinDate(lblOpening20.Text, False)
        WinDate1 = GetWinDate(lblClosing20.Text, False)
        If WinDate0 > WinDate1 Then Swap(WinDate0, WinDate1)
        FirstDate = GetWinDate(lstDates0.Items(0).ToString, False)
        LastDate = GetWinDate(lstDates0.Items(lstDates0.Items.Count - 1).ToString, False)

        For SelectIdx1 = 0 To lstDates0.Items.Count - 1
            lstDates0.SetSelected(SelectIdx1, False)
        Next 'SelectIdx1

        If WinDate1 < FirstDate Then Exit Sub
        If WinDate0 > LastDate Then Exit Sub
        If WinDate0 < FirstDate Then WinDate0 = FirstDate
        If WinDate1 > LastDate Then WinDate1 = LastDate
        FormatDate = GetAppDate(WinDate0)
        ' Ends are found by their displayed date text; an end not present in the list falls back
        ' to index 0.
        SelectIdx1 = GetListboxIdx(FormatDate, lstDates0)

        FormatDate = GetAppDate(WinDate1)
        SelectIdx2 = GetListboxIdx(FormatDate, lstDates0)

        If SelectIdx1 < 0 Then SelectIdx1 = 0
        If SelectIdx2 < 0 Then SelectIdx2 = 0

        For SelectIdx1 = SelectIdx1 To SelectIdx2
            lstDates0.SetSelected(SelectIdx1, True)
        Next 'SelectIdx1
        lstDates0.SelectedIndex = SelectIdx2
    End Sub

    ''' <summary>
    ''' Runs report creation for tab 0. It closes open workbooks, collects the selected groups and
    ''' templates into globals, parses the period, and calls RunReportEPPLus with this form as
    ''' G_CurForm. It then shows or collects the results and resets every global it set, so no
    ''' selection carries into the next run.
    ''' </summary>
    Public Sub CreateReports()
        Dim L_ As Integer
        Dim SelNr As Integer
        Dim SelBefore As Boolean
        Dim iForml As Form
        Dim Open0 As String
        Dim Clos0 As String
        Dim Name_ As String
        Dim SelName As String
        Dim BookIdx As Integer
        Dim i As Integer
        Dim OneSelection As Boolean
        Dim SelSheetNr As Integer
        Dim PeriodBeg As Date
        Dim PeriodEnd As Date

        If IgnoreClick Then Exit Sub
        CloseWBooks(G_Excel)

        ReDim MessLine(0)
        G_SeriousErr = False
        If Not ItemSelected(lstBooks0, BookIdx, SelNr) Then Exit Sub
        If Not ItemSelected(lstBooks0, BookIdx, SelNr) Then Exit Sub

        ' G_SelGroup is indexed by list position from 0, while G_GroupName and G_SelGroupName are
        ' one longer and filled at list position plus 1. Example: the book at index 2 sets
        ' G_SelGroup(2) and G_GroupName(3).
        ReDim G_SelGroup(lstBooks0.Items.Count - 1)
        ReDim G_GroupName(lstBooks0.Items.Count)
        ReDim G_SelGroupName(lstBooks0.Items.Count)
        ReDim G_SelTemplates(0)
        IgnoreClick = True

        ' With one book selected, the chosen templates go into G_SelTemplates from index 1, and
        ' all of the book's sheets are used when none is selected. With several books, only the
        ' groups are recorded and no templates are listed.
        Select Case SelNr
            Case Is = 1 '--- new group
                G_SelGroup(BookIdx) = True
                G_GroupName(BookIdx + 1) = lstBooks0.Items(BookIdx).ToString
                SelSheetNr = lstSheets0.SelectedIndices.Count
                If SelSheetNr = 0 Then
                    ReDim Preserve G_SelTemplates(lstSheets0.Items.Count)
                    For i = 1 To lstSheets0.Items.Count
                        G_SelTemplates(i) = lstSheets0.Items(i - 1).ToString
                    Next 'i
                Else
                    ReDim Preserve G_SelTemplates(SelSheetNr)
                    For i = 1 To SelSheetNr
                        L_ = lstSheets0.SelectedIndices(i - 1)
                        G_SelTemplates(i) = lstSheets0.Items(L_).ToString
                    Next 'i
                End If
            Case Else '--- existing groups
                For i = 1 To SelNr
                    BookIdx = lstBooks0.SelectedIndices(i - 1)
                    G_SelGroup(BookIdx) = True
                    G_GroupName(BookIdx + 1) = lstBooks0.Items(BookIdx).ToString
                Next
                ReDim MessLine(0)
        End Select

        ' Several selected books mean a multi-report run; RunReportEPPLus may set G_AutoRepPrint,
        ' which is checked afterwards.
        G_MultiRep = (SelNr > 1)
        G_AutoRepPrint = False
        ReDim G_NewRepGroup(0)
        Open0 = lblOpening20.Text
        Clos0 = lblClosing20.Text
        ' 13 characters keep a 10-character date, a space and a two-digit hour. Example: a label
        ' ending in " 06:00" is cut to end in " 06" before parsing.
        If Open0.Length > 13 Then Open0 = Open0.Substring(0, 13)
        If Clos0.Length > 13 Then Clos0 = Clos0.Substring(0, 13)
        PeriodBeg = GetWinDateTime(Open0, True)
        PeriodEnd = GetWinDateTime(Clos0, True)
        ' The current form global is swapped to this dialog for the run and restored afterwards,
        ' and the four list globals point at this form's tab 0 and tab 2 lists for the report code
        ' to use.
        iForml = G_CurForm
        G_CurForm = Me
        G_Books0 = lstBooks0
        G_Sheets0 = lstSheets0
        G_Books2 = lstBooks2
        G_Sheets2 = lstSheets2
        Call RunReportEPPLus(PeriodBeg, PeriodEnd, SelNr)

        G_CurForm = iForml

        ' After the run, a single report is shown when its file exists. A multi-report run that
        ' did not print automatically goes through Rep_New over the selected groups, with Excel
        ' workbooks closed before and after.
        If G_MultiRep = False Then
            ' For a single report, BookFullNameAct holds the report just written, which is
            ' opened only if it exists.
            Dim XlsFile As String = BookFullNameAct
            If FilePresent(XlsFile) Then ShowTheGroup(XlsFile, False, "")

        ElseIf Not G_AutoRepPrint Then
            CloseWBooks(G_Excel)
            Call Rep_New(G_PathToXlsAct, G_SelGroup, "")
            CloseWBooks(G_Excel)
        End If
        ' Globals are shrunk back to one element and the flags cleared so later runs start empty.
        ReDim G_SelGroup(0)
        ReDim G_GroupName(0)
        ReDim G_SelGroupName(0)
        ReDim G_SelTemplates(0)
        ReDim G_NewRepGroup(0)
        ReDim MessLine(0)
        G_MultiRep = False
        IgnoreClick = False
        Call SetRepButtons()
    End Sub

    ''' <summary>
    ''' Only tab 1 does anything. It requires a chosen book and a closed Excel group. In all-reports
    ''' mode the book path and sheet name come straight from the lists. In coded mode a date entry
    ''' must be selected, and the coded file name is built from the book and that date, with no
    ''' sheet chosen.
    ''' </summary>
    Public Sub OpenReport(ByVal Index As Integer, ByVal ToUnlock As Boolean)
        Dim ReportName As String
        Dim oldExt As String
        Dim newPath As String

        Select Case Index
            Case Is = 0
            Case Is = 1
                If IgnoreClick Then Exit Sub
                If lstBooks1.Text = "" Then Exit Sub
                If Not GroupClosed(G_Excel, Msg(1946, -1)) Then Exit Sub

                If ListAllRep Then
                    BookFullNameAct = G_PathToXlsAct & lstBooks1.Text & ".XLSX"
                    SheetNameAct = lstSheets1.Text
                Else
                    If lstSheets1.Text <> "" Then
                        Dim Name_ As String
                        Name_ = GetCodedName(True, lstBooks1.Text, CDate(UpdateString(lstSheets1.Text)))
                        BookFullNameAct = G_PathToXlsAct & Name_ & ".XLSX"
                        SheetNameAct = ""
                    Else
                        BookFullNameAct = ""
                        SheetNameAct = ""
                    End If
                End If
                ' An empty path means coded mode with no date chosen, so there is nothing to open.
                If Trim(BookFullNameAct) = "" Then
                    Exit Sub
                End If

                ReportName = BookFullNameAct
                oldExt = Path.GetExtension(ReportName)
                newPath = ReportName.Replace(oldExt, ".XLSX")
                ' A missing file is removed from the lists: the book entry in all-reports mode, or
                ' just the selected date in coded mode, under IgnoreClick.
                If FilePresent(BookFullNameAct) Then
                    Call ShowTheGroup(BookFullNameAct, ToUnlock, "")
                Else
                    If ListAllRep Then
                        Call ReduceList(lstBooks1)
                        lstSheets1.Items.Clear()
                    Else
                        IgnoreClick = True
                        lstSheets1.Items.RemoveAt(lstSheets1.SelectedIndex)
                        IgnoreClick = False
                    End If
                End If
            Case Is = 2
        End Select
    End Sub
    ''' <summary>
    ''' On Error Resume Next makes any failing step continue with the next statement, so the viewer
    ''' is still started when conversion or unlocking fails.
    ''' </summary>
    Public Sub ShowTheGroup(ByVal path As String, ByVal ToUnlock As Boolean, ByVal psw As String)
        On Error Resume Next
        Dim pathXlsx As String

        ' A file in the old binary format is converted first; the path passed on stays the same.
        If IsRealXls(path) Then
            ConvertFormatToXlsx(path)
        End If

        ' Unlocking opens the workbook with EPPlus with calculation set to manual, removes
        ' protection from each worksheet with the given password, and saves back to the same file.
        ' Callers in this form pass an empty password.
        If ToUnlock Then
            Dim file1 As New FileInfo($"{path}")
            Using p1 As New ExcelPackage(file1)
                p1.Workbook.CalcMode = ExcelCalcMode.Manual
                For Each workSheet1 As ExcelWorksheet In p1.Workbook.Worksheets
                    UnlockEPPlusSheet(workSheet1, psw)
                Next
                p1.Save()
            End Using
        End If

        Dim ext As String = System.IO.Path.GetExtension(path)
        StartExcelViewer(path, ext)

    End Sub

    ''' <summary>
    ''' Keeps ListAllRep equal to the opposite of the coded option, renames the sheet label to the
    ''' dates caption, and relists tab 1.
    ''' </summary>
    Private Sub optCoded1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optCoded1.CheckedChanged
        If IgnoreClick Then Exit Sub
        If ListAllRep = optCoded1.Checked Then ListAllRep = Not optCoded1.Checked
        lblSheets1.Text = Msg(274, -1)
        Call ListBooks(1)
        Call SetRepButtons()
    End Sub
    ''' <summary>
    ''' Keeps ListAllRep equal to the all option, restores the sheets caption, and relists tab 1;
    ''' unlike the coded handler, it runs even while IgnoreClick is raised.
    ''' </summary>
    Private Sub optAll1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optAll1.CheckedChanged
        If ListAllRep <> optAll1.Checked Then ListAllRep = optAll1.Checked
        lblSheets1.Text = Msg(1918, -1)
        Call ListBooks(1)
        Call SetRepButtons()
    End Sub

    ''' <summary>
    ''' Only Escape (27) acts: it clears the book selection, forgets the remembered book in Tag and
    ''' empties the sheet list.
    ''' </summary>
    Public Sub Books_KeyPress(ByVal Index As Integer, ByVal KeyAscii As Integer)
        Dim SaveLabel As Label

        If KeyAscii <> 27 Then Exit Sub
        With L_lstBooks(Index)
            If .SelectedIndex > -1 Then .ClearSelected()
            .Tag = ""
        End With
        L_lstSheets(Index).Items.Clear()
        Call SetRepButtons()
    End Sub
    ''' <summary>
    ''' Uses Tag to remember which book's sheets are listed. A single selection of a different book
    ''' lists its sheets and stores it; the same book is relisted only when its sheet list is empty.
    ''' Several selected books clear the sheets and Tag, and no selection beeps. Excel workbooks are
    ''' closed in every case.
    ''' </summary>
    Public Sub Books_MouseUp(ByVal Index As Integer)
        Dim BookIdx As Integer
        Dim SheetIdx As Integer
        Dim BookFullName As String
        Dim PrevName As String
        Dim ActIdx As Integer

        If L_lstBooks(Index).Tag Is Nothing Then L_lstBooks(Index).Tag = ""
        If ItemSelected(L_lstBooks(Index), BookIdx, SheetIdx) = False Then
            ErrBeep()

        ElseIf SheetIdx = 1 Then
            ActIdx = L_lstBooks(Index).SelectedIndex
            PrevName = L_lstBooks(Index).Tag.ToString
            If L_lstBooks(Index).Items(ActIdx).ToString <> PrevName Then
                Call ListSheets(Index)
                Me.L_lstBooks(Index).Tag = L_lstBooks(Index).Items(ActIdx)
            ElseIf L_lstSheets(Index).Items.Count < 1 Then
                Call ListSheets(Index)
            End If
        ElseIf SheetIdx > 1 Then
            If L_lstSheets(Index).Items.Count > 0 Then L_lstSheets(Index).Items.Clear()
            L_lstBooks(Index).Tag = ""
        End If
        CloseWBooks(G_Excel)

        Call SetRepButtons()
    End Sub
    ''' <summary>
    ''' Escape clears only the sheet selection, leaving the book selection and list contents in
    ''' place.
    ''' </summary>
    Public Sub Sheets_KeyPress(ByVal Index As Integer, ByVal KeyAscii As Integer)
        If KeyAscii <> 27 Then Exit Sub
        With L_lstSheets(Index)
            If .SelectedIndex > -1 Then .ClearSelected()
        End With

        Call SetRepButtons()
    End Sub

    ''' <summary>
    ''' Cancel in the confirmation returns the Function's default, False. After KillFile, the result
    ''' is True only if the file is no longer on disk, so the caller updates the lists only for a
    ''' real deletion.
    ''' </summary>
    Private Function IsTemplDeleted(ByVal TempName As String) As Boolean
        Dim Title As String
        Dim Style As MsgBoxStyle

        Title = Msg(1917, -1) & " '" & TempName & ".XLSX':"
        Style = MsgBoxStyle.OkCancel Or MsgBoxStyle.Question

        If Not (MsgBox(Msg(611, -1), Style, Title) = MsgBoxResult.Ok) Then Exit Function

        KillFile(G_PathToXltAct & TempName & ".XLSX")

        Return Not FilePresent(G_PathToXltAct & TempName & ".XLSX")
    End Function
    ''' <summary>
    ''' Same confirmation as IsTemplDeleted for a report; the code, empty in all mode and six digits
    ''' in coded mode, is part of both the shown name and the deleted file name.
    ''' </summary>
    Private Function IsReportDeleted(ByVal ReportName As String, ByVal code As String) As Boolean
        Dim Style As MsgBoxStyle
        Dim Title As String

        Title = Msg(1917, -1) & " '" & ReportName & code & ".XLSX':"
        Style = MsgBoxStyle.OkCancel Or MsgBoxStyle.Question

        If Not (MsgBox(Msg(611, -1), Style, Title) = MsgBoxResult.Ok) Then Exit Function
        Title = G_PathToXlsAct & ReportName & code & ".XLSX"
        KillFile(Title)

        Return Not FilePresent(Title)
    End Function

    ''' <summary>
    ''' Checks the references of one template sheet. It needs a book and a sheet selected, stops
    ''' with G_Failed set when the workbook is not closed, and stops when the sheet is not in the
    ''' workbook. CheckTemplateRefs counts errors in ErrCount and collects their texts in MessLine.
    ''' </summary>
    Private Sub CheckTemplate()
        Dim BookIdx As Integer
        Dim SheetIdx As Integer
        Dim BookName As String
        Dim BookSheets() As String
        Dim SI As Integer
        Dim ItemIdx As Integer
        Dim ErrCount As Integer

        If IgnoreClick Then Exit Sub
        If Not (ItemSelected(lstBooks2, BookIdx, 0) AndAlso ItemSelected(lstSheets2, SheetIdx, 0)) Then Exit Sub
        CursorWait2Current()
        BookFullNameAct = G_PathToXltAct & lstBooks2.Items(BookIdx).ToString & ".XLSX"
        SheetNameAct = lstSheets2.Items(SheetIdx).ToString
        BookName = Path.GetFileName(BookFullNameAct)
        If BookName Is Nothing Then BookName = ""
        MessBar(Me, Msg(1951, -1) & " " & BookName & " ...", FormMessage.lblMess)
        G_Failed = Not IsEPPlusClosed(BookFullNameAct, False)
        If G_Failed Then
            CursorDefault2Current()
            Exit Sub
        End If
        BookSheets = GetSheetVector(BookFullNameAct)
        SI = GetVectorIdx(0, SheetNameAct, BookSheets)
        If SI < 0 Then
            CursorDefault2Current()
            Exit Sub
        End If
        ReDim MessLine(0)
        ErrCount = 0
        MessBar(Me, Msg(1879, -1) & " " & lstBooks2.Items(BookIdx).ToString & "/" & SheetNameAct & " ...", FormMessage.lblMess)
        CheckTemplateRefs(BookFullNameAct, SheetNameAct, ErrCount)

        CursorDefault2Current()
        MessBar(Me, "", FormMessage.lblMess)
        ' When errors were found, the error file becomes the log, is started with a heading and a
        ' blank line, receives every MessLine entry (element 0 included) and is shown.
        If ErrCount > 0 Then
            With RF
                .LOG = .Err
                Call StartError(RF.LOG, True, "")
                Call AppendToFile(.LOG, New Object() {Msg(1942, -1)})
                Call AppendToFile(.LOG, New Object() {""})
                For ItemIdx = LBound(MessLine) To UBound(MessLine)
                    Call AppendToFile(.LOG, New Object() {MessLine(ItemIdx)})
                Next 'ItemIdx
                Call BrowseText(.LOG)
            End With 'RF
        End If
        ReDim MessLine(0)
    End Sub
    ''' <summary>
    ''' Steps run in order: ask the group name, stopping on an empty result, then ask the sheet
    ''' name, create the workbook, and show and list it. All of them share BookFullNameAct and
    ''' SheetNameAct.
    ''' </summary>
    Public Sub CreateNewTemplate()
        Dim NewTemplName As String

        Temp_BookName(BookFullNameAct)
        If BookFullNameAct = "" Then Exit Sub
        Temp_SheetName(BookFullNameAct, SheetNameAct)
        Temp_CreateNew(BookFullNameAct, SheetNameAct)
        Temp_Show(False, BookFullNameAct)
    End Sub
    ''' <summary>
    ''' Asks for a new template group name until one is accepted or the input is empty. It rejects
    ''' reserved names, names already in G_Books2 (compared without case), and paths that
    ''' ProperFileName refuses. On success the argument holds the full path, e.g. 'Sales' becomes
    ''' G_PathToXltAct &amp; 'SALES~TMPT.XLSX', and on cancel it is empty. G_Books2 must be set
    ''' first, as cmdNew_Click does.
    ''' </summary>
    Private Sub Temp_BookName(ByRef NewGroupName As String)
        Dim i As Integer
        Dim Msg1 As String
        Dim AskCaption, S As String

        NewGroupName = ""
        Do
            '--- new group name
            Msg1 = Msg(1949, -1) & vbCr
            NewGroupName = BaseName(InputBox(Msg1, "RECON: " & Me.lblTitle2.Text, "", -1, -1))
            If NewGroupName = "" Then Exit Sub
            Msg1 = ""
            ' FileNameFree rejects reserved names first; only a free name is checked against the
            ' existing groups, and the search stops at the first match.
            If Not FileNameFree(NewGroupName) Then
                Msg1 = Msg(425, -1) & " '" & NewGroupName & "' " & Msg(1948, -1) & vbCr
                Msg1 = Msg1 & Msg(1921, -1)
                MessInfo(Msg1, MB_ICONWARNING)
            Else
                '--- existing group with this name
                For i = 1 To G_Books2.Items.Count
                    If UCase(NewGroupName & "~TMPT") = UCase(G_Books2.Items(i - 1).ToString) Then
                        Msg1 = Msg(1917, -1) & " '" & NewGroupName & "' " & Msg(426, -1) & vbCr
                        Msg1 = Msg1 & Msg(1921, -1)
                        MessInfo(Msg1, MB_ICONWARNING)
                        Exit For
                    End If
                Next 'i
            End If
            ' Msg1 is still empty only when neither check above rejected the name.
            If Msg1 = "" Then
                If ProperFileName(G_PathToXltAct & NewGroupName & "~TMPT.XLSX") Then
                    ' Group names are kept in capitals, as the lists show them.
                    NewGroupName = G_PathToXltAct & UCase(NewGroupName) & "~TMPT.XLSX"
                    Exit Do
                Else
                    S = "'" & NewGroupName & "' - " & Msg(450, -1) & vbCr
                    S = S & Msg(1921, -1)
                    MessInfo(S, MB_ICONWARNING)
                End If
            End If
        Loop
    End Sub
    ''' <summary>
    ''' Asks for the first sheet's name. Padding with spaces and trimming leaves the typed text
    ''' without surrounding spaces; cancel gives an empty string.
    ''' </summary>
    Private Sub Temp_SheetName(ByVal NewGroupName As String, ByRef NewTemplName As String)
        Dim Msg1 As String
        Dim AskCaption As String

        Msg1 = Msg(1917, -1) & " '" & BaseName(NewGroupName) & "' - " & Msg(1950, -1) & vbCr
        AskCaption = "RECON: " & Me.lblTitle2.Text
        NewTemplName = Trim(Trim(InputBox(Msg1, AskCaption, "", -1, -1) & Space(31)))
    End Sub
    ''' <summary>
    ''' Compared without case: "RECON" and the base name of "RWIZARD.XLT" are refused; any other
    ''' name is accepted.
    ''' </summary>
    Public Function FileNameFree(ByVal JustName As String) As Boolean
        If UCase(JustName) = UCase("RECON") Or UCase(JustName) = UCase(BaseName("RWIZARD.XLT")) Then Return False
        Return True
    End Function
    ''' <summary>
    ''' Creates the workbook with EPPlus under a wait cursor and a status message; Temp_Show then
    ''' checks the file on disk to decide whether creation worked.
    ''' </summary>
    Private Sub Temp_CreateNew(ByVal NewGroupName As String, ByVal NewTemplName As String)
        CursorWait2Current()
        MessBar(Me, Msg(1909, -1), FormMessage.lblMess)
        Dim res As Boolean = IsEPPlusTemplate(NewGroupName, NewTemplName, False)
        MessBar(Me, "", FormMessage.lblMess)
        CursorDefault2Current()
    End Sub
    ''' <summary>
    ''' When the new file exists, it is opened in the viewer, its base name is added and selected in
    ''' the tab 2 list, and its single sheet is listed and selected, all under IgnoreClick.
    ''' Otherwise it beeps.
    ''' </summary>
    Private Sub Temp_Show(ByVal ToUnlock As Boolean, ByVal NewGroupName As String)
        If FilePresent(BookFullNameAct) Then
            Call ShowTheGroup(BookFullNameAct, ToUnlock, "")
            lstBooks2.Items.Add(BaseName(NewGroupName))
            IgnoreClick = True
            lstBooks2.SetSelected(lstBooks2.Items.Count - 1, True)
            lstSheets2.Items.Clear()
            lstSheets2.Items.Add(SheetNameAct)
            lstSheets2.SetSelected(0, True)
            IgnoreClick = False
        Else
            ErrBeep()
        End If
    End Sub
    ''' <summary>
    ''' Requires a closed Excel group and a selected book; with no sheet selected, the first sheet
    ''' is taken. SetEPPlusSheet runs on the workbook before it is shown. A missing file removes the
    ''' book entry and clears the sheets.
    ''' </summary>
    Public Sub OpenTemplate(ByVal Index As Integer, ByVal ToUnlock As Boolean)
        Dim BookIdx As Integer
        Dim SheetIdx As Integer

        If IgnoreClick Then Exit Sub
        If Not GroupClosed(G_Excel, Msg(1946, -1)) Then Exit Sub
        If Not ItemSelected(L_lstBooks(Index), BookIdx, 0) Then Exit Sub
        If Not ItemSelected(L_lstSheets(Index), SheetIdx, 0) Then
            L_lstSheets(Index).SelectedIndex = 0
            SheetIdx = L_lstSheets(Index).SelectedIndex
        End If
        BookFullNameAct = G_PathToXltAct & L_lstBooks(Index).Items(BookIdx).ToString & ".XLSX"
        SheetNameAct = L_lstSheets(Index).Items(SheetIdx).ToString
        MessBar(Me, Msg(1951, -1) & " " & L_lstBooks(Index).Items(BookIdx).ToString & ".XLSX ...", FormMessage.lblMess)

        If FilePresent(BookFullNameAct) Then
            SetEPPlusSheet(BookFullNameAct, SheetNameAct)
            Call ShowTheGroup(BookFullNameAct, ToUnlock, "")
        Else
            Call ReduceList(L_lstBooks(Index))
            L_lstSheets(Index).Items.Clear()
        End If

        MessBar(Me, "", FormMessage.lblMess)
    End Sub
    ''' <summary>
    ''' After the Excel group is closed, it reads the template folder's attributes again and
    ''' compares them with the snapshot for the active folder. The entries left in NewAttr from
    ''' index 1 are treated as group names: they are reprotected and then offered for checking.
    ''' </summary>
    Public Sub CloseTemplates()
        Dim NewAttr(0) As String
        Dim i As Integer

        If IgnoreClick Then Exit Sub
        If Not GroupClosed(G_Excel, Msg(1946, -1)) Then Exit Sub
        Call GetFileAttr(G_PathToXltAct, Nothing, "~TMPT.XLSX", NewAttr)
        If G_PathToXltAct = PathTo.UserDir Then
            Call CompareAttr(L_PrivAttrOrig, NewAttr)
        Else
            Call CompareAttr(L_PublAttrOrig, NewAttr)
        End If
        If UBound(NewAttr) > 0 Then
            Call ReprotectGroups(Me, "Locking workgroups", G_PathToXltAct, NewAttr, "~TMPT.XLSX", "")
        End If
        Call CheckGroups(NewAttr)
        ReDim G_FileAttrOld(0)
        ReDim NewAttr(0)
    End Sub
    ''' <summary>
    ''' A single changed group is checked without asking; several are listed and confirmed once,
    ''' then each is confirmed again. Each group is opened through Excel interop, every worksheet is
    ''' checked with Ref_Check, and errors are logged per group. A group that cannot be opened ends
    ''' the whole loop.
    ''' </summary>
    Public Sub CheckGroups(ByVal NewAttr() As String)
        Dim AttrIdx As Integer
        Dim ToCheck As Boolean
        Dim BookIdx As Integer
        Dim SheetIdx As Integer
        Dim i As Integer
        Dim ItemIdx As Integer
        Dim Msg1 As String
        Dim CountSet As Integer
        Dim ErrCount As Integer

        CountSet = UBound(NewAttr)
        If CountSet <= 0 Then Exit Sub
        Msg1 = Msg(1944, -1) & vbCr & vbCr
        For AttrIdx = 1 To CountSet
            Msg1 = Msg1 & "  " & NewAttr(AttrIdx) & vbCr
        Next 'AttrIdx
        ' Reads as ToCheck = (CountSet = 1): the second equals sign compares.
        ToCheck = CountSet = 1
        If CountSet > 1 Then
            Msg1 = Msg1 & vbCr & Msg(1945, -1)
            ToCheck = (MessSplit(Msg1, 68) = MsgBoxResult.Yes)
        End If
        If Not ToCheck Then Exit Sub
        For AttrIdx = 1 To CountSet
            Msg1 = Msg(1917, -1) & " " & NewAttr(AttrIdx) & "~TMPT.XLSX' - " & Msg(1945, -1)
            ToCheck = (MessSplit(Msg1, 68) = MsgBoxResult.Yes)
            If Not ToCheck Then Continue For
            MessBar(G_CurForm, Msg(1951, -1) & " " & NewAttr(AttrIdx) & "~TMPT.XLSX ...", FormMessage.lblMess)
            BookFullNameAct = G_PathToXltAct & NewAttr(AttrIdx) & "~TMPT.XLSX"
            ReDim MessLine(0)
            ErrCount = 0
            CloseWBooks(G_Excel)
            G_Failed = Not IsWBookOpen(BookFullNameAct, 0, G_Wkb)
            If G_Failed Then
                G_Wkb = Nothing
                Exit For
            End If
            For SheetIdx = 1 To G_Wkb.Application.Worksheets.Count
                SheetNameAct = GetWSheetName2(SheetIdx)
                MessBar(G_CurForm, Msg(1879, -1) & " " & NewAttr(AttrIdx) & "." & SheetNameAct & " ...", FormMessage.lblMess)
                Ref_Check(G_Wkb, ErrCount)
            Next 'SheetIdx
            MessBar(G_CurForm, Msg(1952, -1) & " " & G_Wkb.Name & " ...", FormMessage.lblMess)
            ' Marking the workbook saved lets Close discard it without a save prompt, so checking
            ' never writes to the template.
            G_Wkb.Saved = True
            G_Wkb.Close()
            MessBar(G_CurForm, "", FormMessage.lblMess)
            If ErrCount > 0 Then
                With RF
                    .LOG = .Err
                    Call StartError(RF.LOG, True, "")
                    Call AppendToFile(.LOG, New Object() {Msg(1942, -1)})
                    Call AppendToFile(.LOG, New Object() {""})
                    For ItemIdx = LBound(MessLine) To UBound(MessLine)
                        Call AppendToFile(.LOG, New Object() {MessLine(ItemIdx)})
                    Next 'ItemIdx
                    Call BrowseText(.LOG)
                End With 'RF
            End If
            ReDim MessLine(0)
        Next 'AttrIdx
    End Sub

    ''' <summary>
    ''' Escape acts like the exit button and F1 like the help button; the base handler still
    ''' processes the key afterwards.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        If (keyData = Keys.Escape) Then
            Me.cmdExit.PerformClick()
        ElseIf keyData = Keys.F1 Then
            cmdHelp.PerformClick()
        End If
        Return MyBase.ProcessDialogKey(keyData)
    End Function

#End Region

End Class
End Namespace
