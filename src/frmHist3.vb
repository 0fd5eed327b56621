' Lets the user choose a date range from the history date list, an optional quantity limit and one
' of five value options (the fifth narrowed to a group), then writes those choices into HST and
' exports with HistToExcel. On load the range and limit fields of HST are copied into HST_2 and
' HST becomes a clone of HST_2, so the other settings come from the last confirmed run. The date
' labels lblOpening2/lblClosing2 and the lstDates selection are kept in step in both directions:
' the date buttons push labels into the selection through UpdateDateSelect, and mouse selection
' pushes back into HST and the labels through SetDateLabels. The shared IgnoreClick flag keeps
' list handlers quiet while the code itself changes selections.
Namespace Torlafen.Net
Public Class frmHist3

    ''' <summary>
    ''' Text of txtStatus as it was before the current key, captured on KeyDown and handed to
    ''' NumberWithDot on KeyPress.
    ''' </summary>
    Private L_KeyDownText As String


    Private Sub frmHist3_Load(sender As Object,
                               e As EventArgs) Handles MyBase.Load
        ' Any error jumps to L0, which beeps and shows the error text as the caption instead of
        ' closing the form; the wait cursor is restored on both paths.
        On Error GoTo L0
        Call M07_Common3.CursorWait2Current()

        Font = M96_CharSet.GetFontObj(Font, CFG.Charset,
                                      CFG.FName, 0)

        FrmCanceled = False
        IgnoreClick = False

        BDT.nEnS = M13_Files.EnergyStreamsCount()

        lblOpening2.Text = ""
        lblClosing2.Text = ""

        Call M58_History.CreateHistDates()

        ' Only these four fields carry over from the current HST; after the clone every other HST
        ' field is whatever HST_2 held, which cmdOK_Click sets after each confirmed export.
        HST_2.TabIdx = HST.TabIdx
        HST_2.InitDate = HST.InitDate
        HST_2.LastDate = HST.LastDate
        HST_2.QLimit = HST.QLimit

        HST = CloneObj(HST_2)

        ' A zero limit presets the box to "1" so the checkbox can be ticked, since
        ' chkStatus_CheckedChanged refuses a tick while the text is empty; FinishForm only
        ' overwrites the text when the limit is above zero.
        If IsEQZero(HST.QLimit) Then txtStatus.Text = "1"

        Call FinishForm()
        Call DescForm()

        ' Applies the minimum size before centering, so the form is centered at its final size.
        Call frmHist3_Resize(Nothing, Nothing)
        CenterToParent()

        SetButtons()

        Call M11_DESC2.MessBar(Me, "", 4)

L0:
        If Err.Number <> 0 Then
            Call ErrBeep()
            CenterToParent()
            Text = Err.Description
        End If

        Call M07_Common3.CursorDefault2Current()
    End Sub

    Private Sub frmHist3_Resize(sender As Object,
                                 e As EventArgs) Handles MyBase.Resize
        ' Minimum size is 605 by 350; smaller sizes are pushed back on every resize.
        If Width < 605 Then Width = 605
        If Height < 350 Then Height = 350
    End Sub

    Private Sub frmHist3_FormClosed(sender As Object,
                                     e As FormClosedEventArgs) Handles Me.FormClosed
    End Sub

    Private Sub optVal0_CheckedChanged(sender As Object,
                                        e As EventArgs) Handles optVal0.CheckedChanged
        Call Option_Click(0)
    End Sub

    Private Sub optVal1_CheckedChanged(sender As Object,
                                        e As EventArgs) Handles optVal1.CheckedChanged
        Call Option_Click(1)
    End Sub

    Private Sub optVal2_CheckedChanged(sender As Object,
                                        e As EventArgs) Handles optVal2.CheckedChanged
        Call Option_Click(2)
    End Sub

    Private Sub optVal3_CheckedChanged(sender As Object,
                                        e As EventArgs) Handles optVal3.CheckedChanged
        Call Option_Click(3)
    End Sub

    Private Sub optVal4_CheckedChanged(sender As Object,
                                        e As EventArgs) Handles optVal4.CheckedChanged
        Call Option_Click(3)
    End Sub

    Private Sub lstGroup_SelectedIndexChanged(sender As Object,
                                               e As EventArgs) Handles lstGroup.SelectedIndexChanged
        Dim i As Integer
        Dim Txt As String

        If IgnoreClick Then Exit Sub

        Txt = lstGroup.Text
        ' A zero index is taken as no matching group, and the buttons are left as they are.
        i = GetVectorIdx(1, Txt, BDT.Group.ID)
        If i = 0 Then Exit Sub
        SetButtons()
    End Sub

    Private Sub lstDates_MouseUp(sender As Object,
                                  e As MouseEventArgs) Handles lstDates.MouseUp
        ' Handled on MouseUp rather than SelectedIndexChanged, so only user selection rewrites HST
        ' dates and labels; selection changes made by UpdateDateSelect do not feed back into them.
        Call SetDateLabels()
    End Sub

    Private Sub lstDates_SelectedIndexChanged(sender As Object,
                                               e As EventArgs) Handles lstDates.SelectedIndexChanged
        If IgnoreClick Then Exit Sub
        SetButtons()
    End Sub

    Private Sub cmdOpening_Click(sender As Object,
                                  e As EventArgs) Handles cmdOpening.Click
        Dim LastCRD As String
        LastCRD = vbNullString

        ' The current label is passed to DefineDate as the starting value; LastCRD as it stands
        ' after a successful call becomes the new label text.
        If lblOpening2.Text <> "" Then LastCRD = lblOpening2.Text

        If DefineDate(lblOpening.Text, True, True, LastCRD) Then
            lblOpening2.Text = LastCRD
            ' The old flag value is restored rather than False, so a caller that already raised
            ' IgnoreClick keeps it raised.
            IgnoreClickOld = IgnoreClick : IgnoreClick = True
            Call UpdateDateSelect()
            IgnoreClick = IgnoreClickOld
            SetButtons()
        End If
    End Sub

    Private Sub cmdClosing_Click(sender As Object,
                                  e As EventArgs) Handles cmdClosing.Click
        Dim LastCRD As String
        LastCRD = vbNullString

        If lblClosing2.Text <> "" Then LastCRD = lblClosing2.Text

        If DefineDate(lblClosing.Text, True, True, LastCRD) Then
            lblClosing2.Text = LastCRD
            IgnoreClickOld = IgnoreClick : IgnoreClick = True
            Call UpdateDateSelect()
            IgnoreClick = IgnoreClickOld
            SetButtons()
        End If
    End Sub

    Private Sub cmdOK_Click(sender As Object,
                             e As EventArgs) Handles cmdOK.Click
        Dim S As String
        Dim T As String

        S = " '" & GetHistoryName() & "' "
        T = Msg(404, -1) & " 'HISTORY.XLS' " & Msg(407, -1)
        T = T & vbCrLf & Msg(403, -1)
        ' A false result from IsWBookClosed stops the export with nothing in HST changed.
        If Not IsWBookClosed(G_Excel, T) Then Exit Sub

        ' Order matters: labels are first put into ascending order, then SetDateLabels replaces
        ' HST dates and labels with the list selection when TabIdx is above 1.
        Call SwapDateLabels()
        Call SetDateLabels()

        HST.GrpIdx = 0
        ' The group index is set only for the fifth option; every other option leaves it 0.
        If optVal4.Checked Then HST.GrpIdx = GetVectorIdx(1, lstGroup.Text, BDT.Group.ID)

        HST.QLimit = 0.0R
        ' Val reads the leading number, so "12.5x" gives 12.5; an unchecked box leaves the limit
        ' 0.
        If chkStatus.Checked Then HST.QLimit = Val(txtStatus.Text)

        ' GetOptNum is 1-based, so optVal2 checked gives 3 and ExpIdx 2; no checked option gives
        ' -1.
        HST.ExpIdx = GetOptNum(New RadioButton() {optVal0, optVal1, optVal2, optVal3, optVal4}) - 1

        ' Clamps the range to the available times, and the labels and selection are then redrawn
        ' from the clamped values.
        Call DefHistDates()
        lblOpening2.Text = GetAppDate(HST.InitDate)
        lblClosing2.Text = GetAppDate(HST.LastDate)

        Call UpdateDateSelect()

        ' Saved so the next load of this form starts from these choices.
        HST_2 = CloneObj(HST)

        Call HistToExcel()
    End Sub

    Private Sub cmdHelp_Click(sender As Object,
                               e As EventArgs) Handles cmdHelp.Click
        Call ShowHelpByID(Me, Tag.ToString)
    End Sub

    Private Sub cmdCancel_Click(sender As Object,
                                 e As EventArgs) Handles cmdCancel.Click
        DialogResult = DialogResult.Cancel
    End Sub

    Private Sub txtStatus_KeyDown(sender As Object,
                                   e As KeyEventArgs) Handles txtStatus.KeyDown
        L_KeyDownText = txtStatus.Text
    End Sub

    Private Sub txtStatus_KeyPress(sender As Object,
                                    e As KeyPressEventArgs) Handles txtStatus.KeyPress
        Dim KeyAscii As Integer

        KeyAscii = Asc(e.KeyChar)
        ' NumberWithDot gets the key code and the prior text; whatever code it leaves is written
        ' back as the typed character.
        NumberWithDot(KeyAscii, L_KeyDownText)
        e.KeyChar = Chr(KeyAscii)
    End Sub

    Private Sub txtStatus_KeyUp(sender As Object,
                                 e As KeyEventArgs) Handles txtStatus.KeyUp
        ' Emptying the box also clears the checkbox, so a limit is never active without a value.
        If txtStatus.Text = "" Then chkStatus.Checked = False
    End Sub

    Private Sub txtStatus_TextChanged(sender As Object,
                                       e As EventArgs) Handles txtStatus.TextChanged
    End Sub

    Private Sub chkStatus_CheckedChanged(sender As Object,
                                          e As EventArgs) Handles chkStatus.CheckedChanged
        ' Unticking here raises the event again, but the condition is then false, so it does not
        ' loop.
        If chkStatus.Checked And txtStatus.Text = "" Then
            chkStatus.Checked = False
            Call ErrBeep()
        End If
    End Sub

    Sub DescForm()

        Text = GetTaskCapt(True, True)
        cmdOK.ToolTipText = Msg(635, -1)
        cmdCancel.ToolTipText = Msg(577, -1)
        lblTitle.Text = Msg(372, -1)

        SetTooltipText(lstDates, Msg(629, -1), True)

        ' The "&1" to "&5" prefixes give the value options Alt+1 to Alt+5 access keys.
        optVal0.Text = "&1 " & Msg(194, -1)
        optVal1.Text = "&2 " & Msg(2105, -1)
        optVal2.Text = "&3 " & Msg(212, -1)

        lblOK.Text = Msg(1301, -1).Replace("&", "")
        cmdOK.ToolTipText = Msg(631, -1)
        lblCancel.Text = Msg(619, -1).Replace("&", "")

        cmdOpening.ToolTipText = Msg(489,
                                 -1)
        cmdClosing.ToolTipText = Msg(489,
                                  -1)

        fraStatus.Text = "&" & Msg(277, -1) & ":"
        SetTooltipText(chkStatus, Msg(236, -1), True)

        Call SetHelpID(Me, 55)
        cmdHelp.ToolTipText = Msg(962, -1)
        lblHelp.Text = Msg(643, -1).Replace("&", "")
        lblDate.Text = Msg(924, -1)
        lblOpening.Text = Msg(279, -1)
        lblClosing.Text = Msg(280, -1)
        fraVal.Text = Msg(186, -1)
        fraSelect.Text = Msg(1551, -1)
        optVal3.Text = "&4 " & Msg(1552, -1)
        optVal4.Text = "&5 " & Msg(379, -1)

        lblGroup.Text = Msg(380, -1)

        Call SetTooltipText(lstGroup, Msg(382, -1), True)
    End Sub

    Sub FinishForm()
        IgnoreClick = True
        ' The group list is filled only once, and its first entry is then dropped.
        If lstGroup.Items.Count < 1 Then FillGroup(lstGroup)
        If lstGroup.Items.Count > 0 Then lstGroup.Items.RemoveAt(0)
        If IsGTZero(HST.QLimit) Then chkStatus.Checked = True
        If IsGTZero(HST.QLimit) Then txtStatus.Text = Trim(Str(HST.QLimit))

        ' The first item of the filled date list is dropped, so list index k matches DHCR entry
        ' k+1, which SetDateLabels and DefHistDates rely on.
        Call FillInList(lstDates, DHCR.DT)
        lstDates.Items.RemoveAt(0)

        If lstDates.Items.Count > 0 Then
            Call DefHistDates()
            lblOpening2.Text = GetAppDate(HST.InitDate)
            lblClosing2.Text = GetAppDate(HST.LastDate)
            Call UpdateDateSelect()
        Else
            lblOpening2.Text = ""
            lblClosing2.Text = ""
        End If

        IgnoreClick = False
        IgnoreClick = True
        optVal2.Checked = True
        ' optVal3 is checked last, so it is the one left checked when these buttons share a
        ' container.
        optVal3.Checked = True
        IgnoreClick = False
    End Sub

    Sub SetButtons()
        Dim i As Integer
        Dim n As Integer

        i = lstDates.SelectedIndex
        n = lstDates.Items.Count

        ' OK is enabled only when at least one date is listed.
        cmdOK.Enabled = n > 0

        If BDT.Group.n > 0 Then

            lblGroup.Visible = True
            lstGroup.Visible = True
            lstGroup.Enabled = optVal4.Checked

            If lstGroup.Enabled Then
                ' Matching the date list colour marks the group list as active; the form colour
                ' marks it inactive.
                lstGroup.BackColor = lstDates.BackColor
            Else
                lstGroup.BackColor = BackColor
            End If
        Else
            ' Without groups the fifth option is disabled and the group controls hidden.
            optVal4.Enabled = False
            lblGroup.Visible = False
            lstGroup.Visible = False
        End If

    End Sub

    Private Sub Option_Click(Index As Integer)
        lstGroup.Enabled = optVal4.Checked

        If lstGroup.Enabled Then
            ' Ensures a group is selected whenever the list is active, so cmdOK_Click finds a
            ' group text to look up.
            If lstGroup.SelectedIndex < 0 Then lstGroup.SelectedIndex = 0
        End If

        SetButtons()
    End Sub

    ''' <summary>
    ''' Returns the 1-based position of the first checked button, or 0 when none is checked or the
    ''' array fails IsArrayOK.
    ''' </summary>
    Function GetOptNum(Opt As RadioButton()) As Integer
        Dim i As Integer

        GetOptNum = 0
        If Not IsArrayOK(Opt) Then Exit Function

        For i = 0 To Opt.Length - 1
            If Opt(i).Checked Then
                GetOptNum = i + 1
                Exit For
            End If
        Next
    End Function

    Sub SwapDateLabels()

        Dim s0 As String
        Dim Dat1 As Date
        Dim Dat2 As Date

        If lblOpening2.Text = "" Then Exit Sub
        If lblClosing2.Text = "" Then Exit Sub

        Dat1 = GetWinDate(lblOpening2.Text, Nothing)
        Dat2 = GetWinDate(lblClosing2.Text, Nothing)

        ' Compared as dates, not as text, so the label format does not affect the order.
        If Dat1 > Dat2 Then
            s0 = lblOpening2.Text
            lblOpening2.Text = lblClosing2.Text
            lblClosing2.Text = s0
        End If

    End Sub

    Sub UpdateDateSelect()
        Dim s1x As String
        Dim s2x As String
        Dim i1 As Integer
        Dim i2 As Integer
        Dim i As Integer
        Dim DatS1 As Date
        Dim DatS2 As Date
        Dim D1 As Date
        Dim D2 As Date

        If lblOpening2.Text = "" Then Exit Sub
        If lblClosing2.Text = "" Then Exit Sub
        If lstDates.Items.Count = 0 Then Exit Sub

        DatS1 = GetWinDate(lblOpening2.Text, Nothing)
        DatS2 = GetWinDate(lblClosing2.Text, Nothing)
        ' Swaps local copies only; the labels keep their order.
        If DatS1 > DatS2 Then Swap(DatS1, DatS2)

        D1 = GetWinDate(lstDates.Items.Item(0).ToString, Nothing)
        D2 = GetWinDate(lstDates.Items.Item(lstDates.Items.Count - 1).ToString, Nothing)

        ' Selection is cleared first, so a range wholly outside the listed dates leaves nothing
        ' selected.
        For i = 0 To lstDates.Items.Count - 1
            lstDates.SetSelected(i, False)
        Next

        If DatS2 < D1 Then Exit Sub
        If DatS1 > D2 Then Exit Sub

        ' Treats item 0 as the earliest and the last item as the latest date; e.g. with dates Jan
        ' 1 to Jan 10 and a range Dec 20 to Jan 5, the range becomes Jan 1 to Jan 5.
        If DatS1 < D1 Then DatS1 = D1
        If DatS2 > D2 Then DatS2 = D2

        s1x = GetAppDate(DatS1)
        s2x = GetAppDate(DatS2)

        i2 = GetListboxIdx(s2x, lstDates)
        i1 = GetListboxIdx(s1x, lstDates)

        ' A date not found in the list falls back to the first item.
        If i1 < 0 Then i1 = 0
        If i2 < 0 Then i2 = 0

        For i = i1 To i2
            lstDates.SetSelected(i, True)
        Next

        lstDates.SelectedIndex = i2
    End Sub
    ''' <summary>
    ''' Replaces unset or out-of-range HST dates with DHCR.TM(1) and DHCR.TM(count); e.g. with 12
    ''' listed dates a LastDate after TM(12) becomes TM(12).
    ''' </summary>
    Sub DefHistDates()
        If lstDates.Items.Count = 0 Then Exit Sub
        If Not IsArrayOK(DHCR.TM) Then Exit Sub
        If IsNothing(HST.InitDate) Then HST.InitDate = DHCR.TM(1)
        If HST.InitDate.Equals(Date.MinValue) Then HST.InitDate = DHCR.TM(1)
        If HST.InitDate < DHCR.TM(1) Then HST.InitDate = DHCR.TM(1)

        If IsNothing(HST.LastDate) Then HST.LastDate = DHCR.TM(lstDates.Items.Count)
        If HST.LastDate.Equals(Date.MinValue) Then HST.LastDate = DHCR.TM(lstDates.Items.Count)
        If HST.LastDate > DHCR.TM(lstDates.Items.Count) Then HST.LastDate = DHCR.TM(lstDates.Items.Count)
    End Sub
    Sub SetDateLabels()
        Dim i1 As Integer
        Dim i2 As Integer

        If HST.TabIdx <= 1 Then Exit Sub

        If lstDates.Items.Count > 0 Then
            ' ItemSelected yields a 0-based first index and a count; results 3 and 4 give DHCR
            ' entries 4 to 7, and no selection gives 1 to the item count.
            If ItemSelected(lstDates, i2, i1) Then
                i2 = i2 + 1
                i1 = i2 + i1 - 1
            Else
                i2 = 1
                i1 = lstDates.Items.Count
            End If

            HST.InitDate = DHCR.TM(i2)
            HST.LastDate = DHCR.TM(i1)

            lblOpening2.Text = DHCR.DT(i2)
            lblClosing2.Text = DHCR.DT(i1)
        End If
    End Sub
    Protected Overrides Function ProcessDialogKey(keyData As Keys) As Boolean
        ' Escape cancels and F1 opens help, and the key is still passed on to base processing.
        If keyData = Keys.Escape Then
            cmdCancel.PerformClick()
        ElseIf keyData = Keys.F1 Then
            cmdHelp.PerformClick()
        End If

        Return MyBase.ProcessDialogKey(keyData)
    End Function

End Class
End Namespace
