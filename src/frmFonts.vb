' A dialog that edits three font sizes and a line thickness with vertical scroll bars, either for
' the global settings or for the current task. Load picks the mode, sets each bar's range and
' fills the bars from CFG or DRW. OK writes the bar values back to the same record and saves them
' to RECON.CFG or to the task's .CFG file. On close, a task .CFG that did not exist when the
' dialog opened is deleted.
Namespace Torlafen.Net
Public Class frmFonts
    ''' <summary>
    ''' True when the open tab belongs to the current task. It routes reads and writes to DRW and
    ''' the task file instead of CFG and RECON.CFG.
    ''' </summary>
    Private L_TaskOnly As Boolean
    ''' <summary>
    ''' Records that the task .CFG file was absent at load, so FormClosed knows to remove it.
    ''' </summary>
    Private L_NoTaskCFG As Boolean
    Private Sub frmFonts_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'On Error GoTo L0
        M07_Common3.CursorWait2Current()

        ' An empty JustName never counts as task mode, even if TabTag is also empty.
        L_TaskOnly = (PAR.TabTag = WRK.JustName And WRK.JustName <> "")
        If L_TaskOnly Then L_NoTaskCFG = Not (FilePresent(WRK.Path & WRK.JustName & ".CFG"))

        Font = GetFontObj(Font, CFG.Charset, CFG.FName, 0)
        DescForm()
        ' Sets the three font bars to the range 1 to 5 with a starting value of 3. The thickness
        ' bar below gets 1 to 3, starting at 2.
        For i = 1 To 3
            SetVScroll(i - 1, 3, 5, 1)
        Next i
        SetVScroll2(0, 2, 3, 1)
        If (Not L_TaskOnly) Then
            If Err.Number <> 0 Then ErrBeep()
            ' GetMaxInt combines each stored size with the bar's Minimum before it becomes the
            ' bar's Value.
            vsbFont0.Value = GetMaxInt(CFG.FStrm, vsbFont0.Minimum)
            vsbFont1.Value = GetMaxInt(CFG.FNode, vsbFont1.Minimum)
            vsbFont2.Value = GetMaxInt(CFG.FCom, vsbFont2.Minimum)
            vsbThick0.Value = GetMaxInt(CFG.SThick, vsbThick0.Minimum)
        Else
            vsbFont0.Value = GetMaxInt(DRW.FStrm, vsbFont0.Minimum)
            vsbFont1.Value = GetMaxInt(DRW.FNode, vsbFont1.Minimum)
            vsbFont2.Value = GetMaxInt(DRW.FCom, vsbFont2.Minimum)
            vsbThick0.Value = GetMaxInt(DRW.SThick, vsbThick0.Minimum)
        End If
        CenterToParent()
L0:
        If Err.Number <> 0 Then ErrBeep()
        M07_Common3.CursorDefault2Current()
        Exit Sub
    End Sub

    Private Sub frmFonts_Resize(sender As Object, e As EventArgs) Handles Me.Resize

    End Sub

    Private Sub frmFonts_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        If L_TaskOnly Then
            ' This runs on every close, whether by OK or Cancel, and it follows whether the file
            ' existed at load.
            If L_NoTaskCFG Then KillFile(WRK.Path & WRK.JustName & ".CFG")
        End If
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        If (Not L_TaskOnly) Then
            CFG.FStrm = CInt(vsbFont0.Value)
            CFG.FNode = CInt(vsbFont1.Value)
            CFG.FCom = CInt(vsbFont2.Value)
            CFG.SThick = CInt(vsbThick0.Value)
            ' If saving fails, the error is shown and DialogResult stays unset, so the dialog
            ' remains open for another try.
            If Not (CFG_ToSizes(PathTo.Conf & "RECON.CFG")) Then
                ShowError(Msg(790, -1), "")
                Exit Sub
            End If
        Else
            DRW.FStrm = CInt(vsbFont0.Value)
            DRW.FNode = CInt(vsbFont1.Value)
            DRW.FCom = CInt(vsbFont2.Value)
            DRW.SThick = CInt(vsbThick0.Value)
            If Not (TaskCFG_ToSizes(WRK.Path & WRK.JustName & ".CFG")) Then
                ShowError(Msg(790, -1), "")
                Exit Sub
            End If
        End If
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub cmdHelp_Click(sender As Object, e As EventArgs) Handles cmdHelp.Click
        ShowHelpByID(Me, Me.Tag.ToString)
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub
    '------  Процедура присваивания подписей (текстов) для окна  ---
    Sub DescForm()
        If (L_TaskOnly) Then
            Text = GetTaskCapt(True, False)
        Else
            Text = "RECON"
        End If

        lblFonts.Text = Msg(1603, -1) & " (" & WRK.JustName & ".CFG)"
        fraFonts.Text = Msg(307, -1)
        lblFont0.Text = Msg(877, -1)
        lblFont1.Text = Msg(693, -1)
        lblFont2.Text = Msg(692, -1)

        fraThick.Text = Msg(306, -1)
        lblThick0.Text = Msg(877, -1)

        SetHelpID(Me, 86)
        cmdOK.ToolTipText = Msg(22, -1)
        cmdCancel.ToolTipText = Msg(23, -1)
        cmdHelp.ToolTipText = Msg(962, -1)
        ' Ampersands are removed so these labels show the message text without an access-key
        ' marker.
        lblOK.Text = Msg(616, -1).Replace("&", "")
        lblCancel.Text = Msg(619, -1).Replace("&", "")
        lblHelp.Text = Msg(643, -1).Replace("&", "")
    End Sub
    Private Sub SetVScroll(Index As Integer, K As Integer, MaxVal As Integer, MinVal As Integer)
        ' Clamps K into MinVal to MaxVal before it is assigned. For example, K=7 with range 1 to 5
        ' becomes 5. An Index outside 0 to 2 changes no bar.
        If K < MinVal Then K = MinVal
        If K > MaxVal Then K = MaxVal
        Select Case Index
            Case 0
                vsbFont0.Maximum = MaxVal
                vsbFont0.Minimum = MinVal
                vsbFont0.Value = K
            Case 1
                vsbFont1.Maximum = MaxVal
                vsbFont1.Minimum = MinVal
                vsbFont1.Value = K
            Case 2
                vsbFont2.Maximum = MaxVal
                vsbFont2.Minimum = MinVal
                vsbFont2.Value = K
        End Select
    End Sub
    ''' <summary>
    ''' Same clamping as SetVScroll, but only Index 0 is handled, which is the thickness bar.
    ''' </summary>
    Private Sub SetVScroll2(Index As Integer, K As Integer, MaxVal As Integer, MinVal As Integer)
        If K < MinVal Then K = MinVal
        If K > MaxVal Then K = MaxVal
        Select Case Index
            Case 0
                vsbThick0.Maximum = MaxVal
                vsbThick0.Minimum = MinVal
                vsbThick0.Value = K
        End Select
    End Sub

End Class
End Namespace
