' Shows the stored history dates with their remarks in a two-column grid and saves the current
' balance as a history record at a date the user picks. Load sets up the font, fills the grid
' through FinishForm and sizes the columns. Clicking a row or the date button puts a date into
' lblAddDate2. OK parses that date and counts the records already stored at it. After the user
' confirms, it saves with BDT.BalTime2 temporarily set to the chosen date. IgnoreClick keeps the
' grid's own selection during filling from being taken as a user click.
Namespace Torlafen.Net
Public Class frmHist
    Private Sub frmHist_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Normal flow also falls through to Err_Renamed, so the cursor is restored on both paths,
        ' and an error is only beeped and shown in the title bar.
        On Error GoTo Err_Renamed
        CursorWait2Current()
        Font = GetFontObj(Font, CFG.Charset, CFG.FName, 0)
        FrmCanceled = False
        IgnoreClick = False
        BDT.nEnS = EnergyStreamsCount()
        ReadHistDates()
        FinishForm()
        DescForm()
        ' Called by hand because any Resize raised before CreateColumns ran returned early with
        ' fewer than two columns.
        Call frmHist_Resize(Nothing, Nothing)
        CenterToParent()
        SetButtons()
        MessBar(Me, "", 4)
Err_Renamed:
        CursorDefault2Current()
        If Err().Number <> 0 Then ErrBeep() : CenterToParent() : Text = Err().Description
    End Sub
    Private Sub frmHist_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize
        If grdDates.Columns.Count < 2 Then Exit Sub
        ' Setting Width or Height raises Resize again, and that rerun lays out the controls at the
        ' clamped size.
        If Width < 620 Then Width = 620
        If Height < 480 Then Height = 480
        lblAddRem.Left = lblAddDate.Left + lblAddDate.Width
        lblAddRem2.Left = lblAddRem.Left
        ' The remark column takes the grid width minus the date column and 16 pixels: a 600-pixel
        ' grid with a 150-pixel date label gives 434.
        lblAddRem.Width = grdDates.Width - lblAddDate.Width - 16
        lblAddRem2.Width = lblAddRem.Width
        grdDates.Columns(0).Width = lblAddDate.Width
        grdDates.Columns(1).Width = lblAddRem.Width
    End Sub
    Private Sub frmHist_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed

    End Sub
    Private Sub grdDates0_CellContentClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdDates.CellContentClick
        Dim iRow As Integer
        If IgnoreClick Then Exit Sub
        iRow = grdDates.CurrentCell.RowIndex
        ' DHCR.DT starts at index 1 (FillRows skips element 0), so grid row 0 holds DT(1).
        lblAddDate2.Text = DHCR.DT(iRow + 1)
        SetButtons()
    End Sub
    Private Sub cmdAddDate0_Click(sender As Object, e As EventArgs) Handles cmdAddDate2.Click
        ' An empty result leaves the previously chosen date in place.
        Dim Temp As String = GetDateForHist(lblAddDate2.Text)
        If Temp <> "" Then lblAddDate2.Text = Temp
        SetButtons()
        Refresh()
    End Sub
    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        Dim nRec As Integer
        Dim Success As Boolean
        Dim Ok As Boolean
        Dim TimeStamp As Date
        Dim S1 As String = "" ' File name
        Dim S2 As String = "" ' Output string
        Dim Qr As String
        S1 = " '" & GetHistoryName() & "' "
        TimeStamp = GetWinDateTime(lblAddDate2.Text, Success)
        If Not Success Then S2 = Msg(495, -1) & vbCrLf & Msg(494, -1) : ShowError(S2, "") : Exit Sub
        If BDT.BalTime2 = "" Then
            BDT.BalTime2 = GetBalTime2(lblAddDate2.Text)
            BDT.BalTime1 = GetBalTime1(BDT.BalTime2)
        End If
        Qr = GetHist2DateCountSQL(TimeStamp)
        ' Val gives 0 for an empty or non-numeric reply, so a failed query counts as no stored
        ' record.
        nRec = Val(RetrieveStrValue(HDB.Ole, Qr, False, Success))
        If BDT.BalTime2 <> "" Then S2 = Msg(482, -1) & ": " & GetBalInterval2(BDT.BalTime2) & vbCrLf
        If S2 <> "" Then S2 = S2 & vbCrLf
        S2 = S2 & Msg(1796, -1) & ": " & GetHistoryName()
        If nRec > 0 Then S2 = S2 & vbCrLf & Msg(608, -1) : Ok = False Else S2 = S2 & vbCrLf & Msg(606, -1) : Ok = True
        ' Any answer other than Yes leaves the history and BDT unchanged.
        If MsgBox(S2, vbQuestion + vbYesNo, GetTaskCapt(False, True)) <> vbYes Then Exit Sub
        Refresh()
        ' A stored record at the same time stamp is deleted only after the user confirms, so
        ' saving replaces it instead of adding a duplicate, and only for a solved balance, the
        ' only one that SaveHistRec stores.
        If Not Ok AndAlso BDT.Solved Then DelHistTimeStamp(TimeStamp, False)
        ' BalTime2 is switched to the chosen date only for the save and put back on both the
        ' failure and success paths.
        Dim TempBalTime2 As String = BDT.BalTime2
        BDT.BalTime2 = GetBalTime2(lblAddDate2.Text)
        If Not IsHistRecSaved(Me, False) Then ShowError(Msg(405, -1), "") : BDT.BalTime2 = TempBalTime2 : Exit Sub
        BDT.BalTime2 = TempBalTime2
        ' Setting DialogResult closes the modal form and reports OK to the caller.
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub
    Private Sub cmdHelp_Click(sender As Object, e As EventArgs) Handles cmdHelp.Click
        ShowHelpByID(Me, Tag.ToString)
    End Sub
    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
    Public Sub FinishForm()
        Dim CurRow As Integer
        IgnoreClick = True
        ' The preselected date comes from the balance's current time and is then looked up in the
        ' stored dates.
        lblAddDate2.Text = GetBalTime1(BDT.BalTime2)
        lblAddRem2.Text = ""
        If GetMinQ() > 1 Then lblAddRem2.Text = Msg(543, -1)
        CreateColumns(grdDates)
        FillRows(grdDates, DHCR.DT, DHCR.RM)
        ' CurRow is 1-based with 0 meaning not found, so a date missing from DHCR.DT leaves no row
        ' selected.
        CurRow = GetVectorIdx(1, lblAddDate2.Text, DHCR.DT)
        If CurRow > 0 Then
            grdDates.Rows(CurRow - 1).Cells(0).Selected = True
            grdDates.FirstDisplayedCell = grdDates.CurrentCell
        End If
        IgnoreClick = False
    End Sub
    Public Sub DescForm()
        Text = GetTaskCapt(True, True)
        cmdOK.ToolTipText = Msg(635, -1)
        cmdCancel.ToolTipText = Msg(577, -1)
        lblTitle.Text = Msg(368, -1)
        lblAdd.Text = Msg(281, -1)
        lblOK.Text = Msg(642, -1).Replace("&", "")
        lblCancel.Text = Msg(619, -1).Replace("&", "")
        cmdAddDate2.ToolTipText = Msg(489, -1)
        SetHelpID(Me, 52)
        cmdHelp.ToolTipText = Msg(962, -1)
        lblHelp.Text = Msg(643, -1).Replace("&", "")
        lblAddDate.Text = Msg(924, -1)
        lblAddRem.Text = Msg(276, -1)
    End Sub
    Public Sub CreateColumns(ByRef Grd As DataGridView)
        With Grd
            ' Rows are cleared before columns, and both are rebuilt on each call, so calling
            ' FinishForm again never duplicates columns.
            If .Rows.Count > 0 Then .Rows.Clear()
            If .Columns.Count > 0 Then .Columns.Clear()
            .Columns.Add(GetTextColumn("C1", Msg(924, -1), Msg(628, -1)))
            .Columns.Add(GetTextColumn("C2", Msg(276, -1), Msg(628, -1)))
            .MultiSelect = False
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .BackgroundColor = BackColor
        End With
    End Sub
    ''' <summary>
    ''' Index 0 of both arrays is ignored, and RM needs at least as many elements as DT: an upper
    ''' bound of 3 in DT adds three rows.
    ''' </summary>
    Public Sub FillRows(ByRef Grd As DataGridView, ByVal DT() As String, ByVal RM() As String)
        Dim Idx As Integer
        Dim i, n As Integer
        With Grd
            n = DT.GetUpperBound(0)
            For i = 1 To n
                Idx = .Rows.Add
                With .Rows.Item(Idx)
                    .Cells(0).Value = DT(i) : .Cells(0).Style.Alignment = DataGridViewContentAlignment.TopLeft
                    .Cells(1).Value = RM(i) : .Cells(1).Style.Alignment = DataGridViewContentAlignment.TopLeft
                End With
            Next
            .ScrollBars = ScrollBars.Vertical
            .BackgroundColor = BackColor
        End With
    End Sub
    Public Sub SetButtons()
        ' OK stays disabled while the date label is blank or only spaces.
        cmdOK.Enabled = (Trim(lblAddDate2.Text) <> "")
    End Sub
    Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
        If keyData = Keys.Escape Then
            cmdCancel.PerformClick()
        ElseIf keyData = Keys.F1 Then
            cmdHelp.PerformClick()
        End If
        ' After Escape or F1 is turned into a button click, the base class still processes the
        ' key, and its result is returned.
        Return MyBase.ProcessDialogKey(keyData)
    End Function
End Class
End Namespace
