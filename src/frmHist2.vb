' Shows the history time stamps as a two-column grid (DHCR.DT dates beside DHCR.RM remarks) and
' deletes the selected ones after the user confirms. Load fills the grid through FinishForm and
' stores its row count. On close, that count is compared with the final one, so the dialog reports
' OK only when rows were removed. DHCR.DT, DHCR.TM and DHCR.RM are parallel 1-based arrays, and
' array index i matches grid row i-1.
Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms


Namespace Torlafen.Net
Public Class frmHist2

    ''' <summary>
    ''' Row count taken just after the first fill, used by FormClosed as the baseline.
    ''' </summary>
    Dim L_RowCount As Integer

    Private Sub frmHist2_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Errors jump to L0, which also runs on success. There Err.Number is zero, so only the
        ' cursor is restored.
        On Error GoTo L0
        Call CursorWait2Current()

        Me.Font = GetFontObj(Me.Font, CFG.Charset, CFG.FName, 0)

        FrmCanceled = False
        IgnoreClick = False

        BDT.nEnS = EnergyStreamsCount()

        Call ReadHistDates()

        Call FinishForm()
        ' Must follow FinishForm so the baseline counts the loaded rows.
        L_RowCount = grdDates.Rows.Count

        Call DescForm()
        ' Called directly so the minimum size and column widths apply before the form is shown.
        Call frmHist2_Resize(Nothing, Nothing)
        Call Me.CenterToParent()
        Call SetButtons()

        Call MessBar(Me, "", 4)
L0:
        Call CursorDefault2Current()
        If Err.Number Then
            Call ErrBeep()
            Call Me.CenterToParent()
            Me.Text = Err.Description
        End If
    End Sub
    Private Sub frmHist2_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' GridResize indexes Columns(1), so resizing is skipped until CreateColumns has added both
        ' columns.
        If grdDates.Columns.Count < 2 Then Exit Sub

        If Width < 620 Then Width = 620
        If Height < 480 Then Height = 480

        Call GridResize()
    End Sub
    Private Sub frmHist2_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Any change in row count means something was deleted, so the result is OK whichever
        ' button closed the form.
        If L_RowCount = grdDates.Rows.Count Then
            DialogResult = System.Windows.Forms.DialogResult.Cancel
        Else
            DialogResult = System.Windows.Forms.DialogResult.OK
        End If
    End Sub
    Private Sub grdDates1_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdDates.CellContentClick
        Call SetButtons()
    End Sub
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim TS2 As String = " '" & GetHistoryName() & "' "
        Dim MsgTxt As String
        Dim MsgCapt As String

        ' Deletion works on the selected rows, and cmdOK is enabled only when a current cell
        ' exists.
        If IsNothing(grdDates.CurrentCell) Then Exit Sub

        MsgCapt = GetTaskCapt(False, True) & " [" & Msg(1796, -1) & "]"
        MsgTxt = Msg(594, -1)
        MsgTxt = MsgTxt & vbCrLf & Msg(598, -1)
        If MsgBox(MsgTxt, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, MsgCapt) <> MsgBoxResult.Yes Then Exit Sub

        Call Me.Refresh()
        Call MessBar(frmHist, Msg(597, -1) & TS2 & "...", 4)
        ' The deletion itself happens inside this call.
        If IsHistTimeStampDeleted() Then
        End If
        Call MessBar(frmHist, "", 4)

        ' The dialog stays open while rows remain. It closes with OK only once the grid is empty.
        If grdDates.Rows.Count > 0 Then
            Exit Sub
        End If

        DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub
    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        Call ShowHelpByID(Me, Me.Tag.ToString())
    End Sub
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub
    Public Sub FinishForm()
        Dim n As Integer

        IgnoreClick = True

        Call CreateColumns(grdDates)
        Call FillRows(grdDates, DHCR.DT, DHCR.RM)

        ' The index is treated as 1-based, so a positive n selects and scrolls to grid row n-1.
        ' Otherwise the grid's default selection stays.
        n = GetVectorIdx(1, GetBalTime1(BDT.BalTime2), DHCR.DT)
        If n > 0 Then
            grdDates.CurrentCell = grdDates.Rows(n - 1).Cells(0)
            grdDates.FirstDisplayedCell = grdDates.CurrentCell
        End If
        IgnoreClick = False
    End Sub
    Public Sub DescForm()
        Text = GetTaskCapt(True, True)

        Me.cmdHelp.ToolTipText = Msg(962, -1)
        Me.cmdCancel.ToolTipText = Msg(577, -1)

        Me.lblTitle.Text = Msg(371, -1)

        Me.cmdOK.ToolTipText = Msg(636, -1)
        Me.lblHelp.Text = Msg(643, -1).Replace("&", "")
        Me.lblOK.Text = Msg(621, -1).Replace("&", "")
        Me.lblCancel.Text = Msg(183, -1).Replace("&", "")

        Call SetHelpID(Me, 53)
    End Sub
    ''' <summary>
    ''' Fills in missing HST.InitDate and HST.LastDate and clamps both into the range DHCR.TM(1) to
    ''' DHCR.TM(RowCount). This relies on TM having one entry per grid row.
    ''' </summary>
    Public Sub DefHistDates()

        If grdDates.RowCount = 0 Then Exit Sub

        If Not IsArrayOK(DHCR.TM) Then Exit Sub

        If IsNothing(HST.InitDate) Then HST.InitDate = DHCR.TM(1)
        If HST.InitDate.Equals(Nothing) Then HST.InitDate = DHCR.TM(1)
        If HST.InitDate < DHCR.TM(1) Then HST.InitDate = DHCR.TM(1)

        If IsNothing(HST.LastDate) Then HST.LastDate = DHCR.TM(grdDates.RowCount)
        If HST.LastDate.Equals(Nothing) Then HST.LastDate = DHCR.TM(grdDates.RowCount)
        If HST.LastDate > DHCR.TM(grdDates.RowCount) Then HST.LastDate = DHCR.TM(grdDates.RowCount)
    End Sub
    Public Sub CreateColumns(ByRef Grd As DataGridView)
        With Grd
            If .Rows.Count > 0 Then .Rows.Clear()
            If .Columns.Count > 0 Then .Columns.Clear()
            .Columns.Add(GetTextColumn("C1", Msg(924, -1), Msg(630, -1)))
            .Columns.Add(GetTextColumn("C2", Msg(276, -1), Msg(630, -1)))
            .MultiSelect = True
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .BackgroundColor = BackColor
        End With
    End Sub
    Public Sub FillRows(ByRef Grd As DataGridView, ByVal DT() As String, ByVal RM() As String)
        Dim r, nRows, nc As Integer

        ' Element 0 is skipped, so an upper bound of 3 adds three rows from DT(1..3). RM must have
        ' at least as many elements.
        nRows = DT.GetUpperBound(0)
        For r = 1 To nRows
            nc = Grd.Rows.Add
            With Grd.Rows(nc)
                .Cells(0).Value = DT(r)
                .Cells(0).Style.Alignment = DataGridViewContentAlignment.TopLeft

                .Cells(1).Value = RM(r)
                .Cells(1).Style.Alignment = DataGridViewContentAlignment.TopLeft
            End With
        Next
        With Grd
            .ScrollBars = ScrollBars.Vertical
            .BackgroundColor = BackColor
        End With
    End Sub
    Public Sub SetButtons()
        ' OK is enabled only when a row has focus.
        cmdOK.Enabled = Not IsNothing(grdDates.CurrentCell)
    End Sub
    Public Function IsHistTimeStampDeleted() As Boolean
        On Error GoTo L0
        Call CursorWait2Current()

        Dim IsDeleted As Boolean
        Dim i As Integer
        Dim rSel As Integer = -1

        With grdDates
            ' Walking from the last row up means removing array entry i never shifts the lower
            ' entries still to be visited.
            For i = .Rows.Count To 1 Step -1
                If .Rows(i - 1).Selected Then
                    ' The history is opened and closed again for each selected row.
                    If IsHistOpen() Then
                        Call DelHistTimeStamp(DHCR.TM(i), IsDeleted)
                        If IsDeleted Then
                            ' Because the loop descends, rSel ends as the lowest deleted grid row.
                            rSel = i - 1
                            Call DelItemsVect(DHCR.DT, i, 1)
                            Call DelDatesVect(DHCR.TM, i, 1)
                            Call DelItemsVect(DHCR.RM, i, 1)
                        End If
                        .Rows(i - 1).Selected = False
                        Call CloseHistory(False)
                    End If
                End If
            Next i
        End With
        ' The grid is rebuilt from the shrunk arrays rather than having rows removed one by one.
        Call CreateColumns(grdDates)
        Call FillRows(grdDates, DHCR.DT, DHCR.RM)

        Call GridResize()

        If rSel > -1 AndAlso grdDates.Rows.Count > 0 Then
            ' If rSel now points past the end, it moves to the new last row. For example, deleting
            ' row index 4 of five leaves an upper bound of 4, so rSel+1=5 exceeds it and rSel
            ' becomes 3.
            If rSel + 1 > DHCR.DT.GetUpperBound(0) Then
                rSel = DHCR.DT.GetUpperBound(0) - 1
            End If
            grdDates.FirstDisplayedCell = grdDates.Rows(rSel).Cells(0)
            grdDates.Rows(rSel).Cells(0).Selected = True
            grdDates.CurrentCell = grdDates.Rows(rSel).Cells(0)
        End If

        Call CursorDefault2Current()
        ' True on normal completion. If Resume_AfterError declines to resume, the function ends
        ' with the default False.
        Return True

L0:
        Call CursorDefault2Current()
        If Resume_AfterError(Err.Number, Err.Description, "") Then Resume Next
    End Function
    Public Sub GridResize()
        grdDates.Columns(0).Width = 140
        ' The first column is fixed at 140 pixels, and the second takes the remaining width minus
        ' 16 pixels.
        grdDates.Columns(1).Width = grdDates.Width - grdDates.Columns(0).Width - 16
    End Sub
    ''' <summary>
    ''' Esc and F1 trigger the Cancel and Help buttons. The base call still runs so the default key
    ''' handling continues.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean

        Select Case keyData
            Case Keys.Escape
                Call cmdCancel.PerformClick()

            Case Keys.F1
                Call cmdHelp.PerformClick()

        End Select
        Return MyBase.ProcessDialogKey(keyData)
    End Function
End Class
End Namespace
