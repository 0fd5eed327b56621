' A modal dialog for editing one name held in CRTF. On load it fills the captions, the text and
' the maximum length from CRTF. On OK it writes the trimmed text back to CRTF.NameZ and closes
' with DialogResult.OK. CRTF.VarTP sets the rules: "HD", "VARI" and "D" take the text as typed,
' while other kinds have their keys filtered and uppercased and must pass IsNameUnique. KeyDown
' saves the text so that KeyPress can put it back.
Namespace Torlafen.Net
Public Class frmName

    ''' <summary>
    ''' Text of txtName as it was at the last KeyDown, restored in KeyPress when i is zero after
    ''' AllowedKeys.
    ''' </summary>
    Dim L_KeyDownTxt As String

    Dim L_KeyUpTxt As String

    Private Sub frmName_Load(sender As Object, e As EventArgs) Handles Me.Load
        M07_Common3.CursorWait2Current()
        M96_CharSet.SetFontObj(Me, CFG.Charset, CFG.FName, 0)
        ' Cleared on each load; only a real rename in cmdOK_Click sets it again.
        FrmChanged = False

        Me.Text = CRTF.Capt(0)
        Label10.Text = CRTF.Capt(1)
        Label11.Text = CRTF.Capt(2)
        txtName.Text = CRTF.NameZ
        txtName.MaxLength = CRTF.MaxLen

        ' Ampersands are stripped so the labels show the message texts as plain captions.
        lblOK.Text = Msg(616, -1).Replace("&", "")
        lblCancel.Text = Msg(619, -1).Replace("&", "")
        cmdOK.ToolTipText = ""
        cmdCancel.ToolTipText = ""
        CenterToParent()
        M07_Common3.CursorDefault2Current()
        SetHelpID(Me, 1)
    End Sub

    Private Sub frmName_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
        ' Only "HD" and "VARI" dialogs are reshaped after a resize; other kinds keep the size the
        ' user dragged to.
        Select Case CRTF.VarTP
            Case "HD", "VARI"
            Case Else
                Exit Sub
        End Select
        ' The text box keeps its left offset as a gap before the toolbar; with Left 17 and the
        ' toolbar at 500, the width is 466.
        Me.Width = 530
        txtName.Width = (ToolStrip1.Left - (2 * txtName.Left))    ' it should start at Left = 17

        CenterToParent()
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        ' Blank text is refused for every kind except "HD", and the dialog stays open.
        If CRTF.VarTP = "HD" Then
        ElseIf Trim(txtName.Text) = "" Then
            ShowError(Msg(501, -1) & vbCrLf & Msg(502, -1), Me.Text)
            txtName.Focus()
            Exit Sub
        End If
        If CRTF.VarTP = "HD" Then
            CRTF.NameZ = Trim(txtName.Text)

        ElseIf CRTF.VarTP = "VARI" Then
            CRTF.NameZ = Trim(txtName.Text)
        ElseIf CRTF.VarTP = "D" Then
            CRTF.NameZ = Trim(txtName.Text)

        ElseIf IsNameUnique(txtName.Text, CRTF.VarTP, CRTF.VarIdx, True) Then
            ' when renaming...
            If UCase(Trim(CRTF.NameZ)) <> UCase(Trim(txtName.Text)) Then
                ' Change flags are set only when the name differs after trimming and ignoring
                ' case, so retyping the same name in another case changes nothing.
                TSK.TaskChanged = True
                FrmChanged = True
            End If
            ' Stored trimmed and uppercased; a failed uniqueness check returns focus to the box
            ' instead.
            CRTF.NameZ = UCase(Trim(txtName.Text))
        Else
            txtName.Focus()
            Exit Sub
        End If
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub txtName_GotFocus(sender As Object, e As EventArgs) Handles txtName.GotFocus
        txtName.SelectionStart = 0
        txtName.SelectionLength = Len(txtName.Text)
    End Sub

    Private Sub txtName_TextChanged(sender As Object, e As EventArgs) Handles txtName.TextChanged
    End Sub

    Private Sub txtName_KeyDown(sender As Object, e As KeyEventArgs) Handles txtName.KeyDown
        L_KeyDownTxt = txtName.Text
    End Sub

    Private Sub txtName_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtName.KeyPress
        ' Escape (27) cancels and Enter (13) confirms from inside the text box.
        Dim i As Integer = Asc(e.KeyChar)
        Select Case i
            Case 27
                cmdCancel.PerformClick()
            Case 13
                cmdOK.PerformClick()
            Case Else
                Select Case CRTF.VarTP
                    Case "HD", "VARI"
                    Case "D"
                    Case "G"
                        AllowedKeys("G", i)
                        ' The key is uppercased, so "a" becomes "A"; when i is zero, the text
                        ' saved at KeyDown is put back.
                        e.KeyChar = CChar(Chr(i).ToString.ToUpper)
                        If i = 0 Then txtName.Text = L_KeyDownTxt
                    Case Else
                        AllowedKeys("NAME", i)
                        e.KeyChar = CChar(Chr(i).ToString.ToUpper)
                        If i = 0 Then txtName.Text = L_KeyDownTxt
                End Select
        End Select
    End Sub

    Private Sub txtName_KeyUp(sender As Object, e As KeyEventArgs) Handles txtName.KeyUp
    End Sub

End Class
End Namespace
