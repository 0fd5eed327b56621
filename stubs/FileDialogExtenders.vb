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
            If IO.Path.DirectorySeparatorChar = "/"c Then
                ' A file system that tells case apart: the patterns list both cases, and the
                ' program's backslashes become slashes the dialog can follow.
                Dialog.Filter = WidenFilter(Dialog.Filter)
                Dialog.InitialDirectory = If(Dialog.InitialDirectory, "").Replace("\", "/")
                Dialog.FileName = If(Dialog.FileName, "").Replace("\", "/")
            End If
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

        ''' <summary>
        ''' Each pattern of a dialog filter ("Tasks (*.bdt) |*.bdt") in lower and upper case:
        ''' "*.bdt;*.BDT".
        ''' </summary>
        Public Function WidenFilter(ByVal Filter As String) As String
            If String.IsNullOrEmpty(Filter) Then Return Filter
            Dim Parts() As String = Filter.Split("|"c)
            For i As Integer = 1 To Parts.Length - 1 Step 2
                Dim Patterns As New List(Of String)
                For Each P As String In Parts(i).Split(";"c)
                    For Each Q As String In {P.Trim(), P.Trim().ToLowerInvariant(), P.Trim().ToUpperInvariant()}
                        If Q <> "" AndAlso Not Patterns.Contains(Q) Then Patterns.Add(Q)
                    Next
                Next
                Parts(i) = String.Join(";", Patterns)
            Next
            Return String.Join("|", Parts)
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
