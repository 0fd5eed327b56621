' Lets the user edit drawing colours and four size settings held in the shared CFG record. On load
' it clones CFG into CFG_Old, paints thirteen swatch labels from OLE colour integers and loads the
' sizes, clamped, into four numeric controls. Each swatch click passes a fixed index to
' Label_Click, which opens a colour picker and writes the result straight into the matching CFG
' field. OK stores the sizes either in CFG and RECON.CFG or, in task-only mode, in DRW and the
' task's own .CFG file, then saves the colours to RECON.CFG. Cancel restores the clone.
Namespace Torlafen.Net
Public Class frmColors
    Private L_Title As String
    Private L_LightGray As Integer  ' RGB(225, 225, 225)
    Private L_Activated As Boolean
    ''' <summary>
    ''' True when the tab tag names the current task, which switches where OK stores the sizes and
    ''' how the caption reads.
    ''' </summary>
    Private L_TaskOnly As Boolean
    ''' <summary>
    ''' Records that the task's .CFG file was absent at load, so FormClosed deletes the file at that
    ''' path afterwards.
    ''' </summary>
    Private L_NoTaskCFG As Boolean
    '
    Private CFG_Old As M02_Declar.TypeCFG

    ''' <summary>
    ''' Order matters here: L_TaskOnly must be known before DescForm sets the caption, and CFG_Old
    ''' must be cloned before any swatch edit changes CFG.
    ''' </summary>
    Private Sub frmColors_Load(sender As Object, e As EventArgs) Handles Me.Load
        'On Error GoTo L0
        '
        Call M07_Common3.CursorWait2Current()
        '
        L_LightGray = RGB(225, 225, 225)
        FrmChanged = False
        L_Activated = False
        FrmCanceled = False

        ' For example, JustName "ABC" with TabTag "ABC" gives True, but an empty JustName gives
        ' False even when TabTag is also empty.
        L_TaskOnly = ((PAR.TabTag = WRK.JustName) And (WRK.JustName <> ""))
        If L_TaskOnly Then
            ' Tested before OK can create the file, so it reflects the state before the dialog
            ' opened.
            L_NoTaskCFG = Not FilePresent(WRK.Path & WRK.JustName & ".CFG")
        End If

        Font = GetFontObj(Font, CFG.Charset, CFG.FName)

        DescForm()

        'Set old-values
        CFG_Old = CloneObj(CFG)

        ' FromOle unpacks the stored OLE integer, with red in the low byte, into a Color for
        ' display.
        Label10.BackColor = System.Drawing.ColorTranslator.FromOle(CFG.BColor)
        '
        Label11.BackColor = System.Drawing.ColorTranslator.FromOle(CFG.NColor)
        Label12.BackColor = System.Drawing.ColorTranslator.FromOle(CFG.NColorN)
        Label13.BackColor = System.Drawing.ColorTranslator.FromOle(CFG.NColorR)
        Label14.BackColor = System.Drawing.ColorTranslator.FromOle(CFG.NColorH)
        Label15.BackColor = System.Drawing.ColorTranslator.FromOle(CFG.NColorHy)
        Label16.BackColor = System.Drawing.ColorTranslator.FromOle(CFG.EColor)
        '
        Label17.BackColor = System.Drawing.ColorTranslator.FromOle(CFG.SColorM)
        Label18.BackColor = System.Drawing.ColorTranslator.FromOle(CFG.SColorD)
        Label19.BackColor = System.Drawing.ColorTranslator.FromOle(CFG.SColorH)
        Label110.BackColor = System.Drawing.ColorTranslator.FromOle(CFG.SColorHy)
        '
        Label111.BackColor = System.Drawing.ColorTranslator.FromOle(CFG.CColor)
        Label112.BackColor = System.Drawing.ColorTranslator.FromOle(CFG.SColorL)
        '
        Call SetVScroll(0, CFG.SThick, 3, 1)
        Call SetVScroll(1, CFG.FNode, 5, 1)
        Call SetVScroll(2, CFG.FStrm, 5, 1)
        Call SetVScroll(3, CFG.FCom, 5, 1)

        Me.CenterToParent()

L0:
        ' Beeps when an error number is set, and the wait cursor is still reset afterwards.
        If Err.Number Then Call ErrBeep()
        '
        Call M07_Common3.CursorDefault2Current()
    End Sub

    ''' <summary>
    ''' Runs after OK and after Cancel alike, so the deletion below also happens when OK has just
    ''' written that file.
    ''' </summary>
    Private Sub frmColors_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        If L_TaskOnly Then
            '
            If L_NoTaskCFG Then
                Call M82_Libra.KillFile(WRK.Path & WRK.JustName & ".CFG")
            End If
        End If
    End Sub

    ''' <summary>
    ''' The thirteen handlers pass indexes 0 to 12, and both Select Case blocks in Label_Click must
    ''' keep the same index-to-field order.
    ''' </summary>
    Private Sub Label10_Click(sender As Object, e As EventArgs) Handles Label10.Click
        Call Label_Click(0)
    End Sub

    Private Sub Label11_Click(sender As Object, e As EventArgs) Handles Label11.Click
        Call Label_Click(1)
    End Sub

    Private Sub Label12_Click(sender As Object, e As EventArgs) Handles Label12.Click
        Call Label_Click(2)
    End Sub

    Private Sub Label13_Click(sender As Object, e As EventArgs) Handles Label13.Click
        Call Label_Click(3)
    End Sub

    Private Sub Label14_Click(sender As Object, e As EventArgs) Handles Label14.Click
        Call Label_Click(4)
    End Sub

    Private Sub Label15_Click(sender As Object, e As EventArgs) Handles Label15.Click
        Call Label_Click(5)
    End Sub

    Private Sub Label16_Click(sender As Object, e As EventArgs) Handles Label16.Click
        Call Label_Click(6)
    End Sub

    Private Sub Label17_Click(sender As Object, e As EventArgs) Handles Label17.Click
        Call Label_Click(7)
    End Sub

    Private Sub Label18_Click(sender As Object, e As EventArgs) Handles Label18.Click
        Call Label_Click(8)
    End Sub

    Private Sub Label19_Click(sender As Object, e As EventArgs) Handles Label19.Click
        Call Label_Click(9)
    End Sub

    Private Sub Label110_Click(sender As Object, e As EventArgs) Handles Label110.Click
        Call Label_Click(10)
    End Sub

    Private Sub Label111_Click(sender As Object, e As EventArgs) Handles Label111.Click
        Call Label_Click(11)
    End Sub

    Private Sub Label112_Click(sender As Object, e As EventArgs) Handles Label112.Click
        Call Label_Click(12)
    End Sub

    ''' <summary>
    ''' Numeric Value is Decimal and is converted on assignment. On any failed save, message 790 is
    ''' shown and DialogResult stays unset, so the dialog remains open for another try.
    ''' </summary>
    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        If Not L_TaskOnly Then
            CFG.SThick = Numeric10.Value
            CFG.FNode = Numeric11.Value
            CFG.FStrm = Numeric12.Value
            CFG.FCom = Numeric13.Value
            If Not M08_System.CFG_ToSizes(PathTo.Conf & "RECON.CFG") Then
                ShowError(M11_DESC2.Msg(790))
                Exit Sub
            End If

        Else
            DRW.SThick = Numeric10.Value
            DRW.FNode = Numeric11.Value
            DRW.FStrm = Numeric12.Value
            DRW.FCom = Numeric13.Value
            If Not M08_System.TaskCFG_ToSizes(WRK.Path & WRK.JustName & ".CFG") Then
                ShowError(M11_DESC2.Msg(790))
                Exit Sub
            End If

        End If


        ' Colours always go to the global RECON.CFG, even in task-only mode. The dialog closes
        ' with OK only after both saves succeed.
        If Not M08_System.CFG_ToColors(PathTo.Conf & "RECON.CFG") Then
            ShowError(M11_DESC2.Msg(790))
        Else
            Me.DialogResult = DialogResult.OK
        End If
    End Sub

    Private Sub cmdHelp_Click(sender As Object, e As EventArgs) Handles cmdHelp.Click
        Call M10_Desc.ShowHelpByID(Me, Me.Tag.ToString)
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        ' Needed because Label_Click writes colour edits into CFG immediately. Sizes reach CFG
        ' only through OK, so the clone restores the colours.
        CFG = CloneObj(CFG_Old)
        '
        Me.DialogResult = DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Captions come from the Msg text table by number. The window title shows the task caption in
    ''' task-only mode and "RECON" otherwise.
    ''' </summary>
    Sub DescForm()
        If L_TaskOnly Then
            Me.Text = GetTaskCapt(True)
        Else
            Me.Text = "RECON"
        End If
        '
        Frame10.Text = Msg(308)
        Frame11.Text = Msg(692)
        Frame12.Text = Msg(693)
        Frame13.Text = Msg(877)

        ' The file name is appended so the user sees where the colours are saved.
        lblColors.Text = Msg(943) & " (RECON.CFG)"
        '
        Label20.Text = Msg(305)
        Label21.Text = Msg(301)
        Label22.Text = Msg(914)
        Label23.Text = Msg(302)
        Label24.Text = Msg(377)
        Label25.Text = Msg(898)

        Label26.Text = Msg(376)
        Label27.Text = Msg(303)
        Label28.Text = Msg(304)
        Label29.Text = Msg(899)
        Label210.Text = Msg(900)
        Label211.Text = Msg(876)
        Label212.Text = Msg(880)
        '
        Label30.Text = Msg(306)
        Label31.Text = Msg(307)
        Label32.Text = Msg(307)
        Label33.Text = Msg(307)

        Call M10_Desc.SetHelpID(Me, 21)

        cmdOK.ToolTipText = Msg(22)
        cmdCancel.ToolTipText = Msg(23)
        cmdHelp.ToolTipText = Msg(962)
        '
        lblOK.Text = Msg(616).Replace("&", "")
        lblCancel.Text = Msg(619).Replace("&", "")
        lblHelp.Text = Msg(643).Replace("&", "")

    End Sub

    ''' <summary>
    ''' CFG.Number serves as a scratch slot. The first Select copies the chosen field into it, the
    ''' picker edits it, and the second Select copies it back and repaints the label. If the picker
    ''' is cancelled, only CFG.Number is left changed, holding the old value.
    ''' </summary>
    Private Sub Label_Click(Index As Integer)
        Dim Color As System.Drawing.Color
        '
        Select Case Index
            Case 0
                CFG.Number = CFG.BColor
            Case 1
                CFG.Number = CFG.NColor
            Case 2
                CFG.Number = CFG.NColorN
            Case 3
                CFG.Number = CFG.NColorR
            Case 4
                CFG.Number = CFG.NColorH
            Case 5
                CFG.Number = CFG.NColorHy
            Case 6
                CFG.Number = CFG.EColor
            Case 7
                CFG.Number = CFG.SColorM
            Case 8
                CFG.Number = CFG.SColorD
            Case 9
                CFG.Number = CFG.SColorH
            Case 10
                CFG.Number = CFG.SColorHy
            Case 11
                CFG.Number = CFG.CColor
            Case 12
                CFG.Number = CFG.SColorL
        End Select

        ' The picker opens on the field's current colour.
        Color = System.Drawing.ColorTranslator.FromOle(CFG.Number)

        Dim CD As New ColorDialog
        With CD
            ' These settings limit the picker to its basic palette without the custom-colour
            ' panel.
            .SolidColorOnly = True
            .AllowFullOpen = False
            .Color = Color
            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                Color = .Color
                ' ToOle packs the choice back into the stored form. For example, pure red (255, 0,
                ' 0) becomes 255.
                CFG.Number = System.Drawing.ColorTranslator.ToOle(.Color)
            Else
                Exit Sub
            End If
            '
        End With


        Select Case Index
            Case 0
                'Set
                CFG.BColor = CFG.Number
                'Show
                Label10.BackColor = Color
            Case 1
                'Set
                CFG.NColor = CFG.Number
                'Show
                Label11.BackColor = Color
            Case 2
                'Set
                CFG.NColorN = CFG.Number
                'Show
                Label12.BackColor = Color
            Case 3
                'Set
                CFG.NColorR = CFG.Number
                'Show
                Label13.BackColor = Color
            Case 4
                'Set
                CFG.NColorH = CFG.Number
                'Show
                Label14.BackColor = Color
            Case 5
                'Set
                CFG.NColorHy = CFG.Number
                'Show
                Label15.BackColor = Color
            Case 6
                'Set
                CFG.EColor = CFG.Number
                'Show
                Label16.BackColor = Color
            Case 7
                'Set
                CFG.SColorM = CFG.Number
                'Show
                Label17.BackColor = Color
            Case 8
                'Set
                CFG.SColorD = CFG.Number
                'Show
                Label18.BackColor = Color
            Case 9
                'Set
                CFG.SColorH = CFG.Number
                'Show
                Label19.BackColor = Color
            Case 10
                'Set
                CFG.SColorHy = CFG.Number
                'Show
                Label110.BackColor = Color
            Case 11
                'Set
                CFG.CColor = CFG.Number
                'Show
                Label111.BackColor = Color
            Case 12
                'Set
                CFG.SColorL = CFG.Number
                'Show
                Label112.BackColor = Color

        End Select

    End Sub

    ''' <summary>
    ''' Clamps K into [MinVal, MaxVal] before assigning Value, which NumericUpDown would reject
    ''' outside its range. For example, K = 9 with maximum 5 becomes 5, and K = 0 with minimum 1
    ''' becomes 1. Maximum is set first so that a later Minimum never exceeds it.
    ''' </summary>
    Private Sub SetVScroll(Index As Integer, K As Integer, MaxVal As Integer, MinVal As Integer)
        If K < MinVal Then K = MinVal
        If K > MaxVal Then K = MaxVal
        '
        Select Case Index
            Case 0
                Numeric10.Maximum = MaxVal
                Numeric10.Minimum = MinVal
                Numeric10.Value = K
            Case 1
                Numeric11.Maximum = MaxVal
                Numeric11.Minimum = MinVal
                Numeric11.Value = K

            Case 2
                Numeric12.Maximum = MaxVal
                Numeric12.Minimum = MinVal
                Numeric12.Value = K

            Case 3
                Numeric13.Maximum = MaxVal
                Numeric13.Minimum = MinVal
                Numeric13.Value = K

        End Select
    End Sub

    Protected Overrides Function ProcessDialogKey( _
    ByVal keyData As Keys) As Boolean

        ' Escape acts like the Cancel button and F1 like the Help button.
        If Keys.Escape = keyData Then
            Call Me.cmdCancel.PerformClick()
        ElseIf Keys.F1 = keyData Then
            Call Me.cmdHelp.PerformClick()
        End If

        ' The key is still passed to the base class so standard dialog key handling continues
        ' after the button click.
        Return MyBase.ProcessDialogKey(keyData)

    End Function

End Class
End Namespace
