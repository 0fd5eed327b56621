' Shows a borderless, rounded-corner progress window with a title, an operation message and the
' time elapsed since the form loaded. On load it clips itself to a rounded shape and shows a
' semi-transparent black owned form, slightly larger, whose region is hollowed out to leave a thin
' ring around it. A timer then refreshes the message and elapsed time on each tick, and hiding
' this form hides the ring too.
Imports System.Drawing.Drawing2D 'для обводки

Namespace Torlafen.Net
Public Class frmRun
    Dim CalcTime As Long
    Dim MyDtm As TypeDTM
    Private borderForm As New Form()

    Private Sub frmRun_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        FormBorderStyle = FormBorderStyle.None

        Me.Region = New Region(RoundedRectangle(Me.ClientRectangle, 50))

        With borderForm
            .ShowInTaskbar = False
            .FormBorderStyle = FormBorderStyle.None
            .StartPosition = FormStartPosition.Manual
            .BackColor = Color.Black
            .Opacity = 0.25
            ' Inflating this form's bounds by 2 on every side lets the ring stick out 2 pixels
            ' beyond each edge.
            .Bounds = Rectangle.Inflate(Bounds, 2, 2)
            .Region = New Region(RoundedRectangle(.ClientRectangle, 50))

            ' Cutting this inner shape out of the outer one leaves only a narrow rim visible.
            Dim r2 As Rectangle = New Rectangle(3, 3, Me.Width - 2, Me.Height - 2)
            .Region.Exclude(RoundedRectangle(r2, 48))

            .Show(Me)
        End With

        ' The start value is the reference point that GetCalcTime measures against.
        MyDtm.start = Now
        MyDtm.Finish = MyDtm.start
        MyDtm.BegTime = Now
        MyDtm.EndTime = MyDtm.BegTime

        Dim Capt As String

        Capt = Application.ProductName & ":  "
        Capt = Capt & GetTaskCapt(False, False)
        lblTitle.Text = Capt
        lblOper.Text = GetIterMessage()
        lblTime.Text = "Time " & GetCalcTime()
        Timer1.Enabled = True

    End Sub

    Private Sub frmRun_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        Me.TopMost = True
    End Sub
    Private Sub Form1_Paint(sender As Object, e As PaintEventArgs) Handles MyBase.Paint
    End Sub

    Private Sub frmRun_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Me.Visible = True Then
        Else
            borderForm.Hide()
        End If
    End Sub
    ''' <summary>
    ''' Joins four quarter arcs of the given diameter, going clockwise from the top-left corner; a
    ''' diameter larger than the rectangle's width or height makes the arcs overlap.
    ''' </summary>
    Private Function RoundedRectangle(rect As RectangleF, diam As Single) As GraphicsPath
        'https://stackoverflow.com/questions/33729005/drawing-rectangle-with-rounded-corner-in-c-sharp-with-antialiasing
        Dim ResPath As GraphicsPath = New GraphicsPath()

        ResPath.AddArc(rect.Left, rect.Top, diam, diam, 180, 90)
        ResPath.AddArc(rect.Right - diam, rect.Top, diam, diam, 270, 90)
        ResPath.AddArc(rect.Right - diam, rect.Bottom - diam, diam, diam, 0, 90)
        ResPath.AddArc(rect.Left, rect.Bottom - diam, diam, diam, 90, 90)

        ResPath.CloseFigure()
        Return ResPath
    End Function
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        lblOper.Text = GetIterMessage()
        lblOper.Visible = True
        lblTime.Text = "Time " & GetCalcTime()
        lblTime.Visible = True
        ' Refresh repaints at once, so the new label text shows even while the message loop is
        ' busy.
        Me.Refresh()
    End Sub

    Function GetCalcTime() As String
        Dim Res As String
        Dim MiliSec As Double

        MyDtm.Finish = Now
        Res = GetTimeSpan(MyDtm.start, MyDtm.Finish, MiliSec)
        Res = ReplaceCode(Res, "00:00:00.", "00.")
        ' Drops leading zero fields one at a time, so "00:01:05" becomes "01:05".
        Do While Res.StartsWith("00:")
            Res = Res.Substring(3)
        Loop
        Return Res
    End Function

End Class
End Namespace
