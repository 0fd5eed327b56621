' A modal date and time picker dialog that takes its start value and mode flags from the shared TM
' object and writes the chosen value back to it on OK. Load settles on one mode, parses the
' incoming date and hour, and clamps the year to a window set by TM.YearCount. FillCalendar then
' sets the calendar's range and enables the hour and minute controls for that mode. Every button
' and every calendar change goes through ResetDateTime, which carries minute and hour overflow
' into days and rebuilds lblDate2. cmdOK_Click reads the result back from lblDate2 by fixed
' positions, so that label must keep its "date hh:mm" layout.
Namespace Torlafen.Net
Public Class frmDate
    Private BegTime As Boolean
    Private MyDate, MyHour, MyWinDate As String
    Private Rok, Mesic, Den, Hodina, Minuta As String, RGBinact As Integer
    ''' <summary>
    ''' Year window computed at load; Year_Min also becomes the calendar's MinDate in FillCalendar.
    ''' </summary>
    Private RGBdead As Integer, RGBact As Integer, Year_Min, Year_Max As Integer

    ''' <summary>
    ''' Step sizes for the year and hour buttons; DescForm also shows them in the tooltips.
    ''' </summary>
    Private Const BigChangeYears As Integer = 5
    Private Const ChangeYears As Integer = 1
    Private Const BigChangeHours As Integer = 6
    Private Const ChangeHours As Integer = 1

    '------------------------------------------------------------
    '-------------  P H A S E   1   L O A D -------------------
    '------------------------------------------------------------
    Private Sub frmDate_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error GoTo L0

        CursorWait2Current()

        '--- nastaveni fontu formulare
        Me.Font = GetFontObj(Font, CFG.Charset, CFG.FName, 0)

        ' Start as unchanged; only cmdOK_Click sets TimeChanged to True, and only when the value
        ' differs.
        TM.TimeChanged = False
        TM.Canceled = True

        BegTime = TM.BegTime
        ' Makes the three mode flags mutually exclusive; the first one set, in the order DateOnly,
        ' DateHours, Minutes, wins. For example, DateHours and Minutes both True leaves only
        ' DateHours.
        If TM.DateOnly = True Then
            TM.DateHours = False
            TM.Minutes = False
        End If
        If TM.DateHours = True Then
            TM.DateOnly = False
            TM.Minutes = False
        End If
        If TM.Minutes = True Then
            TM.DateHours = False
            TM.DateOnly = False
        End If

        ' An empty DateValue (DefineDate without a date) gives today below.
        MyDate = Strings.Left(TM.DateValue, 10)
        MyHour = TM.HourValue

        ' In minute or begin-time mode, 24:00 is re-expressed through GetWinDateTime and
        ' GetAppDateTime. The result is split at fixed positions: characters 1-10 hold the date
        ' and 12-16 hold hh:mm.
        If (TM.Minutes Or TM.BegTime) And MyHour = "24:00" Then
            Dim tmpStr As String = GetAppDateTime(GetWinDateTime(MyDate + " " + MyHour, False), False)
            MyDate = tmpStr.Substring(0, 10)
            MyHour = Mid(tmpStr, 12, 5)
        End If
        If MyDate = "" Then MyDate = GetAppDate(Today)
        ' An empty hour takes the current time; the flag is True only in end-of-day modes, which
        ' are neither Minutes nor BegTime.
        If MyHour = "" Then MyHour = GetAppHour(Now, Not (TM.Minutes Or TM.BegTime))

        ' From here on a failing step is skipped and execution continues with the next line
        ' instead of jumping to L0.
        On Error Resume Next
        MyWinDate = GetWinDate(MyDate, False)
        Den = CDate(MyWinDate).Day.ToString("00")
        Mesic = CDate(MyWinDate).Month.ToString("00")
        Rok = CDate(MyWinDate).Year.ToString("0000")

        ' MyHour is expected as hh:mm: characters 1-2 give the hour and 4-5 the minute.
        Hodina = Mid(MyHour, 1, 2)
        Minuta = Mid(MyHour, 4, 2)

        ' With Y as the current year, YearCount 0 allows Y-60 to Y+60, 10 allows Y-10 to Y, and
        ' -10 allows Y to Y+10.
        Select Case TM.YearCount
            Case 0
                Year_Max = Today.Year + 60
                Year_Min = Today.Year - 60
            Case Is > 0
                Year_Max = Today.Year
                Year_Min = Year_Max - TM.YearCount
            Case Is < 0
                Year_Min = Today.Year
                Year_Max = Year_Min - TM.YearCount
        End Select
        Dim tmp As Integer = Val(Rok)
        If tmp > Year_Max Then tmp = Year_Max
        If tmp < Year_Min Then tmp = Year_Min
        Rok = tmp.ToString("0000")
        ' DateSerial rolls an invalid day forward, so day 29 of month 2, clamped into a non-leap
        ' year, becomes day 1 of month 3.
        MyDate = GetAppDate(DateSerial(CInt(Val(Rok)), CInt(Val(Mesic)), CInt(Val(Den))))

        lblMinutes2.Text = Minuta
        lblYear2.Text = Rok
        ' lblDate2 holds the value for the whole dialog; FillCalendar parses it and cmdOK_Click
        ' reads it back.
        lblDate2.Text = MyDate & " " & MyHour

        DescForm()

        Me.CenterToParent()
        ' FillCalendar calls SetDate, which can raise DateChanged, and that handler rewrites
        ' lblDate2 from the calendar and the hour and minute labels.
        FillCalendar()

' Reached both on normal completion and on error; the cursor is always restored, and the beep
' sounds only when an error occurred.
L0:
      CursorDefault2Current()
      If Err.Number Then ErrBeep()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

      ' Assumes the date part is exactly 10 characters followed by a space, as ResetDateTime
      ' writes it.
      MyDate = lblDate2.Text.Substring(0, 10)
      MyHour = lblDate2.Text.Substring(11, 5)

      ' The comparison is against TM's original values, so a 24:00 converted at load counts as a
      ' change.
      If TM.DateValue <> MyDate Or TM.HourValue <> MyHour Then TM.TimeChanged = True
      TM.DateValue = MyDate
      TM.HourValue = MyHour

      DialogResult = DialogResult.OK
    End Sub

    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        ShowHelpByID(Me, Me.Tag.ToString)
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
    TM.TimeChanged = False
      DialogResult = DialogResult.Cancel
    End Sub

    Private Sub cmdMinusBig1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMinusBig1.Click
        ' Each year button moves the calendar selection, clamping it to the calendar's range with
        ' a beep, then resyncs the labels with zero deltas.
        Dim ResDate As DateTime = DateAdd(DateInterval.Year, -BigChangeYears, Calendar1.SelectionStart)
        If ResDate < Calendar1.MinDate Then ResDate = Calendar1.MinDate : ErrBeep()
        Calendar1.SetDate(ResDate)
        ResetDateTime(0, 0)
    End Sub

    Private Sub cmdMinus1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMinus1.Click
        ' Twelve months equals the one-year ChangeYears step shown in the tooltip.
        Dim ResDate As DateTime = DateAdd(DateInterval.Month, -12, Calendar1.SelectionStart)
        If ResDate < Calendar1.MinDate Then ResDate = Calendar1.MinDate : ErrBeep()
        Calendar1.SetDate(ResDate)
        ResetDateTime(0, 0)
    End Sub

    Private Sub cmdPlus1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPlus1.Click
        Dim ResDate As DateTime = DateAdd(DateInterval.Month, +12, Calendar1.SelectionStart)
        If ResDate > Calendar1.MaxDate Then ResDate = Calendar1.MaxDate : ErrBeep()
        Calendar1.SetDate(ResDate)
        ResetDateTime(0, 0)
    End Sub

    Private Sub cmdPlusBig1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPlusBig1.Click
        Dim ResDate As DateTime = DateAdd(DateInterval.Year, +BigChangeYears, Calendar1.SelectionStart)
        If ResDate > Calendar1.MaxDate Then ResDate = Calendar1.MaxDate : ErrBeep()
        Calendar1.SetDate(ResDate)
        ResetDateTime(0, 0)
    End Sub

    Private Sub cmdLeftBig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLeftBig.Click
        ' Hour buttons pass only an hour delta; ResetDateTime carries any overflow into the
        ' calendar date.
        ResetDateTime(-BigChangeHours, 0)
    End Sub

    Private Sub cmdLeft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLeft.Click
        ResetDateTime(-ChangeHours, 0)
    End Sub

    Private Sub cmdRight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRight.Click
        ResetDateTime(+ChangeHours, 0)
    End Sub

    Private Sub cmdRightBig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRightBig.Click
        ResetDateTime(+BigChangeHours, 0)
    End Sub

    Private Sub cmdLeftBigM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLeftBigM.Click
        ' Minute buttons take their delta from GetStepM by button position, 0 through 3 from left
        ' to right.
        ResetDateTime(0, GetStepM(TM.BalStep, 0))
    End Sub

    Private Sub cmdLeftM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLeftM.Click
        ResetDateTime(0, GetStepM(TM.BalStep, 1))
    End Sub

    Private Sub cmdRightM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRightM.Click
        ResetDateTime(0, GetStepM(TM.BalStep, 2))
    End Sub

    Private Sub cmdRightBigM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRightBigM.Click
        ResetDateTime(0, GetStepM(TM.BalStep, 3))
    End Sub

    Private Sub Calendar1_DateChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DateRangeEventArgs) Handles Calendar1.DateChanged
        ' Runs for user clicks and for SetDate calls alike; zero deltas only resync the labels
        ' with the selection.
        ResetDateTime(0, 0)
    End Sub

    Private Sub FillCalendar()
        Dim y As Integer, m As Integer, d As Integer, h As Integer, n As Integer
        Dim hhh As Boolean = TM.DateHours
        Dim nnn As Boolean = TM.Minutes

        ' Hour controls are enabled in DateHours or Minutes mode, minute controls only in Minutes
        ' mode.
        cmdLeftBig.Enabled = hhh Or nnn  '- pro hodiny
        cmdLeft.Enabled = cmdLeftBig.Enabled
        lblHour2.Enabled = cmdLeftBig.Enabled
        cmdRight.Enabled = cmdLeftBig.Enabled
        cmdRightBig.Enabled = cmdLeftBig.Enabled
        lblHour.Enabled = cmdLeftBig.Enabled

        cmdLeftBigM.Enabled = nnn                        '- pro minuty
        cmdLeftM.Enabled = cmdLeftBigM.Enabled
        lblMinutes2.Enabled = cmdLeftBigM.Enabled
        cmdRightM.Enabled = cmdLeftBigM.Enabled
        cmdRightBigM.Enabled = cmdLeftBigM.Enabled
        lblMinutes.Enabled = cmdLeftBigM.Enabled

        lblTime.Enabled = lblHour.Enabled Or lblMinutes.Enabled

        If Not lblHour2.Enabled Then lblHour2.BackColor = System.Drawing.Color.LightGray
        If Not lblMinutes2.Enabled Then lblMinutes2.BackColor = System.Drawing.Color.LightGray
        ' If the parse yields DateTime.MinValue, tmp is moved one second later so the
        ' AddSeconds(-1) check below cannot fall outside the DateTime range.
        Dim tmp As DateTime = GetWinDateTime(lblDate2.Text, True)
        Dim neu As DateTime = tmp
        If neu.Equals(DateTime.MinValue) Then
            neu = DateTime.MinValue
            tmp = neu.AddSeconds(1)
        End If

        Calendar1.MaxSelectionCount = 1
        ' With ToActHour, MaxDate is the current moment truncated to the minute; otherwise it is
        ' midnight today.
        If TM.ToActHour Then
            neu = Today()
            neu = neu.AddHours(Now.Hour)
            Calendar1.MaxDate = neu.AddMinutes(Now.Minute)
            Calendar1.MinDate = DateSerial(Year_Min, 1, 1)
        Else
            Calendar1.MaxDate = Today()
            Calendar1.MinDate = DateSerial(Year_Min, 1, 1)
        End If

        y = tmp.Year
        m = tmp.Month
        d = tmp.Day
        h = tmp.Hour
        n = tmp.Minute
        Dim dt As New DateTime(y, m, d)
        ' Text of 10 characters or fewer has no time part, so end-of-day mode shows hour 24.
        If lblDate2.Text.Trim.Length < 11 Then
            If Not TM.BegTime Then h = 24
        Else
            ' Exact midnight is the case where one second earlier falls on another day; in
            ' end-of-day mode, midnight starting day D+1 is shown as day D at 24.
            If tmp.AddSeconds(-1).Day <> tmp.Day Then
                If Not TM.BegTime Then
                    dt = DateAdd(DateInterval.Day, -1, dt)
                    h = 24
                End If
            Else
                ' In date-only mode the parsed hour is ignored: 24 for end of day, 0 for begin
                ' time.
                If Not hhh And Not nnn Then If Not TM.BegTime Then h = 24 Else h = 0
            End If
        End If
        If Not nnn Then n = 0
        lblHour2.Text = h.ToString("00")
        lblMinutes2.Text = n.ToString("00")
        ' SetDate comes last, so the DateChanged handler sees the hour and minute labels already
        ' updated.
        Calendar1.SetDate(dt)
    End Sub

    ''' <summary>
    ''' Applies hour and minute deltas to the label values and normalises them to 0-59 minutes and
    ''' 0-23 hours, counting carried days. It then shifts the calendar selection by those days and
    ''' rebuilds lblDate2. Example: 23:50 with +15 minutes gives 00:05 and one day added.
    ''' </summary>
    Public Sub ResetDateTime(ByVal intHChange As Integer, ByVal intMChange As Integer)
        Dim DaysChange As Integer = 0
        Dim Minutes As String = (lblMinutes2.Text & "").Trim
        If Minutes = "" Then Minutes = "00"
        Dim iMin As Integer = Minutes
        Dim Hours As String = (lblHour2.Text & "").Trim
        ' An empty hour means 24 in end-of-day mode and 0 in begin-time mode.
        If Not TM.BegTime Then
            If Hours = "" Then Hours = "24"
        Else
            If Hours = "" Then Hours = "00"
        End If
        Dim iHour As Integer = Hours
        iMin = iMin + intMChange
        ' These loops wrap values of any size in either direction; for example, -20 minutes
        ' becomes 40 and borrows one hour.
        Do Until iMin >= 0 : iMin = iMin + 60 : iHour = iHour - 1 : Loop
        Do Until iMin < 60 : iMin = iMin - 60 : iHour = iHour + 1 : Loop
        lblMinutes2.Text = iMin.ToString("00")

        iHour = iHour + intHChange
        Do Until iHour >= 0 : iHour = iHour + 24 : DaysChange = DaysChange - 1 : Loop
        Do Until iHour < 24 : iHour = iHour - 24 : DaysChange = DaysChange + 1 : Loop
        ' In end-of-day mode, 00:00 becomes 24:00 of the previous day. For example, 23:00 plus 1
        ' hour wraps to 0 with one day added, then returns to 24 on the same date.
        If iHour = 0 And iMin = 0 Then
            If Not TM.BegTime Then
                iHour = 24 : DaysChange = DaysChange - 1
            End If
        End If
        ' The day shift is clamped to the calendar's range with a beep, but the hour and minute
        ' are kept even when clamped.
        Dim tmp As DateTime = DateAdd(DateInterval.Day, DaysChange, Calendar1.SelectionStart)
        If tmp < Calendar1.MinDate Then
            tmp = Calendar1.MinDate : ErrBeep()
        ElseIf tmp > Calendar1.MaxDate Then
            tmp = Calendar1.MaxDate : ErrBeep()
        End If
        ' Mono raises DateChanged even for the date already set, which would call this again.
        If tmp.Date <> Calendar1.SelectionStart.Date Then Calendar1.SetDate(tmp)

        lblHour2.Text = iHour.ToString("00")
        lblDate2.Text = GetAppDate(tmp) & " " & lblHour2.Text & ":" & lblMinutes2.Text
        lblYear2.Text = tmp.Year.ToString("0000")
        cmdOK.Enabled = (lblDate2.Text & "").Trim <> ""
    End Sub

    ''' <summary>
    ''' Builds the caption from the task caption plus either TM.Title or a mode-specific message,
    ''' then localises labels and tooltips.
    ''' </summary>
    Public Sub DescForm()
        Text = GetTaskCapt(False, True)
        ' Without JustName the task caption is dropped, and the title or mode text stands alone.
        If WRK.JustName = "" Then
            Text = ""
        Else
            Text += " - "
        End If
        If TM.Title <> "" Then
            Text += TM.Title
        Else
            If TM.DateOnly = True Then
                Text += Msg(483, -1)
            ElseIf TM.DateHours = True Then
                Text += Msg(484, -1)
            ElseIf TM.Minutes = True Then
                Text += Msg(471, -1)
            End If
        End If

        lblDate.Text = Msg(481, -1)
        lblTime.Text = Msg(723, -1)
        lblHour.Text = Msg(479, -1)
        lblMinutes.Text = Msg(490, -1)
        ' Ampersand accelerator markers are removed for the plain labels.
        lblOK.Text = Msg(616, -1).Replace("&", "")
        lblCancel.Text = Msg(619, -1).Replace("&", "")
        lblHelp.Text = Msg(643, -1).Replace("&", "")

        cmdOK.ToolTipText = Msg(480, -1)
        cmdCancel.ToolTipText = Msg(23, -1)
        cmdHelp.ToolTipText = Msg(962, -1)
        SetTooltipText(cmdMinusBig1, "-" & BigChangeYears, True)
        SetTooltipText(cmdMinus1, "-" & ChangeYears, True)
        SetTooltipText(cmdPlus1, "+" & ChangeYears, True)
        SetTooltipText(cmdPlusBig1, "+" & BigChangeYears, True)

        SetTooltipText(cmdLeftBig, "-" & BigChangeHours, True)
        SetTooltipText(cmdLeft, "-" & ChangeHours, True)
        SetTooltipText(cmdRight, "+" & ChangeHours, True)
        SetTooltipText(cmdRightBig, "+" & BigChangeHours, True)
        SetTooltipText(cmdLeftBigM, "-" & TM.BalStep.ToString, True)
        SetTooltipText(cmdLeftM, "-" & 1, True)
        SetTooltipText(cmdRightM, "+" & 1, True)
        SetTooltipText(cmdRightBigM, "+" & TM.BalStep.ToString, True)

        SetHelpID(Me, 58)
    End Sub

    ''' <summary>
    ''' Index 0-3 maps to the big minus, minus, plus and big plus buttons. For BalStep values 30,
    ''' 15, 10, 6 and 5 the small step is BalStep and the big step is 30; any other BalStep gives 1
    ''' and 10. For example, BalStep 15 with Index 1 gives -15. An index outside 0-3 throws
    ''' IndexOutOfRangeException.
    ''' </summary>
    Public Function GetStepM(ByVal BalStep As Integer, ByVal Index As Integer) As Integer
        Dim DefaultStep() As Integer
        Select Case BalStep
            Case 30
                DefaultStep = {-30, -30, 30, 30}
            Case 15
                DefaultStep = {-30, -15, 15, 30}
            Case 10
                DefaultStep = {-30, -10, 10, 30}
            Case 6
                DefaultStep = {-30, -6, 6, 30}
            Case 5
                DefaultStep = {-30, -5, 5, 30}
            Case Else
                DefaultStep = {-10, -1, 1, 10}
        End Select
        Return DefaultStep(Index)
    End Function

    ''' <summary>
    ''' Escape and F1 click the Cancel and Help buttons, and the key still goes on to the base
    ''' dialog handling.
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
