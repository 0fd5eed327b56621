' Paints a status-strip label with a bar whose width is Value percent of the item's width, drawn
' in BarColor behind the label text. BarHeight sets the bar's height; at zero the bar fills the
' whole height. When set lower, the bar is centred vertically. Each setter stores its value and
' calls Invalidate, so OnPaint redraws with the new state.
Option Explicit On
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.Windows.Forms.Design

Namespace Torlafen.Net
<DesignerCategory("code"), ToolStripItemDesignerAvailability(ToolStripItemDesignerAvailability.StatusStrip)>
Public Class ClsLabelWithBar2
    Inherits ToolStripStatusLabel

    Private mVal As Integer = 0
    Private mbarColor As Color = Color.LightGreen
    Private mbarHeight As Integer = 0

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim g As Graphics = e.Graphics
        ' For example, Value 45 fills 0.45 of the item's width.
        Dim factor As Decimal = mVal / 100
        Dim sBrush As New SolidBrush(BarColor)

        Dim rect As New Rectangle(0, 0, Me.Width, Me.Height)
        rect.Width = CType(rect.Width * factor, Integer)

        Dim height As Integer = mbarHeight
        If height = 0 Then height = rect.Height

        ' Centres the bar: with an item height of 22 and BarHeight 10, Y is 6.
        rect.Y = CInt((rect.Height - height) / 2)
        rect.Height = height

        g.FillRectangle(sBrush, rect)
        sBrush.Dispose()
        ' The base paint runs after the fill, so the label text is drawn over the bar.
        MyBase.OnPaint(e)
    End Sub

    <DefaultValue(0)>
    Public Property Value() As Integer
        Get
            Return mVal
        End Get
        Set(ByVal value As Integer)
            ' Values outside 0 to 100 are clamped, so -5 gives 0 and 130 gives 100.
            Select Case value
                Case Is < 0
                    mVal = 0
                Case Is > 100
                    mVal = 100
                Case Else
                    mVal = value
            End Select

            Invalidate()
        End Set
    End Property

    <DefaultValue(GetType(Color), "LightGreen")>
    Public Property BarColor() As Color
        Get
            Return mbarColor
        End Get
        Set(ByVal value As Color)
            mbarColor = value
            Invalidate()
        End Set
    End Property

    <DefaultValue(0)>
    Public Property BarHeight() As Integer
        Get
            Return mbarHeight
        End Get
        Set(ByVal value As Integer)
            Select Case value
                ' Negative values and values above the current height become the item's height at
                ' set time.
                Case Is > Size.Height, Is < 0
                    mbarHeight = Size.Height
                Case Else
                    mbarHeight = value
            End Select
            Invalidate()
        End Set
    End Property

End Class

End Namespace
