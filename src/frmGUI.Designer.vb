Namespace Torlafen.Net
Partial Class frmGUI
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Private dlgPrint As New PrintDialog
    Private dlgPrintPreview As New PrintPreviewDialog
    Dim myCallback As New System.Threading.TimerCallback(AddressOf Tick)

    Public Sub New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub
End Class
End Namespace
