' Stand-in for the FileDialogExtenders library (FileDialogControlBase), which served controls
' placed inside the standard Windows file dialogs. Here the standard OpenFileDialog or
' SaveFileDialog is shown as it is, titled by the control; a control that carries choices of its
' own (a visible check box) is then shown in a small window of its own before the result returns.
Imports System.Windows.Forms

Namespace FileDialogExtenders

    Public Class FileDialogControlBase
        Inherits UserControl

        Public Property FileDlgCaption As String = ""
        Public Property FileDlgOkCaption As String = ""
        Public Property FileDlgEnableOkBtn As Boolean = True
        Public Property FileDlgInitialDirectory As String = ""
    End Class

    Public Module FileDialogControlExtensions

        <System.Runtime.CompilerServices.Extension()>
        Public Function ShowDialog(ByVal Dialog As FileDialog, ByVal Ctrl As FileDialogControlBase, ByVal Owner As IWin32Window) As DialogResult
            If Ctrl.FileDlgCaption <> "" Then Dialog.Title = Ctrl.FileDlgCaption
            If Ctrl.FileDlgInitialDirectory <> "" Then Dialog.InitialDirectory = Ctrl.FileDlgInitialDirectory
            Dim Res As DialogResult = Dialog.ShowDialog(Owner)
            If Res <> DialogResult.OK Then Return Res
            If Not Ctrl.Controls.OfType(Of CheckBox).Any(Function(c) c.Visible) Then Return Res
            Using Host As New Form
                Dim OK As New Button With {.Text = If(Ctrl.FileDlgOkCaption <> "", Ctrl.FileDlgOkCaption, "OK"), .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
                Host.Text = Dialog.Title
                Host.FormBorderStyle = FormBorderStyle.FixedDialog
                Host.StartPosition = FormStartPosition.CenterParent
                Host.MinimizeBox = False : Host.MaximizeBox = False
                Ctrl.Dock = DockStyle.Fill
                Host.ClientSize = New System.Drawing.Size(Math.Max(Ctrl.Width, 300), Ctrl.Height + OK.Height)
                Host.Controls.Add(Ctrl)
                Host.Controls.Add(OK)
                Host.AcceptButton = OK
                Host.ShowDialog(Owner)
                Host.Controls.Remove(Ctrl)
            End Using
            Return Res
        End Function
    End Module

    Public Class FileDialogPlaces

        ''' <summary>
        ''' The folders offered beside the file list, where the dialog supports them.
        ''' </summary>
        Public Shared Sub SetPlaces(ByVal Dialog As FileDialog, ByVal ParamArray Places() As String)
            Try
                Dialog.CustomPlaces.Clear()
                For Each Place As String In Places
                    If Not String.IsNullOrEmpty(Place) Then Dialog.CustomPlaces.Add(Place)
                Next
            Catch ex As NotImplementedException
            End Try
        End Sub
    End Class

End Namespace
