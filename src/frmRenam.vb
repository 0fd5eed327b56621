Namespace Torlafen.Net
Public Class frmRenam

    ''' <summary>
    ''' Fills the captions from CRTF and preloads the current name, cut to CRTF.MaxLen, so the user
    ''' edits the old name rather than typing it from scratch.
    ''' </summary>
    Private Sub frmRenam_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CursorWait2Current()
        FrmChanged = False
        SetFontObj(Me, CFG.Charset, CFG.FName, 0)
        Me.Text = CRTF.Capt(0)
        Label10.Text = CRTF.Capt(1)
        lblOld.Text = CRTF.NameZ
        Label11.Text = CRTF.Capt(2)
        txtNew.Text = CRTF.NameZ
        ' For example, a 12-character name with MaxLen 8 shows only its first 8 characters, and
        ' MaxLength then stops the box from growing past 8.
        If CRTF.NameZ.Length > CRTF.MaxLen Then
            txtNew.Text = CRTF.NameZ.Substring(0, CRTF.MaxLen)
        End If
        txtNew.MaxLength = CRTF.MaxLen
        Label12.Text = CRTF.Capt(3)
        ' In work modes 6 and 7 the box is locked, so OK can only keep the current (possibly
        ' truncated) name.
        txtNew.Enabled = (WorkMode.wMode <> 6) And (WorkMode.wMode <> 7)
        ' The "&" characters are removed so the label shows plain text without mnemonic markers.
        Me.lblOK.Text = Msg(616, -1).Replace("&", "")
        Me.lblCancel.Text = Msg(619, -1).Replace("&", "")
        Me.CenterToParent()
        CursorDefault2Current()
        SetHelpID(Me, 1)
        txtNew.Focus()
    End Sub

    Private Sub frmRenam_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Select Case CRTF.VarTP
            Case "HD", "VARI"
                Me.Width = 550
            Case "I"
                Me.Width = 340
        End Select
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Select Case CRTF.VarTP
            Case "HD"
                ' Only type HD rejects a blank name.
                If Trim$(txtNew.Text) = "" Then
                    ShowError(Msg(423, -1) & vbNewLine & Msg(424, -1), "")
                    txtNew.Focus()
                    Exit Sub
                End If
        End Select
        ' Types HD, D and VARI are stored trimmed with their case kept. Other types must pass
        ' IsNameUnique and are stored in uppercase, and their change test ignores case, so "abc"
        ' becoming "ABC" is saved but raises no change flag.
        Select Case CRTF.VarTP
            Case "HD", "D", "VARI"
                If Trim$(CRTF.NameZ) <> Trim$(txtNew.Text) Then
                    TSK.TaskChanged = True
                    FrmChanged = True
                End If
                CRTF.NameZ = Trim$(txtNew.Text)
            Case Else
                If IsNameUnique(txtNew.Text, CRTF.VarTP, CRTF.VarIdx, True) Then
                    If UCase$(Trim$(CRTF.NameZ)) <> UCase$(Trim$(txtNew.Text)) Then
                        TSK.TaskChanged = True
                        FrmChanged = True
                    End If
                    CRTF.NameZ = UCase$(Trim$(txtNew.Text))
                Else
                    txtNew.Focus()
                    Exit Sub
                End If
        End Select
        ' The dialog closes only on this path; every failure path above exits first and leaves the
        ' form open.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' The whole text is selected, so typing replaces it.
    ''' </summary>
    Private Sub txtNew_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNew.GotFocus
        txtNew.SelectionStart = 0
        txtNew.SelectionLength = Len(txtNew.Text)
    End Sub

    Private Sub txtNew_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtNew.KeyPress
        ' Esc and Enter act as Cancel and OK. Any other key goes through AllowedKeys, and the
        ' value it leaves in KeyAscii becomes the typed character.
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        Select Case KeyAscii
            Case 27
                cmdCancel.PerformClick()
            Case 13
                cmdOK.PerformClick()
            Case Else
                ' Types VARI, HD and D use the DESC rules, and every other type, including G, uses
                ' the NAME rules.
                Select Case CRTF.VarTP
                    Case "VARI"
                        AllowedKeys("DESC", KeyAscii)
                    Case "HD"
                        AllowedKeys("DESC", KeyAscii)
                    Case "D"
                        AllowedKeys("DESC", KeyAscii)
                    Case "G"
                        AllowedKeys("NAME", KeyAscii)
                    Case Else
                        AllowedKeys("NAME", KeyAscii)
                End Select
                e.KeyChar = Chr(KeyAscii)
        End Select
    End Sub

    Private Sub txtNew_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtNew.TextChanged

    End Sub
End Class
End Namespace
