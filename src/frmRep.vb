' Runs a three-tab Excel reporting dialog. Tab 0 builds reports from chosen workbook groups over a
' date range, tab 1 opens and deletes saved report workbooks, and tab 2 creates, opens, checks and
' deletes template workbooks. Load copies the per-tab designer controls into arrays indexed 0 to
' 2, so the shared handlers can work from a tab number alone. Load also readies Excel and the
' sources, then selects the saved tab, which fills that tab's book list and sets the buttons.
' State is shared through globals: PAR.TabIdx, IgnoreClick (set while code changes selections
' itself), the active template and report folders G_PathToXltAct and G_PathToXlsAct, and
' BookFullNameAct and SheetNameAct, which ShowTheGroup opens.
Imports Microsoft.Office.Interop

Namespace Torlafen.Net
''' <summary>
''' Every tab has its own controls, named with the suffix 0, 1 or 2. The handlers pass that suffix
''' on as the Index argument of the shared methods.
''' </summary>
Public Class frmRep

    ''' <summary>
    ''' Set False when load starts and True once the initial tab has been selected.
    ''' </summary>
    Private L_Activated As Boolean
    ''' <summary>
    ''' True when Val(USR.Rank) is 5 or more. It enables the public radio buttons and lets
    ''' tabRep_Selected pick the shared folders. A non-numeric rank gives Val = 0, so that user is
    ''' kept to private lists.
    ''' </summary>
    Private L_PublicAllowed As Boolean

    ''' <summary>
    ''' Filled in load with the three tabs' controls in order 0, 1, 2. Books_MouseUp, ListSheets,
    ''' OpenTemplate and the fill methods reach the right tab's control through these arrays, so the
    ''' slot order must match the tab order.
    ''' </summary>
    Private L_lstBooks() As ListBox
    Private L_lstSheets() As ListBox
    Private L_optPriv() As RadioButton
    Private L_optPubl() As RadioButton
    Private L_lblPath() As Label

    ''' <summary>
    ''' Attribute snapshots of the private and the public template folder. Each one-element array
    ''' (UBound 0) means "not yet taken". FillPrivList and FillPublList take it the first time they
    ''' run for tab 0 or 2, and CloseTemplates compares against it later.
    ''' </summary>
    Private L_PrivAttrOrig() As String
    Private L_PublAttrOrig() As String

    Private Sub frmRep_Load(sender As Object, e As System.EventArgs) _
    Handles MyBase.Load

        ' Any runtime error jumps to Failed. There the cursor is restored, and a nonzero
        ' Err.Number beeps and cancels the dialog.
        On Error GoTo Failed

        CursorWait2Current()

        Me.Font = GetFontObj(Me.Font, CFG.Charset, CFG.FName)

        L_Activated = False
        L_PublicAllowed = (Val(USR.Rank) >= 5)

        ' ReDim(2) gives slots 0 to 2, one for each tab.
        ReDim L_lstBooks(2)
        L_lstBooks(0) = lstBooks0
        L_lstBooks(1) = lstBooks1
        L_lstBooks(2) = lstBooks2
        ReDim L_lstSheets(2)
        L_lstSheets(0) = lstSheets0
        L_lstSheets(1) = lstSheets1
        L_lstSheets(2) = lstSheets2
        ReDim L_optPubl(2)
        L_optPubl(0) = optPubl0
        L_optPubl(1) = optPubl1
        L_optPubl(2) = optPubl2
        ReDim L_optPriv(2)
        L_optPriv(0) = optPriv0
        L_optPriv(1) = optPriv1
        L_optPriv(2) = optPriv2
        ReDim L_lblPath(2)
        L_lblPath(0) = lblPath0
        L_lblPath(1) = lblPath1
        L_lblPath(2) = lblPath2

        ' Single-slot arrays, so FillPrivList and FillPublList see UBound 0 and capture the
        ' snapshot on first use.
        ReDim L_PrivAttrOrig(0)
        ReDim L_PublAttrOrig(0)

        ' Runs for both template folders and then both report folders, before Excel is checked, so
        ' it happens even when the dialog later cancels itself.
        ConvertTemplateGroups(PathTo.Shared)
        ConvertTemplateGroups(PathTo.UserDir)

        ConvertReportGroups(PathTo.SharedReport)
        ConvertReportGroups(PathTo.UserReport)

        ' When Excel cannot be used or sources are not provided, the window closes (Cancel).
        QuitExcel()
        Dim Mess As String = ""
        If Not IsExcelObjOK(Mess) Then
            ' Jumping to Failed with Err.Number still 0 skips the beep; the Cancel result set here
            ' is what ends the dialog.
            DialogResult = Windows.Forms.DialogResult.Cancel
            GoTo Failed
        End If

        Dim ProvideDone As Boolean
        ' The dialog continues only if ProvideDone comes back True.
        ProvideSources(Nothing, ProvideDone)
        If Not ProvideDone Then
            DialogResult = Windows.Forms.DialogResult.Cancel
            GoTo Failed
        End If

        ' When PAR.wMode is 8 the history check is skipped. Otherwise, if no history is open,
        ' control jumps to Activ: the public buttons are not enabled, G_PathToXlsAct is not set
        ' here, and the first resize call is skipped.
        If PAR.wMode = 8 Then
        Else
            If Not IsHistOpen() Then GoTo Activ
        End If

        L_optPubl(0).Enabled = L_PublicAllowed
        L_optPubl(1).Enabled = L_PublicAllowed
        L_optPubl(2).Enabled = L_PublicAllowed

        ' The report folder starts as the user's own; FillPrivList or FillPublList changes it when
        ' a tab is filled.
        G_PathToXlsAct = PathTo.UserReport

        On Error GoTo Failed

        frmRep_Resize(Nothing, Nothing)

Activ:
        DescForm()

        IgnoreClick = False
        ' Setting -1 first means the next assignment is a real index change even when PAR.TabIdx
        ' equals the current tab, so tabRep_Selected runs and fills the lists. The handler ignores
        ' a negative page index.
        With tabRep
            .SelectedIndex = -1
            .SelectedIndex = PAR.TabIdx
        End With
        IgnoreClick = False

        ' Marked active only after the initial tab has been filled and the captions set.
        L_Activated = True
        frmRep_Resize(Nothing, Nothing)

        CenterToParent()

' Reached by normal fall-through, by the Cancel jumps and by runtime errors. Only a runtime error
' leaves Err.Number nonzero.
Failed:
        CursorDefault2Current()

        If Err.Number <> 0 Then
            ErrBeep()
            DialogResult = Windows.Forms.DialogResult.Cancel
        End If

    End Sub

    Private Sub frmRep_Resize(sender As Object, e As System.EventArgs) _
    Handles MyBase.Resize
    End Sub

    ''' <summary>
    ''' Releases what load set up: Excel is quit, the sources are closed, and the shared MessLine
    ''' buffer is cut back to one slot.
    ''' </summary>
    Private Sub frmRep_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) _
    Handles MyBase.FormClosed

        QuitExcel()

        CloseSources()
        ReDim MessLine(0)

    End Sub
    ''' <summary>
    ''' Records the tab so it is restored next time. NewReportsOnly is True only while tab 0 is
    ''' current; ListBooks and ListSheets read it for tab 1.
    ''' </summary>
    Private Sub tabRep_Selected(sender As Object, e As System.Windows.Forms.TabControlEventArgs) _
    Handles tabRep.Selected

        If e.TabPageIndex < 0 Then Exit Sub
        PAR.TabIdx = tabRep.SelectedIndex
        NewReportsOnly = (PAR.TabIdx = 0)
        ReDim MessLine(0)

        ' The public list is chosen only when the active template folder is already the shared one
        ' and the user may use it. So a Public choice made on one tab carries over to the next.
        ' For example, a rank-6 user who picked Public on tab 2 gets optPubl0 checked and the
        ' public list when switching to tab 0.
        Dim L_IsPubl As Boolean = ( _
            G_PathToXltAct = PathTo.Shared And L_PublicAllowed)

        ' Suppresses the radio buttons' CheckedChanged handlers, because the list is filled
        ' directly on the next line; without this it would be filled twice.
        IgnoreClick = True
        If L_IsPubl Then
            L_optPubl(PAR.TabIdx).Checked = True
            FillPublList(PAR.TabIdx)
        Else
            L_optPriv(PAR.TabIdx).Checked = True
            FillPrivList(PAR.TabIdx)
        End If
        IgnoreClick = False

        Select Case PAR.TabIdx

            Case 0

                ' DHCR.DT is rebuilt and listed. The first list entry is then removed, which is
                ' why SetRepDates reads slot index + 1 of DHCR.DT and DHCR.TM.
                CreateHistDates()
                FillInList(lstDates0, DHCR.DT)
                If lstDates0.Items.Count > 0 Then _
                lstDates0.Items.RemoveAt(0)
                lblOpening20.Text = ""
                lblClosing20.Text = ""
                ' Date.MinValue marks a period bound that is unset, so the label stays empty and
                ' cmdNew stays disabled until a date is chosen.
                If G_PeriodStart > Date.MinValue Then _
                lblOpening20.Text = GetAppDate(G_PeriodStart)
                If G_PeriodEnd > Date.MinValue Then _
                lblClosing20.Text = GetAppDate(G_PeriodEnd)
                ' Goes through chkName0_CheckedChanged, which copies the value into
                ' AppendDateCode, but only if the box was not already checked.
                chkName0.Checked = True

            Case 1
                ' If this changes the state, optCoded1_CheckedChanged runs (IgnoreClick is False
                ' here) and relists tab 1 in dated-entry mode.
                optCoded1.Checked = True

            Case 2

                ' Takes a fresh attribute snapshot of the active template folder for the template
                ' tab.
                ReDim G_FileAttrOld(0)
                GetFileAttr(G_PathToXltAct, Nothing, ".XLSX", G_FileAttrOld)

        End Select

        ' DescForm runs again because the New caption and the help topic depend on the tab.
        DescForm()
        SetRepButtons()

        MessBar(Me, "")
    End Sub

    ''' <summary>
    ''' Each book and sheet list forwards its events to a shared method with its own tab index.
    ''' Asc(e.KeyChar) gives the character code, which the shared methods compare with Keys.Escape
    ''' (27).
    ''' </summary>
    Private Sub lstBooks0_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) _
    Handles lstBooks0.KeyPress

        Books_KeyPress(0, Asc(e.KeyChar))

    End Sub
    ''' <summary>
    ''' Only left-button releases update the sheet list.
    ''' </summary>
    Private Sub lstBooks0_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) _
    Handles lstBooks0.MouseUp

        If e.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub

        Books_MouseUp(0)

    End Sub
    Private Sub lstBooks0_SelectedIndexChanged(sender As Object, e As System.EventArgs) _
    Handles lstBooks0.SelectedIndexChanged
    End Sub
    Private Sub lstBooks1_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) _
    Handles lstBooks1.KeyPress

        Books_KeyPress(1, Asc(e.KeyChar))

    End Sub
    Private Sub lstBooks1_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) _
    Handles lstBooks1.MouseUp

        If e.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub

        Books_MouseUp(1)

    End Sub
    Private Sub lstBooks1_SelectedIndexChanged(sender As Object, e As System.EventArgs) _
    Handles lstBooks1.SelectedIndexChanged
    End Sub
    Private Sub lstBooks2_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) _
    Handles lstBooks2.KeyPress

        Books_KeyPress(2, Asc(e.KeyChar))

    End Sub
    Private Sub lstBooks2_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) _
    Handles lstBooks2.MouseUp

        If e.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub

        Books_MouseUp(2)

    End Sub
    Private Sub lstBooks2_SelectedIndexChanged(sender As Object, e As System.EventArgs) _
    Handles lstBooks2.SelectedIndexChanged
    End Sub

    ''' <summary>
    ''' A sheet click only affects which buttons are enabled, for example cmdEdit on tab 1 and
    ''' cmdCheck on tab 2.
    ''' </summary>
    Private Sub lstSheets0_Click(sender As Object, e As System.EventArgs) _
    Handles lstSheets0.Click
        SetRepButtons()
    End Sub
    Private Sub lstSheets0_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) _
    Handles lstSheets0.KeyPress

        Sheets_KeyPress(0, Asc(e.KeyChar))

    End Sub
    Private Sub lstSheets0_SelectedIndexChanged(sender As Object, e As System.EventArgs) _
    Handles lstSheets0.SelectedIndexChanged
    End Sub
    Private Sub lstSheets1_Click(sender As Object, e As System.EventArgs) _
    Handles lstSheets1.Click
        SetRepButtons()
    End Sub
    Private Sub lstSheets1_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) _
    Handles lstSheets1.KeyPress

        Sheets_KeyPress(1, Asc(e.KeyChar))

    End Sub
    Private Sub lstSheets1_SelectedIndexChanged(sender As Object, e As System.EventArgs) _
    Handles lstSheets1.SelectedIndexChanged
    End Sub
    Private Sub lstSheets2_Click(sender As Object, e As System.EventArgs) _
    Handles lstSheets2.Click
        SetRepButtons()
    End Sub
    Private Sub lstSheets2_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) _
    Handles lstSheets2.KeyPress

        Sheets_KeyPress(2, Asc(e.KeyChar))

    End Sub
    Private Sub lstSheets2_SelectedIndexChanged(sender As Object, e As System.EventArgs) _
    Handles lstSheets2.SelectedIndexChanged
    End Sub

    Private Sub lstDates0_Click(sender As Object, e As System.EventArgs) _
    Handles lstDates0.Click

        ' Ignored while IgnoreClick is set, so selection changes made by code do not re-evaluate
        ' the buttons.
        If IgnoreClick Then Exit Sub

        SetRepButtons()

    End Sub
    Private Sub lstDates0_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) _
    Handles lstDates0.KeyUp

        ' Escape clears the selection and both date labels, which disables cmdNew because
        ' SetRepButtons needs both labels filled. Any other released key, such as an arrow that
        ' moved the selection, recomputes the labels from the selection.
        If e.KeyCode = Keys.Escape Then
            lstDates0.ClearSelected()
            lblOpening20.Text = ""
            lblClosing20.Text = ""
            SetRepButtons()
        Else
            SetRepDates(0)
            SetRepButtons()
        End If

    End Sub
    Private Sub lstDates0_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) _
    Handles lstDates0.MouseUp

        If e.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub
        ' With single selection the labels are not recomputed on mouse-up; the Click handler still
        ' refreshes the buttons.
        If lstDates0.SelectionMode = Windows.Forms.SelectionMode.One Then Exit Sub

        SetRepDates(0)
        SetRepButtons()

    End Sub
    Private Sub lstDates0_SelectedIndexChanged(sender As Object, e As System.EventArgs) _
    Handles lstDates0.SelectedIndexChanged
    End Sub

    ''' <summary>
    ''' Lets the user pick the opening date. The default is the last DHCR.TM entry shifted by
    ''' BDT.DayHour1 hours, or today shifted the same way when there are no entries. A date already
    ''' in the label takes precedence over the default.
    ''' </summary>
    Private Sub cmdOpening0_Click(sender As Object, e As System.EventArgs) _
    Handles cmdOpening0.Click

        Dim LastIdx As Integer
        Dim LastEndDate As Date
        Dim NewDate As String

        If IsArrayOK(DHCR.TM) Then
            LastIdx = UBound(DHCR.TM)
            LastEndDate = DHCR.TM(LastIdx)
            If IsNothing(LastEndDate) Then
                LastEndDate = Now.Date
            End If
            LastEndDate = DateAdd("H", Val(BDT.DayHour1), LastEndDate)
            NewDate = GetAppDateTimeShort(LastEndDate)
        Else
            NewDate = GetAppDateTimeShort(DateAdd("H", Val(BDT.DayHour1), Now.Date))
        End If

        If lblOpening20.Text <> "" Then
            NewDate = lblOpening20.Text
            ' A 10-character label holds a date with no time, so an hour is appended. With
            ' DayHour1 "6", Format(6, " 00") gives " 06", and the label text gains " 06:00".
            If NewDate.Length = 10 Then
                NewDate &= Format(Val(BDT.DayHour1), " 00") & ":00"
            End If
        End If

        ' When WRK.JustName is empty, the header gets a Msg(483) prefix.
        Dim HeadTx As String = ""
        If WRK.JustName <> "" Then
            HeadTx = lblOpening0.Text
        Else
            HeadTx = Msg(483) & ": " & lblOpening0.Text
        End If

        ' BDT.BalStep is set to 60 for the picker and put back afterwards, whether or not a date
        ' was accepted. The second argument is evaluated after this assignment, so it is False.
        Dim SaveStep As Integer = BDT.BalStep
        BDT.BalStep = 60
        If DefineDate(HeadTx, (BDT.BalStep = 1440 And Val(BDT.DayHour1) = 0), True, NewDate) Then
            lblOpening20.Text = NewDate
            ' The previous IgnoreClick value is saved so that the selection changes made by
            ' UpdateDateSelect are not acted on by click handlers, and it is restored afterwards.
            IgnoreClickOld = IgnoreClick
            IgnoreClick = True
            UpdateDateSelect()
            IgnoreClick = IgnoreClickOld
            SetRepButtons()
        End If
        BDT.BalStep = SaveStep

    End Sub

    ''' <summary>
    ''' Picks the closing date. The default is the start of the day after the last DHCR.TM entry,
    ''' computed by shifting that entry by DayHour1 hours, adding one day and passing the result to
    ''' GetBegDtm. With no entries the default comes from GetLatestEndDtm(10).
    ''' </summary>
    Private Sub cmdClosing0_Click(sender As Object, e As System.EventArgs) _
    Handles cmdClosing0.Click

        Dim LastIdx As Integer
        Dim LastEndDate As Date
        Dim NewDate As String

        If IsArrayOK(DHCR.TM) Then
            LastIdx = UBound(DHCR.TM)
            LastEndDate = DHCR.TM(LastIdx)
            If IsNothing(LastEndDate) Then
                LastEndDate = Now.Date
            End If
            LastEndDate = DateAdd("H", Val(BDT.DayHour1), LastEndDate)
            LastEndDate = GetBegDtm(DateAdd("D", 1, LastEndDate))
            NewDate = GetAppDateTimeShort(LastEndDate)
        Else
            NewDate = GetAppDateTimeShort(GetLatestEndDtm(10))
        End If

        If lblClosing20.Text <> "" Then
            NewDate = lblClosing20.Text
            ' A date-only label gets a time: " 23:00" when DayHour1 is 0, otherwise the DayHour1
            ' hour. For example, "7" gives " 07:00".
            If NewDate.Length = 10 Then
                If Val(BDT.DayHour1) = 0 Then
                    NewDate &= " 23:00"
                Else
                    NewDate &= Format(Val(BDT.DayHour1), " 00") & ":00"
                End If
            End If
        End If

        Dim HeadTx As String = ""
        If WRK.JustName <> "" Then
            HeadTx = lblClosing0.Text
        Else
            HeadTx = Msg(483) & ": " & lblClosing0.Text
        End If
        ' Same temporary BalStep value of 60 as for the opening date, restored after the picker
        ' returns.
        Dim SaveStep As Integer = BDT.BalStep
        BDT.BalStep = 60
        If DefineDate(HeadTx, (BDT.BalStep = 1440 And Val(BDT.DayHour1) = 0), True, NewDate) Then
            lblClosing20.Text = NewDate
            IgnoreClickOld = IgnoreClick
            IgnoreClick = True
            UpdateDateSelect()
            IgnoreClick = IgnoreClickOld
            SetRepButtons()
        End If
        BDT.BalStep = SaveStep

    End Sub

    Private Sub chkName0_CheckedChanged(sender As Object, e As System.EventArgs) _
    Handles chkName0.CheckedChanged

        ' AppendDateCode is a global that follows this checkbox, and CreateReports relies on it
        ' indirectly through RunReport.
        AppendDateCode = chkName0.Checked

    End Sub

    ''' <summary>
    ''' The six radio handlers each refill the book list of their tab from the private or the public
    ''' folders. They are skipped while IgnoreClick is set, because tabRep_Selected checks these
    ''' buttons itself and fills the list directly.
    ''' </summary>
    Private Sub optPriv0_CheckedChanged(sender As Object, e As System.EventArgs) _
    Handles optPriv0.CheckedChanged

        If IgnoreClick Then Exit Sub
        FillPrivList(0)

    End Sub
    Private Sub optPubl0_CheckedChanged(sender As Object, e As System.EventArgs) _
    Handles optPubl0.CheckedChanged

        If IgnoreClick Then Exit Sub
        FillPublList(0)

    End Sub
    Private Sub optPriv1_CheckedChanged(sender As Object, e As System.EventArgs) _
    Handles optPriv1.CheckedChanged

        If IgnoreClick Then Exit Sub
        FillPrivList(1)

    End Sub
    Private Sub optPubl1_CheckedChanged(sender As Object, e As System.EventArgs) _
    Handles optPubl1.CheckedChanged

        If IgnoreClick Then Exit Sub
        FillPublList(1)

    End Sub
    Private Sub optPriv2_CheckedChanged(sender As Object, e As System.EventArgs) _
    Handles optPriv2.CheckedChanged

        If IgnoreClick Then Exit Sub
        FillPrivList(2)

    End Sub
    Private Sub optPubl2_CheckedChanged(sender As Object, e As System.EventArgs) _
    Handles optPubl2.CheckedChanged

        If IgnoreClick Then Exit Sub
        FillPublList(2)

    End Sub

    Private Sub cmdExit_Click(sender As Object, e As System.EventArgs) _
    Handles cmdExit.Click

        Dim Ques As String

        ' On the create tab, leaving while reports could still be created (cmdNew enabled) asks
        ' for confirmation when Msg(2013) has text. Any answer other than Yes sets DialogResult to
        ' None, which keeps the form open.
        If PAR.TabIdx = 0 Then
            If cmdNew.Enabled Then
                Ques = Msg(2013)
                If Ques <> "" Then
                    If MsgBox(Ques, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, Me.Text) <> MsgBoxResult.Yes Then
                        Me.DialogResult = System.Windows.Forms.DialogResult.None
                        Exit Sub
                    End If
                End If
            End If
        End If

        ' The dialog is cancelled only when GroupClosed returns True; otherwise the sub ends and
        ' the form stays open.
        If GroupClosed(G_Excel, Msg(1946)) Then
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Else
            Exit Sub
        End If

        ' In mode 8, closing this dialog also stops and ends the application.
        If PAR.wMode = 8 Then
            App_Stop()
            App_End()
        End If
    End Sub

    Private Sub cmdNew_Click(sender As Object, e As System.EventArgs) _
    Handles cmdNew.Click

        Select Case PAR.TabIdx

            Case 0

                ' A report run starts only after GroupClosed agrees to close the open Excel group.
                If Not GroupClosed(G_Excel, Msg(1946)) Then
                    Exit Sub
                End If

                CreateReports()

            Case 1
            Case 2

                ' Temp_BookName checks new names against G_Books2 for duplicates, so the template
                ' lists are published as globals before the new template is created.
                G_Books2 = lstBooks2
                G_Sheets2 = lstSheets2

                CreateNewTemplate()

        End Select

    End Sub

    Private Sub cmdEdit_Click(sender As Object, e As System.EventArgs) _
    Handles cmdEdit.Click
        ' Edit opens the selected report or template with its sheets unprotected (ToUnlock True).
        ' The create tab has no edit action.
        Select Case PAR.TabIdx
            Case 0
            Case 1
                OpenReport(1, True)
            Case 2
                OpenTemplate(2, True)
        End Select
    End Sub

    Private Sub cmdCheck_Click(sender As Object, e As System.EventArgs) _
    Handles cmdCheck.Click

        Select Case PAR.TabIdx
            Case 0
            Case 1
            Case 2
                CheckTemplate()
        End Select

    End Sub

    Private Sub cmdDelete_Click(sender As Object, e As System.EventArgs) _
    Handles cmdDelete.Click

        Select Case PAR.TabIdx
            Case 0
            Case 1

                ' Tab 1 deletes either a whole report workbook (optAll1) or one dated copy
                ' (optCoded1). For a dated copy, the list entry is turned back into a date and
                ' appended to the book name as a six-digit yyMMdd code. When neither option is
                ' checked, SheetToDelete stays empty and the whole-book file name is used.
                If L_lstBooks(1).SelectedIndex < 0 Then Exit Sub

                Dim SIdxBook As Integer = L_lstBooks(1).SelectedIndex
                Dim BookToDelete As String = ""

                Dim SIdxSheet As Integer
                Dim SheetToDelete As String = ""
                Dim C As Date
                Dim IsCoded As Boolean

                BookToDelete = L_lstBooks(1).Items(SIdxBook).ToString
                If optAll1.Checked Then
                    SheetToDelete = ""
                ElseIf optCoded1.Checked Then
                    If L_lstSheets(1).SelectedIndex < 0 Then
                        ErrBeep()
                        Exit Sub
                    End If
                    SIdxSheet = L_lstSheets(1).SelectedIndex
                    Dim S As String = L_lstSheets(1).Items(SIdxSheet).ToString
                    C = GetWinDate(S, IsCoded)
                    SheetToDelete = Format(C, "yyMMdd")
                End If

                ' Nothing changes in the lists unless the file really disappeared from disk.
                If Not IsReportDeleted(BookToDelete, SheetToDelete) Then
                    Exit Sub
                End If

                ' When a book is removed, the selection moves to the same position, or back one
                ' place if the last book was removed. For example, with 3 books, deleting index 2
                ' leaves 2 books and selects index 1; deleting the only book gives -1, and no
                ' sheets are listed.
                If optAll1.Checked Then
                    L_lstSheets(1).Items.Clear()
                    L_lstBooks(1).Items.RemoveAt(SIdxBook)

                    If SIdxBook > L_lstBooks(1).Items.Count - 1 Then
                        SIdxBook -= 1
                    End If
                    L_lstBooks(1).SelectedIndex = SIdxBook
                    If SIdxBook >= 0 Then
                        ListSheets(1)
                        ' Tag records which book the sheet list belongs to; Books_MouseUp compares
                        ' it to decide whether to relist.
                        L_lstBooks(1).Tag = L_lstBooks(1).Items(SIdxBook).ToString
                    End If

                ElseIf optCoded1.Checked Then

                    ' Only the dated entry is removed. When it was the book's last one (SIdxSheet
                    ' drops to -1), the book entry is removed too and the selection moves as in
                    ' the whole-book case.
                    L_lstSheets(1).Items.RemoveAt(SIdxSheet)
                    If SIdxSheet > L_lstSheets(1).Items.Count - 1 Then _
                        SIdxSheet -= 1
                    L_lstSheets(1).SelectedIndex = SIdxSheet
                    If SIdxSheet < 0 Then
                        L_lstBooks(1).Items.RemoveAt(SIdxBook)
                        If SIdxBook > L_lstBooks(1).Items.Count - 1 Then
                            SIdxBook -= 1
                        End If
                        L_lstBooks(1).SelectedIndex = SIdxBook
                        If SIdxBook >= 0 Then
                            ListSheets(1)
                            L_lstBooks(1).Tag = L_lstBooks(1).Items(SIdxBook).ToString
                        End If
                    End If

                End If
                SetRepButtons()

            Case 2

                If L_lstBooks(2).SelectedIndex < 0 Then Exit Sub

                ' If the template file is deleted, its list entries go and no book stays selected;
                ' a cancelled or failed deletion leaves the lists untouched.
                Dim BookToDelete As String = L_lstBooks(2).Items(L_lstBooks(2).SelectedIndex).ToString
                If IsTemplDeleted(BookToDelete) Then
                    L_lstSheets(2).Items.Clear()
                    L_lstBooks(2).Items.RemoveAt(L_lstBooks(2).SelectedIndex)
                    L_lstBooks(2).SelectedIndex = -1
                    SetRepButtons()
                End If

        End Select

    End Sub

    Private Sub cmdHelp_Click(sender As Object, e As System.EventArgs) _
    Handles cmdHelp.Click
        ShowHelpByID(Me, Me.Tag.ToString)
    End Sub

    ''' <summary>
    ''' Enables controls for the current tab: a list is disabled when empty; on tab 0 New needs a
    ''' selected book and both date labels; on tab 1 Edit needs a book and a sheet, while Delete
    ''' needs only a book; on tab 2 Check needs a sheet, and Delete follows Edit.
    ''' </summary>
    Public Sub SetRepButtons()

        Select Case PAR.TabIdx
            Case 0
                lstBooks0.Enabled = (lstBooks0.Items.Count > 0)
                lstSheets0.Enabled = (lstSheets0.Items.Count > 0)
                cmdNew.Enabled = (ItemSelected(lstBooks0, 0, 0) And _
                (lblOpening20.Text <> "") And (lblClosing20.Text <> ""))
            Case 1
                lstBooks1.Enabled = (lstBooks1.Items.Count > 0)
                lstSheets1.Enabled = (lstSheets1.Items.Count > 0)
                cmdEdit.Enabled = (ItemSelected(lstBooks1, 0, 0) And _
                    ItemSelected(lstSheets1, 0, 0))
                cmdDelete.Enabled = (ItemSelected(lstBooks1, 0, 0))
                cmdEdit.ToolTipText = Msg(1910)
                cmdDelete.ToolTipText = Msg(2239)
            Case 2
                lstBooks2.Enabled = (lstBooks2.Items.Count > 0)
                lstSheets2.Enabled = (lstSheets2.Items.Count > 0)
                cmdNew.Enabled = True
                cmdEdit.Enabled = (ItemSelected(lstBooks2, 0, 0))
                cmdCheck.Enabled = (ItemSelected(lstSheets2, 0, 0))
                cmdDelete.Enabled = cmdEdit.Enabled
        End Select

        ' Shows only the actions of the current tab: New on tab 0, Edit and Delete on tab 1, all
        ' four on tab 2. Buttons that the first block does not set for a tab are hidden, so their
        ' old Enabled state does no harm.
        Select Case PAR.TabIdx
            Case 0
                lblNew.Visible = True
                cmdNew.Visible = True
                sepNew.Visible = True
                lblEdit.Visible = False
                cmdEdit.Visible = False
                sepEdit.Visible = False
                lblCheck.Visible = False
                cmdCheck.Visible = False
                sepCheck.Visible = False
                lblDelete.Visible = False
                cmdDelete.Visible = False
                sepDelete.Visible = False
            Case 1
                lblNew.Visible = False
                cmdNew.Visible = False
                sepNew.Visible = False
                lblEdit.Visible = True
                cmdEdit.Visible = True
                sepEdit.Visible = True
                lblCheck.Visible = False
                cmdCheck.Visible = False
                sepCheck.Visible = False
                lblDelete.Visible = True
                cmdDelete.Visible = True
                sepDelete.Visible = True
            Case 2
                lblNew.Visible = True
                cmdNew.Visible = True
                sepNew.Visible = True
                lblEdit.Visible = True
                cmdEdit.Visible = True
                sepEdit.Visible = True
                lblCheck.Visible = True
                cmdCheck.Visible = True
                sepCheck.Visible = True
                lblDelete.Visible = True
                cmdDelete.Visible = True
                sepDelete.Visible = True
        End Select

    End Sub

    ''' <summary>
    ''' Sets every caption and tooltip from the Msg table. It is called from load and again after
    ''' each tab change, because the New caption and the help topic are chosen per tab.
    ''' </summary>
    Public Sub DescForm()

        If PAR.wMode <> 8 Then
            Me.Text = GetTaskCapt() & " ... " & Msg(1961)
        Else
            Me.Text = "PDIS: " & Msg(1961)
        End If

        tabRep.TabPages(0).Text = "1: " & PrunedText(Msg(1913), "&")
        tabRep.TabPages(1).Text = "2: " & PrunedText(Msg(1914), "&")
        tabRep.TabPages(2).Text = "3: " & PrunedText(Msg(1912), "&")

        lblTitle0.Text = Msg(1880)
        lblBooks0.Text = Msg(1917)
        lblSheets0.Text = Msg(1918)
        lblDates0.Text = Msg(274)
        lblOpening0.Text = Msg(511)
        lblClosing0.Text = Msg(512)
        SetTooltipText(cmdOpening0, Msg(489))
        SetTooltipText(cmdClosing0, Msg(489))
        Frame10.Text = Msg(1956)
        optPriv0.Text = Msg(1957)
        optPubl0.Text = Msg(1958)
        Frame20.Text = Msg(1959)
        chkName0.Text = Msg(1960)

        lblTitle1.Text = Msg(1910)
        lblBooks1.Text = lblBooks0.Text
        lblSheets1.Text = lblSheets0.Text
        Frame11.Text = Msg(1961)
        optPriv1.Text = optPriv0.Text
        optPubl1.Text = optPubl0.Text
        ' In dated mode the tab 1 sheet caption is Msg(274), the same text as lblDates0, because
        ' that list then holds dates rather than sheets.
        If optCoded1.Checked Then lblSheets1.Text = Msg(274)
        Frame21.Text = Msg(1962)
        optAll1.Text = Msg(1963)
        optCoded1.Text = Msg(1964)

        lblTitle2.Text = Msg(1909)
        lblBooks2.Text = lblBooks0.Text
        lblSheets2.Text = lblSheets0.Text
        Frame12.Text = Frame11.Text
        optPriv2.Text = optPriv0.Text
        optPubl2.Text = optPubl0.Text

        cmdExit.ToolTipText = Msg(23)
        cmdNew.ToolTipText = Msg(1880)
        cmdHelp.ToolTipText = Msg(1052)

        lblCancel.Text = Msg(183)
        lblNew.Text = Msg(1908)
        lblEdit.Text = Msg(1370)
        lblCheck.Text = Msg(1966)
        lblDelete.Text = Msg(621)
        lblHelp.Text = Msg(643)

        ' Clears the status bar and puts USR.ID in its second panel.
        MessBar(Me, " ")
        MessBar(Me, USR.ID, 2)
        MessBar(Me, " ", 3)

        Select Case PAR.TabIdx
            Case 0
                lblNew.Text = Msg(1908)
                SetHelpID(Me, 90)
            Case 1
                SetHelpID(Me, 91)
            Case 2
                lblNew.Text = Msg(262)
                SetHelpID(Me, 89)
        End Select

    End Sub

    ''' <summary>
    ''' Makes the user's folders active for both templates and reports, then relists the books of
    ''' the given tab. Tab 1 shows the report folder path, and tabs 0 and 2 show the template folder
    ''' path. The private attribute snapshot is taken once, on the first non-report call.
    ''' </summary>
    Public Sub FillPrivList(Index As Integer)

        G_PathToXltAct = PathTo.UserDir
        G_PathToXlsAct = PathTo.UserReport
        ListBooks(Index)
        SetRepButtons()
        If Index <> 1 Then
            L_lblPath(Index).Text = Msg(1512) & ": " & G_PathToXltAct
            If UBound(L_PrivAttrOrig) = 0 Then GetFileAttr(G_PathToXltAct, Nothing, ".XLSX", L_PrivAttrOrig)
        Else
            L_lblPath(1).Text = Msg(1512) & ": " & G_PathToXlsAct
        End If

    End Sub
    ''' <summary>
    ''' Same as FillPrivList, but with the shared template and report folders and the public
    ''' snapshot.
    ''' </summary>
    Public Sub FillPublList(Index As Integer)

        G_PathToXltAct = PathTo.Shared
        G_PathToXlsAct = PathTo.SharedReport
        ListBooks(Index)
        SetRepButtons()
        If Index <> 1 Then
            L_lblPath(Index).Text = Msg(1512) & ": " & G_PathToXltAct
            If UBound(L_PublAttrOrig) = 0 Then GetFileAttr(G_PathToXltAct, Nothing, ".XLSX", L_PublAttrOrig)
        Else
            L_lblPath(1).Text = Msg(1512) & ": " & G_PathToXlsAct
        End If

    End Sub
    ''' <summary>
    ''' Tabs 0 and 2 list the template workbooks of the active folder and empty the sheet list,
    ''' because no book is selected any more.
    ''' </summary>
    Public Sub ListBooks(Index As Integer)

        Select Case Index
            Case 0
                GroupList(lstBooks0, G_PathToXltAct, "*.XLSX")
                lstSheets0.Items.Clear()
            Case 1
                ' While NewReportsOnly is set, the existing tab 1 entries are renamed in place for
                ' G_PeriodEnd: coded names when ListAllRep is set, decoded names otherwise. They
                ' are also deselected and re-sorted, and the folder is not read again.
                If NewReportsOnly Then
                    IgnoreClick = True
                    For i As Integer = 1 To lstBooks1.Items.Count
                        If ListAllRep Then
                            lstBooks1.Items(i - 1) = _
                            GetCodedName(ListAllRep, lstBooks1.Items(i - 1).ToString, G_PeriodEnd)
                        Else
                            lstBooks1.Items(i - 1) = _
                            GetDecodedName(lstBooks1.Items(i - 1).ToString, G_PeriodEnd)
                        End If
                        lstBooks1.SetSelected(i - 1, False)
                    Next
                    SortList(lstBooks1)
                    IgnoreClick = False
                Else
                    ' Otherwise the report folder is read again: every workbook when ListAllRep is
                    ' set, or one entry per decoded report name through ReportList. A new
                    ' attribute snapshot of the folder is also taken.
                    If ListAllRep Then
                        GroupList(lstBooks1, G_PathToXlsAct, "*.XLSX")
                    Else
                        ReportList(lstBooks1, G_PathToXlsAct, "*.XLSX")
                    End If
                    ReDim G_FileAttrOld(0)
                    GetFileAttr(G_PathToXlsAct, Nothing, ".XLSX", G_FileAttrOld)
                    lstSheets1.Items.Clear()
                End If
            Case 2
                GroupList(lstBooks2, G_PathToXltAct, "*.XLSX")
                lstSheets2.Items.Clear()
        End Select

    End Sub

    ''' <summary>
    ''' Fills TheList with one entry per distinct decoded report name. File names are read from slot
    ''' 1 up, after sorting. Each name is added, and every later file that decodes to the same name,
    ''' ignoring case, is blanked. So several dated copies of one report give a single list entry.
    ''' </summary>
    Public Sub ReportList(TheList As ListBox, ThePath As String, Pattern As String)

        Dim Fnames(0) As String
        ObsahDir(ThePath, Pattern, Fnames, 0)
        SortAndOrderVector(0, Fnames)
        TheList.Items.Clear()

        Dim N As Integer = UBound(Fnames)

        Dim Tm As Date
        Dim V1, V2 As String

        For i As Integer = 1 To N

            V1 = GetDecodedName(Fnames(i), Tm)
            If IsNothing(Tm) Then Continue For
            GroupListAdd(TheList, V1)
            For j As Integer = i + 1 To N
                V2 = GetDecodedName(Fnames(j), Tm)
                If Not IsNothing(Tm) And UCase(V1) = UCase(V2) Then _
                    Fnames(j) = ""
            Next

        Next

    End Sub

    ''' <summary>
    ''' Fills the tab's sheet list for the single selected book. It does nothing while IgnoreClick
    ''' is set. When nothing can be listed, ReduceList is applied to the book list instead.
    ''' </summary>
    Public Sub ListSheets(Index As Integer)
        Dim ni As Integer
        Dim IsSheet As Boolean
        If IgnoreClick Then Exit Sub
        Select Case Index
            Case 0
                If ItemSelected(L_lstBooks(0), ni, 0) Then
                    Dim BookPath As String = G_PathToXltAct & L_lstBooks(0).Items(ni).ToString & ".XLSX"
                    SheetList(Me, L_lstSheets(0), BookPath, Msg(1947) & " ...", IsSheet)
                    If IsSheet Then
                        SetRepButtons()
                    Else
                        ReduceList(L_lstBooks(0))
                    End If
                End If
            Case 1
                If ItemSelected(L_lstBooks(1), ni, 0) Then
                    Dim BookPath As String = G_PathToXlsAct & L_lstBooks(1).Items(ni).ToString & ".XLSX"

                    ' In all-files mode the list shows the workbook's worksheets. In dated mode it
                    ' shows dates: with NewReportsOnly only G_PeriodEnd, and only if the coded
                    ' file for that date exists; otherwise it shows every dated copy that CodeList
                    ' finds.
                    If ListAllRep Then

                        SheetList(Me, L_lstSheets(1), BookPath, Msg(1947) & " ...", IsSheet)

                    Else

                        If NewReportsOnly Then

                            BookPath = GetCodedName(Not ListAllRep, L_lstBooks(1).Text, G_PeriodEnd)
                            BookPath = G_PathToXlsAct & BookPath & ".XLSX"
                            IsSheet = (Dir(BookPath) <> "")
                            If IsSheet Then
                                L_lstSheets(1).Items.Clear()
                                L_lstSheets(1).Items.Add(GetAppDate(G_PeriodEnd))
                            End If
                            BookPath = G_PathToXlsAct & L_lstBooks(1).Text & ".XLSX"

                        Else
                            CodeList(Me, L_lstSheets(1), G_PathToXlsAct, L_lstBooks(1).Text, ".XLSX", "", IsSheet)
                        End If

                    End If

                    ' When nothing could be listed, IsSheet stays False and ReduceList is applied to
                    ' the book list.
                    If IsSheet Then
                        SetRepButtons()
                    Else
                        ReduceList(L_lstBooks(1))
                    End If

                End If
            Case 2
                If ItemSelected(L_lstBooks(2), ni, 0) Then
                    Dim BookPath As String = G_PathToXltAct & L_lstBooks(2).Items(ni).ToString & ".XLSX"
                    SheetList(Me, L_lstSheets(2), BookPath, Msg(1947) & " ...", IsSheet)
                    If IsSheet Then
                        SetRepButtons()
                    Else
                        ReduceList(L_lstBooks(2))
                    End If
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Works for tab 0 only. The labels are derived from the first and last selected dates, or from
    ''' the whole list when nothing is selected. One is added to each list index because the list
    ''' lacks DHCR's first entry; for example, selecting items 2 to 4 reads slots 3 and 5.
    ''' </summary>
    Public Sub SetRepDates(Index As Integer)

        If Index <> 0 Then Exit Sub
        If lstDates0.Items.Count = 0 Then Exit Sub

        Dim N1 As Integer, N2 As Integer
        Dim FirstDate As Date, LastDate As Date

        Dim N As Integer = lstDates0.SelectedIndices.Count
        If N > 0 Then
            N1 = lstDates0.SelectedIndices(0) + 1
            N2 = lstDates0.SelectedIndices(N - 1) + 1
        Else
            N1 = 1
            N2 = lstDates0.Items.Count
        End If

        ' In mode 8 the stored DT strings are shown as they are. Otherwise the opening is TM
        ' shifted by DayHour1 hours, and the closing is the start of the day after the shifted
        ' last TM.
        If PAR.wMode = 8 Then
            lblOpening20.Text = DHCR.DT(N1)
            lblClosing20.Text = DHCR.DT(N2)
        Else
            FirstDate = DateAdd("H", Val(BDT.DayHour1), DHCR.TM(N1))
            LastDate = GetBegDtm(DateAdd("D", 1, DateAdd("H", Val(BDT.DayHour1), DHCR.TM(N2))))
            lblOpening20.Text = GetAppDateTimeShort(FirstDate)
            lblClosing20.Text = GetAppDateTimeShort(LastDate)
        End If

    End Sub

    ''' <summary>
    ''' Does the reverse of SetRepDates: it selects the list dates that fall within the label range.
    ''' Reversed labels are swapped. All items are deselected first, so a range wholly outside the
    ''' list leaves nothing selected; a range that overlaps is clamped to the list's first and last
    ''' dates. A date not found in the list is looked up as index -1 and replaced by 0.
    ''' </summary>
    Public Sub UpdateDateSelect()

        If lblOpening20.Text = "" Then Exit Sub
        If lblClosing20.Text = "" Then Exit Sub
        If lstDates0.Items.Count = 0 Then Exit Sub

        Dim i As Integer, N1 As Integer, N2 As Integer
        Dim S1 As String, S2 As String
        Dim FirstDate As Date, LastDate As Date
        Dim FirstHist As Date, LastHist As Date
        Dim Success As Boolean

        FirstDate = GetWinDate(lblOpening20.Text, Success)
        LastDate = GetWinDate(lblClosing20.Text, Success)
        If FirstDate > LastDate Then Swap(FirstDate, LastDate)
        FirstHist = GetWinDate(lstDates0.Items(0).ToString, Success)
        LastHist = GetWinDate(lstDates0.Items(lstDates0.Items.Count - 1).ToString, Success)
        For i = 0 To lstDates0.Items.Count - 1
            lstDates0.SetSelected(i, False)
        Next
        If LastDate < FirstHist Then Exit Sub
        If FirstDate > LastHist Then Exit Sub
        If FirstDate < FirstHist Then FirstDate = FirstHist
        If LastDate > LastHist Then LastDate = LastHist
        S1 = GetAppDate(FirstDate)
        S2 = GetAppDate(LastDate)
        N2 = GetListboxIdx(S2, lstDates0)
        N1 = GetListboxIdx(S1, lstDates0)
        If N1 < 0 Then N1 = 0
        If N2 < 0 Then N2 = 0
        For i = N1 To N2
            lstDates0.SetSelected(i, True)
        Next
        lstDates0.SelectedIndex = N2

    End Sub

    ''' <summary>
    ''' Runs the report build for the selected books on tab 0 and the label dates. It resets the
    ''' shared error and message state, closes workbooks, then fills the selection globals that
    ''' RunReport reads and clears them again afterwards.
    ''' </summary>
    Public Sub CreateReports()

        If IgnoreClick Then Exit Sub

        CloseWBooks(G_Excel)
        ReDim MessLine(0)
        G_SeriousErr = False

        Dim N As Integer
        Dim I1 As Integer, I2 As Integer
        Dim FirstDate As Date, LastDate As Date
        Dim FirstDatX As String, LastDatX As String

        ' The code uses N as a selected index and I2 as the number of selected books; the sub
        ' stops when no book is selected.
        If Not ItemSelected(lstBooks0, N, I2) Then Exit Sub

        ' G_SelGroup holds a 0-based flag per book, while the name arrays are 1-based, so book N
        ' goes into slot N + 1. For example, selecting books 1 and 3 of 5 sets G_SelGroup(1) and
        ' G_SelGroup(3), and fills G_GroupName(2) and G_GroupName(4).
        ReDim G_SelGroup(lstBooks0.Items.Count - 1)
        ReDim G_GroupName(lstBooks0.Items.Count)
        ReDim G_SelGroupName(lstBooks0.Items.Count)
        ReDim G_SelTemplates(0)

        IgnoreClick = True

        ' With one book, G_SelTemplates (from slot 1 up) receives the selected sheets, or every
        ' listed sheet when none is selected. With several books, only the group flags are set and
        ' G_MultiRep is turned on.
        If I2 = 1 Then
            G_SelGroup(N) = True
            G_GroupName(N + 1) = lstBooks0.Items(N).ToString
            G_MultiRep = False
            I1 = lstSheets0.SelectedIndices.Count
            If I1 = 0 Then
                ReDim Preserve G_SelTemplates(lstSheets0.Items.Count)
                For i As Integer = 1 To lstSheets0.Items.Count
                    G_SelTemplates(i) = lstSheets0.Items(i - 1).ToString
                Next
            Else
                ReDim Preserve G_SelTemplates(I1)
                For i As Integer = 1 To I1
                    N = lstSheets0.SelectedIndices(i - 1)
                    G_SelTemplates(i) = lstSheets0.Items(N).ToString
                Next
            End If
        Else
            For i As Integer = 1 To I2
                N = lstBooks0.SelectedIndices(i - 1)
                G_SelGroup(N) = True
                G_GroupName(N + 1) = lstBooks0.Items(N).ToString
            Next
            G_MultiRep = True
            ReDim MessLine(0)
        End If

        G_AutoRepPrint = False
        ReDim G_NewRepGroup(0)
        FirstDatX = lblOpening20.Text
        LastDatX = lblClosing20.Text
        ' Only the first 13 characters of each label are passed to GetWinDateTime.
        If FirstDatX.Length > 13 Then FirstDatX = FirstDatX.Substring(0, 13)
        If LastDatX.Length > 13 Then LastDatX = LastDatX.Substring(0, 13)

        FirstDate = GetWinDateTime(FirstDatX, True)
        LastDate = GetWinDateTime(LastDatX, True)

        ' G_CurForm points at this form during RunReport and is restored afterwards.
        Dim OldCurForm As Form = G_CurForm

        G_CurForm = Me
        G_Books0 = lstBooks0
        G_Sheets0 = lstSheets0

        G_Books2 = lstBooks2
        G_Sheets2 = lstSheets2

        RunReport(FirstDate, LastDate, I2)

        G_CurForm = OldCurForm

        ' A single-book run opens the resulting workbook if it exists. A multi-book run calls
        ' Rep_New on the selected groups unless G_AutoRepPrint was set; it is reset to False
        ' above, so only code run inside RunReport can set it.
        If Not G_MultiRep Then
            If FilePresent(BookFullNameAct) Then ShowTheGroup(False, "")
        Else
            If Not G_AutoRepPrint Then
                CloseWBooks(G_Excel)
                Rep_New(G_PathToXlsAct, G_SelGroup, "")
                CloseWBooks(G_Excel)
            End If
        End If

        ReDim G_SelGroup(0)
        ReDim G_GroupName(0)
        ReDim G_SelGroupName(0)
        ReDim G_SelTemplates(0)
        ReDim G_NewRepGroup(0)
        ReDim MessLine(0)
        G_MultiRep = False
        IgnoreClick = False

        SetRepButtons()

    End Sub

    ''' <summary>
    ''' Works for tab 1 only. It is skipped while IgnoreClick is set, when no book is selected, or
    ''' when GroupClosed refuses to close the open group.
    ''' </summary>
    Public Sub OpenReport(Index As Integer, ToUnlock As Boolean)

        If Index <> 1 Then Exit Sub
        If IgnoreClick Then Exit Sub
        If lstBooks1.Text = "" Then Exit Sub
        If Not GroupClosed(G_Excel, Msg(1946)) Then Exit Sub

        ' In all-files mode, the book entry is the file name and the sheet entry is the worksheet
        ' to activate. In dated mode, the sheet entry is a date that GetCodedName turns into the
        ' dated file name, and no sheet is named.
        If ListAllRep Then
            BookFullNameAct = G_PathToXlsAct & lstBooks1.Text & ".XLSX"
            SheetNameAct = lstSheets1.Text
        ElseIf lstSheets1.Text <> "" Then
            Dim X As String = GetCodedName(True, lstBooks1.Text, CDate(UpdateString(lstSheets1.Text)))
            BookFullNameAct = G_PathToXlsAct & X & ".XLSX"
            SheetNameAct = ""
        Else
            BookFullNameAct = ""
            SheetNameAct = ""
        End If

        If Trim(BookFullNameAct) = "" Then

        ElseIf FilePresent(BookFullNameAct) Then

            ShowTheGroup(ToUnlock, "")

        Else

            ' When the file has vanished, the stale entry is dropped: the book in all-files mode,
            ' or only the selected date in dated mode.
            If ListAllRep Then
                ReduceList(lstBooks1)
                lstSheets1.Items.Clear()
            Else

                IgnoreClick = True

                lstSheets1.Items.RemoveAt(lstSheets1.SelectedIndex)

                IgnoreClick = False

            End If

        End If

    End Sub

    ''' <summary>
    ''' Opens BookFullNameAct in Excel and shows it at SheetNameAct. On Error Resume Next makes
    ''' every failing Excel call here pass silently. Links are not updated on opening (UpdateLinks
    ''' 0). The window stays minimized until the optional unprotection is done.
    ''' </summary>
    Public Sub ShowTheGroup(ToUnlock As Boolean, ThePass As String)

        On Error Resume Next

        CloseWBooks(G_Excel)
        G_Wkb = G_Excel.Application.Workbooks.Open(BookFullNameAct, 0)

        With G_Wkb
            .Application.DisplayAlerts = True
            .Application.WindowState = Microsoft.Office.Interop.Excel.XlWindowState.xlMinimized
        End With
        Dim WkbName As String = G_Wkb.Application.ActiveWorkbook.Name
        Dim WkbPath As String = G_Wkb.Application.ActiveWorkbook.Path
        WkbPath = SlashAddition(WkbPath)

        If ToUnlock Then
            Dim Ok As Boolean
            UnprotectSheets(G_Wkb.Application.Workbooks(WkbName), ThePass, Ok)
        End If
        ' Marking the book as saved keeps the unprotection from counting as an unsaved change when
        ' the book is later closed.
        G_Wkb.Application.Workbooks(WkbName).Saved = True

        With G_Wkb
            .Application.Visible = True
            .Application.ScreenUpdating = True
            ActivateSheet(G_Wkb, SheetNameAct)
            .Application.WindowState = Microsoft.Office.Interop.Excel.XlWindowState.xlMaximized
        End With

    End Sub

    ''' <summary>
    ''' ListAllRep is kept as the opposite of optCoded1, and tab 1 is relisted in dated mode.
    ''' </summary>
    Private Sub optCoded1_CheckedChanged(sender As Object, e As System.EventArgs) _
    Handles optCoded1.CheckedChanged
        If IgnoreClick Then Exit Sub
        If ListAllRep = optCoded1.Checked Then ListAllRep = Not optCoded1.Checked
        lblSheets1.Text = Msg(274)
        ListBooks(1)
        SetRepButtons()
    End Sub
    Private Sub optAll1_CheckedChanged(sender As Object, e As System.EventArgs) _
    Handles optAll1.CheckedChanged
        ' ListAllRep follows optAll1, and the books are relisted with worksheet-level entries.
        If ListAllRep <> optAll1.Checked Then ListAllRep = optAll1.Checked
        lblSheets1.Text = Msg(1918)
        ListBooks(1)
        SetRepButtons()
    End Sub

    ''' <summary>
    ''' Escape clears the tab's book selection, forgets the listed book (Tag) and empties its sheet
    ''' list.
    ''' </summary>
    Public Sub Books_KeyPress(Index As Integer, KeyAscii As Integer)

        If KeyAscii = Keys.Escape Then
            With L_lstBooks(Index)
                If .SelectedIndex > -1 Then .ClearSelected()
                .Tag = ""
            End With
            L_lstSheets(Index).Items.Clear()
            SetRepButtons()
        End If

    End Sub

    ''' <summary>
    ''' Tag holds the name of the book whose sheets are listed. With one book selected, the sheets
    ''' are relisted only when that book differs from Tag or its sheet list is empty. With several
    ''' books selected, the sheet list is emptied, because sheets cannot be shown for more than one
    ''' book. With none selected, it beeps.
    ''' </summary>
    Public Sub Books_MouseUp(Index As Integer)

        If IsNothing(L_lstBooks(Index).Tag) Then L_lstBooks(Index).Tag = ""
        Dim i As Integer, j As Integer
        If Not ItemSelected(L_lstBooks(Index), i, j) Then
            ErrBeep()
        ElseIf j = 1 Then
            Dim k As Integer = L_lstBooks(Index).SelectedIndex
            If L_lstBooks(Index).Items(k).ToString <> L_lstBooks(Index).Tag.ToString Then
                ListSheets(Index)
                L_lstBooks(Index).Tag = L_lstBooks(Index).Items(k)
            ElseIf L_lstSheets(Index).Items.Count < 1 Then
                ListSheets(Index)
            End If
        ElseIf j > 1 Then
            If L_lstSheets(Index).Items.Count > 0 Then
                L_lstSheets(Index).Items.Clear()
            End If
            L_lstBooks(Index).Tag = ""
        End If

        ' Any workbook left open by Excel is closed after every click, whichever branch ran.
        CloseWBooks(G_Excel)
        SetRepButtons()

    End Sub

    Public Sub Sheets_KeyPress(Index As Integer, KeyAscii As Integer)

        If KeyAscii = Keys.Escape Then
            With L_lstSheets(Index)
                If .SelectedIndex > -1 Then .ClearSelected()
            End With
            SetRepButtons()
        End If

    End Sub

    ''' <summary>
    ''' Asks for confirmation, with the book name as the message box title. It returns True only if
    ''' the confirmation was accepted and the file no longer exists afterwards, so a failed kill
    ''' leaves the lists as they were.
    ''' </summary>
    Private Function IsTemplDeleted(TempName As String) As Boolean

        Dim Ques As String = Msg(1917) & " '" & TempName & ".XLSX':"
        Dim V1 As MsgBoxStyle = MsgBoxStyle.OkCancel Or MsgBoxStyle.Question
        If MsgBox(Msg(611), V1, Ques) <> MsgBoxResult.Ok Then
            Return False
        Else
            KillFile(G_PathToXltAct & TempName & ".XLSX")
            Return (Not FilePresent(G_PathToXltAct & TempName & ".XLSX"))
        End If

    End Function

    ''' <summary>
    ''' The file removed is ReportName &amp; code &amp; ".XLSX". An empty code means the undated
    ''' whole-book file.
    ''' </summary>
    Private Function IsReportDeleted(ReportName As String, code As String) As Boolean

        Dim Ques As String = Msg(1917) & " '" & ReportName & code & ".XLSX':"
        Dim V1 As MsgBoxStyle = MsgBoxStyle.OkCancel Or MsgBoxStyle.Question
        If MsgBox(Msg(611), V1, Ques) <> MsgBoxResult.Ok Then
            Return False
        Else
            Ques = G_PathToXlsAct & ReportName & code & ".XLSX"
            KillFile(Ques)
            Return (Not FilePresent(Ques))
        End If

    End Function

    ''' <summary>
    ''' Checks the references of one template sheet (tab 2). It requires both a book and a sheet to
    ''' be selected. The workbook is opened, the sheet is resolved, Ref_Check runs, and the book is
    ''' closed without saving. Problems collected in MessLine are written to the error log and shown
    ''' when the M count passed to Ref_Check ends above 0.
    ''' </summary>
    Private Sub CheckTemplate()

        If IgnoreClick Then Exit Sub

        Dim I As Integer, N1 As Integer, N2 As Integer, M As Integer
        Dim Mess As String

        Dim OK As Boolean = ItemSelected(lstBooks2, N1, 0)
        Dim OK_Template As Boolean = ItemSelected(lstSheets2, N2, 0)
        If (OK And OK_Template) Then
            BookFullNameAct = G_PathToXltAct & lstBooks2.Items(N1).ToString & ".XLSX"
            SheetNameAct = lstSheets2.Items(N2).ToString

            CursorWait2Current()
            MessBar(Me, Msg(1951) & " " & lstBooks2.Items(N1).ToString & ".XLSX ...")

            ReDim MessLine(0)
            M = 0

            CloseWBooks(G_Excel)
            G_Failed = Not IsWBookOpen(BookFullNameAct, 0, G_Wkb)
            If G_Failed Then
                G_Wkb = Nothing
                CursorDefault2Current()
                Exit Sub
            End If

            ' Errors are trapped only around the sheet lookup. If the named sheet cannot be found,
            ' the active sheet is used; if there is no active sheet either, the book is closed
            ' unchanged and nothing is checked.
            On Error Resume Next
            Mess = GetWSheetName(G_Wkb, SheetNameAct)
            If Err.Number > 0 Then
                Mess = GetActiveWSheetName(G_Wkb)
                If Mess <> "" Then
                    SheetNameAct = Mess
                Else
                    G_Wkb.Saved = True
                    G_Wkb.Close()
                    G_Wkb = Nothing
                    CursorDefault2Current()
                    Exit Sub
                End If
            End If
            On Error GoTo 0

            MessBar(Me, Msg(1879) & " " & lstBooks2.Items(N1).ToString & "." & SheetNameAct & " ...")

            Ref_Check(G_Wkb, M)

            MessBar(Me, Msg(1952) & " " & G_Wkb.Application.ActiveWorkbook.Name & " ...")

            ' Saved = True before Close discards any change made while checking.
            G_Wkb.Application.Workbooks(G_Wkb.Application.ActiveWorkbook.Name).Saved = True
            G_Wkb.Application.Workbooks(G_Wkb.Application.ActiveWorkbook.Name).Close()

            CursorDefault2Current()
            MessBar(Me, "")

            ' RF.LOG is pointed at RF.Err, a header is written, and every MessLine line follows
            ' before the file is shown.
            If M > 0 Then
                RF.LOG = RF.Err
                StartError(RF.LOG, True)
                AppendToFile(RF.LOG, Msg(1942))
                AppendToFile(RF.LOG, "")
                For I = LBound(MessLine) To UBound(MessLine)
                    AppendToFile(RF.LOG, MessLine(I))
                Next I
                BrowseText(RF.LOG)
            End If

            ReDim MessLine(0)

        End If

    End Sub

    ''' <summary>
    ''' Creates a template in four steps: ask for a unique book name (empty means cancelled), ask
    ''' for a sheet name, create and save the workbook, then open it and add it to the tab 2 lists.
    ''' Each step reads the shared BookFullNameAct and SheetNameAct.
    ''' </summary>
    Public Sub CreateNewTemplate()

        Temp_BookName(BookFullNameAct)
        If BookFullNameAct = "" Then Exit Sub

        Temp_SheetName(BookFullNameAct, SheetNameAct)
        Temp_CreateNew(BookFullNameAct, SheetNameAct)
        Temp_Show(False, BookFullNameAct)

    End Sub

    ''' <summary>
    ''' Asks repeatedly until the input is empty (which cancels, leaving NewGroupName empty) or
    ''' acceptable. A reserved name, a name already in G_Books2 (ignoring case), or an improper file
    ''' name shows a message and asks again. On success NewGroupName becomes the full path in the
    ''' active template folder; for example, typing "Sales" when "SALES" is listed is rejected.
    ''' </summary>
    Private Sub Temp_BookName(ByRef NewGroupName As String)

        Dim i As Integer
        Dim Mess As String
        NewGroupName = ""

Get_Name:
        Mess = Msg(1949) & vbCr
        NewGroupName = BaseName(InputBox(Mess, "RECON: " & lblTitle2.Text))
        If NewGroupName = "" Then Exit Sub

        Mess = ""
        If Not FileNameFree(NewGroupName) Then
            Mess = Msg(425) & " '" & NewGroupName & "' " & Msg(1948) & vbCr & Msg(1921)
            MessInfo(Mess)
            GoTo Get_Name
        Else
            For i = 1 To G_Books2.Items.Count
                If UCase(NewGroupName) = UCase(G_Books2.Items(i - 1).ToString) Then
                    Mess = Msg(1917) & " '" & NewGroupName & "' " & Msg(426) & vbCr & Msg(1921)
                    MessInfo(Mess)
                    Exit For
                End If
            Next
        End If

        If Mess = "" Then
            If ProperFileName(G_PathToXltAct & NewGroupName & ".XLSX") Then
                NewGroupName = G_PathToXltAct & NewGroupName & ".XLSX"
            Else
                Mess = "'" & NewGroupName & "' - " & Msg(450) & vbCr
                Mess = Mess & Msg(1921)
                MessInfo(Mess)
                GoTo Get_Name
            End If
        Else
            GoTo Get_Name
        End If

    End Sub

    Private Sub Temp_SheetName(NewGroupName As String, ByRef NewTemplName As String)

        Dim Mess As String

        Mess = Msg(1917) & " '" & BaseName(NewGroupName) & "' - " & Msg(1950) & vbCr
        ' The appended spaces are trimmed away again, so the result is the typed text without
        ' surrounding spaces, and empty if cancelled.
        NewTemplName = Trim(Trim(InputBox(Mess, "RECON: " & lblTitle2.Text) & Space(31)))

    End Sub

    ''' <summary>
    ''' Rejects, ignoring case, the two names the code reserves: "RECON" and the base name of
    ''' "RWIZARD.XLT".
    ''' </summary>
    Public Function FileNameFree(JustName As String) As Boolean

        Return (UCase(JustName) <> UCase("RECON") And _
            UCase(JustName) <> UCase(BaseName("RWIZARD.XLT")))

    End Function

    ''' <summary>
    ''' Closes any open books, adds G_Wkb, then builds a new workbook whose sheet is requested under
    ''' NewTemplName, and saves it at the given path in the default workbook format. The active
    ''' sheet's name is read back, because the requested name may not be the one used.
    ''' </summary>
    Private Sub Temp_CreateNew(NewGroupName As String, NewTemplName As String)

        MessBar(Me, Msg(1909))
        CursorWait2Current()

        CloseWBooks(G_Excel)
        AddWBook(G_Wkb)

        Dim NewWkb As Excel.Workbook = Nothing
        AddWBook2(NewWkb, NewTemplName)
        NewTemplName = GetActiveWSheetName(NewWkb)
        SaveBookAs(NewWkb, NewGroupName, Excel.XlFileFormat.xlWorkbookDefault, "", "")
        NewGroupName = NewWkb.FullName
        NewWkb.Close()

        CursorDefault2Current()
        CloseWBooks(G_Excel)
        MessBar(Me, "")

    End Sub

    ''' <summary>
    ''' When the new file exists, it is opened and added as the last tab 2 book, selected with its
    ''' one sheet. IgnoreClick stays set during this so the list handlers do not react. If the file
    ''' is missing, it only beeps.
    ''' </summary>
    Private Sub Temp_Show(ToUnlock As Boolean, NewGroupName As String)

        If FilePresent(BookFullNameAct) Then

            ShowTheGroup(ToUnlock, "")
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
    ''' Opens the selected template of the given tab in Excel, using the first sheet when none is
    ''' selected. A template file that has vanished is removed from the list.
    ''' </summary>
    Public Sub OpenTemplate(Index As Integer, ToUnlock As Boolean)

        If IgnoreClick Then Exit Sub
        If Not GroupClosed(G_Excel, Msg(1946)) Then Exit Sub

        Dim I As Integer
        Dim J As Integer

        If ItemSelected(L_lstBooks(Index), I, 0) Then
            If Not ItemSelected(L_lstSheets(Index), J, 0) Then
                L_lstSheets(Index).SelectedIndex = 0
                J = L_lstSheets(Index).SelectedIndex
            End If
            BookFullNameAct = G_PathToXltAct & L_lstBooks(Index).Items(I).ToString & ".XLSX"
            SheetNameAct = L_lstSheets(Index).Items(J).ToString

            MessBar(Me, Msg(1951) & " " & L_lstBooks(Index).Items(I).ToString & ".XLSX ...")

            If FilePresent(BookFullNameAct) Then
                ShowTheGroup(ToUnlock, "")
            Else
                ReduceList(L_lstBooks(Index))
                L_lstSheets(Index).Items.Clear()
            End If

            MessBar(Me, "")

        End If

    End Sub

    ''' <summary>
    ''' Compares the active template folder's current attributes with the snapshot taken when that
    ''' folder was first listed, private or public as appropriate. After CompareAttr, the names
    ''' beyond slot 0 are reprotected and offered to CheckGroups for a reference check.
    ''' </summary>
    Public Sub CloseTemplates()

        If IgnoreClick Then Exit Sub
        If Not GroupClosed(G_Excel, Msg(1946)) Then Exit Sub

        Dim NewAttr(0) As String

        GetFileAttr(G_PathToXltAct, Nothing, ".XLSX", NewAttr)
        If G_PathToXltAct = PathTo.UserDir Then
            CompareAttr(L_PrivAttrOrig, NewAttr)
        Else
            CompareAttr(L_PublAttrOrig, NewAttr)
        End If

        If UBound(NewAttr) > 0 Then
            ReprotectGroups(Me, "Locking workgroups", G_PathToXltAct, NewAttr, ".XLSX", "")
        End If
        CheckGroups(NewAttr)
        ReDim G_FileAttrOld(0)
        ReDim NewAttr(0)

    End Sub

    ''' <summary>
    ''' Offers a reference check of every worksheet in each listed template. A single name proceeds
    ''' without the group question; several names are confirmed once as a group and then one by one.
    ''' A workbook that fails to open ends the sub, so later names are not checked.
    ''' </summary>
    Public Sub CheckGroups(NewAttr() As String)

        Dim I As Integer, J As Integer, K As Integer, M As Integer, Mess As String, Key As Boolean

        M = UBound(NewAttr)
        If M <= 0 Then Exit Sub
        Mess = Msg(1944) & vbCr & vbCr
        For I = 1 To M
            Mess = Mess & "  " & NewAttr(I) & vbCr
        Next
        If M = 1 Then
            Key = True
        ElseIf M > 1 Then
            Mess = Mess & vbCr & Msg(1945)
            Key = (MessSplit(Mess, 68) = vbYes)
        End If
        If Not Key Then Exit Sub

        For I = 1 To M

            Mess = Msg(1917) & " " & NewAttr(I) & ".XLSX' - " & Msg(1945)
            If MessSplit(Mess, 68) <> vbYes Then Continue For
            MessBar(G_CurForm, Msg(1951) & " " & NewAttr(I) & ".XLSX ...")
            BookFullNameAct = G_PathToXltAct & NewAttr(I) & ".XLSX"
            ReDim MessLine(0)
            K = 0

            CloseWBooks(G_Excel)
            G_Failed = Not IsWBookOpen(BookFullNameAct, 0, G_Wkb)
            If G_Failed Then
                G_Wkb = Nothing
                Exit Sub
            End If

            ' Sheets are visited by position 1 to Count, and each named sheet is passed through
            ' Ref_Check with the shared error counter K.
            For J = 1 To G_Wkb.Application.Worksheets.Count
                SheetNameAct = GetWSheetName2(J)
                MessBar(G_CurForm, Msg(1879) & " " & NewAttr(I) & "." & SheetNameAct & " ...")
                Ref_Check(G_Wkb, K)
            Next J

            MessBar(G_CurForm, Msg(1952) & " " & G_Wkb.Name & " ...")
            G_Wkb.Saved = True
            G_Wkb.Close()
            MessBar(G_CurForm, "")

            If K > 0 Then
                RF.LOG = RF.Err
                StartError(RF.LOG, True)
                AppendToFile(RF.LOG, Msg(1942))
                AppendToFile(RF.LOG, "")
                For J = LBound(MessLine) To UBound(MessLine)
                    AppendToFile(RF.LOG, MessLine(J))
                Next J
                BrowseText(RF.LOG)
            End If

            ReDim MessLine(0)

        Next I

    End Sub

    ''' <summary>
    ''' Escape acts like the exit button and F1 like the help button; the base handling runs
    ''' afterwards in every case.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean

        If keyData = Keys.Escape Then
            Call cmdExit.PerformClick()
        ElseIf keyData = Keys.F1 Then
            Call cmdHelp.PerformClick()
        End If

        Return MyBase.ProcessDialogKey(keyData)

    End Function

End Class
End Namespace
