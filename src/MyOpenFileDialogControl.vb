Imports FileDialogExtenders

Namespace Torlafen.Net.CustomControls

    ''' <summary>
    ''' The control shown with the program's open and delete dialogs: the check box that opens a
    ''' task with its default (original) values.
    ''' </summary>
    Public Class MyOpenFileDialogControl
        Inherits FileDialogControlBase

        Friend WithEvents chkDefault As New System.Windows.Forms.CheckBox

        Public Sub New()
            chkDefault.AutoSize = True
            chkDefault.Location = New System.Drawing.Point(8, 8)
            Me.Controls.Add(chkDefault)
            Me.Size = New System.Drawing.Size(300, 36)
        End Sub
    End Class

End Namespace
