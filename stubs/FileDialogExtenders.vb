' Stand-in for the FileDialogExtenders library: a control shown with the standard open and save dialogs.
Namespace FileDialogExtenders
    Public Class FileDialogControlBase
        Inherits System.Windows.Forms.UserControl
    End Class
End Namespace
