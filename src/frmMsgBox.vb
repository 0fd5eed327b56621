Namespace Torlafen.Net
''' <summary>
''' A message in a window of its own (ShowMsgBox): Label1 holds the text, OK closes it.
''' </summary>
Public Class frmMsgBox
    Inherits System.Windows.Forms.Form

    Friend WithEvents Label1 As New System.Windows.Forms.Label
    Friend WithEvents cmdOK As New System.Windows.Forms.Button

    Public Sub New()
        Label1.AutoSize = True
        ' With AutoSize on, a maximum width of 480 and a maximum height of 0 make long text wrap
        ' at 480 pixels while the height grows freely.
        Label1.MaximumSize = New System.Drawing.Size(480, 0)
        Label1.Location = New System.Drawing.Point(12, 12)
        cmdOK.Text = "OK"
        cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Controls.Add(Label1)
        Controls.Add(cmdOK)
        AcceptButton = cmdOK
        FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        MaximizeBox = False : MinimizeBox = False
        StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Text = GetAppCapt(False)
    End Sub

    Private Sub frmMsgBox_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Width is the label's right edge plus a 12 margin, but at least 200. For example, Right
        ' 312 gives 324 and Right 100 gives 200. The 48 below the label leaves room for the
        ' button.
        ClientSize = New System.Drawing.Size(Math.Max(Label1.Right + 12, 200), Label1.Bottom + 48)
        ' Centres the button across the width, 12 below the label.
        cmdOK.Location = New System.Drawing.Point((ClientSize.Width - cmdOK.Width) \ 2, Label1.Bottom + 12)
    End Sub
End Class
End Namespace
