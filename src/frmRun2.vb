' Shows a borderless, rounded progress window while a calculation runs. On load it records the
' start time, sets the title and the solver's iteration message, and starts Timer1. Each tick of
' Timer1 refreshes the message and the elapsed time, and roundCorners clips the form to its
' outline.
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.DataVisualization.Charting
Imports System.Data.SqlClient
Imports System.IO
Imports System.Drawing.Printing
Imports System.Xml.Serialization
Imports System.Net.Sockets
Imports System.Data.OleDb
Imports System.Diagnostics.Eventing
Imports System.Drawing.Text

Namespace Torlafen.Net
Public Class frmRun2
    Dim CalcTime As Long
    Dim MyDtm As TypeDTM

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        MyDtm.start = Date.Now
        MyDtm.Finish = MyDtm.start
        MyDtm.BegTime = Date.Now
        MyDtm.EndTime = MyDtm.BegTime
        Dim msg = Application.ProductName & ":  "
        msg += GetTaskCapt(False, False)
        lblTitle.Text = msg
        lblOper.Text = M62_Solver.GetIterMessage
        lblTime.Text = "Time " & GetCalcTime()
        Timer1.Start()
        APP_DoEvents()
        roundCorners(Me)
    End Sub


    ''' <summary>
    ''' Runs on every Timer1 tick while the window is open, keeping the labels current during the
    ''' run.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        lblOper.Text = M62_Solver.GetIterMessage
        lblOper.Visible = True
        lblTime.Text = "Time " & GetCalcTime()
        lblTime.Visible = True
        Me.Refresh() 'NB. New !
    End Sub

    ''' <summary>
    ''' Returns the time elapsed since load. For example, 00:01:05.300 becomes 01:05.300 after the
    ''' loop strips one leading 00: part.
    ''' </summary>
    Function GetCalcTime() As String
        Dim MiliSec As Double
        Dim caption As String

        MyDtm.Finish = Date.Now
        With MyDtm
            caption = GetTimeSpan(.start, .Finish, MiliSec)
            ' Leading zero hour and minute parts are removed, so short runs show mostly seconds.
            caption = ReplaceCode(caption, "00:00:00.", "00.")
            Do While caption.StartsWith("00:")
                caption = caption.Substring(3)
            Loop
        End With
        Return caption
    End Function


    ''' <summary>
    ''' Each corner arc sits in a 40-pixel square, giving a 20-pixel radius. The region uses the
    ''' form size at call time, so later resizing keeps the old outline.
    ''' </summary>
    Private Sub roundCorners(obj As Form)
        obj.FormBorderStyle = Windows.Forms.FormBorderStyle.None
        obj.BackColor = Color.LightGreen

        Dim path As New GraphicsPath
        path.StartFigure()
        path.AddArc(New Rectangle(0, 0, 40, 40), 180, 90)
        path.AddLine(40, 0, obj.Width - 40, 0)
        path.AddArc(New Rectangle(obj.Width - 40, 0, 40, 40), -90, 90)
        path.AddLine(obj.Width, 40, obj.Width, obj.Height - 40)
        path.AddArc(New Rectangle(obj.Width - 40, obj.Height - 40, 40, 40), 0, 90)
        path.AddLine(obj.Width - 40, obj.Height, 40, obj.Height)
        path.AddArc(New Rectangle(0, obj.Height - 40, 40, 40), 90, 90)
        path.CloseFigure()
        obj.Region = New Region(path)
    End Sub
End Class
End Namespace
