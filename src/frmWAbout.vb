Namespace Torlafen.Net
''' <summary>
''' About box of the what-if window (frmWIQ): program, version, edition and licensee.
''' </summary>
Public Class frmWAbout
    Private Sub frmWAbout_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Text = "About " & G_AppWIQ
        lblTitle.Text = G_AppWIQ
        lblVersion.Text = GetAppCapt(False)
        lblLicense.Text = TSK.LicensedTo
    End Sub
End Class
End Namespace
