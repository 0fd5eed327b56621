Option Explicit On

Namespace Torlafen.Net
''' <summary>
''' Login dialog with two stages: the user name and current password are checked first, and then two
''' new-password entries are compared and saved. The active stage is not held in a flag of its own;
''' CheckRegistration reads it from fraPass.Enabled.
''' </summary>
Public Class frmLogin2
    ''' <summary>
    ''' Counts tries in the current stage, starting at 1. It rises on each failed check, so after
    ''' three failures it is 4 and the next check is refused. It is reset to 1 when the new-password
    ''' stage begins.
    ''' </summary>
    Dim Attempts As Integer
    ''' <summary>
    ''' Switch user (Program > Administration): the user name is typed, and a confirmed login of
    ''' that user closes the dialog with OK instead of going on to the new password.
    ''' </summary>
    Public SwitchUser As Boolean
    '-------------------------------------------------------------------------------------------------- FLogin2.Load
    Private Sub frmLogin2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Reset on every load, so a reopened dialog starts with a fresh count and focus handling.
        Attempts = 1
        FormActivated = False 'trigger for focus in name textbox

        '--------------------------------------------------------------------------------------------- Form text
        Me.Text = Msg(1453, -1) 'Login
        Me.fraPass.Text = Msg(1456, -1) & ":" 'Current user:
        Me.lblName.Text = Msg(1451, -1) 'User name
        Me.lblPass.Text = Msg(1452, -1) 'Password
        SetTooltipText(Me.txtPass, Msg(1448, -1), True) 'password
        SetTooltipText(Me.txtNewPass1, Msg(1422, -1), True) 'New password
        SetTooltipText(Me.txtNewPass2, Msg(1423, -1), True) 'New password confirmation
        '--------------------------------------------------------------------------------------------- other texts
        Me.txtUsername.Text = If(SwitchUser, "", USR.ID)
        Me.txtUsername.Enabled = SwitchUser
        Me.txtPass.Text = ""

        Me.fraNewPass.Text = Msg(1453, -1) & ":" 'New user:
        Me.lblNewPass1.Text = Msg(1454, -1) & " 1" 'Password 1
        Me.lblNewPass2.Text = Msg(1454, -1) & " 2" 'Password 2

        Me.cmdOK.Text = Msg(616, -1)      'OK
        Me.cmdCancel.Text = Msg(619, -1)  'Cancel

        '--------------------------------------------------------------------------------------------- frame for password change
        Me.fraPass.Enabled = True
        ' fraPass enabled and fraNewPass disabled is the state CheckRegistration treats as the
        ' first, login stage.
        Me.fraNewPass.Enabled = False 'sets reg state on load
    End Sub
    '-------------------------------------------------------------------------------------------------- Form.Activated
    Dim FormActivated As Boolean 'trigger for focus in name textbox
    ''' <summary>
    ''' Activated fires again whenever the form regains focus, but the flag lets this act only once
    ''' per load. Focus jumps to the password only when a name is already filled in.
    ''' </summary>
    Private Sub frmLogin_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        If FormActivated = True Then Exit Sub
        If txtUsername.Text <> "" Then txtPass.Focus()
        FormActivated = True
    End Sub

    '-------------------------------------------------------------------------------------------------- OK
    Private Sub OK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        CheckRegistration()
    End Sub
    ''' <summary>
    ''' Reached from OK and from Enter in the password boxes. Every input is trimmed and uppercased
    ''' first, so both the comparisons and the stored new password ignore case and outer spaces.
    ''' </summary>
    Public Sub CheckRegistration()
        Dim RegOK As Boolean = True

        Dim RegisteredItem As String = txtUsername.Text.Trim.ToUpper
        Dim TextPass As String = txtPass.Text.Trim.ToUpper
        Dim TextNewPassword1 As String = txtNewPass1.Text.Trim.ToUpper
        Dim TextNewPassword2 As String = txtNewPass2.Text.Trim.ToUpper

        '----------------------------------------------------------------------------------------- registration
        Select Case fraPass.Enabled
            Case True 'registration

                '--------------------------------------------------------------------------------- missing user data
                If RegisteredItem = "" Then
                    MsgBox("Missing name of user !")
                    txtUsername.Focus()
                    Exit Sub
                End If
                If TextPass = "" Then
                    MsgBox("Missing password !")
                    txtPass.Focus()
                    Exit Sub
                End If

                '--------------------------------------------------------------------------------- password correlation
                If Attempts > 3 Then
                    MsgBox("Too many attempts !")
                    DialogResult = System.Windows.Forms.DialogResult.Cancel
                    Exit Sub
                End If

                ' On success in switch-user mode the dialog closes with OK. Otherwise it moves to
                ' the second stage: frames swap, the counter resets, and the second new-password
                ' box stays disabled until the first is done.
                If IsUserConfirmed(RegisteredItem, TextPass, "", "") = False Then
                    MsgBox("Registration failed - try again !")
                    Attempts += 1
                ElseIf SwitchUser Then
                    DialogResult = System.Windows.Forms.DialogResult.OK
                Else
                    Me.fraPass.Enabled = False
                    Me.fraNewPass.Enabled = True
                    Attempts = 1
                    Me.txtNewPass2.Enabled = False
                    Me.txtNewPass1.Focus()
                End If

            Case False 'change of password
                '--------------------------------------------------------------------------------- missing new pass
                If TextNewPassword1 = "" Then
                    MsgBox("Missing new password 1 !")
                    txtNewPass1.Focus()
                    Exit Sub
                End If

                ' With only password 1 filled, the first submit just enables and focuses box 2. An
                ' empty box 2 is reported as missing only once it is already enabled.
                If TextNewPassword1 <> "" And TextNewPassword2 = "" Then

                    If txtNewPass2.Enabled = True Then
                        MsgBox("Missing new password 2 !")
                        txtNewPass2.Focus()
                        Exit Sub
                    Else
                        txtNewPass2.Enabled = True
                        txtNewPass2.Focus()
                        Exit Sub
                    End If
                End If

                '--------------------------------------------------------------------------------- two passes entered
                If TextNewPassword1 <> "" And TextNewPassword2 <> "" Then

                    ' A mismatch counts as an attempt, but the limit is tested only when both
                    ' entries match. After three mismatches, even a matching pair ends in Cancel.
                    If TextNewPassword1 <> TextNewPassword2 Then
                        MsgBox("New password misspelled !")
                        txtNewPass2.Focus()
                        Attempts += 1
                    Else
                        If Attempts > 3 Then
                            MsgBox("Too many attempts !")
                            ' PerformClick runs Cancel_Click, so the dialog closes with Cancel as
                            ' in the first stage.
                            Me.cmdCancel.PerformClick()
                            Exit Sub
                        End If

                        ' Reloads the user record by name, stores the encoded new password in
                        ' USR.Pass and writes the whole record to RUSERS.XML under PathTo.User. If
                        ' the read or the save returns False, the dialog stays open and shows
                        ' nothing.
                        If IsWholeUserRead(RegisteredItem) = True Then
                            USR.Pass = GetCodedBF("BLOWFISH_KEY_PLACEHOLDER", TextNewPassword2, "E")
                            If IsWholeUserSaved(PathTo.User & "RUSERS.XML", USR) = True Then
                                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                            End If
                        End If
                    End If
                End If
        End Select

    End Sub

    '-------------------------------------------------------------------------------------------------- Cancel
    Private Sub Cancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' For a form shown with ShowDialog, setting DialogResult closes it and returns this value
        ' to the caller.
        DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub
    
    '-------------------------------------------------------------------------------------------------- TextBoxes
    Private Sub UsernameTextBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtUsername.KeyDown
        If e.KeyValue <> Keys.Enter Then Exit Sub
        ' Enter in the name box only moves focus, and only when the name is not blank; it never
        ' submits.
        If txtUsername.Text.Trim <> "" Then txtPass.Focus()
    End Sub
    '--------------------------------------------------------------------------------------------------------------------------------
    Private Sub PasswordTextBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtPass.KeyDown
        If e.KeyValue <> Keys.Enter Then Exit Sub
        ' Submits only when both name and password are non-blank, so Enter here never leads to the
        ' missing-field messages.
        If txtUsername.Text.Trim <> "" Then
            If txtPass.Text.Trim <> "" Then CheckRegistration()
        End If
    End Sub
    '--------------------------------------------------------------------------------------------------------------------------------
    Private Sub PasswordTextBox2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtNewPass1.KeyDown
        If e.KeyValue <> Keys.Enter Then Exit Sub
        If txtNewPass1.Text.Trim <> "" Then
            ' Same as the first submit in the second stage: box 2 is enabled and focused without
            ' any other check.
            txtNewPass2.Enabled = True
            txtNewPass2.Focus()
        End If
    End Sub
    '--------------------------------------------------------------------------------------------------------------------------------
    Private Sub PasswordTextBox3_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtNewPass2.KeyDown
        If e.KeyValue <> Keys.Enter Then Exit Sub
        ' Both new-password boxes must be non-blank, so CheckRegistration goes straight to
        ' comparing them.
        If txtNewPass1.Text.Trim <> "" Then
            If txtNewPass2.Text.Trim <> "" Then CheckRegistration()
        End If
    End Sub

End Class
End Namespace
