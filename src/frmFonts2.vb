' Lets the user choose a font name and GDI character set, which are written straight into the
' shared CFG settings. Load applies the saved choice to the form and fills the labels. Either font
' button opens a FontDialog and, on OK, stores the picked charset and name in CFG, previews them
' in Text4 and relabels through DescForm. OK and Cancel only set DialogResult, so Cancel keeps any
' CFG changes already made.
Namespace Torlafen.Net
Public Class frmFonts2

    Private Sub frmFonts2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Any error skips the remaining setup and jumps to L0, where the cursor is restored and
        ' the failure is recorded in G_LoadErr.
        On Error GoTo L0
        CursorWait2Current()

        Font = GetFontObj(Font, CFG.Charset, CFG.FName, 0)
        Text4.Text = ""
        DescForm()
        SetHelpID(Me, 104)

L0:
        CursorDefault2Current()

        G_LoadErr = (Err.Number <> 0)
        If G_LoadErr Then
            ErrBeep()
            DialogResult = DialogResult.Cancel
        End If

    End Sub

    Private Sub cmdDefault_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDefault.Click
        Dim fnt As New System.Windows.Forms.FontDialog

        With fnt
            ' Starts from the control's default font rather than the saved CFG choice.
            .Font = DefaultFont
            .AllowScriptChange = True
            If .ShowDialog() = DialogResult.OK Then
                CFG.Charset = .Font.GdiCharSet
                CFG.FName = .Font.Name
                With Me.Text4
                    .Font = fnt.Font
                    .ForeColor = fnt.Color
                End With
                DescForm()
            End If
        End With
    End Sub

    Private Sub cmdFont_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFont.Click

        Dim fnt As New System.Drawing.Font(CFG.FName, 10)
        ' Rebuilt because the name-and-size constructor takes no charset, while this one applies
        ' CFG.Charset as the GDI charset byte.
        fnt = New System.Drawing.Font(fnt.Name, fnt.Size, fnt.Style, _
                                      fnt.Unit, CByte(CFG.Charset), fnt.GdiVerticalFont)
        Dim dlg As New System.Windows.Forms.FontDialog
        With dlg
            .Font = fnt
            .MinSize = 6
            .MaxSize = 20
            .AllowScriptChange = True
            If .ShowDialog() = DialogResult.OK Then
                CFG.Charset = .Font.GdiCharSet
                CFG.FName = .Font.Name
                With Text4
                    .Font = dlg.Font
                    .ForeColor = dlg.Color
                End With
                DescForm()
            End If
        End With
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        DialogResult = DialogResult.OK
    End Sub

    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        ShowHelpByID(Me, Tag.ToString())
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        DialogResult = DialogResult.Cancel
    End Sub

    Sub DescForm()
        Text = "Select character set & font:"
        ' Str pads non-negative numbers with a leading space, so charset 0 shows as " 0".
        lblChSet2.Text = Str(CFG.Charset)
        lblFont2.Text = CFG.FName
    End Sub
End Class
End Namespace
