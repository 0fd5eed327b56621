Namespace Torlafen.Net
''' <summary>
''' The progress window of an unattended run (import, calculation, history): the message G_Text and the item in
''' progress (test.Variable) that the runs write while the window is the current form.
''' </summary>
Public Class frmImp2
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblText As System.Windows.Forms.Label
    Friend WithEvents lblVariable As System.Windows.Forms.Label
    Public ReadOnly test As ProgressText

    ''' <summary>The text of the item in progress; each change is shown at once with the current G_Text.</summary>
    Public Class ProgressText
        Private ReadOnly mForm As frmImp2
        Private mVariable As String = ""
        Friend Sub New(Frm As frmImp2)
            mForm = Frm
        End Sub
        Public Property Variable As String
            Get
                Return mVariable
            End Get
            Set(value As String)
                mVariable = value
                mForm.lblText.Text = G_Text
                mForm.lblVariable.Text = value
                mForm.Refresh()
            End Set
        End Property
    End Class

    Public Sub New()
        lblText = New System.Windows.Forms.Label With {.AutoSize = False, .Location = New Drawing.Point(12, 12), .Size = New Drawing.Size(396, 20)}
        lblVariable = New System.Windows.Forms.Label With {.AutoSize = False, .Location = New Drawing.Point(12, 40), .Size = New Drawing.Size(396, 20)}
        Controls.Add(lblText)
        Controls.Add(lblVariable)
        Name = "frmImp2"
        ClientSize = New Drawing.Size(420, 72)
        FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        ControlBox = False
        test = New ProgressText(Me)
    End Sub

    Private Sub frmImp2_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Text = GetTaskCapt(False, True)
        lblText.Text = G_Text
    End Sub
End Class
End Namespace
