Imports FileDialogExtenders

Namespace Torlafen.Net.CustomControls

    ''' <summary>
    ''' The control shown with the program's save-as dialog: the task being saved, its contents
    ''' (GetTaskInfo) and the check box that keeps a backup of the original values.
    ''' </summary>
    Public Class MySaveDialogControl
        Inherits FileDialogControlBase

        Friend WithEvents chkDefault As New System.Windows.Forms.CheckBox
        Friend lblInfo As New System.Windows.Forms.Label

        Public Sub New(ByVal TheName As String, ByVal TaskInfo As String, ByVal Owner As System.Windows.Forms.Form)
            lblInfo.AutoSize = True
            lblInfo.Location = New System.Drawing.Point(8, 8)
            lblInfo.Text = TheName & vbLf & TaskInfo
            chkDefault.AutoSize = True
            chkDefault.Location = New System.Drawing.Point(8, lblInfo.PreferredHeight + 16)
            Me.Controls.Add(lblInfo)
            Me.Controls.Add(chkDefault)
            Me.Size = New System.Drawing.Size(300, chkDefault.Bottom + 8)
            If Owner IsNot Nothing Then Me.Font = Owner.Font
        End Sub
    End Class

End Namespace
